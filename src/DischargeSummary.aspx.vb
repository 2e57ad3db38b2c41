Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Security
Imports System.Configuration
Imports System.Web.Script.Serialization
Partial Class EMR_DischargeSummary
    Inherits System.Web.UI.Page


#Region "Initialization"
    ''' <summary>
    ''' Page-level helper shared by Page_Load and the preview handler. Most other methods create
    ''' their own local instance with the same name, which hides this field inside them. The catch
    ''' block of LoadOpVisitSumDetails uses this field, because its local copy is declared inside
    ''' the Try and is not in scope there.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' Request("OPIP") picks between two flows. For "OP", the outpatient visit-summary table is
    ''' rebuilt on every request, postbacks included. Otherwise the inpatient discharge-summary
    ''' table is rebuilt by LoadDetails on every request. The save and apply-template handlers run
    ''' after Load and find the dynamic inputs by ID, so this rebuild must happen before any of
    ''' them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim _gen As New GenFunction
        ' The session check runs before anything is read from the request or loaded from the
        ' database.
        _gen.CheckSession()
        Dim _dtDischarge As New DataTable
        Dim _disSum As New DischargeSummaryBLL

        If Request("OPIP") = "OP" Then
            ' The attach panel and preview button are only hidden by client script, not removed on
            ' the server. This happens on every OP request.
            _genFun.RunScript(Me, "$('#divAttachPanel,#btnPreview').hide();", True)

            If Request("EntryFrom") = "CA" Then
                divTitle.InnerHtml = "DISCHARGE SUMMARY"
            Else
                divTitle.InnerHtml = "VISIT SUMMARY"
            End If

            ' The outpatient branch skips the approval lock, the open-by-another-user check and
            ' the operation-notes list that the inpatient branch sets up below.
            LoadOpVisitSumDetails()
        Else
            If Not IsPostBack Then

                ' UpdateTrslno and the operation-notes list run only on the first GET. On a
                ' postback the surgery list HTML already sits in divSurgeryDet.
                _disSum.UpdateTrslno(Request("TrSlno"), Request("IpNo"), Request("DoCode"))
                LoadOperationNotes()
            Else
                ' Every postback marks the form as changed. SaveDetails resets this flag to "0"
                ' only after a successful save and sets it back to "1" on failure.
                hdnChanged.Value = "1"
            End If
            Dim _settingDetls As New HospitalSettingsDto
            Dim _settingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            ' The hospital settings must be read before LoadDetails. LoadDetails uses
            ' hdn_DsDeptWise to decide whether template lookups are filtered by department and
            ' whether default template text is pre-filled.
            _settingDetls = _settingsBLL.GetHospitalSettings()
            If _settingDetls.DeptwiseTemplates = True Then
                hdn_DsDeptWise.Value = "True"
            Else
                hdn_DsDeptWise.Value = "False"
            End If

            ' LoadDetails builds the TabDischarge table under PlaceHoldDischarge. SaveDetails and
            ' ApplyTemplate depend on that table and the IDs inside it.
            LoadDetails()

            If Request("NewMode") = "Y" Then
                ' The preview button is shown only when NewMode is "Y". Any other value, including
                ' a missing parameter, hides it.
                btnPreview.Visible = True
            Else
                btnPreview.Visible = False
            End If
            '-- Set Readonly if Discharge Summary Approved
            _dtDischarge = _disSum.GetDischargeSummary(Request("IPNO"), Request("CVSLNO"), Request("TRSLNo"), Request("DoCode"))

            ' The summary counts as approved only when a row exists and DSC_APPROVAL is exactly
            ' "Y". A DBNull value, a missing row or any other text leaves it editable.
            Dim blnApproval As Boolean = False

            If Not IsNothing(_dtDischarge) AndAlso _dtDischarge.Rows.Count > 0 Then
                If IsDBNull(_dtDischarge.Rows(0)("DSC_APPROVAL")) Then
                Else
                    blnApproval = IIf(_dtDischarge.Rows(0)("DSC_APPROVAL") = "Y", True, False)
                End If
            End If

            If Not _dtDischarge Is Nothing AndAlso _dtDischarge.Rows.Count > 0 Then
                If blnApproval = True Then
                    ' The lock is applied on the client by disabling every input, select and
                    ' textarea plus the save and previous buttons. The server still runs
                    ' SaveDetails if a postback arrives.
                    _gen.RunScript(Me, "$('input, select,  textarea,#btnPrev,#btnSave').attr('disabled','disabled');", True)
                End If
            End If

            Dim _bllIPDischarge As New IPDischargeBLL
            Dim _dtDisCheck As New DataTable
            ' The empty fourth argument asks who currently has this summary open.
            ' btnDSUser_ServerClick makes the same call with "C" instead.
            _dtDisCheck = _bllIPDischarge.CheckDSOpenUser(Request("Pt_No"), Request("IPNO"), Request("CvSlno"), "")
            If _dtDisCheck.Rows.Count > 0 Then
                ' The warning and the lock apply only when the user in USER_OPEN is not the
                ' current session user. The user who holds the summary open keeps full editing.
                If _dtDisCheck.Rows(0)("USER_OPEN") <> HttpContext.Current.Session("UserCode") Then
                    ' The other user's name goes straight into the script string. ShowError
                    ' displays it together with the warning text.
                    _genFun.RunScript(Me, "ShowError('Warning','This Discharge Summary is already opened by " & _dtDisCheck.Rows(0)("UserName") & " Cannot change until that user closed.');", True)
                    _gen.RunScript(Me, "$('input, select,  textarea,#btnPrev,#btnSave').attr('disabled','disabled');", True)
                End If
            End If
            ''' Load Images
            If divImage.InnerHtml.Trim() <> "" Then
                ' The image area is shown only when divImage already has non-blank markup at this
                ' point in the request.
                _genFun.RunScript(Me, "$('#divImg').show();", True)
            End If
        End If
    End Sub
#End Region

#Region "Get Patient Assestment Details"
    ''' <summary>
    ''' Save goes to the outpatient or the inpatient path by the same OPIP parameter that Page_Load
    ''' used to build the table. The IDs each save routine looks for must match the builder that
    ''' ran.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If Request("OPIP") = "OP" Then
            ' SaveOpVisitSumm reads the table built by LoadOpVisitSumDetails and stores it per
            ' patient, visit and doctor.
            SaveOpVisitSumm()
        Else
            ' SaveDetails reads the table built by LoadDetails and stores it per IP number, visit
            ' and transfer serial.
            SaveDetails()
        End If
    End Sub

#End Region

    Protected Sub btnDSUser_ServerClick(sender As Object, e As EventArgs) Handles btnDSUser.ServerClick
        Dim _bllIP As New IPDischargeBLL
        ' This passes mode "C" for the same patient, IP and visit keys that Page_Load checks with
        ' an empty mode. The returned table is ignored.
        _bllIP.CheckDSOpenUser(Request("Pt_No"), Request("IPNO"), Request("CvSlno"), "C")
    End Sub
#Region "Save Details"

    ''' <summary>
    ''' Save Patient Assestment Details
    ''' </summary>
    Sub SaveDetails()
        ' The summary is built by walking every row of TabDischarge. Each row holds up to two
        ' template entries, so each row yields one or two DTOs. The list is then sent to the BLL
        ' in edit mode when a summary already exists, or in new mode otherwise.
        Dim dt As New DataTable
        Dim _disBll As New DischargeSummaryBLL
        Dim _listTrans As New List(Of DischargeSummaryTransDto)
        Try
            Dim objTrans As DischargeSummaryTransDto
            Dim blnRslt As Boolean
            Dim ptab As HtmlControls.HtmlTable = New HtmlControls.HtmlTable
            Dim _genFun As New GenFunction
            Try
                ' If LoadDetails found no template, TabDischarge was never added. The null
                ' reference that follows is caught below, logged and reported as a failed save.
                ptab = PlaceHoldDischarge.FindControl("TabDischarge")
                ' Each table row matches one LoadDetails iteration. Row k carries the suffix k+100
                ' for its first entry (hdnCntrl_, txtdisval_ ...) and for its second entry
                ' (hdnCntrl1_, txtdisval1_ ...). For example, with five template entries there are
                ' three rows with suffixes 100, 101 and 102, and row 102 has no second entry.
                For iRow = 0 To ptab.Controls.Count - 1
                    objTrans = New DischargeSummaryTransDto
                    Dim hdnDtlDesc As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnCol_" + (iRow + 100).ToString)
                    Dim hdnSlno As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnColCod_" + (iRow + 100).ToString)
                    Dim hdnCntrlText As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnCntrl_" + (iRow + 100).ToString)
                    Dim hdnTextType As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnTextType_" + (iRow + 100).ToString)
                    ' ColumnName is the database column from hdnCol_ and ColumnCode is the
                    ' template SLNO from hdnColCod_. Single quotes are doubled in both before they
                    ' reach the BLL, as they are in the entered text.
                    objTrans.ColumnName = hdnDtlDesc.Value.Replace("'", "''")
                    objTrans.ColumnCode = hdnSlno.Value.Replace("'", "''")
                    ' "TA" marks a multi-line HtmlTextArea, whose text is read from Value. Any
                    ' other control type was built as a server TextBox, whose text is read from
                    ' Text.
                    If hdnCntrlText.Value = "TA" Then
                        Dim txtdisvalText As HtmlControls.HtmlTextArea = ptab.FindControl("txtdisval_" + (iRow + 100).ToString)
                        If Request("NewMode") = "Y" Then
                            objTrans.DischargeText = txtdisvalText.Value.Replace("'", "''")
                        Else
                            objTrans.DischargeText = txtdisvalText.Value.Replace("'", "''")

                        End If

                    Else
                        Dim txtdisval As TextBox = ptab.FindControl("txtdisval_" + (iRow + 100).ToString)
                        ' Only a date-typed field with non-empty text sets textmode to "D". Text
                        ' and number fields, and empty dates, leave textmode at its default.
                        If hdnTextType.Value = "D" Then
                            If txtdisval.Text <> "" Then
                                objTrans.textmode = "D"
                            End If
                        End If
                        objTrans.DischargeText = txtdisval.Text.Replace("'", "''")
                    End If

                    ' Every first entry is added to the list, even when its text is empty. The BLL
                    ' therefore receives every column shown in the first cell of each row.
                    _listTrans.Add(objTrans)

                    objTrans = New DischargeSummaryTransDto
                    ' The second-entry marker is missing on the last row when the template has an
                    ' odd number of entries. In that case only one DTO comes from that row.
                    hdnCntrlText = ptab.FindControl("hdnCntrl1_" + (iRow + 100).ToString)
                    If Not hdnCntrlText Is Nothing Then
                        If hdnCntrlText.Value = "TA" Then
                            Dim txtdisvalText As HtmlControls.HtmlTextArea
                            txtdisvalText = ptab.FindControl("txtdisval1_" + (iRow + 100).ToString)
                            hdnDtlDesc = ptab.FindControl("hdnCol1_" + (iRow + 100).ToString)
                            hdnSlno = ptab.FindControl("hdnColCod1_" + (iRow + 100).ToString)
                            ' Column name and code for the second entry come from the "1_" hidden
                            ' fields, which LoadDetails gave the same row suffix as the first
                            ' entry.
                            objTrans.ColumnName = hdnDtlDesc.Value.Replace("'", "''")
                            objTrans.ColumnCode = hdnSlno.Value.Replace("'", "''")
                            If Request("NewMode") = "Y" Then
                                objTrans.DischargeText = txtdisvalText.Value.Replace("'", "''")
                            Else
                                objTrans.DischargeText = txtdisvalText.Value.Replace("'", "''")
                            End If

                        Else
                            Dim txtdisval1 As TextBox
                            Dim hdnTextType1 As HtmlControls.HtmlInputHidden
                            txtdisval1 = ptab.FindControl("txtdisval1_" + (iRow + 100).ToString)
                            hdnTextType1 = ptab.FindControl("hdnTextType1_" + (iRow + 100).ToString)
                            hdnDtlDesc = ptab.FindControl("hdnCol1_" + (iRow + 100).ToString)
                            hdnSlno = ptab.FindControl("hdnColCod1_" + (iRow + 100).ToString)
                            ' Same rule as the first entry: the "D" text mode is set only for a
                            ' non-empty date field.
                            If hdnTextType1.Value = "D" Then
                                If txtdisval1.Text <> "" Then
                                    objTrans.textmode = "D"
                                End If
                            End If
                            objTrans.DischargeText = txtdisval1.Text.Replace("'", "''")
                            objTrans.ColumnName = hdnDtlDesc.Value.Replace("'", "''")
                            objTrans.ColumnCode = hdnSlno.Value.Replace("'", "''")

                        End If
                        _listTrans.Add(objTrans)
                    End If
                Next
                ' The summary is looked up again at save time, so an edit that started as a new
                ' summary turns into an edit once another request has saved it.
                dt = _disBll.GetDischargeSummary(Request("IPNO"), Request("CVSLNO"), Request("TRSLNo"), Request("DoCode"))
                If IsNothing(dt) = False AndAlso dt.Rows.Count > 0 Then
                    ' ds_slno of the existing summary is passed as the key, together with mode
                    ' "E".
                    Dim lnkey As Long = dt.Rows(0)("ds_slno")
                    blnRslt = _disBll.SaveEditDisSummaryDetails(_listTrans, Request("IpNo"), Request("DoCode"), "E", Request("CVSLNO"), Request("TRSLNo"), lnkey, Request("NewMode"))
                Else
                    ' With no existing summary, the mode is an empty string and the key is 0.
                    ' NewMode is passed through unchanged in both calls.
                    blnRslt = _disBll.SaveEditDisSummaryDetails(_listTrans, Request("IpNo"), Request("DoCode"), "", Request("CVSLNO"), Request("TRSLNo"), 0, Request("NewMode"))
                End If
                ' The changed flag is cleared before the result is checked and set back to "1"
                ' only on failure. A failed save therefore still counts as unsaved.
                hdnChanged.Value = "0"
                If blnRslt = True Then
                    _genFun.RunScript(Me, "ShowError('Info','Data saved successfully');", True)
                Else
                    hdnChanged.Value = "1"
                    _genFun.RunScript(Me, "ShowError('Error','Failed to save Discharge Summary.');", True)
                End If
            Catch ex As Exception
                ' Any exception in building or saving is logged with the method name and raw URL.
                ' The user sees a generic failure message instead of the exception text.
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
                _genFun.RunScript(Me, "ShowError('Error','EMR: Failed to save Discharge Summary.');", True)
            End Try
        Finally
        End Try
    End Sub
#End Region

#Region "Load Details"
    ''' <summary>
    ''' Load Patient Discharge Details
    ''' </summary>
    Sub LoadDetails()
        ' The inpatient discharge form is built from the department's template rows. Entries are
        ' taken two at a time into one table row, and each entry gets a heading, template and
        ' operation-notes buttons, an input, and hidden fields describing it. Values come from the
        ' saved summary or from fallbacks such as the clinical summary, the last OP consultation
        ' or default template text.
        Dim dttemp As New DataTable
        Dim _disBll As New DischargeSummaryBLL
        Dim _genFun As New GenFunction
        Try
            Dim dt As New DataTable
            Dim _dtTemplate As DataTable
            Dim _bllIPTemplate As IPNursingNotesBLL
            Dim CopyHtml As String
            Dim iSiNo As Integer = 0

            CopyHtml = ""

            Dim _ptab As New HtmlControls.HtmlTable

            Dim j As Integer = 0
            Dim dscdepcode As String = ""

            _bllIPTemplate = New IPNursingNotesBLL

            Dim objDoctor As New DoctorSettingsDto
            Dim _bllSettings As New SettingsBLL
            Dim _bllClinicalSummary As New ClinicalSummaryBLL
            Dim _dtClinicalSum As New DataTable
            Dim strType As String = ""
            ' The clinical summary is looked up by CVSLNO when it is present, and by TRSLNo only
            ' when CVSLNO is empty.
            If Request("CVSLNO") <> "" Then
                strType = Request("CVSLNO")
            Else
                strType = Request("TRSLNo")
            End If

            ' An existing discharge summary for this IP, visit, transfer and doctor decides where
            ' field values come from. When it has rows, its DS_SLNO also selects the saved
            ' template detail.
            dt = _disBll.GetDischargeSummary(Request("IPNO"), Request("CVSLNO"), Request("TRSLNo"), Request("DoCode"))
            ' The template belongs to the doctor's department. A doctor without a department row
            ' leaves dttemp empty, and the "template not generated" message below is shown.
            dttemp = _disBll.GetDepartmentCode(Request("doCode"))
            If dttemp.Rows.Count > 0 Then
                If Not IsDBNull(dttemp.Rows(0)("dp_code")) Then
                    dscdepcode = dttemp.Rows(0)("dp_code")
                    ' hdndpCode keeps the department code for later postbacks. ApplyTemplate reads
                    ' it to fetch the department's standard texts.
                    hdndpCode.Value = dscdepcode
                End If
                Dim intslno As Integer = 0
                If dt.Rows.Count > 0 Then
                    ' Saved summary found: its serial is passed to GetDischargeTemp, and the
                    ' clinical summary is not loaded. With no saved summary, intslno stays 0 and
                    ' the clinical summary is fetched as a source for pre-filled text.
                    intslno = dt.Rows(0)("DS_SLNO")
                Else
                    _dtClinicalSum = _bllClinicalSummary.GetClinicalSummary(Request("IpNo"), Request("DoCode"), Request("pt_no"), strType, 0)
                End If
                ' dttemp is reused. From here on it holds the template rows (DTC_* columns and,
                ' for a saved summary, DSC_DESCRIPTION), not the department lookup.
                dttemp = _disBll.GetDischargeTemp(dttemp.Rows(0)("dp_code"), "", "E", "", False, Request("IPNO"), intslno)

            End If
            If dttemp.Rows.Count > 0 Then
                ' Doctor settings are read once per build. Only DisplayOPConsultDatatoDS is used,
                ' to decide whether the clinical field is filled from the last OP consultation.
                objDoctor = _bllSettings.GetDoctorSettings(Request("doCode"))
                _ptab.Attributes.Add("width", "100%")
                _ptab.Attributes.Add("cellpadding", "6")
                _ptab.Attributes.Add("cellspacing", "")
                _ptab.Attributes.Add("style", "margin-bottom: 35px;text-align:left;")
                ' The ID "TabDischarge" is what SaveDetails, ApplyTemplate and SaveOpVisitSumm
                ' look up. LoadOpVisitSumDetails uses the same ID for the outpatient table.
                _ptab.ID = "TabDischarge"
                j = 0
                iSiNo = 0
                ' iLen is the number of template entries. j walks them one entry at a time, while
                ' iSiNo counts table rows, so each row holds entries j and j+1.
                Dim iLen As Integer = dttemp.Rows.Count


                ' The While condition only tests that the table is non-empty. The loop actually
                ' ends through the j = iLen exit at the bottom, after the last entry has been
                ' placed.
                While (dttemp.Rows.Count <> 0)
                    Dim savedValue As String = ""
                    Dim _ptr As New HtmlControls.HtmlTableRow
                    Dim _ptd As New HtmlControls.HtmlTableCell
                    CopyHtml = "<div class='bedshift_popup_lft' style='width: 100%'>"
                    CopyHtml = CopyHtml & "<div class='bedshift_popup_lft' style='width: 100%'>"
                    ' The heading of each entry is its DTC_DISPLAYDESC, placed into the markup as
                    ' it stands.
                    CopyHtml = CopyHtml + "<h1 class='SubText'>" & dttemp.Rows(j)("DTC_DISPLAYDESC") & "</h1>"
                    Dim dscTemp As String = ""
                    ' A row marked DTC_TEMPLATE = "Y" gets a template code and, if templates exist
                    ' for it, a template button.
                    If Not IsDBNull(dttemp.Rows(j)("DTC_TEMPLATE")) AndAlso dttemp.Rows(j)("DTC_TEMPLATE") = "Y" Then
                        Dim dsTempName As String = ""
                        ' The template code takes the first four characters of each
                        ' space-separated word of DTC_DESC. Shorter words are taken whole and
                        ' consecutive spaces add nothing. For example, "Final Diagnosis On
                        ' Discharge" gives "FinaDiagOnDisc", and the code is "DSFinaDiagOnDisc".
                        Dim iDSTemp As String() = dttemp.Rows(j)("DTC_DESC").ToString().Split(" ")
                        If iDSTemp.Length > 0 Then
                            For i = 0 To iDSTemp.Length - 1
                                If iDSTemp(i).Length >= 4 Then
                                    dsTempName = dsTempName & "" & iDSTemp(i).Substring(0, 4) & ""
                                Else
                                    dsTempName = dsTempName & "" & iDSTemp(i).Substring(0) & ""
                                End If
                            Next
                        End If
                        ' The joined abbreviation is cut to 50 characters before the "DS" prefix
                        ' is added, so the code is at most 52 characters long.
                        If dsTempName.Length > 50 Then
                            dscTemp = dsTempName.Substring(0, 50)
                        Else
                            dscTemp = dsTempName
                        End If
                        dscTemp = "DS" + dscTemp + ""
                        ' In department-wise mode the template lookup is filtered by the doctor's
                        ' department code. Otherwise an empty department is passed. Both lookups
                        ' use the entry's SLNO.
                        If hdn_DsDeptWise.Value = "True" Then
                            _dtTemplate = _bllIPTemplate.LoadTemplate(dscTemp, dscdepcode, Val(dttemp.Rows(j)("SLNO").ToString()))
                        Else
                            _dtTemplate = _bllIPTemplate.LoadTemplate(dscTemp, "", Val(dttemp.Rows(j)("SLNO").ToString()))
                        End If
                        If _dtTemplate.Rows.Count <> 0 Then
                            If hdn_DsDeptWise.Value = "True" Then
                                ' Only in department-wise mode, every template line flagged
                                ' DTC_DEFAULT = "Y" with a non-null TMC_DESC is joined with commas
                                ' into savedValue. This becomes the fallback text for the entry.
                                ' For example, defaults "Stable" and "Afebrile" give
                                ' "Stable,Afebrile".
                                For Each dr In _dtTemplate.Rows
                                    If Not IsDBNull(dr("DTC_DEFAULT")) Then
                                        If dr("DTC_DEFAULT") = "Y" Then
                                            If Not IsDBNull(dr("TMC_DESC")) Then
                                                If savedValue <> "" Then
                                                    savedValue = savedValue & ","
                                                    savedValue = savedValue & dr("TMC_DESC")
                                                Else
                                                    savedValue = dr("TMC_DESC")
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            ' The template button carries the template code and the entry's SLNO
                            ' as data attributes, plus a hidden input holding the code. It is
                            ' added only when the lookup returned rows.
                            CopyHtml = "" & CopyHtml & "" & "<div id='templateDIV' data-typeCode='" + dscTemp + "' data-dtslno='" & dttemp.Rows(j)("SLNO").ToString() & "'  class=' ForDisable DisSumTmp NewButton' style='float:right;'  title='Templates'>"
                            CopyHtml = CopyHtml + " <input type='hidden' class='HidtypeCode' id='HidtypeCode' name='hidTmpDesc' value='" & dscTemp & "'>"
                            CopyHtml = CopyHtml + "T</div>"
                            CopyHtml = CopyHtml + "<div id='DivTemp' style='position: absolute;display: none; '><h4 style='margin-top: 8px;'> Template Selection</h4></div>"
                        End If
                    End If
                    ' The code is cleared and then rebuilt by the same abbreviation rule for every
                    ' entry, template or not. This way the operation-notes button and the input's
                    ' data-typeCode always carry a code.
                    dscTemp = ""
                    'Added for Operation Notes
                    If dscTemp = "" Then
                        Dim dsTempName As String = ""
                        Dim iDSTemp As String() = dttemp.Rows(j)("DTC_DESC").ToString().Split(" ")
                        If iDSTemp.Length > 0 Then
                            For i = 0 To iDSTemp.Length - 1
                                If iDSTemp(i).Length >= 4 Then
                                    dsTempName = dsTempName & "" & iDSTemp(i).Substring(0, 4) & ""
                                Else
                                    dsTempName = dsTempName & "" & iDSTemp(i).Substring(0) & ""
                                End If
                            Next
                        End If
                        If dsTempName.Length > 50 Then
                            dscTemp = dsTempName.Substring(0, 50)
                        Else
                            dscTemp = dsTempName
                        End If
                        dscTemp = "DS" + dscTemp + ""
                    End If
                    ''*** OP Notes
                    CopyHtml = CopyHtml & "<div id='divOpNotesTemplate' title='Operation Notes'  class='btnOpNotestemp bedshift_popup_lft NewButton' data-typeCode='" + dscTemp + "'  style='width: auto;float:right;margin-top:3px;margin-right:6px;'>"
                    CopyHtml = CopyHtml + "<img src='../img/SurgeryRequest.png'  /> "
                    CopyHtml = CopyHtml + "</div>"
                    CopyHtml = CopyHtml + "</div>"
                    '----- End
                    CopyHtml = CopyHtml + "</div>"
                    ' The heading markup is set as the cell's InnerHtml first, and the input and
                    ' hidden fields are added to the cell's Controls after it.
                    _ptd.InnerHtml = CopyHtml
                    Dim hdnCntrlText1 As New HtmlControls.HtmlInputHidden
                    ' The first entry's suffix is the row counter plus 100. SaveDetails uses the
                    ' same offset when it rebuilds the IDs.
                    hdnCntrlText1.ID = "hdnCntrl_" + (iSiNo + 100).ToString
                    Dim hdnDtlDesc As New HtmlControls.HtmlInputHidden
                    If Not IsDBNull(dttemp.Rows(j)("DTC_CTRLTYPE")) Then
                        ' "TA" builds a multi-line HtmlTextArea limited to 4000 characters. Any
                        ' other non-null control type builds a server TextBox. With a null
                        ' DTC_CTRLTYPE no input or type marker is added, and only the hidden
                        ' column fields are written.
                        If dttemp.Rows(j)("DTC_CTRLTYPE") = "TA" Then
                            Dim txtdisval1 As New HtmlControls.HtmlTextArea

                            txtdisval1.Attributes.Add("class", "multy")
                            txtdisval1.ID = "txtdisval_" + (iSiNo + 100).ToString
                            txtdisval1.Attributes.Add("maxlength", "4000")
                            txtdisval1.Attributes.Add("placeholder", dttemp.Rows(j)("DTC_DISPLAYDESC"))
                            txtdisval1.Attributes.Add("data-typeCode", dscTemp)
                            ' In NewMode "Y" the text is chosen in this order: the saved
                            ' DSC_DESCRIPTION when a summary exists; otherwise the
                            ' clinical-summary column named by DTC_PREDISDBCOULMNNAME; otherwise,
                            ' for the DSC_CLINICAL column with the doctor setting on, the last OP
                            ' consultation remarks; otherwise the default template text.
                            If Request("NewMode") = "Y" Then

                                If dt.Rows.Count > 0 Then
                                    If Not IsDBNull(dttemp.Rows(j)("DSC_DESCRIPTION")) Then
                                        ' With a saved summary, the text comes from
                                        ' DSC_DESCRIPTION on the template row itself. A null value
                                        ' falls back to the default template text.
                                        txtdisval1.Value = dttemp.Rows(j)("DSC_DESCRIPTION")
                                    Else
                                        txtdisval1.Value = savedValue
                                    End If

                                ElseIf _dtClinicalSum.Rows.Count > 0 And Not IsDBNull(dttemp.Rows(j)("DTC_PREDISDBCOULMNNAME")) Then
                                    ' The clinical-summary value is read from the column named by
                                    ' the template row. CRLF, CR and LF are each turned into "<br
                                    ' />", with CRLF handled first so it gives a single break.
                                    txtdisval1.Value = _dtClinicalSum.Rows(0).Item(dttemp.Rows(j)("DTC_PREDISDBCOULMNNAME")).ToString().Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")
                                Else
                                    If objDoctor.DisplayOPConsultDatatoDS = "Y" And _
                                        dttemp.Rows(j)("DTC_DBCOLUMNNAME") & "" = "DSC_CLINICAL" Then
                                        Dim dtConsult As New DataTable
                                        Dim builder As New System.Text.StringBuilder
                                        Dim _bllOpCon As New OpConsultBLL
                                        ' This finds the patient's last consultation with this
                                        ' doctor and loads its complaints and history. Each
                                        ' EDC_REMARKS line is appended with a trailing "<br />".
                                        Dim conId As Long = _bllOpCon.GetLastConsultation(Request("Pt_No"), Request("docode"))
                                        dtConsult = _bllOpCon.GetComplaintsAndHistory(conId)
                                        If dtConsult.Rows.Count > 0 Then
                                            For Each dr As DataRow In dtConsult.Rows
                                                builder.AppendLine(dr("EDC_REMARKS") & "<br />")
                                            Next
                                            txtdisval1.Value = builder.ToString()
                                            builder.Clear()
                                        Else
                                            ' A consultation with no complaint rows falls back to
                                            ' the default template text.
                                            txtdisval1.Value = savedValue
                                        End If
                                    Else
                                        txtdisval1.Value = savedValue
                                    End If
                                End If

                            Else
                                If dt.Rows.Count > 0 Then
                                    ' Outside NewMode, the text comes from the saved summary's
                                    ' column named by DTC_DBCOLUMNNAME. A null there, or no saved
                                    ' summary, falls back to the default template text.
                                    If Not IsDBNull(dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))) Then
                                        txtdisval1.Value = dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))
                                    Else
                                        txtdisval1.Value = savedValue
                                    End If


                                Else
                                    txtdisval1.Value = savedValue
                                End If
                            End If
                            _ptd.Controls.Add(txtdisval1)
                            hdnCntrlText1.Value = "TA"

                            ' hdnDtlDesc stores the input's ID under an ID built from the template
                            ' code. Entries whose abbreviations match end up with the same
                            ' hidden-field ID.
                            hdnDtlDesc.Value = txtdisval1.ID
                            hdnDtlDesc.ID = "hdn" & dscTemp & ""

                        Else
                            Dim txtdisval As New TextBox
                            Dim hdnTextType As New HtmlControls.HtmlInputHidden

                            hdnTextType.ID = "hdnTextType_" + (iSiNo + 100).ToString
                            txtdisval.ID = "txtdisval_" + (iSiNo + 100).ToString
                            If Not IsDBNull(dttemp.Rows(j)("DTC_TEXTTYPE")) Then
                                ' Text type "T" allows 50 characters and "N" allows 3 with a
                                ' numeric key filter. Any other value is treated as a date: 8
                                ' characters, class DtDate, same key filter. Both "T" and "N"
                                ' store "N" in the hidden type, and only "D" changes what
                                ' SaveDetails sends.
                                If dttemp.Rows(j)("DTC_TEXTTYPE") = "T" Then
                                    txtdisval.Attributes.Add("maxlength", "50")
                                    hdnTextType.Value = "N"
                                ElseIf dttemp.Rows(j)("DTC_TEXTTYPE") = "N" Then
                                    txtdisval.Attributes.Add("maxlength", "3")
                                    txtdisval.Attributes.Add("onkeypress", "return numDotOnly(event);")
                                    hdnTextType.Value = "N"
                                Else
                                    txtdisval.Attributes.Add("maxlength", "8")
                                    txtdisval.Attributes.Add("class", "DtDate")
                                    hdnTextType.Value = "D"
                                    txtdisval.Attributes.Add("onkeypress", "return numDotOnly(event);")
                                End If
                            End If

                            txtdisval.Attributes.Add("placeholder", dttemp.Rows(j)("DTC_DISPLAYDESC"))
                            ' In NewMode, a single-line field with a saved summary reads its text
                            ' from the summary detail for that DS_SLNO and template SLNO. When
                            ' that lookup returns no rows the field is left empty, without the
                            ' default fallback.
                            If Request("NewMode") = "Y" Then
                                If dt.Rows.Count > 0 Then
                                    ''** Load Selected Details to Discharge Summary Details
                                    Dim _dtDisDetails As DataTable = _disBll.GetDisSummaryDetl(Request("IPNO"), dt.Rows(0)("DS_SLNO"), dttemp.Rows(j)("SLNO"))
                                    If _dtDisDetails.Rows.Count > 0 Then
                                        If Not IsDBNull(_dtDisDetails.Rows(0)("DSC_DESCRIPTION")) Then
                                            txtdisval.Text = _dtDisDetails.Rows(0)("DSC_DESCRIPTION")
                                        Else
                                            txtdisval.Text = savedValue
                                        End If
                                    End If

                                Else
                                    txtdisval.Text = savedValue
                                End If

                            Else
                                If dt.Rows.Count > 0 Then
                                    If Not IsDBNull(dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))) Then
                                        ' Outside NewMode, the value comes from the saved summary
                                        ' column named by the template row, as for text areas.
                                        txtdisval.Text = dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))
                                    Else
                                        txtdisval.Text = savedValue
                                    End If
                                Else
                                    txtdisval.Text = savedValue
                                End If
                            End If

                            hdnDtlDesc.Value = txtdisval.ID
                            hdnDtlDesc.ID = "hdn" & dscTemp & ""

                            _ptd.Controls.Add(txtdisval)

                            ' "T" here marks a TextBox. SaveDetails only tests for "TA", so any
                            ' other marker is read as a TextBox.
                            hdnCntrlText1.Value = "T"
                            _ptd.Controls.Add(hdnTextType)

                        End If

                    End If
                    ' Three hidden fields carry what save needs: hdnCntrl_ (control type), hdnCol_
                    ' (database column) and hdnColCod_ (template SLNO). ApplyTemplate also matches
                    ' template rows by hdnColCod_.
                    _ptd.Controls.Add(hdnCntrlText1)
                    _ptd.Controls.Add(hdnDtlDesc)

                    Dim hdndets As New HtmlControls.HtmlInputHidden
                    hdndets.ID = "hdnCol_" + (iSiNo + 100).ToString
                    hdndets.Value = dttemp.Rows(j)("DTC_DBCOLUMNNAME")
                    _ptd.Controls.Add(hdndets)

                    Dim hdnSlno As New HtmlControls.HtmlInputHidden
                    hdnSlno.ID = "hdnColCod_" + (iSiNo + 100).ToString
                    hdnSlno.Value = dttemp.Rows(j)("SLNO")
                    _ptd.Controls.Add(hdnSlno)

                    _ptr.Controls.Add(_ptd)
                    ' j moves past the first entry. The second cell is built only when at least
                    ' one entry remains, so an odd count leaves the last row with a single cell.
                    j = j + 1
                    ' Default text is per entry. Clearing it here keeps the first entry's defaults
                    ' out of the second.
                    savedValue = ""
                    If j <> iLen Then
                        _ptd = New HtmlControls.HtmlTableCell
                        hdnDtlDesc = New HtmlControls.HtmlInputHidden
                        CopyHtml = "<div class='bedshift_popup_lft' style='width: 100%'>"
                        CopyHtml = CopyHtml & "<div class='bedshift_popup_lft' style='width: 100%'>"
                        CopyHtml = CopyHtml + "<h1 class='SubText'>" & dttemp.Rows(j)("DTC_DISPLAYDESC") & "</h1>"
                        ' The second cell repeats the first cell's template and default-text logic
                        ' for entry j, with "1_" in its control IDs.
                        If Not IsDBNull(dttemp.Rows(j)("DTC_TEMPLATE")) AndAlso dttemp.Rows(j)("DTC_TEMPLATE") = "Y" Then
                            Dim dsTempName As String = ""
                            Dim iDSTemp As String() = dttemp.Rows(j)("DTC_DESC").ToString().Split(" ")
                            If iDSTemp.Length > 0 Then
                                For i = 0 To iDSTemp.Length - 1
                                    If iDSTemp(i).Length >= 4 Then
                                        dsTempName = dsTempName & "" & iDSTemp(i).Substring(0, 4) & ""
                                    Else
                                        dsTempName = dsTempName & "" & iDSTemp(i).Substring(0) & ""
                                    End If
                                Next
                            End If
                            If dsTempName.Length > 50 Then
                                dscTemp = dsTempName.Substring(0, 50)
                            Else
                                dscTemp = dsTempName
                            End If
                            dscTemp = "DS" + dscTemp + ""

                            If hdn_DsDeptWise.Value = "True" Then
                                _dtTemplate = _bllIPTemplate.LoadTemplate(dscTemp, dscdepcode, Val(dttemp.Rows(j)("SLNO").ToString()))
                            Else
                                _dtTemplate = _bllIPTemplate.LoadTemplate(dscTemp, "", Val(dttemp.Rows(j)("SLNO").ToString()))
                            End If

                            If _dtTemplate.Rows.Count <> 0 Then
                                If hdn_DsDeptWise.Value = "True" Then
                                    For Each dr In _dtTemplate.Rows
                                        If Not IsDBNull(dr("DTC_DEFAULT")) Then
                                            If dr("DTC_DEFAULT") = "Y" Then
                                                If Not IsDBNull(dr("TMC_DESC")) Then
                                                    If savedValue <> "" Then
                                                        savedValue = savedValue & ","
                                                        savedValue = savedValue & dr("TMC_DESC")
                                                    Else
                                                        savedValue = dr("TMC_DESC")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                                CopyHtml = "" & CopyHtml & "" & "<div id='templateDIV' data-typeCode='" + dscTemp + "'  data-dtslno='" & dttemp.Rows(j)("SLNO").ToString() & "' class='ForDisable DisSumTmp NewButton' style='float: right;' title='Templates' >"
                                CopyHtml = CopyHtml + " <input type='hidden' class='HidtypeCode' id='HidtypeCode' name='hidTmpDesc' value='" & dscTemp & "'>"
                                CopyHtml = CopyHtml + "T</div>"
                                CopyHtml = CopyHtml + "<div id='DivTemp' style='position: absolute;display: none; '><h4 style='margin-top: 8px;'> Template Selection</h4></div>"
                            Else
                                ' When no templates exist for the second entry, the default text
                                ' is explicitly cleared.
                                savedValue = ""
                            End If

                        End If

                        dscTemp = ""

                        'Added for Operation Notes
                        If dscTemp = "" Then
                            Dim dsTempName As String = ""
                            Dim iDSTemp As String() = dttemp.Rows(j)("DTC_DESC").ToString().Split(" ")
                            If iDSTemp.Length > 0 Then
                                For i = 0 To iDSTemp.Length - 1
                                    If iDSTemp(i).Length >= 4 Then
                                        dsTempName = dsTempName & "" & iDSTemp(i).Substring(0, 4) & ""
                                    Else
                                        dsTempName = dsTempName & "" & iDSTemp(i).Substring(0) & ""
                                    End If
                                Next
                            End If
                            If dsTempName.Length > 50 Then
                                dscTemp = dsTempName.Substring(0, 50)
                            Else
                                dscTemp = dsTempName
                            End If
                            dscTemp = "DS" + dscTemp + ""
                        End If

                        ''*** OP Notes
                        CopyHtml = CopyHtml & "<div id='divOpNotesTemplate' title='Operation Notes' class='btnOpNotestemp bedshift_popup_lft NewButton' data-typeCode='" + dscTemp + "'  style='width: auto;float:right;margin-top:3px;margin-right:6px;'>"
                        CopyHtml = CopyHtml + "<img src='../img/SurgeryRequest.png'  /> "
                        CopyHtml = CopyHtml + "</div>"
                        CopyHtml = CopyHtml + "</div>"
                        '----- End
                        CopyHtml = CopyHtml + "</div>"

                        _ptd.InnerHtml = CopyHtml

                        hdnCntrlText1 = New HtmlControls.HtmlInputHidden
                        ' The second entry shares the row's suffix and is told apart by the "1"
                        ' before the underscore. SaveDetails and ApplyTemplate look for hdnCntrl1_
                        ' to know that a second entry exists.
                        hdnCntrlText1.ID = "hdnCntrl1_" + (iSiNo + 100).ToString
                        If Not IsDBNull(dttemp.Rows(j)("DTC_CTRLTYPE")) Then
                            If dttemp.Rows(j)("DTC_CTRLTYPE") = "TA" Then

                                Dim txtdisval1 As New HtmlControls.HtmlTextArea


                                txtdisval1.Attributes.Add("class", "multy")
                                txtdisval1.ID = "txtdisval1_" + (iSiNo + 100).ToString
                                txtdisval1.Attributes.Add("maxlength", "4000")
                                txtdisval1.Attributes.Add("placeholder", dttemp.Rows(j)("DTC_DISPLAYDESC"))
                                txtdisval1.Attributes.Add("data-typeCode", dscTemp)

                                If Request("NewMode") = "Y" Then
                                    If dt.Rows.Count > 0 Then
                                        ' Second-entry text areas follow the same source order as
                                        ' the first entry in NewMode.
                                        If Not IsDBNull(dttemp.Rows(j)("DSC_DESCRIPTION")) Then
                                            txtdisval1.Value = dttemp.Rows(j)("DSC_DESCRIPTION")
                                        Else
                                            txtdisval1.Value = savedValue
                                        End If
                                    ElseIf _dtClinicalSum.Rows.Count > 0 And Not IsDBNull(dttemp.Rows(j)("DTC_PREDISDBCOULMNNAME")) Then
                                        txtdisval1.Value = _dtClinicalSum.Rows(0).Item(dttemp.Rows(j)("DTC_PREDISDBCOULMNNAME")).ToString().Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")
                                    Else
                                        If objDoctor.DisplayOPConsultDatatoDS = "Y" And _
                                        dttemp.Rows(j)("DTC_DBCOLUMNNAME") & "" = "DSC_CLINICAL" Then
                                            Dim dtConsult As New DataTable
                                            Dim builder As New System.Text.StringBuilder
                                            Dim _bllOpCon As New OpConsultBLL
                                            Dim conId As Long = _bllOpCon.GetLastConsultation(Request("Pt_No"), Request("docode"))
                                            dtConsult = _bllOpCon.GetComplaintsAndHistory(conId)
                                            If dtConsult.Rows.Count > 0 Then
                                                For Each dr As DataRow In dtConsult.Rows
                                                    builder.AppendLine(dr("EDC_REMARKS") & "<br />")
                                                Next
                                                txtdisval1.Value = builder.ToString()
                                                builder.Clear()
                                            Else
                                                txtdisval1.Value = savedValue
                                            End If
                                        Else
                                            txtdisval1.Value = savedValue
                                        End If
                                    End If
                                Else
                                    If dt.Rows.Count > 0 Then
                                        If Not IsDBNull(dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))) Then
                                            txtdisval1.Value = dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))
                                        Else
                                            txtdisval1.Value = savedValue
                                        End If

                                    Else
                                        txtdisval1.Value = savedValue
                                    End If
                                End If
                                _ptd.Controls.Add(txtdisval1)

                                hdnCntrlText1.Value = "TA"

                                hdnDtlDesc.Value = txtdisval1.ID


                                hdnDtlDesc.ID = "hdn" & dscTemp & ""
                            Else
                                Dim txtdisval1 As New TextBox
                                Dim hdnTextType1 As New HtmlControls.HtmlInputHidden

                                hdnTextType1.ID = "hdnTextType1_" + (iSiNo + 100).ToString
                                txtdisval1.ID = "txtdisval1_" + (iSiNo + 100).ToString
                                If Not IsDBNull(dttemp.Rows(j)("DTC_TEXTTYPE")) Then
                                    If dttemp.Rows(j)("DTC_TEXTTYPE") = "T" Then
                                        txtdisval1.Attributes.Add("maxlength", "50")
                                        hdnTextType1.Value = "N"
                                    ElseIf dttemp.Rows(j)("DTC_TEXTTYPE") = "N" Then
                                        txtdisval1.Attributes.Add("maxlength", "3")
                                        txtdisval1.Attributes.Add("onkeypress", "return numDotOnly(event);")
                                        hdnTextType1.Value = "N"
                                    Else
                                        txtdisval1.Attributes.Add("maxlength", "8")
                                        txtdisval1.Attributes.Add("class", "DtDate")
                                        txtdisval1.Attributes.Add("onkeypress", "return numDotOnly(event);")
                                        hdnTextType1.Value = "D"
                                    End If
                                End If

                                txtdisval1.Attributes.Add("placeholder", dttemp.Rows(j)("DTC_DISPLAYDESC"))
                                ' Unlike the first entry, the second single-line field in NewMode
                                ' takes DSC_DESCRIPTION from the template row rather than from
                                ' GetDisSummaryDetl. It falls back to the default text when that
                                ' value is null.
                                If Request("NewMode") = "Y" Then
                                    If dt.Rows.Count > 0 Then
                                        If Not IsDBNull(dttemp.Rows(j)("DSC_DESCRIPTION")) Then
                                            txtdisval1.Text = dttemp.Rows(j)("DSC_DESCRIPTION")
                                        Else
                                            txtdisval1.Text = savedValue
                                        End If

                                    Else
                                        txtdisval1.Text = savedValue
                                    End If
                                Else
                                    If dt.Rows.Count > 0 Then
                                        If Not IsDBNull(dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))) Then
                                            txtdisval1.Text = dt.Rows(0).Item(dttemp.Rows(j)("DTC_DBCOLUMNNAME"))
                                        Else
                                            txtdisval1.Text = savedValue
                                        End If
                                    Else
                                        txtdisval1.Text = savedValue
                                    End If
                                End If
                                _ptd.Controls.Add(txtdisval1)
                                _ptd.Controls.Add(hdnTextType1)

                                hdnCntrlText1.Value = "T"
                                hdnDtlDesc.Value = txtdisval1.ID
                                hdnDtlDesc.ID = "hdn" & dscTemp & ""

                            End If

                        End If
                        _ptd.Controls.Add(hdnCntrlText1)
                        _ptd.Controls.Add(hdnDtlDesc)

                        hdndets = New HtmlControls.HtmlInputHidden
                        ' The "1_" column and SLNO hidden fields mirror the first entry's and are
                        ' read back by the second-entry branches of SaveDetails and ApplyTemplate.
                        hdndets.ID = "hdnCol1_" + (iSiNo + 100).ToString
                        hdndets.Value = dttemp.Rows(j)("DTC_DBCOLUMNNAME")
                        _ptd.Controls.Add(hdndets)

                        hdnSlno = New HtmlControls.HtmlInputHidden
                        hdnSlno.ID = "hdnColCod1_" + (iSiNo + 100).ToString
                        hdnSlno.Value = dttemp.Rows(j)("SLNO")
                        _ptd.Controls.Add(hdnSlno)

                        _ptr.Controls.Add(_ptd)
                        ' The row counter moves only after a full row. For example, with five
                        ' entries, rows 0 and 1 end with iSiNo at 1 and 2, and row 2 keeps suffix
                        ' 102 when the loop exits after entry 4.
                        iSiNo = iSiNo + 1

                        j = j + 1
                    End If
                    _ptab.Controls.Add(_ptr)
                    ' Leaving here stops the loop from indexing past the last template row on the
                    ' next pass.
                    If j = iLen Then
                        Exit While
                    End If
                End While

                ' The table joins the control tree only after all rows are built, once per
                ' request.
                PlaceHoldDischarge.Controls.Add(_ptab)

            Else
                ' With no template rows, the discharge area is replaced by a message and no
                ' TabDischarge table exists on this request.
                _genFun.RunScript(Me, "$('#divDischarge').addClass('cssNoContent');$('#divDischarge').html('Discharge summary Template not Generated');", True)
            End If
            ' SetTimePicker is registered whether or not a table was built. Any exception above
            ' skips it.
            _genFun.RunScript(Me, "SetTimePicker();", True)
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The template table is disposed and the BLL reference dropped even when building
            ' failed.
            dttemp.Dispose()
            _disBll = Nothing
        End Try
    End Sub
#End Region

#Region "Load Op visit summary details"
    ''' <summary>
    ''' The outpatient visit-summary form is built from the department's OP template. It uses the
    ''' same two-entries-per-row layout and the same hidden ID scheme as the discharge form, so
    ''' SaveOpVisitSumm can read it back. Values come only from the saved visit summary, with no
    ''' fallback text.
    ''' </summary>
    Sub LoadOpVisitSumDetails()
        Dim dtTitle As New DataTable
        Dim dcDis As New DischargeSummaryBLL
        Dim _bllOpSum As OpVisitSummaryBLL
        Try
            Dim ptab As HtmlControls.HtmlTable = New HtmlControls.HtmlTable
            Dim j As Integer = 0
            Dim CopyHtml As String
            CopyHtml = ""
            Dim dtOpSum As DataTable
            Dim iSiNo As Integer = 0

            _bllOpSum = New OpVisitSummaryBLL
            ' The saved visit summary is keyed by patient number, visit number and doctor. When it
            ' has no rows, every field starts empty.
            dtOpSum = _bllOpSum.GetOpvisitSummary(Request("Pt_No"), Request("VisitNo"), Request("DoCode"))
            dtTitle = dcDis.GetDepartmentCode(Request("doCode"))
            If dtTitle.Rows.Count > 0 Then
                ' dtTitle is replaced by the OP template rows for the doctor's department. With no
                ' department row it stays empty, and no table is built.
                dtTitle = _bllOpSum.GetOpSumTemp(dtTitle.Rows(0)("dp_code"), "", "", "")
            End If
            If dtTitle.Rows.Count > 0 Then

                ptab.Attributes.Add("width", "100%")
                ptab.Attributes.Add("cellpadding", "6")
                ptab.Attributes.Add("cellspacing", "")
                ptab.Attributes.Add("style", "margin-bottom: 35px;text-align:left;")
                ptab.ID = "TabDischarge"
                j = 0
                iSiNo = 0
                Dim iLen As Integer = dtTitle.Rows.Count
                While (dtTitle.Rows.Count <> 0)
                    Dim _ptr As New HtmlControls.HtmlTableRow
                    Dim _ptd As New HtmlControls.HtmlTableCell
                    CopyHtml = "<div class='bedshift_popup_lft' style='width: 100%'>"
                    ' The heading wrapper here is 75% wide, and there are no template or
                    ' operation-notes buttons in the outpatient form.
                    CopyHtml = CopyHtml & "<div class='bedshift_popup_lft' style='width: 75%'>"
                    CopyHtml = CopyHtml + "<h1 class='SubText'>" & dtTitle.Rows(j)("OTC_DISPLAYDESC") & "</h1>"
                    CopyHtml = CopyHtml + " <div class='clear'> </div>"
                    CopyHtml = CopyHtml + "</div>"
                    CopyHtml = CopyHtml + "</div>"

                    _ptd.InnerHtml = CopyHtml
                    Dim hdnCntrlText1 As New HtmlControls.HtmlInputHidden
                    ' Suffixes follow the same row counter plus 100 rule as LoadDetails.
                    ' SaveOpVisitSumm rebuilds the IDs with it.
                    hdnCntrlText1.ID = "hdnCntrl_" + (iSiNo + 100).ToString
                    Dim hdnDtlDesc As New HtmlControls.HtmlInputHidden
                    If Not IsDBNull(dtTitle.Rows(j)("OTC_CTRLTYPE")) Then

                        If dtTitle.Rows(j)("OTC_CTRLTYPE") = "TA" Then
                            Dim txtdisval1 As New HtmlControls.HtmlTextArea
                            txtdisval1.Attributes.Add("class", "multy")
                            txtdisval1.ID = "txtdisval_" + (iSiNo + 100).ToString
                            txtdisval1.Attributes.Add("maxlength", "4000")
                            txtdisval1.Attributes.Add("placeholder", dtTitle.Rows(j)("OTC_DISPLAYDESC"))
                            If dtOpSum.Rows.Count > 0 Then
                                ' A text area is filled only from the saved column named by
                                ' OTC_DBCOLUMNNAME. A null or missing summary leaves it blank.
                                If Not IsDBNull(dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))) Then
                                    txtdisval1.Value = dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))
                                End If
                            End If
                            _ptd.Controls.Add(txtdisval1)
                            hdnCntrlText1.Value = "TA"
                            hdnDtlDesc.Value = txtdisval1.ID
                        Else
                            Dim txtdisval As New TextBox
                            Dim hdnTextType As New HtmlControls.HtmlInputHidden
                            hdnTextType.ID = "hdnTextType_" + (iSiNo + 100).ToString
                            txtdisval.ID = "txtdisval_" + (iSiNo + 100).ToString
                            If Not IsDBNull(dtTitle.Rows(j)("OTC_TEXTTYPE")) Then
                                ' In the outpatient form the hidden type keeps "T" for text.
                                ' SaveOpVisitSumm uses "D", "N" and anything else to pick date,
                                ' number or text handling. The first number field allows 10
                                ' characters, the second allows 3.
                                If dtTitle.Rows(j)("OTC_TEXTTYPE") = "T" Then
                                    txtdisval.Attributes.Add("maxlength", "50")
                                    hdnTextType.Value = "T"
                                ElseIf dtTitle.Rows(j)("OTC_TEXTTYPE") = "N" Then
                                    txtdisval.Attributes.Add("maxlength", "10")
                                    txtdisval.Attributes.Add("onkeypress", "return numDotOnly(event);")
                                    hdnTextType.Value = "N"
                                Else
                                    ' Date fields are read-only with class ddpick, so values are
                                    ' entered through the picker that SetTimePicker sets up.
                                    txtdisval.Attributes.Add("maxlength", "8")

                                    txtdisval.Attributes.Add("class", "ddpick")
                                    txtdisval.Attributes.Add("readonly", "readonly")
                                    hdnTextType.Value = "D"
                                End If

                            End If
                            txtdisval.Attributes.Add("placeholder", dtTitle.Rows(j)("OTC_DISPLAYDESC"))
                            If dtOpSum.Rows.Count > 0 Then
                                If Not IsDBNull(dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))) Then
                                    ' Saved dates are shown as dd/MM/yyyy with the invariant
                                    ' culture. This is the format SaveOpVisitSumm passes to
                                    ' ConvertToDate when reading the field back.
                                    If dtTitle.Rows(j)("OTC_TEXTTYPE") = "D" Then
                                        Dim _dtDisDate As Date = dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))
                                        txtdisval.Text = _dtDisDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                                    Else
                                        txtdisval.Text = dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))
                                    End If


                                End If
                            End If
                            hdnDtlDesc.Value = txtdisval.ID
                            _ptd.Controls.Add(txtdisval)

                            hdnCntrlText1.Value = "T"
                            _ptd.Controls.Add(hdnTextType)
                        End If
                    End If
                    _ptd.Controls.Add(hdnCntrlText1)
                    ' Only the column name is kept in a hidden field here. The outpatient save
                    ' needs no template serial number.
                    Dim hdndets As New HtmlControls.HtmlInputHidden
                    hdndets.ID = "hdnCol_" + (iSiNo + 100).ToString
                    hdndets.Value = dtTitle.Rows(j)("OTC_DBCOLUMNNAME")
                    _ptd.Controls.Add(hdndets)
                    _ptr.Controls.Add(_ptd)
                    j = j + 1

                    If j <> iLen Then
                        _ptd = New HtmlControls.HtmlTableCell
                        hdnDtlDesc = New HtmlControls.HtmlInputHidden
                        CopyHtml = "<div class='bedshift_popup_lft' style='width: 100%'>"
                        CopyHtml = CopyHtml & "<div class='bedshift_popup_lft' style='width: 75%'>"
                        CopyHtml = CopyHtml + "<h1 class='SubText'>" & dtTitle.Rows(j)("OTC_DISPLAYDESC") & "</h1>"
                        CopyHtml = CopyHtml + " <div class='clear'> </div>"
                        CopyHtml = CopyHtml + "</div>"
                        CopyHtml = CopyHtml + "</div>"
                        _ptd.InnerHtml = CopyHtml
                        hdnCntrlText1 = New HtmlControls.HtmlInputHidden
                        hdnCntrlText1.ID = "hdnCntrl1_" + (iSiNo + 100).ToString

                        If Not IsDBNull(dtTitle.Rows(j)("OTC_CTRLTYPE")) Then

                            If dtTitle.Rows(j)("OTC_CTRLTYPE") = "TA" Then
                                Dim txtdisval1 As New HtmlControls.HtmlTextArea
                                txtdisval1.Attributes.Add("class", "multy")
                                txtdisval1.ID = "txtdisval1_" + (iSiNo + 100).ToString
                                txtdisval1.Attributes.Add("maxlength", "4000")
                                txtdisval1.Attributes.Add("placeholder", dtTitle.Rows(j)("OTC_DISPLAYDESC"))
                                If dtOpSum.Rows.Count > 0 Then
                                    If Not IsDBNull(dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))) Then
                                        txtdisval1.Value = dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))

                                    End If
                                End If
                                _ptd.Controls.Add(txtdisval1)
                                hdnCntrlText1.Value = "TA"
                                hdnDtlDesc.Value = txtdisval1.ID

                            Else
                                Dim txtdisval1 As New TextBox
                                Dim hdnTextType1 As New HtmlControls.HtmlInputHidden
                                hdnTextType1.ID = "hdnTextType1_" + (iSiNo + 100).ToString


                                txtdisval1.ID = "txtdisval1_" + (iSiNo + 100).ToString
                                If Not IsDBNull(dtTitle.Rows(j)("OTC_TEXTTYPE")) Then
                                    If dtTitle.Rows(j)("OTC_TEXTTYPE") = "T" Then
                                        txtdisval1.Attributes.Add("maxlength", "50")
                                        hdnTextType1.Value = "T"
                                    ElseIf dtTitle.Rows(j)("OTC_TEXTTYPE") = "N" Then
                                        txtdisval1.Attributes.Add("maxlength", "3")
                                        txtdisval1.Attributes.Add("onkeypress", "return numDotOnly(event);")
                                        hdnTextType1.Value = "N"
                                    Else
                                        txtdisval1.Attributes.Add("maxlength", "8")

                                        txtdisval1.Attributes.Add("class", "ddpick")
                                        txtdisval1.Attributes.Add("readonly", "readonly")


                                        hdnTextType1.Value = "D"
                                    End If

                                End If
                                txtdisval1.Attributes.Add("placeholder", dtTitle.Rows(j)("OTC_DISPLAYDESC"))
                                If dtOpSum.Rows.Count > 0 Then
                                    If Not IsDBNull(dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))) Then
                                        If dtTitle.Rows(j)("OTC_TEXTTYPE") = "D" Then
                                            Dim _dtDisDate As Date = dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))
                                            txtdisval1.Text = _dtDisDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                                        Else
                                            txtdisval1.Text = dtOpSum.Rows(0).Item(dtTitle.Rows(j)("OTC_DBCOLUMNNAME"))
                                        End If
                                    End If
                                End If

                                hdnDtlDesc.Value = txtdisval1.ID
                                _ptd.Controls.Add(txtdisval1)


                                _ptd.Controls.Add(hdnTextType1)
                                hdnCntrlText1.Value = "T"
                            End If
                        End If
                        _ptd.Controls.Add(hdnCntrlText1)
                        hdndets = New HtmlControls.HtmlInputHidden
                        hdndets.ID = "hdnCol1_" + (iSiNo + 100).ToString
                        hdndets.Value = dtTitle.Rows(j)("OTC_DBCOLUMNNAME")
                        _ptd.Controls.Add(hdndets)
                        _ptr.Controls.Add(_ptd)
                        ' The row counter and entry index advance together after a full row, as in
                        ' LoadDetails.
                        iSiNo = iSiNo + 1
                        j = j + 1


                    End If
                    ptab.Controls.Add(_ptr)
                    ' The loop ends once all template rows are placed. An odd count leaves a
                    ' single-cell last row with no hdnCntrl1_ field.
                    If j = iLen Then
                        Exit While
                    End If
                End While
                PlaceHoldDischarge.Controls.Add(ptab)
            End If
            Dim _genFun As New GenFunction
            ' The picker script is registered only when building finishes without an exception.
            _genFun.RunScript(Me, "SetTimePicker();", True)
        Catch ex As Exception
            ' Errors are only logged. No message is shown to the user while loading the outpatient
            ' form.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dtTitle.Dispose()
            dcDis = Nothing
            _bllOpSum = Nothing
        End Try
    End Sub
#End Region

#Region "save Op visit summary details"
    ''' <summary>
    ''' Entries are read back from the outpatient table built by LoadOpVisitSumDetails and turned
    ''' into DTOs with a text mode: "T" for text, "N" for numbers, "D" for dates. Blank numbers and
    ''' dates are dropped, and the list is saved only if at least one entry remains.
    ''' </summary>
    Sub SaveOpVisitSumm()
        Dim _gen As GenFunction
        Dim _bllOpVstSummary As New OpVisitSummaryBLL
        Dim _listOpSum As List(Of OpVisitSummaryDTO)
        _listOpSum = New List(Of OpVisitSummaryDTO)
        Dim blnRes As Boolean
        Dim ptab As HtmlControls.HtmlTable = New HtmlControls.HtmlTable

        _gen = New GenFunction
        Try
            Dim objOpSum As OpVisitSummaryDTO
            ' The table exists only if LoadOpVisitSumDetails built it earlier in this request.
            ' Otherwise the null reference is caught below and reported as a failed save.
            ptab = PlaceHoldDischarge.FindControl("TabDischarge")

            For iRow = 0 To ptab.Controls.Count - 1
                objOpSum = New OpVisitSummaryDTO
                Dim hdnDtlDesc As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnCol_" + (iRow + 100).ToString)
                Dim hdnCntrlText As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnCntrl_" + (iRow + 100).ToString)
                Dim hdnTextType As HtmlControls.HtmlInputHidden = ptab.FindControl("hdnTextType_" + (iRow + 100).ToString)
                objOpSum.ColumnName = hdnDtlDesc.Value.Replace("'", "''")
                If hdnCntrlText.Value = "TA" Then
                    Dim txtdisvalText As HtmlControls.HtmlTextArea = ptab.FindControl("txtdisval_" + (iRow + 100).ToString)
                    objOpSum.OpVstSummText = txtdisvalText.Value.Replace("'", "''")
                    ' Text areas always get mode "T", so they are sent even when empty.
                    objOpSum.textmode = "T"
                Else
                    Dim txtdisval As TextBox = ptab.FindControl("txtdisval_" + (iRow + 100).ToString)
                    If hdnTextType.Value = "D" Then
                        If txtdisval.Text <> "" Then
                            ' The date text is parsed with the dd/MM/yyyy pattern that the loader
                            ' used to display saved dates.
                            _gen.ConvertToDate(txtdisval.Text, objOpSum.OpVstSummDate, "dd/MM/yyyy")
                            objOpSum.textmode = "D"
                        End If

                    ElseIf hdnTextType.Value = "N" Then
                        If txtdisval.Text <> "" Then
                            ' Val keeps the leading numeric part of the text. For example, "3.5"
                            ' gives 3.5, "12ab" gives 12, and text starting with a letter gives 0.
                            objOpSum.OpVstSummText = Val(txtdisval.Text)
                            objOpSum.textmode = "N"
                        End If
                    Else
                        objOpSum.OpVstSummText = txtdisval.Text.Replace("'", "''")
                        ' Plain text fields always get mode "T", even when empty.
                        objOpSum.textmode = "T"
                    End If
                End If
                ' An empty date or number leaves textmode blank, and that entry is not sent.
                If objOpSum.textmode <> "" Then
                    _listOpSum.Add(objOpSum)
                End If
                objOpSum = New OpVisitSummaryDTO
                ' A missing hdnCntrl1_ means the row has only one entry.
                hdnCntrlText = ptab.FindControl("hdnCntrl1_" + (iRow + 100).ToString)
                If Not hdnCntrlText Is Nothing Then
                    If hdnCntrlText.Value = "TA" Then
                        Dim txtdisvalText As HtmlControls.HtmlTextArea
                        txtdisvalText = ptab.FindControl("txtdisval1_" + (iRow + 100).ToString)
                        hdnDtlDesc = ptab.FindControl("hdnCol1_" + (iRow + 100).ToString)
                        objOpSum.ColumnName = hdnDtlDesc.Value.Replace("'", "''")
                        objOpSum.OpVstSummText = txtdisvalText.Value.Replace("'", "''")
                        objOpSum.textmode = "T"
                    Else
                        Dim txtdisval1 As TextBox
                        Dim hdnTextType1 As HtmlControls.HtmlInputHidden
                        txtdisval1 = ptab.FindControl("txtdisval1_" + (iRow + 100).ToString)
                        hdnTextType1 = ptab.FindControl("hdnTextType1_" + (iRow + 100).ToString)
                        hdnDtlDesc = ptab.FindControl("hdnCol1_" + (iRow + 100).ToString)
                        If hdnTextType1.Value = "D" Then
                            If txtdisval1.Text <> "" Then
                                _gen.ConvertToDate(txtdisval1.Text, objOpSum.OpVstSummDate, "dd/MM/yyyy")
                                objOpSum.textmode = "D"
                            End If

                        ElseIf hdnTextType1.Value = "N" Then
                            If txtdisval1.Text <> "" Then
                                objOpSum.OpVstSummText = Val(txtdisval1.Text)
                                objOpSum.textmode = "N"
                            End If
                        Else
                            objOpSum.OpVstSummText = txtdisval1.Text.Replace("'", "''")
                            objOpSum.textmode = "T"
                        End If
                        objOpSum.ColumnName = hdnDtlDesc.Value.Replace("'", "''")

                    End If
                    If objOpSum.textmode <> "" Then
                        _listOpSum.Add(objOpSum)
                    End If
                End If

            Next
            ' Text areas and text fields always produce an entry, so this message appears only
            ' when every field is an empty date or number field.
            If _listOpSum.Count < 1 Then
                _gen.RunScript(Me, "ShowError('Info','All fields cannot be blank.');", True)
                Return
            End If

            ' The DTO list is saved per patient, visit and doctor. ShowSuccess runs only when the
            ' BLL returns True.
            blnRes = _bllOpVstSummary.SaveEditOpVisitSummary(_listOpSum, Request("PT_NO"), Request("VisitNo"), Request("DoCode"))
            If blnRes = True Then
                _gen.RunScript(Me, "ShowSuccess();", True)
            Else
                _gen.RunScript(Me, "ShowError('Error','Failed to save Op visit summary.');", True)
            End If
        Catch ex As Exception
            _gen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _gen.RunScript(Me, "ShowError('Error','Failed to save Op visit summary.');", True)
        Finally

        End Try
    End Sub

#End Region
#Region "Index Page Events"
    ''' <summary>
    ''' When Preview btn clicked loads contents for disharge summary preview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Sub btnPreview_ServerClick(sender As Object, e As EventArgs) Handles btnPreview.ServerClick
        ' Preview content is loaded by the page's LoadPreview script, and divTools1 is hidden by a
        ' second registered script.
        _genFun.RunScript(Me, "LoadPreview();", True)
        _genFun.RunScript(Me, "$('#divTools1').attr('style','display:none;');", True)
    End Sub


    ''' <summary>
    ''' Called from client script with a key/value map. It returns the markup for the discharge
    ''' images, or "NO" when there are none, when the folder check fails, or on any error.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function loadDischargeImages(paramData As Dictionary(Of String, String)) As String
        Dim _dischargeBll As New DischargeSummaryBLL
        Dim _dtImages As New DataTable
        Dim _hospitalSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim _settingDetls As New HospitalSettingsDto
        Dim modeHtml As New System.Text.StringBuilder
        Dim _genFun As GenFunction
        Dim Dir As String = ""
        Dim i As Integer = 1
        Dim PatientDirectory As String = ""

        Try
            _genFun = New GenFunction
            ' Images are looked up with the same IPNO, CVSLNO, TRSLNo and DoCode keys the page
            ' uses for the summary.
            _dtImages = _dischargeBll.GetDischargeImages(paramData("IPNO"), paramData("CVSLNO"), paramData("TRSLNo"), paramData("DoCode"))
            If _dtImages.Rows.Count > 0 Then
                _settingDetls = _hospitalSettings.GetHospitalSettings()
                ' The PatientFileFolder setting picks the folder. A missing setting means
                ' "DischargeSummaryFiles/", an empty setting means no folder, and any other value
                ' gets a trailing slash.
                PatientDirectory = ConfigurationManager.AppSettings("PatientFileFolder")
                'Added for null conditon to access patient image
                If IsNothing(PatientDirectory) Then
                    PatientDirectory = "DischargeSummaryFiles/"
                ElseIf String.IsNullOrEmpty(PatientDirectory) Then
                    PatientDirectory = ""
                Else
                    PatientDirectory = PatientDirectory + "/"
                End If
                ' The patient folder is the patient number under that folder, with a trailing
                ' slash, for example "Files/123/".
                Dir = PatientDirectory & paramData("PT_NO") & "/"
                'The patient's folder lies inside the patient files folder, else no images
                If Not New Uri(_settingDetls.WebImagePath & "/" & PatientDirectory).IsBaseOf(New Uri(Uri.UnescapeDataString(_settingDetls.WebImagePath & "/" & Dir))) Then Return "NO"
                For Each dr As DataRow In _dtImages.Rows
                    modeHtml.AppendLine("<div style='border: 1px solid #e8dbdb;'>")
                    ' "DYN" images are labelled with EDC_DESC and fetched from ICC_DATA relative
                    ' to WebImagePath. Other images are labelled with their ICC_DATA file name and
                    ' fetched from the patient folder.
                    If dr("ImageFrom") = "DYN" Then
                        modeHtml.AppendLine("<label class='TableHead' style='width: 98%;display: inline-block;'>" & i & ". " & dr("EDC_DESC") & "</label>")
                        modeHtml.AppendLine("<div>")
                        ' Each image gets width and height inputs whose data-imgid points to its
                        ' img_ ID. IDs are numbered from 1 in row order.
                        modeHtml.AppendLine("<label style='padding: 4px;'>Width</label><input type='text' class='clsWidth' data-imgid='" & "img_" & i & "' style='width:30px;height: 10px;margin-top:3px;' />")
                        modeHtml.AppendLine("<label style='padding: 4px;'>Height</label><input type='text' class='clsHeight' data-imgid='" & "img_" & i & "' style='width:30px;height: 10px;'  />")
                        modeHtml.AppendLine("</div>")
                        ' Images are embedded as base64 data URIs fetched on the server. A failed
                        ' fetch gives an empty src, and the label and inputs are still rendered.
                        modeHtml.AppendLine("<img id='" & "img_" & i & "' title='Drag and drop to boxes' class='ImgDisImage' src='" + GetImageDataAsBase64(_settingDetls.WebImagePath & "/" & dr("ICC_DATA") & "") + "'>")

                    Else
                        modeHtml.AppendLine("<label class='TableHead' style='width: 98%;display: inline-block;'>" & i & ". " & dr("ICC_DATA") & "</label>")
                        modeHtml.AppendLine("<div>")
                        modeHtml.AppendLine("<label style='padding: 4px;'>Width</label><input type='text' class='clsWidth'  data-imgid='" & "img_" & i & "' style='width:30px;height: 10px;margin-top:3px;'  />")
                        modeHtml.AppendLine("<label style='padding: 4px;'>Height</label><input type='text' class='clsHeight' data-imgid='" & "img_" & i & "'  style='width:30px;height: 10px;'  />")
                        modeHtml.AppendLine("</div>")
                        modeHtml.AppendLine("<img id='" & "img_" & i & "' title='Drag and drop to boxes' class='ImgDisImage' src='" + GetImageDataAsBase64(_settingDetls.WebImagePath + "/" + Dir + "/" & dr("ICC_DATA") & "") + "'>")
                    End If
                    modeHtml.AppendLine("</div>")
                    i = i + 1
                Next

                ' Markup for every image row is returned as one string.
                Return modeHtml.ToString()
            Else
                Return "NO"
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return "NO"
        End Try
    End Function

    Private Shared Function GetImageDataAsBase64(ByVal sFile As String) As String
        Try
            ' The data URI is always labelled as PNG, whatever the file type. The bytes are
            ' downloaded from the URL built by the caller.
            Return "data:image/png;base64, " + Convert.ToBase64String(GetImageFromUrl(sFile))
        Catch ex As Exception
            Dim _gen As GenFunction
            _gen = New GenFunction
            _gen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' Any download or encoding error is logged and Nothing is returned. String concatenation
        ' by callers turns that into an empty src.
        Return Nothing
    End Function

    Private Shared Function GetImageFromUrl(ByVal Url As String) As Byte()
        Using WebClient As System.Net.WebClient = New System.Net.WebClient()
            ' WebClient.DownloadData fetches the whole resource into memory, and Using disposes
            ' the client afterwards.
            Return WebClient.DownloadData(Url)
        End Using
    End Function
#End Region

#Region "Load Operation Notes"
    ''' <summary>
    ''' A selectable list of the patient's surgeries is built into divSurgeryDet, newest first, one
    ''' row per operation note. Each checkbox carries a full detail table, with any saved
    ''' operation-note images, in its data-details attribute. Rows from other admissions are
    ''' rendered hidden.
    ''' </summary>
    Sub LoadOperationNotes()
        Dim _dt As DataTable
        Dim CopyHtml As New System.Text.StringBuilder
        Dim modeHtml As New System.Text.StringBuilder

        Dim _ClinicalSum As ClinicalSummaryBLL
        Dim _gen As GenFunction
        _dt = New DataTable
        _ClinicalSum = New ClinicalSummaryBLL

        Try
            ' Surgery details are fetched for the patient number only, with empty codes and
            ' DateTime.MinValue for the other filters. Rows from every admission come back.
            _dt = _ClinicalSum.GetSurgeryDetails("", Request("Pt_No"), "", "", DateTime.MinValue)


            If _dt.Rows.Count > 0 Then
                If _dt.Rows.Count > 0 Then

                    ' The header also renders "Current Admission" and "All" radio buttons sharing
                    ' one name, with "Current Admission" checked.
                    CopyHtml.Append("<div class='DashContent' style='margin-top: 0px;' >")
                    CopyHtml.Append("<div class='operFilter' ><input type='radio' id='optcurrent' name='optcurrent' checked /><label for='optcurrent' style='cursor:pointer;'>Current Admission</label>")
                    CopyHtml.Append("<input type='radio' id='optAll'  name='optcurrent' style='margin-left:10px;' /><label for='optAll' style='cursor:pointer;'>All</label>")
                    CopyHtml.Append("</div>")
                    CopyHtml.Append("<table class='CommonTable clsOPnoteSummary' style='width:100%;' cellspacing='0' cellpadding='5' style='width:100%;'>")
                    CopyHtml.Append("<tr>")

                    CopyHtml.Append("<th class='TableHead' style='width:30%;'>Surgery Date</th>")
                    CopyHtml.Append("<th class='TableHead' style='width:65%;'>Surgery Name</th>")
                    CopyHtml.Append("<th class='TableHead' style='width:5%;'>Select</th>")
                    CopyHtml.Append("</tr>")


                End If
                Dim dsno As String = ""
                Dim spName As String = ""
                Dim IPOP As String = ""
                ' Rows are sorted by OT_DATE descending. A row is skipped when its OTNOTE_CODE
                ' equals that of the row just before it, so adjacent duplicates of one note
                ' produce a single entry.
                For Each dsr As DataRow In _dt.Select("", "OT_DATE desc")
                    spName = ""
                    IPOP = ""
                    If dsno <> dsr("OTNOTE_CODE").ToString() Then
                        modeHtml.AppendLine("<table class='clsOPnoteSummary' style='width:100%;' cellspacing='0' cellpadding='5' style='width:100%;'>")
                        For Each dsrr As DataRow In _dt.Select("OTNOTE_CODE=" & dsr("OTNOTE_CODE") & "", "")
                            If spName <> "" Then
                                spName = spName & ", "
                            End If
                            spName = spName & IIf(IsDBNull(dsrr("SP_NAME")), "", dsrr("SP_NAME"))
                        Next

                        modeHtml.AppendLine("<tr style='background-color: #ccd3d6;'>")
                        modeHtml.AppendLine("<td style='width:20%;'>Surgery Date</td>")
                        modeHtml.AppendLine("<td style='width:1%;'>:</td>")
                        ' Inpatient surgeries get an "IP" badge next to the date in the list row.
                        If dsr("OPIP") = "IP" Then
                            IPOP = "<span style='display: inline-block; background-color: #795548; padding: 3px; font-weight: bold;color: white; border-radius: 5px;font-size: 11px;' title='Admission'>IP</span>"
                        End If
                        If Not IsDBNull(dsr("OT_DATE")) Then
                            ' Dates are shown as dd/MM/yyyy with the invariant culture. A null
                            ' OT_DATE writes a lone double quote into the cell.
                            modeHtml.AppendLine("<td  style='width:79%;'> " & CDate(dsr("OT_DATE")).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "</td>")
                        Else
                            modeHtml.AppendLine("<td  style='width:79%;'> """ & "</td>")
                        End If
                        ''*** Check Table Row is current admission or another
                        modeHtml.AppendLine("</tr>")
                        ' Surgeries from an IP number other than the current request's are given
                        ' class clsOtherdata and hidden by inline style.
                        If dsr("IP_NO").ToString() <> Request("IPno") Then
                            CopyHtml.Append("<tr class='clsOtherdata' style='display:none;'>")
                        Else
                            CopyHtml.Append("<tr>")
                        End If


                        If Not IsDBNull(dsr("OT_DATE")) Then
                            CopyHtml.Append("<td> " & CDate(dsr("OT_DATE")).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & " " & IPOP & "</td>")
                        Else
                            CopyHtml.Append("<td> """ & "</td>")
                        End If
                        ' Procedure, description, findings and diagnosis text are HTML-encoded
                        ' before line breaks become "<br />", so only those breaks stay as markup.
                        CopyHtml.Append("<td >" & IIf(IsDBNull(dsr("OPRPROCEDURE")), "", HttpUtility.HtmlEncode(dsr("OPRPROCEDURE").ToString()) _
                                                      .Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")

                        modeHtml.AppendLine("<tr>")
                        modeHtml.AppendLine("<td>Surgery Name</td>")
                        modeHtml.AppendLine("<td>:</td>")
                        modeHtml.AppendLine("<td >" & IIf(IsDBNull(dsr("OPRPROCEDURE")), "", HttpUtility.HtmlEncode(dsr("OPRPROCEDURE").ToString()) _
                                                          .Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                        modeHtml.AppendLine("</tr>")

                        modeHtml.AppendLine("<tr>")
                        modeHtml.AppendLine("<td>Description</td>")
                        modeHtml.AppendLine("<td>:</td>")
                        modeHtml.AppendLine("<td >" & IIf(IsDBNull(dsr("DESC_PROC")), "", HttpUtility.HtmlEncode(dsr("DESC_PROC").ToString()) _
                                                              .Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                        modeHtml.AppendLine("</tr>")
                        ' Operative findings and post-operative diagnosis rows appear only when
                        ' the value is not null.
                        If Not IsDBNull(dsr("OPER_FINDINGS")) Then
                            modeHtml.AppendLine("<tr>")
                            modeHtml.AppendLine("<td>Operative findings</td>")
                            modeHtml.AppendLine("<td>:</td>")
                            modeHtml.AppendLine("<td >" & IIf(IsDBNull(dsr("OPER_FINDINGS")), "", HttpUtility.HtmlEncode(dsr("OPER_FINDINGS").ToString()) _
                                                                  .Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                            modeHtml.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(dsr("POSTOPER")) Then
                            modeHtml.AppendLine("<tr>")
                            modeHtml.AppendLine("<td>Post Operative diagnosis</td>")
                            modeHtml.AppendLine("<td>:</td>")
                            modeHtml.AppendLine("<td >" & IIf(IsDBNull(dsr("POSTOPER")), "", HttpUtility.HtmlEncode(dsr("POSTOPER").ToString()) _
                                                                  .Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "</td>")
                            modeHtml.AppendLine("</tr>")
                        End If

                        ''*** Get Image from Operation Notes
                        spName = ""

                        Dim _dtImages As New DataTable
                        Dim _opNotesBll As New OperationNotesBLL
                        ' Saved images for the note are looked up by the numeric value of
                        ' OTNOTE_CODE.
                        _dtImages = _opNotesBll.GetSavedImages(Val(dsr("OTNOTE_CODE")), 0)

                        If _dtImages.Rows.Count > 0 Then
                            Dim _hospitalSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
                            Dim _settingDetls As New HospitalSettingsDto
                            _settingDetls = _hospitalSettings.GetHospitalSettings()
                            Dim _imgStr As String = ""

                            modeHtml.AppendLine("<tr><td colspan='3'><table class='TableData FS11 ' style='width:100%;'>")
                            modeHtml.AppendLine("<tr><td>")
                            For Each dr As DataRow In _dtImages.Rows
                                ' Image paths are WebImagePath / patient number / Phy_DESC /
                                ' FILENAME. Each image is embedded as a 250-pixel-wide base64 data
                                ' URI.
                                _imgStr = _settingDetls.WebImagePath & "/" & Request("Pt_No") & "/" & dr("Phy_DESC") & "/" & dr("FILENAME")
                                modeHtml.AppendLine("<img data-dsclass='clsopnoteDSImage' width='250px' src='" + GetImageDataAsBase64(_imgStr) + "' />")
                            Next
                            modeHtml.AppendLine("</td></tr>")
                            modeHtml.AppendLine("</table></td></tr>")
                        End If


                        modeHtml.AppendLine("</table>")

                        ' The detail table goes into a single-quoted data attribute. Ampersands
                        ' are escaped first, then apostrophes become double quotes so they cannot
                        ' end the attribute.
                        CopyHtml.Append("<td><input type='checkbox' id='chkselect' class='clsoperselect' data-details='" & _
                                        modeHtml.ToString.Replace("&", "&amp;").Replace("'", """") & "' ></td>")
                        ' The detail builder is cleared after each note, so every checkbox carries
                        ' only its own surgery.
                        modeHtml.Clear()
                        CopyHtml.Append("</tr>")
                    End If
                    ' dsno holds the note just processed, for the duplicate check on the next row.
                    dsno = dsr("OTNOTE_CODE")

                Next
                CopyHtml.Append("</table></div>")
                divSurgeryDet.InnerHtml = CopyHtml.ToString
            Else
                ' With no surgeries for the patient, a plain text message replaces the list.
                divSurgeryDet.InnerHtml = "Data Not Available.."

            End If
        Catch ex As Exception
            _gen = New GenFunction
            _gen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' For each entry in TabDischarge, the department's standard text for the template serial in
    ''' hdnDtSlno is appended to the input whose hdnColCod_ / hdnColCod1_ SLNO matches a template
    ''' row with a non-null DTC_DESCRIPTION. Existing text is kept.
    ''' </summary>
    Sub ApplyTemplate()
        Dim _dtDTemp As New DataTable
        Dim _disBll As New DischargeSummaryBLL
        Dim _gen As GenFunction
        Dim ptab As HtmlControls.HtmlTable = New HtmlControls.HtmlTable
        _gen = New GenFunction
        Try
            Dim _dtDisTemp As New DataTable
            Dim hdnSlno As HtmlControls.HtmlInputHidden
            Dim hdnCntrlText As HtmlControls.HtmlInputHidden
            ' The department code comes from hdndpCode, which LoadDetails filled. Val turns a
            ' blank or non-numeric hdnDtSlno into 0.
            _dtDTemp = _disBll.GetDischargeSummTemplate(hdndpCode.Value, Val(hdnDtSlno.Value))
            If _dtDTemp.Rows.Count > 0 Then
                ptab = PlaceHoldDischarge.FindControl("TabDischarge")

                For iRow = 0 To ptab.Controls.Count - 1
                    hdnSlno = ptab.FindControl("hdnColCod_" + (iRow + 100).ToString)
                    hdnCntrlText = ptab.FindControl("hdnCntrl_" + (iRow + 100).ToString)
                    ' The SLNO goes into the filter unquoted, so it is compared as a number.
                    ' Entries without a matching row, or whose description is null, are left
                    ' unchanged.
                    If _dtDTemp.Select("SLNO=" & hdnSlno.Value & " and DTC_DESCRIPTION is not null", "").Length > 0 Then
                        ' Only the first matching template row's DTC_DESCRIPTION is appended.
                        _dtDisTemp = _dtDTemp.Select("SLNO=" & hdnSlno.Value & "", "").CopyToDataTable()
                        If hdnCntrlText.Value = "TA" Then
                            Dim txtdisvalText As HtmlControls.HtmlTextArea = ptab.FindControl("txtdisval_" + (iRow + 100).ToString)
                            ' First-entry text areas get the template text added to InnerHtml with
                            ' no separator. Single-line fields get it after a CRLF.
                            txtdisvalText.InnerHtml = txtdisvalText.InnerHtml + _dtDisTemp.Rows(0)("DTC_DESCRIPTION").ToString()
                        Else
                            Dim txtdisval As TextBox = ptab.FindControl("txtdisval_" + (iRow + 100).ToString)
                            txtdisval.Text = txtdisval.Text + vbCrLf + _dtDisTemp.Rows(0)("DTC_DESCRIPTION").ToString()
                        End If
                    Else
                        ' _dtDisTemp is cleared when nothing matches, so the previous entry's rows
                        ' are not reused.
                        _dtDisTemp.Clear()
                    End If
                    ' Second entries are handled only in rows that have an hdnCntrl1_ field.
                    hdnCntrlText = ptab.FindControl("hdnCntrl1_" + (iRow + 100).ToString)
                    If Not hdnCntrlText Is Nothing Then
                        hdnSlno = ptab.FindControl("hdnColCod1_" + (iRow + 100).ToString)
                        If _dtDTemp.Select("SLNO=" & hdnSlno.Value & " and DTC_DESCRIPTION is not null", "").Length > 0 Then
                            _dtDisTemp = _dtDTemp.Select("SLNO=" & hdnSlno.Value & "", "").CopyToDataTable()
                            If hdnCntrlText.Value = "TA" Then
                                Dim txtdisvalText As HtmlControls.HtmlTextArea
                                txtdisvalText = ptab.FindControl("txtdisval1_" + (iRow + 100).ToString)
                                ' In NewMode a second-entry text area is appended through
                                ' InnerHtml without a separator. Otherwise it is appended to Value
                                ' after a CRLF.
                                If Request("NewMode") = "Y" Then
                                    txtdisvalText.InnerHtml = txtdisvalText.InnerHtml + _dtDisTemp.Rows(0)("DTC_DESCRIPTION").ToString()
                                Else
                                    txtdisvalText.Value = txtdisvalText.Value + vbCrLf + _dtDisTemp.Rows(0)("DTC_DESCRIPTION").ToString()
                                End If

                            Else
                                Dim txtdisval1 As TextBox
                                txtdisval1 = ptab.FindControl("txtdisval1_" + (iRow + 100).ToString)
                                txtdisval1.Text = txtdisval1.Text + vbCrLf + _dtDisTemp.Rows(0)("DTC_DESCRIPTION").ToString()
                            End If
                        Else
                            _dtDisTemp.Clear()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            _gen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally

        End Try
    End Sub

    Protected Sub btnApplyTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnApplyTemplate.ServerClick
        ' The server click applies templates after Page_Load has rebuilt the form, so the appended
        ' text lands on the freshly built inputs for this response.
        ApplyTemplate()
    End Sub

End Class
