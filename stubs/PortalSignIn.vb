' Stand-in for the portal's sign-in, which is another program: a request to SignIn.ashx with a
' PortalUserCode puts that code into the session as the signed-in portal user, the key the payment
' pages read, and answers in one line. It checks no password.
Public Class PortalSignIn
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        context.Session("PortalUserCode") = context.Request("PortalUserCode")
        context.Response.Write("Signed in as portal user " & context.Session("PortalUserCode") & vbLf)
    End Sub
End Class
