Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    ''' <summary>
    ''' Page class that turns the OtherLabPrints markup into a control tree on top of
    ''' LAB_OtherLabPrints. It assigns the spTitle, PrintAreaDiv and frmPrintPreview fields that the
    ''' code-behind fills in during Page_Load.
    ''' </summary>
    Public Class labresult_otherlabprints_aspx
        Inherits Global.LAB_OtherLabPrints

        ''' <summary>
        ''' These three Shared fields are filled once, by the first instance the constructor builds,
        ''' and every later instance reads them.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the static markup block that FrameworkInitialize registers; later literal chunks
        ''' are read from it by (offset, length).
        ''' </summary>
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/LabResult/OtherLabPrints.aspx"
            ' Only the first construction reads the string resource and wraps the two file
            ' dependencies; every later constructor skips this block.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/LabResult/OtherLabPrints.aspx"
                dependencies(1) = "~/LabResult/OtherLabPrints.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False turns off name-based event wiring, so Page_Load still runs only because
        ''' the code-behind declares it with Handles Me.Load.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTitle
            Dim title As New HtmlTitle()
            Return title
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/bluestyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/StyleReport.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As New HtmlLink()
            CType(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            link.Href = "../img/favicon.ico"
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            ' The head's children are added in a fixed order: title, bluestyle, StyleReport,
            ' EMRPatientRecord, then favicon. __Render__control2 renders them by index 0 to 4, so
            ' any change here must keep that order in step.
            Dim head As New HtmlHead("head")
            Dim title As HtmlTitle = __BuildControl__control3()
            Dim styleLink As HtmlLink
            Dim reportLink As HtmlLink
            Dim recordLink As HtmlLink
            Dim iconLink As HtmlLink
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(title)
            styleLink = __BuildControl__control4()
            parser.AddParsedSubObject(styleLink)
            reportLink = __BuildControl__control5()
            parser.AddParsedSubObject(reportLink)
            recordLink = __BuildControl__control6()
            parser.AddParsedSubObject(recordLink)
            iconLink = __BuildControl__control7()
            parser.AddParsedSubObject(iconLink)
            ' The custom render delegate replaces default child rendering, so raw script text can
            ' be written between the links.
            head.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control2))
            Return head
        End Function

        ''' <summary>
        ''' Writes controls 0 to 2, the jQuery script tag, control 3, a comment and control 4, then
        ''' resource chunks and query values. The chunks are (0,265), (265,336) and (601,1249), each
        ''' starting where the last ends: 0+265=265, 265+336=601, 601+1249=1850.
        ''' </summary>
        Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            __w.Write(vbCrLf & "    <script type=""text/javascript"" src=""../jqueryui/js/jquery-1.9.0.js""></script>" & vbCrLf & "    " & vbCrLf & "    ")
            parameterContainer.Controls(3).RenderControl(__w)
            __w.Write(vbCrLf & "    <!-- Fav and touch icons -->" & vbCrLf & "    ")
            parameterContainer.Controls(4).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 0, 265, True)
            ' Page, PAssNo and IPNO come from the request and land inside single-quoted JavaScript
            ' literals. JavaScriptStringEncode escapes quotes and backslashes so a value cannot
            ' end the literal early.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == ""PASSESSMENT"") {" & vbCrLf & "            //                    //                    window.parent.$(""#PortalPageDiv"").show();" & vbCrLf & "            //                    window.parent.$(""#PortalPageDiv"").attr(""src"", ""Assessment.aspx?PAssNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PAssNo")))
            __w.Write("' + ""&Mode=E"" + ""&IPNO="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IPNO")))
            Me.WriteUTF8ResourceString(__w, 265, 336, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PAssNo")))
            __w.Write("' + ""&Mode=E"" + ""&IPNO="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IPNO")))
            Me.WriteUTF8ResourceString(__w, 601, 1249, True)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlspTitle() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            ' Assigning the page field lets LoadPendingRequestionPrint set the title text to
            ' "Pending Requisition".
            spTitle = span
            span.ID = "spTitle"
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(New LiteralControl("Print Preview"))
            Return span
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlPrintAreaDiv() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            ' The whitespace literal is only a placeholder, because the code-behind replaces the
            ' div's content through InnerHtml.
            PrintAreaDiv = div
            div.ID = "PrintAreaDiv"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            " & vbCrLf & "        "))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlfrmPrintPreview() As HtmlForm
            Dim form As New HtmlForm()
            frmPrintPreview = form
            form.ID = "frmPrintPreview"
            Dim titleSpan As HtmlGenericControl
            Dim printDiv As HtmlGenericControl
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class=""TitleDisplay"">" & vbCrLf & "        "))
            titleSpan = __BuildControlspTitle()
            parser.AddParsedSubObject(titleSpan)
            ' This chunk starts at offset 1850, where the head's last chunk (601+1249) ends, and
            ' covers the next 504 characters.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1850, 504, True))
            printDiv = __BuildControlPrintAreaDiv()
            parser.AddParsedSubObject(printDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As labresult_otherlabprints_aspx)
            ' Culture is set before any control is built, so formatting during tree building
            ' already uses it.
            InitializeCulture()
            Dim head As HtmlHead
            Dim form As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            ' Each AddParsedSubObject call appends in output order: doctype and html opening,
            ' head, body opening, form, then the closing tags.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            head = __BuildControl__control2()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            form = __BuildControlfrmPrintPreview()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource pointer must be set before __BuildControlTree, since
            ' CreateResourceBasedLiteralControl and the render delegate's WriteUTF8ResourceString
            ' read their chunks from it.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' ValidateInput makes later reads of form, query and cookie values check for
            ' markup-like input. A flagged value raises HttpRequestValidationException when read,
            ' for example at Request("Page") in Page_Load.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1476352200
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
