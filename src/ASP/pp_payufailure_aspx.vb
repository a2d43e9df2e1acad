' Builds and renders a payment-failure page on top of PP_PayUFailure. The constructor loads a
' shared string resource once. FrameworkInitialize points the page at that resource and assembles
' the control tree: a head, then a form holding a ScriptManager and an UpdatePanel. The panel's
' template adds a hidden field and a hidden button, and a render delegate streams the panel body.
' Static markup comes from back-to-back slices of the resource, with patient, appointment and
' amount values written between them, so slice offsets and the order of writes must stay in step.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    ''' <summary>
    ''' Page class for ~/PP/PayUFailure.aspx. The layout lives here, while the printed values
    ''' (PatientName, Amount and the rest) and the fields ScriptManager1, hidpttype, btnPay,
    ''' UpdatePanel1 and form1 are assigned here but declared in the inherited PP_PayUFailure.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class pp_payufailure_aspx
        Inherits Global.PP_PayUFailure

        ''' <summary>
        ''' Set by the first constructor run, so the resource read and dependency list are built
        ''' once and then reused by every later instance of the page.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Shared resource text. Every literal slice written by CreateResourceBasedLiteralControl
        ''' and WriteUTF8ResourceString is read from it by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the markup file and its code-behind, attached to each request in
        ''' FrameworkInitialize so a change to either file is tracked.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            ' Ties this instance to the virtual path it serves; the same path is the first
            ' dependency below.
            Me.AppRelativeVirtualPath = "~/PP/PayUFailure.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' An upper bound of 1 gives two slots: the .aspx file and its .aspx.vb
                ' code-behind.
                Dim dependencies(1) As String
                dependencies(0) = "~/PP/PayUFailure.aspx"
                dependencies(1) = "~/PP/PayUFailure.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30,000,000 is about 347 days. It is set on every
            ' construction, not only the first.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False turns off automatic event wiring. Handlers such as Page_Load in the base
        ''' class then run only if they are wired explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTitle
            ' The title holds one literal child with the page title text.
            Dim title As New HtmlTitle()
            Dim parser As IParserAccessor = title
            parser.AddParsedSubObject(New LiteralControl("Ellíder Patient Portal :: Payment Failure "))
            Return title
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlMeta
            Dim meta As New HtmlMeta()
            ' HtmlMeta has no charset property, so the attribute is set through IAttributeAccessor
            ' and rendered as given.
            DirectCast(meta, IAttributeAccessor).SetAttribute("charset", "utf-8")
            Return meta
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlMeta
            Dim meta As New HtmlMeta()
            DirectCast(meta, IAttributeAccessor).SetAttribute("http-equiv", "X-UA-Compatible")
            ' IE=Edge asks Internet Explorer for its newest document mode, and chrome=1 is the
            ' Chrome Frame switch.
            meta.Content = "IE=Edge;chrome=1"
            Return meta
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlMeta
            Dim meta As New HtmlMeta()
            meta.Name = "description"
            meta.Content = "Ellíder Patient Portal- Payment Page"
            Return meta
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As New HtmlLink()
            ' The path has no ~ or leading slash, so it resolves relative to the page's folder,
            ' giving ~/PP/CSS/Responsive.css. The next four links follow the same rule.
            link.Href = "CSS/Responsive.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "CSS/liquid-slider.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "CSS/animate.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "CSS/buttons.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "CSS/inner_css.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As HtmlLink
            Dim link As New HtmlLink()
            ' Climbs one level out of ~/PP to the jQuery UI theme folder. Unlike the other links,
            ' this one gets no type attribute.
            link.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            ' The children are added in markup order, so the rendered head lists the title, the
            ' meta tags and then the stylesheets in exactly this sequence.
            Dim head As New HtmlHead("head")
            Dim title As HtmlTitle = __BuildControl__control3()
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(title)
            parser.AddParsedSubObject(__BuildControl__control4())
            parser.AddParsedSubObject(__BuildControl__control5())
            parser.AddParsedSubObject(__BuildControl__control6())
            parser.AddParsedSubObject(__BuildControl__control7())
            parser.AddParsedSubObject(__BuildControl__control8())
            parser.AddParsedSubObject(__BuildControl__control9())
            parser.AddParsedSubObject(__BuildControl__control10())
            parser.AddParsedSubObject(__BuildControl__control11())
            parser.AddParsedSubObject(__BuildControl__control12())
            ' Appends the first resource slice, offset 0 and length 861. The panel body resumes at
            ' offset 861, so the slices run end to end.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 861, True))
            Return head
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlScriptManager1() As ScriptManager
            Dim manager As New ScriptManager()
            ' The new control is stored in the inherited field, so base-class code reaches it
            ' directly rather than through FindControl.
            ScriptManager1 = manager
            manager.ID = "ScriptManager1"
            Return manager
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhidpttype() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidpttype = hidden
            ' Setting TemplateControl makes this page the context for resolving the control's
            ' paths and naming.
            hidden.TemplateControl = Me
            DirectCast(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hidpttype"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnPay() As HtmlInputButton
            Dim button As New HtmlInputButton()
            btnPay = button
            button.TemplateControl = Me
            DirectCast(button, IAttributeAccessor).SetAttribute("type", "button")
            button.ID = "btnPay"
            button.Value = "PayNow"
            ' Rendered with display:none, so the button takes no space on the page and stays
            ' hidden unless its style is changed client-side.
            DirectCast(button, IAttributeAccessor).SetAttribute("style", "display:none;")
            Return button
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control13(ByVal __ctrl As Control)
            ' Template body for UpdatePanel1. Adding the hidden field first and the button second
            ' fixes them at Controls(0) and Controls(1), which the render delegate relies on.
            Dim hidden As HtmlInputHidden = __BuildControlhidpttype()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(hidden)
            Dim button As HtmlInputButton = __BuildControlbtnPay()
            parser.AddParsedSubObject(button)
            ' Replaces the container's default child rendering, so only __Render__control13
            ' decides where each child appears.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control13))
        End Sub

        ''' <summary>
        ''' Writes the panel body in one stream. The resource slices follow each other:
        ''' 861+815=1676, 1676+861=2537, 2537+262=2799, 2799+553=3352, and the last runs from 3352
        ''' to 4178. Changing any length therefore means shifting every later offset.
        ''' </summary>
        Private Sub __Render__control13(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            __w.Write(vbCrLf & "                ")
            parameterContainer.Controls(0).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 861, 815, True)
            ' Each patient value lands in its own table cell. The literal after it closes that row
            ' and opens the next.
            __w.Write(PatientName)
            __w.Write(vbCrLf & "                                    </td>" & vbCrLf & "                                </tr>" & vbCrLf & "                                <tr>" & vbCrLf & "                                    <td>" & vbCrLf & "                                        ")
            __w.Write(PatientAge)
            __w.Write(vbCrLf & "                                    </td>" & vbCrLf & "                                </tr>" & vbCrLf & "                                <tr>" & vbCrLf & "                                    <td>" & vbCrLf & "                                        ")
            __w.Write(PatientAddress)
            __w.Write(vbCrLf & "                                    </td>" & vbCrLf & "                                </tr>" & vbCrLf & "                                <tr>" & vbCrLf & "                                    <td>" & vbCrLf & "                                        ")
            __w.Write(PatientContact)
            __w.Write(vbCrLf & "                                    </td>" & vbCrLf & "                                </tr>" & vbCrLf & "                                <tr>" & vbCrLf & "                                    <td>" & vbCrLf & "                                        ")
            __w.Write(PatientEmail)
            Me.WriteUTF8ResourceString(__w, 1676, 861, True)
            __w.Write(AppDoctor)
            Me.WriteUTF8ResourceString(__w, 2537, 262, True)
            __w.Write(AppDate)
            ' Date and time share one cell, separated by a comma.
            __w.Write(vbCrLf & "                                            ," & vbCrLf & "                                            ")
            __w.Write(AppTime)
            Me.WriteUTF8ResourceString(__w, 2799, 553, True)
            __w.Write(Amount)
            Me.WriteUTF8ResourceString(__w, 3352, 826, True)
            ' The hidden button is written after the final resource slice, just before the panel's
            ' closing markup.
            parameterContainer.Controls(1).RenderControl(__w)
            ' Closes the content div and adds a hidden iframe with id CallingPageDiv after it.
            __w.Write(vbCrLf & "                </div>" & vbCrLf & "                <iframe id=""CallingPageDiv"" style=""width: 700px; height: 600px; border: 0px; display: none"">" & vbCrLf & "                </iframe>" & vbCrLf & "                " & vbCrLf & "            ")
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            Dim panel As New UpdatePanel()
            UpdatePanel1 = panel
            ' CompiledTemplateBuilder calls __BuildControl__control13 when the panel instantiates
            ' its template, passing in the container that the children join.
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control13))
            panel.ID = "UpdatePanel1"
            Return panel
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Dim manager As ScriptManager = __BuildControlScriptManager1()
            parser.AddParsedSubObject(manager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class=""FullPage"">" & vbCrLf & "        "))
            Dim panel As UpdatePanel = __BuildControlUpdatePanel1()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As pp_payufailure_aspx)
            ' Runs before any control is built, so culture settings are in place for everything
            ' created below.
            InitializeCulture()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            Dim head As HtmlHead = __BuildControl__control2()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "     "))
            Dim form As HtmlForm = __BuildControlform1()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must run before __BuildControlTree, because the head builder immediately reads
            ' offset 0 of this resource.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so form, query string and cookie values are checked
            ' when they are first read.
            Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed value for this page type. It does not depend on instance state.
            Return 1894295591
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            ' Passes straight to the base page pipeline, which calls FrameworkInitialize and then
            ' runs the page lifecycle.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace

Namespace __ASP
    ''' <summary>
    ''' Creates page instances through a plain constructor call. The private constructor leaves the
    ''' shared method as its only entry point.
    ''' </summary>
    Friend Class FastObjectFactory_app_web_payufailure_aspx_304730ac
        Private Sub New()
        End Sub

        Public Shared Function Create_ASP_pp_payufailure_aspx() As Object
            Return New Global.ASP.pp_payufailure_aspx()
        End Function
    End Class
End Namespace
