' Builds the control tree and HTML for the discharge summary page at ~/EMR/DischargeSummary.aspx,
' on top of an inherited page class that declares the control fields and holds the page logic.
' FrameworkInitialize first attaches a shared string resource, then calls the tree builder, which
' chains into one builder per control. Each builder creates its control, stores it in the
' inherited field, sets its ID and attributes, and adds its children in the order they render.
' Fixed markup comes either from inline literals or from slices of the shared resource, addressed
' by offset and length. The head renders through a custom method that writes the stylesheet links
' and a script block, with request values spliced in as escaped JavaScript strings.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Page class for the .aspx path. Every control field it fills (EntryDate, btnSave,
    ''' updatepanel9 and the rest) is inherited from EMR_DischargeSummary, so renaming an ID here
    ''' means renaming that field as well.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class emr_dischargesummary_aspx
        Inherits Global.EMR_DischargeSummary
        ' The page reads and writes the session (EnableSessionState is on by default).
        Implements Global.System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Set by the first constructor once the two shared fields below are filled; later
        ''' instances skip the loading and reuse those fields.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Page-wide resource holding the long markup and script text. Every offset and length pair
        ''' passed to WriteUTF8ResourceString and CreateResourceBasedLiteralControl indexes into it.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the page's two source files. FrameworkInitialize attaches it to each
        ''' instance.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/EMR/DischargeSummary.aspx"
            ' Only the first instance in the application domain loads the resource and the
            ' dependency list; every later instance reads the shared copies.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' The upper bound is 1, so the array has two slots, one per path below.
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/EMR/DischargeSummary.aspx"
                dependencies(1) = "~/EMR/DischargeSummary.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30000000 is roughly 347 days. It is set again on
            ' every instance, which means on every request.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means Page_Load-style methods are not bound by name, so handlers in the
        ''' inherited class must be wired with Handles or AddHandler.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' First of six stylesheet link builders that share one shape. HtmlLink has no typed rel or
        ''' type property, so both go in as raw attributes.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            ' The page sits under /EMR/, so each "../" path resolves to a folder at the site root.
            link.Href = "../css/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            link.Href = "../css/NSStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            link.Href = "../css/EMRStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            ' jQuery UI theme stylesheet, placed before the datetimepicker and editor styles so
            ' their rules come later in the cascade.
            link.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            ' This path uses "CSS" where the others use "css". They reach the same folder only on
            ' a case-insensitive file system.
            link.Href = "../CSS/jquery.datetimepicker.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlLink
            Dim link As HtmlLink = New HtmlLink()
            link.Href = "../ckeditor/contents.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        ''' <summary>
        ''' Left empty so Page.Title can supply the text through this server-side head.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlTitle
            Dim pageTitle As HtmlTitle = New HtmlTitle()
            Return pageTitle
        End Function

        ''' <summary>
        ''' The order in which children are added fixes their indexes: five links at 0–4, the editor
        ''' stylesheet at 5 and the title at 6. __Render__control2 depends on those indexes.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            Dim header As HtmlHead = New HtmlHead("head")
            Dim link1 As HtmlLink = Me.__BuildControl__control3()
            Dim link2, link3, link4, link5, link6 As HtmlLink
            Dim pageTitle As HtmlTitle
            Dim parser As IParserAccessor = header
            parser.AddParsedSubObject(link1)
            link2 = Me.__BuildControl__control4()
            parser.AddParsedSubObject(link2)
            link3 = Me.__BuildControl__control5()
            parser.AddParsedSubObject(link3)
            link4 = Me.__BuildControl__control6()
            parser.AddParsedSubObject(link4)
            link5 = Me.__BuildControl__control7()
            parser.AddParsedSubObject(link5)
            link6 = Me.__BuildControl__control8()
            parser.AddParsedSubObject(link6)
            pageTitle = Me.__BuildControl__control9()
            parser.AddParsedSubObject(pageTitle)
            ' The delegate replaces the head's default child rendering, so only what
            ' __Render__control2 writes reaches the output.
            header.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control2))
            Return header
        End Function

        ''' <summary>
        ''' Writes the head by interleaving its children, chosen by index, with resource slices and
        ''' inline script text. Only indexes 0 to 6 are rendered, so any control added to the head
        ''' later is not written. Reordering the builders in __BuildControl__control2 changes which
        ''' link lands where.
        ''' </summary>
        Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            parameterContainer.Controls(4).RenderControl(__w)
            ' The first resource slice goes between the datetimepicker stylesheet (index 4) and
            ' the editor stylesheet (index 5).
            Me.WriteUTF8ResourceString(__w, 0, 621, True)
            parameterContainer.Controls(5).RenderControl(__w)
            parameterContainer.Controls(6).RenderControl(__w)
            ' Opens a pageLoad function. The ASP.NET AJAX client library calls it after the page
            ' loads when a ScriptManager is on the page. The text ends inside an opening single
            ' quote that the next value fills.
            __w.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "        function pageLoad(sender, args) {           " & vbCrLf & "            $('textarea').each(function () {" & vbCrLf & "                var controllerID = $(this).attr(""id"");" & vbCrLf & "                if ('")
            ' Each request value from here on lands inside a single-quoted JavaScript literal,
            ' opened and closed by the fixed text on either side. JsString escapes the value so
            ' its own quotes cannot end that literal early.
            __w.Write(JsString(Request("NewMode")))
            ' The slices tile the resource without gaps, and each offset is the previous offset
            ' plus its length: 0+621=621, 621+1710=2331, 2331+1788=4119. Changing one length
            ' shifts every later offset.
            Me.WriteUTF8ResourceString(__w, 621, 1710, True)
            __w.Write(JsString(Request("DoCode")))
            Me.WriteUTF8ResourceString(__w, 2331, 1788, True)
            __w.Write(JsString(Request("CallFrom")))
            Me.WriteUTF8ResourceString(__w, 4119, 5490, True)
            __w.Write(JsString(Request("Pt_No")))
            ' The fixed text renders as ' + "&PtNo=" + ', so the browser joins the parts into one
            ' query string. With Pt_No=P1 the output reads 'P1' + "&PtNo=" + 'P1'.
            __w.Write("' + ""&PtNo="" + '")
            __w.Write(JsString(Request("Pt_No")))
            __w.Write("' + ""&IpNo="" + '")
            __w.Write(JsString(Request("IpNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(JsString(Request("DoCode")))
            ' HttpRequest's indexer ignores case, so CvSlno here and CVSLNO below read the same
            ' parameter. The indexer searches the query string, then form fields, then cookies,
            ' then server variables.
            __w.Write("' + ""&CvSlno="" + '")
            __w.Write(JsString(Request("CvSlno")))
            __w.Write("' + ""&TrSlno="" + '")
            __w.Write(JsString(Request("TrSlno")))
            Me.WriteUTF8ResourceString(__w, 9609, 7773, True)
            ' OPIP decides the branch further down. It is written once into the script and
            ' compared in the browser, not on the server.
            __w.Write(JsString(Request("OPIP")))
            __w.Write("';" & vbCrLf & "            var ptno = '")
            __w.Write(JsString(Request("Pt_No")))
            __w.Write("';" & vbCrLf & "            var ipno = '")
            __w.Write(JsString(Request("IpNo")))
            __w.Write("'" & vbCrLf & "            var CVSLNO = '")
            __w.Write(JsString(Request("CVSLNO")))
            __w.Write("'" & vbCrLf & "            var TRSLNo = '")
            __w.Write(JsString(Request("TRSLNo")))
            ' Both candidate values are written out, and the choice is made in the browser. With
            ' OPIP=OP and VisitNo=V7, visitIPno becomes 'V7'; any other OPIP takes the IpNo value.
            __w.Write("'" & vbCrLf & "            if (OPIP == ""OP"")" & vbCrLf & "                visitIPno = '")
            __w.Write(JsString(Request("VisitNo")))
            __w.Write("';" & vbCrLf & "            else" & vbCrLf & "                visitIPno = '")
            __w.Write(JsString(Request("IpNo")))
            __w.Write("';" & vbCrLf & "            var docode = '")
            __w.Write(JsString(Request("DoCode")))
            __w.Write("';" & vbCrLf & "            Cmodule = '")
            __w.Write(JsString(Request("Cmodule")))
            __w.Write("'" & vbCrLf & "            " & vbCrLf & "            var admnDate = '")
            __w.Write(JsString(Request("AdmitDate")))
            ' The script splits the admission date on a space, so a value like "day time" becomes
            ' a two-element array.
            __w.Write("';" & vbCrLf & "            admnDate = admnDate.split("" "");" & vbCrLf & vbCrLf & vbCrLf & "            var url = ""../EMR/IPDiscahrgeSummaryDynamicView.aspx?OPIP="" + OPIP + ""&Pt_no="" + ptno + ""&IPNo="" + ipno + ""&VisitNo="" + visitIPno + ""&DoCode="" + docode + ""&Fdate="" + '")
            ' Fdate and Tdate both carry the server's current date. In a custom format string, "/"
            ' prints the current culture's date separator, so the output depends on the culture
            ' set by InitializeCulture.
            __w.Write(System.DateTime.Today.ToString("dd/MM/yyyy"))
            __w.Write("' + ""&Tdate="" + '")
            __w.Write(System.DateTime.Today.ToString("dd/MM/yyyy"))
            Me.WriteUTF8ResourceString(__w, 17382, 1410, True)
            ' IPNO reads the same parameter as IpNo above, because the lookup ignores case.
            __w.Write(JsString(Request("IPNO")))
            __w.Write("';" & vbCrLf & "         paramData.CVSLNO = '")
            __w.Write(JsString(Request("CVSLNO")))
            __w.Write("';" & vbCrLf & "         paramData.TRSLNo = '")
            __w.Write(JsString(Request("TRSLNo")))
            __w.Write("';" & vbCrLf & "         paramData.DoCode = '")
            __w.Write(JsString(Request("DoCode")))
            __w.Write("';" & vbCrLf & "         paramData.PT_NO = '")
            __w.Write(JsString(Request("PT_NO")))
            Me.WriteUTF8ResourceString(__w, 18792, 666, True)
            ' The width assignment runs only when imgWidth is not empty in the browser. A missing
            ' parameter encodes to an empty literal, so the test fails and the width stays as it
            ' was.
            __w.Write(JsString(Request("imgWidth")))
            __w.Write("' != """") {" & vbCrLf & "                             width = '")
            __w.Write(JsString(Request("imgWidth")))
            Me.WriteUTF8ResourceString(__w, 19458, 874, True)
            ' Only NewMode equal to "Y" turns each textarea into an editor target: it adds the
            ' ckeditor class and copies the textarea's value into its HTML.
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' == ""Y"") {" & vbCrLf & "             $('textarea').each(function () {" & vbCrLf & "                 $(this).addClass(""ckeditor"");" & vbCrLf & "                 $(this).html($(this).val());" & vbCrLf & "             });" & vbCrLf & "             AutoComplete('', '")
            __w.Write(JsString(Request("DoCode")))
            ' The last head slice ends at 20332+7156=27488, exactly where divImageHead's first
            ' literal begins.
            Me.WriteUTF8ResourceString(__w, 20332, 7156, True)
        End Sub

        ''' <summary>
        ''' HttpUtility.JavaScriptStringEncode escapes quotes, backslashes and control characters
        ''' without adding surrounding quotes, and returns an empty string for Nothing. For example,
        ''' O'Neil becomes O\'Neil, and an absent parameter renders as ''.
        ''' </summary>
        Private Shared Function JsString(ByVal value As String) As String
            Return System.Web.HttpUtility.JavaScriptStringEncode(value)
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlEntryDate() As HtmlGenericControl
            ' Rendered empty inside the title bar; the inherited page code can fill it through the
            ' EntryDate field.
            Dim span As HtmlGenericControl = New HtmlGenericControl("span")
            Me.EntryDate = span
            span.ID = "EntryDate"
            Return span
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivTitle() As HtmlGenericControl
            ' Title bar that sits above the form, so it takes no part in postbacks.
            Dim div As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divTitle = div
            div.ID = "divTitle"
            CType(div, IAttributeAccessor).SetAttribute("class", "TitleDisplay")
            Dim span As HtmlGenericControl
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        Discharge Summary "))
            span = Me.__BuildControlEntryDate()
            parser.AddParsedSubObject(span)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdn_DsDeptWise() As HiddenField
            Dim hidden As HiddenField = New HiddenField()
            Me.hdn_DsDeptWise = hidden
            hidden.ID = "hdn_DsDeptWise"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldd() As HtmlInputHidden
            Dim hidden As HtmlInputHidden = New HtmlInputHidden()
            Me.dd = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "dd"
            ' Fixed starting value for the hidden input. The value is attribute-encoded on render,
            ' so the browser receives it as text, not as tags.
            hidden.Value = "<strong><strong>undefined,</strong>,</strong>,,"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdndpCode() As HtmlInputHidden
            Dim hidden As HtmlInputHidden = New HtmlInputHidden()
            Me.hdndpCode = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdndpCode"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnDtSlno() As HtmlInputHidden
            Dim hidden As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnDtSlno = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnDtSlno"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivPrint() As HtmlGenericControl
            ' An iframe built as a generic control so it can be shown or hidden by ID. It starts
            ' hidden and absolutely positioned over the page.
            Dim frame As HtmlGenericControl = New HtmlGenericControl("iframe")
            Me.divPrint = frame
            frame.ID = "divPrint"
            CType(frame, IAttributeAccessor).SetAttribute("style", "border-style: none; border-color: inherit; border-width: 0px; width: 99.8%; height: 100%; z-index: 20px; position: absolute; left: 2px; right: 10px; display: none")
            Return frame
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlScriptManager1() As ScriptManager
            ' Only one ScriptManager may exist per page; the UpdatePanel and the pageLoad hook
            ' both depend on it.
            Dim manager As ScriptManager = New ScriptManager()
            Me.ScriptManager1 = manager
            manager.ID = "ScriptManager1"
            ' With partial rendering off, the UpdatePanel and its trigger refresh the page by full
            ' postbacks rather than asynchronous ones.
            manager.EnablePartialRendering = False
            Return manager
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivDischarge() As HtmlGenericControl
            ' Holds only whitespace at build time; its content comes from server code or script.
            Dim div As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divDischarge = div
            div.ID = "divDischarge"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlPlaceHoldDischarge() As PlaceHolder
            ' A PlaceHolder renders no tag of its own, only whatever controls are added to it at
            ' run time.
            Dim holder As PlaceHolder = New PlaceHolder()
            Me.PlaceHoldDischarge = holder
            holder.ID = "PlaceHoldDischarge"
            Return holder
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnSave() As Button
            ' Built inside the UpdatePanel's content template, so the btnSave field is only set
            ' once the panel instantiates that template.
            Dim saveButton As Button = New Button()
            Me.btnSave = saveButton
            ' Controls built inside a template need their TemplateControl set explicitly so
            ' resource and path resolution use this page.
            saveButton.TemplateControl = Me
            ' Applies the theme's stylesheet skin before the explicit attributes below, so those
            ' attributes win.
            saveButton.ApplyStyleSheetSkin(Me)
            CType(saveButton, IAttributeAccessor).SetAttribute("class", "NewButton eventSave")
            saveButton.Text = "Save [Alt+S]"
            CType(saveButton, IAttributeAccessor).SetAttribute("value", "Save [Alt+S]")
            CType(saveButton, IAttributeAccessor).SetAttribute("Style", "margin-right: 25px; margin-left: 3px;height:30px;")
            saveButton.ID = "btnSave"
            ' With submit behaviour off, the button renders as type="button" and posts back
            ' through script, so pressing Enter in a field does not fire it.
            saveButton.UseSubmitBehavior = False
            Return saveButton
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnLoadImg() As HtmlInputButton
            ' Hidden and unreachable by the user. It exists as the ServerClick source named by the
            ' panel's trigger.
            Dim inputButton As HtmlInputButton = New HtmlInputButton()
            Me.btnLoadImg = inputButton
            inputButton.TemplateControl = Me
            CType(inputButton, IAttributeAccessor).SetAttribute("type", "button")
            inputButton.ID = "btnLoadImg"
            CType(inputButton, IAttributeAccessor).SetAttribute("style", "display:none;")
            Return inputButton
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnApplyTemplate() As HtmlInputButton
            Dim inputButton As HtmlInputButton = New HtmlInputButton()
            Me.btnApplyTemplate = inputButton
            inputButton.TemplateControl = Me
            CType(inputButton, IAttributeAccessor).SetAttribute("type", "button")
            inputButton.ID = "btnApplyTemplate"
            CType(inputButton, IAttributeAccessor).SetAttribute("style", "display:none;")
            Return inputButton
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control10(ByVal __ctrl As Control)
            Dim saveButton As Button
            Dim loadImageButton, applyTemplateButton As HtmlInputButton
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                   " & vbCrLf & "                        "))
            saveButton = Me.__BuildControlbtnSave()
            parser.AddParsedSubObject(saveButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
            loadImageButton = Me.__BuildControlbtnLoadImg()
            parser.AddParsedSubObject(loadImageButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
            applyTemplateButton = Me.__BuildControlbtnApplyTemplate()
            parser.AddParsedSubObject(applyTemplateButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As AsyncPostBackTrigger
            ' Ties btnLoadImg's ServerClick to the panel. The ID is resolved by string, so
            ' renaming the button breaks the link.
            Dim trigger As AsyncPostBackTrigger = New AsyncPostBackTrigger()
            trigger.ControlID = "btnLoadImg"
            trigger.EventName = "ServerClick"
            Return trigger
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control11(ByVal __ctrl As UpdatePanelTriggerCollection)
            Dim trigger As AsyncPostBackTrigger = Me.__BuildControl__control12()
            __ctrl.Add(trigger)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlupdatepanel9() As UpdatePanel
            ' Floats right inside the fixed footer bar and hosts the save button plus two hidden
            ' buttons.
            Dim panel As UpdatePanel = New UpdatePanel()
            Me.updatepanel9 = panel
            ' Wraps __BuildControl__control10 as the content template, so the panel decides when
            ' the buttons are created.
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control10))
            panel.ID = "updatepanel9"
            ' Mono's UpdatePanel takes no attributes, so the style is set only where the panel does.
            Dim accessor As IAttributeAccessor = TryCast(CObj(panel), IAttributeAccessor)
            If accessor IsNot Nothing Then accessor.SetAttribute("style", "float: right")
            ' Triggers must be registered before the panel takes part in postbacks, which is why
            ' they are added while the panel is built.
            Me.__BuildControl__control11(panel.Triggers)
            Return panel
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnPreview() As HtmlInputButton
            ' A client-only button: type="button" and no server click wiring, so clicking it runs
            ' script and nothing else.
            Dim inputButton As HtmlInputButton = New HtmlInputButton()
            Me.btnPreview = inputButton
            CType(inputButton, IAttributeAccessor).SetAttribute("type", "button")
            inputButton.ID = "btnPreview"
            inputButton.Name = "btnPreview"
            inputButton.Value = "Preview [Alt+P]"
            CType(inputButton, IAttributeAccessor).SetAttribute("accesskey", "p")
            CType(inputButton, IAttributeAccessor).SetAttribute("class", "NewButton")
            CType(inputButton, IAttributeAccessor).SetAttribute("style", "height:30px;")
            Return inputButton
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnPrev() As HtmlButton
            ' Renders a <button> element whose label is the literal child added below.
            Dim htmlPrevButton As HtmlButton = New HtmlButton()
            Me.btnPrev = htmlPrevButton
            htmlPrevButton.ID = "btnPrev"
            CType(htmlPrevButton, IAttributeAccessor).SetAttribute("class", "NewButton eventPrevious")
            CType(htmlPrevButton, IAttributeAccessor).SetAttribute("style", "font-weight: normal;height:30px;")
            Dim parser As IParserAccessor = htmlPrevButton
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    Go to Previous [Alt+Z]"))
            Return htmlPrevButton
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnChanged() As HtmlInputHidden
            Dim hidden As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnChanged = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnChanged"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnTextName() As HtmlInputHidden
            Dim hidden As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnTextName = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnTextName"
            Return hidden
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtnDSUser() As HtmlInputButton
            ' Hidden like btnLoadImg, so only script can click it.
            Dim inputButton As HtmlInputButton = New HtmlInputButton()
            Me.btnDSUser = inputButton
            CType(inputButton, IAttributeAccessor).SetAttribute("type", "button")
            inputButton.ID = "btnDSUser"
            CType(inputButton, IAttributeAccessor).SetAttribute("style", "display:none;")
            Return inputButton
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivImage() As HtmlGenericControl
            ' Scrolling body placed inside divImageHead.
            Dim div As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divImage = div
            div.ID = "divImage"
            CType(div, IAttributeAccessor).SetAttribute("style", "margin-top: 34px;overflow-y:auto;padding:5px;height:82%;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(" "))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivImageHead() As HtmlGenericControl
            Dim div As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divImageHead = div
            div.ID = "divImageHead"
            CType(div, IAttributeAccessor).SetAttribute("style", "display:none;")
            Dim imageDiv As HtmlGenericControl
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(27488, 806, True))
            imageDiv = Me.__BuildControldivImage()
            parser.AddParsedSubObject(imageDiv)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(28294, 298, True))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivSurgeryDet() As HtmlGenericControl
            ' Scrolling body placed inside divOpNotes.
            Dim div As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divSurgeryDet = div
            div.ID = "divSurgeryDet"
            CType(div, IAttributeAccessor).SetAttribute("style", "margin-top: 34px;overflow:auto;padding:5px;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(" "))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivOpNotes() As HtmlGenericControl
            Dim div As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divOpNotes = div
            div.ID = "divOpNotes"
            CType(div, IAttributeAccessor).SetAttribute("style", "display:none;")
            Dim surgeryDiv As HtmlGenericControl
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(28592, 533, True))
            surgeryDiv = Me.__BuildControldivSurgeryDet()
            parser.AddParsedSubObject(surgeryDiv)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(29125, 388, True))
            Return div
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlDischargeSummary() As HtmlForm
            Dim form As HtmlForm = New HtmlForm()
            Me.DischargeSummary = form
            form.ID = "DischargeSummary"
            Dim hiddenDeptWise As HiddenField
            Dim previewButton As HtmlInputButton
            Dim previousButton As HtmlButton
            Dim hiddenChanged, hiddenTextName As HtmlInputHidden
            Dim dsUserButton As HtmlInputButton
            Dim imageHeadDiv, opNotesDiv As HtmlGenericControl
            Dim hiddenDd, hiddenDpCode, hiddenDtSlno As HtmlInputHidden
            Dim printFrame As HtmlGenericControl
            Dim manager As ScriptManager
            Dim dischargeDiv As HtmlGenericControl
            Dim dischargeHolder As PlaceHolder
            Dim panel As UpdatePanel
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            hiddenDeptWise = Me.__BuildControlhdn_DsDeptWise()
            parser.AddParsedSubObject(hiddenDeptWise)
            ' divErrorMessage and divMessage are plain markup, not server controls: FindControl
            ' cannot reach them, and only client script can fill them.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""divErrorMessage"">" & vbCrLf & "        </div>" & vbCrLf & "        <div id=""divMessage"" class=""divNormalMessage"" style=""display: none"">" & vbCrLf & "        </div>" & vbCrLf & "        "))
            hiddenDd = Me.__BuildControldd()
            parser.AddParsedSubObject(hiddenDd)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            hiddenDpCode = Me.__BuildControlhdndpCode()
            parser.AddParsedSubObject(hiddenDpCode)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            hiddenDtSlno = Me.__BuildControlhdnDtSlno()
            parser.AddParsedSubObject(hiddenDtSlno)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div>" & vbCrLf & "            "))
            printFrame = Me.__BuildControldivPrint()
            parser.AddParsedSubObject(printFrame)
            ' Slice 29513 to 30963 closes the print frame's surroundings before the ScriptManager.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(29513, 1450, True))
            ' The ScriptManager is added before the UpdatePanel because ASP.NET requires it to
            ' appear ahead of any control that needs it.
            manager = Me.__BuildControlScriptManager1()
            parser.AddParsedSubObject(manager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            dischargeDiv = Me.__BuildControldivDischarge()
            parser.AddParsedSubObject(dischargeDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                </div>" & vbCrLf & "                "))
            dischargeHolder = Me.__BuildControlPlaceHoldDischarge()
            parser.AddParsedSubObject(dischargeHolder)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            </div>" & vbCrLf & "            <div id=""div3"" class=""LGBorder LGShadow"" style=""position: fixed; bottom: -4px; left: 0px; background-color: #f1f1f1; width: 100%; padding: 10px; text-align: right;"">" & vbCrLf & "                "))
            panel = Me.__BuildControlupdatepanel9()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                 "))
            previewButton = Me.__BuildControlbtnPreview()
            parser.AddParsedSubObject(previewButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            previousButton = Me.__BuildControlbtnPrev()
            parser.AddParsedSubObject(previousButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            hiddenChanged = Me.__BuildControlhdnChanged()
            parser.AddParsedSubObject(hiddenChanged)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            hiddenTextName = Me.__BuildControlhdnTextName()
            parser.AddParsedSubObject(hiddenTextName)
            ' Slice 30963 to 31441 is the last one; it sits between hdnTextName and btnDSUser.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(30963, 478, True))
            dsUserButton = Me.__BuildControlbtnDSUser()
            parser.AddParsedSubObject(dsUserButton)
            ' divDocPreview is plain markup, so it is reachable only from script.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <iframe id=""divDocPreview"" width=""80.5%""></iframe>" & vbCrLf & "    </div>" & vbCrLf & "    "))
            imageHeadDiv = Me.__BuildControldivImageHead()
            parser.AddParsedSubObject(imageHeadDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            opNotesDiv = Me.__BuildControldivOpNotes()
            parser.AddParsedSubObject(opNotesDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_dischargesummary_aspx)
            ' Culture is set before any control is built, so culture-dependent formatting such as
            ' the date in the head script sees it.
            Me.InitializeCulture()
            Dim header As HtmlHead
            Dim titleDiv As HtmlGenericControl
            Dim form As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            header = Me.__BuildControl__control2()
            parser.AddParsedSubObject(header)
            ' The body's beforeunload handler returns UnloadUser()'s result; a returned string
            ' lets the browser ask before leaving.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body onbeforeunload=""return UnloadUser()"" style=""margin: 4px;"">" & vbCrLf & "   " & vbCrLf & "    "))
            titleDiv = Me.__BuildControldivTitle()
            parser.AddParsedSubObject(titleDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    "))
            form = Me.__BuildControlDischargeSummary()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must come before __BuildControlTree, because every resource-based literal and head
            ' slice reads from this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -681939947
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
