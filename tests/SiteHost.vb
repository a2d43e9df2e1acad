Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.SessionState

''' <summary>
''' Runs the compiled page in an ASP.NET host over tests/site as the gateway's post reaches it: a
''' POST with the booking keys in the query string, the gateway's form fields in its body, and a
''' session that holds the signed-in portal user. Returns the page's HTML.
''' </summary>
Public Class SiteHost
    Inherits MarshalByRefObject

    Private Shared _host As SiteHost

    Public Shared Function Post(ByVal query As String, ByVal form As String, ByVal portalUserCode As String) As String
        If _host Is Nothing Then
            _host = CType(ApplicationHost.CreateApplicationHost(GetType(SiteHost), "/", TestDb.SiteDir), SiteHost)
        End If
        Return _host.Run(query, form, portalUserCode)
    End Function

    Public Function Run(ByVal query As String, ByVal form As String, ByVal portalUserCode As String) As String
        Dim output As New StringWriter
        Dim context As New HttpContext(New PostRequest(query, form, output))
        SessionStateUtility.AddHttpSessionStateToContext(context, New HttpSessionStateContainer("test",
            New SessionStateItemCollection, New HttpStaticObjectsCollection, 20, True, HttpCookieMode.UseCookies,
            SessionStateMode.InProc, False))
        context.Session("PortalUserCode") = portalUserCode
        HttpContext.Current = context
        Call New ASP.pp_payufailure_aspx().ProcessRequest(context)
        context.Response.Flush()
        Return output.ToString
    End Function

    Private Class PostRequest
        Inherits SimpleWorkerRequest

        Private ReadOnly _body As Byte()

        Public Sub New(ByVal query As String, ByVal form As String, ByVal output As TextWriter)
            MyBase.New("PP/PayUFailure.aspx", query, output)
            _body = Encoding.ASCII.GetBytes(form)
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return "POST"
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            If index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If index = HeaderContentLength Then Return _body.Length.ToString
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
    End Class
End Class
