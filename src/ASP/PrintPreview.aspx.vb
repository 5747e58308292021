' Builds and renders a print preview page: a head with stylesheet links and an inline script, and
' a form holding a ScriptManager, a progress message and an UpdatePanel that contains a title bar,
' export image buttons and a grid. FrameworkInitialize drives the build. It points the page at its
' shared string resource, then assembles the tree through the build functions, which create
' controls, store the named ones in page fields and attach each to its parent with
' AddParsedSubObject. It then turns on request validation. The head renders through a custom
' delegate that writes its children by index, then emits a script built from resource text and
' JavaScript-encoded request values; that script tells the parent window what to load according to
' the Page parameter. Shared fields hold the string resource and file dependencies, which the
' first instance's constructor loads and later instances reuse.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Configuration
Imports System.IO.StringWriter
Imports System.Web.HttpServerUtility
Imports System.Web.NameValueCollection
Imports System.Web.UI.HtmlControls.HtmlGenericControl
Imports System.Web.Security.AntiXss
Imports CoreFramework.Utility
Imports DatamateFx40.Mediware.Clinical
Imports DatamateFx40.Mediware.CAS.Core
Imports DatamateFx40.Mediware.CAS.Domain

Namespace ASP
    ''' <summary>
    ''' IRequiresSessionState marks the page as needing read-write session state, so session data is
    ''' available for the whole request.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class pf_printpreview_aspx
        Inherits Global.EMR_PrintPreview
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Becomes True once the first instance has loaded the shared resource and dependencies;
        ''' because these fields are Shared, later instances in the same application domain skip
        ''' that work.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Static page text that the head render delegate and the resource-based literals read by
        ''' offset and length; FrameworkInitialize hands it to SetStringResourcePointer before any
        ''' of those reads happen.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the page's source files, built once in the constructor and attached to
        ''' each instance in FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            ' The page's own virtual path; its directory is the base against which the relative
            ' stylesheet and icon hrefs in the head are resolved.
            Me.AppRelativeVirtualPath = "~/PF/PrintPreview.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(1) {} has an upper bound of 1, so the array holds exactly two
                ' entries: the markup file and its code file.
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/PF/PrintPreview.aspx"
                dependencies(1) = "~/PF/PrintPreview.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs in the constructor, so the longer request time limit is applied on every
            ' request to this page, postbacks included, before any processing starts.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops ASP.NET from wiring handlers such as Page_Load by name; page
        ''' events fire only for handlers attached explicitly with Handles or AddHandler.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Empty title element; it becomes head child 0 and is rendered first by
        ''' __Render__control2.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As System.Web.UI.HtmlControls.HtmlTitle
            Dim ctrl As System.Web.UI.HtmlControls.HtmlTitle = New System.Web.UI.HtmlControls.HtmlTitle()
            Return ctrl
        End Function

        ''' <summary>
        ''' Each link builder returns a new HtmlLink for one stylesheet or icon; they become head
        ''' children 1 to 6 in the order __BuildControl__control2 adds them.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As System.Web.UI.HtmlControls.HtmlLink
            Dim ctrl As System.Web.UI.HtmlControls.HtmlLink = New System.Web.UI.HtmlControls.HtmlLink()
            ctrl.Href = "../CSS/bluestyle.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As System.Web.UI.HtmlControls.HtmlLink
            Dim ctrl As System.Web.UI.HtmlControls.HtmlLink = New System.Web.UI.HtmlControls.HtmlLink()
            ctrl.Href = "../CSS/StyleReport.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As System.Web.UI.HtmlControls.HtmlLink
            Dim ctrl As System.Web.UI.HtmlControls.HtmlLink = New System.Web.UI.HtmlControls.HtmlLink()
            ctrl.Href = "../css/EMRStyle.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As System.Web.UI.HtmlControls.HtmlLink
            Dim ctrl As System.Web.UI.HtmlControls.HtmlLink = New System.Web.UI.HtmlControls.HtmlLink()
            ' A rel of shortcut icon makes the browser use this link as the page icon instead of
            ' applying it as a stylesheet.
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            ctrl.Href = "../img/favicon.ico"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As System.Web.UI.HtmlControls.HtmlLink
            Dim ctrl As System.Web.UI.HtmlControls.HtmlLink = New System.Web.UI.HtmlControls.HtmlLink()
            ctrl.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As System.Web.UI.HtmlControls.HtmlLink
            Dim ctrl As System.Web.UI.HtmlControls.HtmlLink = New System.Web.UI.HtmlControls.HtmlLink()
            ctrl.Href = "../css/EMRPatientRecord.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        ''' <summary>
        ''' Builds the head and fixes the order of its children (title, then six links);
        ''' __Render__control2 relies on that order because it renders children by position.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As System.Web.UI.HtmlControls.HtmlHead
            Dim headControl As System.Web.UI.HtmlControls.HtmlHead = New System.Web.UI.HtmlControls.HtmlHead("head")
            Dim headTitle As System.Web.UI.HtmlControls.HtmlTitle = __BuildControl__control3()
            Dim link1, link2, link3, link4, link5, link6 As System.Web.UI.HtmlControls.HtmlLink
            Dim parser As IParserAccessor = headControl
            parser.AddParsedSubObject(headTitle)
            link1 = __BuildControl__control4()
            parser.AddParsedSubObject(link1)
            link2 = __BuildControl__control5()
            parser.AddParsedSubObject(link2)
            link3 = __BuildControl__control6()
            parser.AddParsedSubObject(link3)
            link4 = __BuildControl__control7()
            parser.AddParsedSubObject(link4)
            link5 = __BuildControl__control8()
            parser.AddParsedSubObject(link5)
            link6 = __BuildControl__control9()
            parser.AddParsedSubObject(link6)
            ' The delegate replaces the head's normal child rendering, so only what
            ' __Render__control2 writes reaches the output.
            headControl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control2))
            Return headControl
        End Function

        ''' <summary>
        ''' Controls(0) is the title and Controls(1) to Controls(6) are the links; adding, removing
        ''' or reordering a child in __BuildControl__control2 shifts these indexes, leaving a child
        ''' unrendered or raising an out-of-range error.
        ''' </summary>
        Private Sub __Render__control2(__w As HtmlTextWriter, parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            parameterContainer.Controls(4).RenderControl(__w)
            parameterContainer.Controls(5).RenderControl(__w)
            parameterContainer.Controls(6).RenderControl(__w)
            ' Writes the static text at offset 0, length 962; the second slice at the end starts
            ' at 962, so both slices form one continuous block with the request values spliced in
            ' between.
            Me.WriteUTF8ResourceString(__w, 0, 962, True)
            ' Request(...) looks the key up across query string, form, cookies and server
            ' variables; JavaScriptStringEncode escapes quotes, backslashes and control characters
            ' so the value stays inside the single-quoted literal that the next write closes.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' FBFORM branch: sets the parent window's CallingPageDiv source to PFFormMaster.aspx,
            ' with fbSlNo taken from FB_SLNO; the show() call sits behind a JavaScript // comment,
            ' so only the src change runs.
            __w.Write("' == ""FBFORM"") {" & vbCrLf & "                    //                    window.parent.$(""#PortalPageDiv"").show();Request(""FB_SLNO"")" & vbCrLf & "                    window.parent.$(""#CallingPageDiv"").attr(""src"", ""PFFormMaster.aspx?fbSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FB_SLNO")))
            __w.Write("');" & vbCrLf & "                    //window.parent.$(""#divPrint"").hide();" & vbCrLf & "                }" & vbCrLf & "                else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' FB_ENTRY branch: with PT_NO=101, IP_NO=7, FB_SLNO=3, PFB_SLNO=9 and TYPE=A, the
            ' source becomes
            ' PatientFeedBackEntry.aspx?pt_no=101&ipNo=7&formSlNo=3&fbDate=...&fbSlNo=9&TYPE=A.
            ' Here FB_SLNO feeds formSlNo, not fbSlNo as in the FBFORM branch.
            __w.Write("' == ""FB_ENTRY"") {" & vbCrLf & "                    window.parent.$(""#CallingPageDiv"").show();" & vbCrLf & "                    window.parent.$(""#CallingPageDiv"").attr(""src"", ""PatientFeedBackEntry.aspx?pt_no="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PT_NO")))
            __w.Write("' + ""&ipNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IP_NO")))
            __w.Write("' + ""&formSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FB_SLNO")))
            __w.Write("' + ""&fbDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("fbDate")))
            __w.Write("' + ""&fbSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PFB_SLNO")))
            __w.Write("' + ""&TYPE="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("TYPE")))
            __w.Write("');" & vbCrLf & "                    window.parent.$(""#divPrint"").hide();" & vbCrLf & "                }" & vbCrLf & "                else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' FB_ACTION branch: shows CallingPageDiv and loads PatientFeedBackUpdateAction.aspx
            ' with the same parameters as FB_ENTRY; the two inner paths differ only in the
            ' trailing &verify=ok.
            __w.Write("' == ""FB_ACTION"") {" & vbCrLf & "                   " & vbCrLf & "                    window.parent.$(""#CallingPageDiv"").show();" & vbCrLf & "                    if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("verify")))
            ' JavaScript == on strings is case-sensitive, so only a verify value of exactly ok
            ' adds &verify=ok; OK or any other value takes the else path.
            __w.Write("' == ""ok"") {" & vbCrLf & "                        window.parent.$(""#CallingPageDiv"").attr(""src"", ""PatientFeedBackUpdateAction.aspx?pt_no="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PT_NO")))
            __w.Write("' + ""&ipNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IP_NO")))
            __w.Write("' + ""&formSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FB_SLNO")))
            __w.Write("' + ""&fbDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("fbDate")))
            __w.Write("' + ""&fbSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PFB_SLNO")))
            __w.Write("' + ""&TYPE="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("TYPE")))
            __w.Write("' + '&verify=ok');" & vbCrLf & "                    } else {" & vbCrLf & "                        window.parent.$(""#CallingPageDiv"").attr(""src"", ""PatientFeedBackUpdateAction.aspx?pt_no="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PT_NO")))
            __w.Write("' + ""&ipNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IP_NO")))
            __w.Write("' + ""&formSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("FB_SLNO")))
            __w.Write("' + ""&fbDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("fbDate")))
            __w.Write("' + ""&fbSlNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PFB_SLNO")))
            __w.Write("' + ""&TYPE="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("TYPE")))
            ' After either verify path, divPrint in the parent window is hidden, as in the
            ' FB_ENTRY branch.
            __w.Write("' );" & vbCrLf & "                    }" & vbCrLf & vbCrLf & "                    window.parent.$(""#divPrint"").hide();" & vbCrLf & "                }" & vbCrLf & "                else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' DeptPsiReportView branch: clicks the parent window's #btnShow instead of changing
            ' CallingPageDiv's source.
            __w.Write("' == ""DeptPsiReportView"") {" & vbCrLf & vbCrLf & "                    window.parent.$(""#btnShow"").click();" & vbCrLf & "                }" & vbCrLf & "                else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' Closes the open else-if with the rest of the stored script, at offset 962 and length
            ' 1433.
            Me.WriteUTF8ResourceString(__w, 962, 1433, True)
        End Sub

        ''' <summary>
        ''' UpdatePanel and UpdateProgress need a ScriptManager on the page, so the form adds it
        ''' before them.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As ScriptManager
            Dim ctrl As ScriptManager = New ScriptManager()
            Return ctrl
        End Function

        ''' <summary>
        ''' Template body for the progress indicator; it runs each time the UpdateProgress
        ''' instantiates its ProgressTemplate.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control11(__ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <div class=""divLoadStatus"">" & vbCrLf & "                    Processing.. Please Wait..." & vbCrLf & "                </div>" & vbCrLf & "            "))
        End Sub

        ''' <summary>
        ''' No AssociatedUpdatePanelID is set, so this indicator shows its template during any
        ''' asynchronous postback on the page.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivLoadMessage() As UpdateProgress
            Dim ctrl As UpdateProgress = New UpdateProgress()
            divLoadMessage = ctrl
            ctrl.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control11))
            ctrl.ID = "divLoadMessage"
            Return ctrl
        End Function

        ''' <summary>
        ''' Title span with default text Print Preview; page code can change it through the spTitle
        ''' field.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlspTitle() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim ctrl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
            spTitle = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "spTitle"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl("Print Preview"))
            Return ctrl
        End Function

        ''' <summary>
        ''' Excel export image button; ApplyStyleSheetSkin applies the page's style sheet theme
        ''' first, so the properties set afterwards take precedence over the skin.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnXls() As ImageButton
            Dim ctrl As ImageButton = New ImageButton()
            btnXls = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btnXls"
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "border: 0")
            ctrl.ImageUrl = "~/img/Icon_excel.jpg"
            ctrl.ToolTip = "Export To Excel"
            ctrl.AlternateText = "Excel Export"
            Return ctrl
        End Function

        ''' <summary>
        ''' Floated right and hidden by display: none in its inline style; it stays invisible until
        ''' script or server code changes that style.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnWord() As ImageButton
            Dim ctrl As ImageButton = New ImageButton()
            btnWord = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btnWord"
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "float: right; display: none")
            ctrl.ImageUrl = "~/img/word32.png"
            ctrl.ToolTip = "Export To Excel"
            ctrl.AlternateText = "Excel Export"
            Return ctrl
        End Function

        ''' <summary>
        ''' With AutoGenerateColumns False, the grid shows only explicitly defined columns, and none
        ''' are declared here; the empty-data row is centred and the grid spans the full width.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlgrdList() As GridView
            Dim ctrl As GridView = New GridView()
            grdList = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "grdList"
            ctrl.CssClass = "CommonTable"
            ctrl.AutoGenerateColumns = False
            ctrl.GridLines = GridLines.None
            ctrl.Width = New Unit(100.0R, UnitType.Percentage)
            ctrl.EmptyDataRowStyle.HorizontalAlign = HorizontalAlign.Center
            Return ctrl
        End Function

        ''' <summary>
        ''' Wraps grdList in a visible div so the grid can be addressed as one print region by its
        ''' ID.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlPrintAreaDiv() As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim ctrl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            PrintAreaDiv = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "PrintAreaDiv"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: block")
            Dim grid As GridView
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            grid = __BuildControlgrdList()
            parser.AddParsedSubObject(grid)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return ctrl
        End Function

        ''' <summary>
        ''' Content template of UpdatePanel1; children are added in markup order, and the two
        ''' resource literals are adjacent slices, since 2395 + 419 = 2814.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control12(__ctrl As Control)
            Dim titleSpan As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim excelButton, wordButton As ImageButton
            Dim printDiv As System.Web.UI.HtmlControls.HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl("                   " & vbCrLf & "    <div class=""TitleDisplay"">" & vbCrLf & "        "))
            titleSpan = __BuildControlspTitle()
            parser.AddParsedSubObject(titleSpan)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2395, 419, True))
            excelButton = __BuildControlbtnXls()
            parser.AddParsedSubObject(excelButton)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2814, 440, True))
            wordButton = __BuildControlbtnWord()
            parser.AddParsedSubObject(wordButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf & "        "))
            printDiv = __BuildControlPrintAreaDiv()
            parser.AddParsedSubObject(printDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "                "))
        End Sub

        ''' <summary>
        ''' The template runs only when the panel instantiates it, so spTitle, btnXls, btnWord,
        ''' grdList and PrintAreaDiv are set at that point, not when this function returns.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            Dim ctrl As UpdatePanel = New UpdatePanel()
            UpdatePanel1 = ctrl
            ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control12))
            ctrl.ID = "UpdatePanel1"
            Return ctrl
        End Function

        ''' <summary>
        ''' Server form holding the ScriptManager, the progress indicator and the update panel, in
        ''' that order.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlfrmPrintPreview() As System.Web.UI.HtmlControls.HtmlForm
            Dim ctrl As System.Web.UI.HtmlControls.HtmlForm = New System.Web.UI.HtmlControls.HtmlForm()
            frmPrintPreview = ctrl
            ctrl.ID = "frmPrintPreview"
            Dim manager As ScriptManager
            Dim progress As UpdateProgress
            Dim panel As UpdatePanel
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            manager = __BuildControl__control10()
            parser.AddParsedSubObject(manager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            progress = __BuildControldivLoadMessage()
            parser.AddParsedSubObject(progress)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "             "))
            panel = __BuildControlUpdatePanel1()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        ''' <summary>
        ''' InitializeCulture runs first so culture settings are in place before any control is
        ''' created; the tree is then the doctype and html literal, the head, the body literal, the
        ''' form and the closing tags.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(__ctrl As pf_printpreview_aspx)
            InitializeCulture()
            Dim headControl As System.Web.UI.HtmlControls.HtmlHead
            Dim formControl As System.Web.UI.HtmlControls.HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            headControl = __BuildControl__control2()
            parser.AddParsedSubObject(headControl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            formControl = __BuildControlfrmPrintPreview()
            parser.AddParsedSubObject(formControl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        ''' <summary>
        ''' The string resource pointer must be set before __BuildControlTree, because the
        ''' resource-based literals read it while the tree is being built.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Validation applies to later reads of form, query string and cookie values, including
            ' the Request(...) reads in the head script; a value it flags raises
            ' HttpRequestValidationException.
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns the same constant for every instance, so the value depends only on the type.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 128511415
        End Function

        ''' <summary>
        ''' Adds no behaviour of its own; the base class runs the whole page lifecycle.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
