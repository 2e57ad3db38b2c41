''' <summary>
''' The discharge summary of an admission. Each test has its own doctor, department and admission;
''' the department's fields lie as: txtdisval_100 Clinical summary (text area), txtdisval1_100
''' Diagnosis (text area), txtdisval_101 Review (text box).
''' </summary>
Public Class DischargeSummaryTests
    ''' <summary>
    ''' The page writes this exact script when it opens read-only, so the tests tell read-only from
    ''' editable by whether the HTML contains it.
    ''' </summary>
    Private Const ReadOnlyScript As String = "$('input, select,  textarea,#btnPrev,#btnSave').attr('disabled','disabled');"
    Private ReadOnly _dpCode As String
    Private ReadOnly _doCode As String
    Private ReadOnly _ipNo As String = NewCode("IP")
    Private ReadOnly _ptNo As String = NewCode("PT")
    ''' <summary>
    ''' Template column serials (slno) from AddColumn, used where a test must name a column by
    ''' serial, as in hdnDtSlno or dtc_slno.
    ''' </summary>
    Private ReadOnly _clinical, _diagnosis, _review As Integer

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets fresh doctor, department,
    ''' admission and patient codes. Orders 1 to 3 set the display order Clinical, Diagnosis,
    ''' Review.
    ''' </summary>
    Public Sub New()
        _doCode = NewDoctor(_dpCode)
        _clinical = AddColumn(1, "Clinical Summary", "TA", "DSC_CLINICAL", "Standard clinical text")
        _diagnosis = AddColumn(2, "Diagnosis", "TA", "DSC_DIAGNOSIS", Nothing)
        _review = AddColumn(3, "Review", "TB", "DSC_REVIEW", "Review in a week")
    End Sub

    ''' <summary>
    ''' The pre-discharge column is derived by replacing DSC_ with CS_, so DSC_CLINICAL gives
    ''' CS_CLINICAL, which matches the clinical_summary column cs_clinical filled in the NewMode
    ''' test. RETURNING slno gives the new column's serial.
    ''' </summary>
    Private Function AddColumn(ByVal order As Integer, ByVal desc As String, ByVal ctrlType As String, ByVal column As String, ByVal standardText As String) As Integer
        Return Exec("INSERT INTO ds_template_column (dp_code, dtc_order, dtc_desc, dtc_displaydesc, dtc_ctrltype, dtc_dbcolumnname, dtc_predisdbcoulmnname, dtc_template, dtc_description)" &
                    " VALUES (@p0, @p1, @p2, @p2, @p3, @p4, replace(@p4, 'DSC_', 'CS_'), 'Y', @p5) RETURNING slno", _dpCode, order, desc, ctrlType, column, standardText)
    End Function

    ''' <summary>
    ''' more is appended as it is, so it must start with "&amp;".
    ''' </summary>
    Private Function Query(Optional ByVal more As String = "") As String
        Return "?IpNo=" & _ipNo & "&Pt_No=" & _ptNo & "&DoCode=" & _doCode & more
    End Function

    ''' <summary>
    ''' Gives the first value for the admission. Passing "count(*)" returns a bigint, hence the Long
    ''' literals 1L and 0L in the asserts.
    ''' </summary>
    Private Function Summary(ByVal column As String) As Object
        Return Exec("SELECT " & column & " FROM discharge_summary WHERE ip_no = @p0", _ipNo)
    End Function

    <Fact>
    Public Sub OpenShowsTheSavedSummary()
        ' dsc_diagnosis is left null and must render as an empty text area.
        Exec("INSERT INTO discharge_summary (ip_no, do_code, dsc_clinical, dsc_review) VALUES (@p0, @p1, 'Fever for three days', 'After two weeks')", _ipNo, _doCode)
        Dim _browser As Browser = Browser.Open("U1", Query())
        Assert.Equal("Fever for three days", _browser.Field("txtdisval_100"))
        Assert.Equal("", _browser.Field("txtdisval1_100"))
        Assert.Equal("After two weeks", _browser.Field("txtdisval_101"))
        Assert.DoesNotContain(ReadOnlyScript, _browser.Html)
    End Sub

    <Fact>
    Public Sub OpenForDepartmentWithoutTemplateSaysSo()
        Dim _otherDept As String = ""
        ' The new doctor's department has no template columns.
        Dim _browser As Browser = Browser.Open("U1", "?IpNo=" & _ipNo & "&Pt_No=" & _ptNo & "&DoCode=" & NewDoctor(_otherDept))
        Assert.Contains("Discharge summary Template not Generated", _browser.Html)
        Assert.DoesNotContain("TabDischarge", _browser.Html)
    End Sub

    <Fact>
    Public Sub SaveAddsTheSummaryThenEditsIt()
        Dim _browser As Browser = Browser.Open("U1", Query())
        ' The apostrophe checks that the text is stored as typed and not with its quote doubled.
        _browser.PostBack("btnSave", "txtdisval_100", "patient's fever", "txtdisval_101", "next week")
        Assert.Contains("Data saved successfully", _browser.Html)
        Assert.Equal("patient's fever", Summary("dsc_clinical"))

        ' Only the clinical field changes; the review field is posted back with the value the page
        ' rendered. So the row count staying 1 and the review keeping "next week" show an edit,
        ' not a second insert.
        _browser.PostBack("btnSave", "txtdisval_100", "settled")
        Assert.Equal(1L, Summary("count(*)"))
        Assert.Equal("settled", Summary("dsc_clinical"))
        Assert.Equal("next week", Summary("dsc_review"))
        Assert.Equal("settled", Browser.Open("U1", Query()).Field("txtdisval_100"))
    End Sub

    <Fact>
    Public Sub NewModeSaveGoesIntoDetailRows()
        Dim _browser As Browser = Browser.Open("U1", Query("&NewMode=Y"))
        ' "fever & cough" checks that the text comes back HTML-decoded after the round trip.
        _browser.PostBack("btnSave", "txtdisval_100", "clinical text", "txtdisval1_100", "fever & cough", "txtdisval_101", "review text")
        Assert.Contains("Data saved successfully", _browser.Html)
        Assert.Equal("review text", Exec("SELECT dsc_description FROM discharge_summary_detail d JOIN discharge_summary s ON s.ds_slno = d.ds_slno WHERE s.ip_no = @p0 AND d.dtc_slno = @p1", _ipNo, _review))
        ' In NewMode the texts go into detail rows only, so the summary's own column stays null.
        Assert.Equal(DBNull.Value, Summary("dsc_clinical"))

        _browser = Browser.Open("U1", Query("&NewMode=Y"))
        Assert.Equal("clinical text", _browser.Field("txtdisval_100"))
        Assert.Equal("fever & cough", _browser.Field("txtdisval1_100"))
        Assert.Equal("review text", _browser.Field("txtdisval_101"))
    End Sub

    <Fact>
    Public Sub ApprovedSummaryOpensReadOnly()
        ' dsc_approval 'Y' alone makes the page open read-only.
        Exec("INSERT INTO discharge_summary (ip_no, do_code, dsc_approval) VALUES (@p0, @p1, 'Y')", _ipNo, _doCode)
        Assert.Contains(ReadOnlyScript, Browser.Open("U1", Query()).Html)
    End Sub

    <Fact>
    Public Sub SecondUserIsLockedOutUntilTheFirstLeaves()
        Dim _first As Browser = Browser.Open("UA", Query())
        Dim _second As Browser = Browser.Open("UB", Query())
        Assert.Contains("This Discharge Summary is already opened by Name UA", _second.Html)
        Assert.Contains(ReadOnlyScript, _second.Html)
        Assert.DoesNotContain("already opened", Browser.Open("UA", Query()).Html)

        ' btnDSUser releases UA's lock. After that UB's open takes the lock and the page is
        ' editable.
        _first.PostBack("btnDSUser")
        _second = Browser.Open("UB", Query())
        Assert.DoesNotContain("already opened", _second.Html)
        Assert.DoesNotContain(ReadOnlyScript, _second.Html)
    End Sub

    <Fact>
    Public Sub ApplyTemplateAppendsTheColumnsStandardText()
        Dim _browser As Browser = Browser.Open("U1", Query())
        ' hdnDtSlno picks the column; its standard text is appended after the typed text: "typed.
        ' " + "Standard clinical text". The review field also has a standard text but stays empty.
        _browser.PostBack("btnApplyTemplate", "hdnDtSlno", _clinical.ToString(), "txtdisval_100", "typed. ")
        Assert.Equal("typed. Standard clinical text", _browser.Field("txtdisval_100"))
        Assert.Equal("", _browser.Field("txtdisval_101"))
    End Sub

    <Fact>
    Public Sub PreviewIsOfferedInNewModeOnly()
        Assert.DoesNotContain("id=""btnPreview""", Browser.Open("U1", Query()).Html)
        Dim _browser As Browser = Browser.Open("U1", Query("&NewMode=Y"))
        _browser.PostBack("btnPreview")
        Assert.Contains("LoadPreview();", _browser.Html)
    End Sub

    <Fact>
    Public Sub OpeningWithTransferSerialSetsItOnTheSummary()
        Exec("INSERT INTO discharge_summary (ip_no, do_code, dsc_clinical) VALUES (@p0, @p1, 'Transferred')", _ipNo, _doCode)
        ' The seeded row has no tr_slno, yet the page shows it and afterwards the row carries T5.
        Assert.Equal("Transferred", Browser.Open("U1", Query("&TrSlno=T5")).Field("txtdisval_100"))
        Assert.Equal("T5", Summary("tr_slno"))
    End Sub

    <Fact>
    Public Sub NewModeSummaryStartsFromTheClinicalSummaryElseTheLastConsultation()
        Exec("INSERT INTO clinical_summary (ip_no, do_code, pt_no, cs_clinical) VALUES (@p0, @p1, @p2, 'older')", _ipNo, _doCode, _ptNo)
        ' This later row has the higher cs_slno and wins over 'older'; its newline renders as "<br
        ' />".
        Exec("INSERT INTO clinical_summary (ip_no, do_code, pt_no, cs_clinical, cs_diagnosis) VALUES (@p0, @p1, @p2, 'line one' || chr(10) || 'line two', 'Typhoid')", _ipNo, _doCode, _ptNo)
        Dim _browser As Browser = Browser.Open("U1", Query("&NewMode=Y"))
        Assert.Equal("line one<br />line two", _browser.Field("txtdisval_100"))
        Assert.Equal("Typhoid", _browser.Field("txtdisval1_100"))

        Exec("INSERT INTO doctor_settings (do_code, display_opconsult_data_ds) VALUES (@p0, 'Y')", _doCode)
        Dim _conId As Object = Exec("INSERT INTO op_consultation (pt_no, do_code) VALUES (@p0, @p1) RETURNING con_id", _ptNo, _doCode)
        Exec("INSERT INTO op_complaint (con_id, edc_remarks) VALUES (@p0, 'Cough'), (@p0, 'Fever')", _conId)
        ' A new admission code leaves no clinical summary. With the doctor's setting "Y", each
        ' complaint of the last consultation is followed by "<br />" and a newline, and the
        ' diagnosis stays empty.
        _browser = Browser.Open("U1", "?IpNo=" & NewCode("IP") & "&Pt_No=" & _ptNo & "&DoCode=" & _doCode & "&NewMode=Y")
        Assert.Equal("Cough<br />" & Environment.NewLine & "Fever<br />" & Environment.NewLine, _browser.Field("txtdisval_100"))
        Assert.Equal("", _browser.Field("txtdisval1_100"))
    End Sub

    <Fact>
    Public Sub DefaultTemplatesFillAnEmptyFieldWhereTemplatesAreByDepartment()
        ' Only this department's rows marked 'Y' count, joined by commas: 'Other' is not a default
        ' and 'Elsewhere' belongs to department ELSE.
        Exec("INSERT INTO ds_template_text (tmc_typecode, dtc_slno, dp_code, tmc_desc, dtc_default) VALUES" &
             " ('DSClinSumm', @p0, @p1, 'Stable', 'Y'), ('DSClinSumm', @p0, @p1, 'Afebrile', 'Y'), ('DSClinSumm', @p0, @p1, 'Other', 'N'), ('DSClinSumm', @p0, 'ELSE', 'Elsewhere', 'Y')", _clinical, _dpCode)
        ' hospital_settings is a row shared by every test, so Finally restores it; this is why the
        ' assembly disables parallel tests.
        Exec("UPDATE hospital_settings SET deptwise_templates = 'Y'")
        Try
            Dim _browser As Browser = Browser.Open("U1", Query())
            Assert.Equal("Stable,Afebrile", _browser.Field("txtdisval_100"))
            Assert.Contains("data-typeCode='DSClinSumm' data-dtslno='" & _clinical & "'", _browser.Html)
        Finally
            Exec("UPDATE hospital_settings SET deptwise_templates = 'N'")
        End Try
    End Sub

    <Fact>
    Public Sub SaveThatTheDatabaseRefusesSaysSoAndKeepsNothing()
        ' The column names no real column, so the UPDATE fails and the transaction also undoes the
        ' summary's insert, leaving a count of 0.
        AddColumn(4, "Unknown", "TA", "DSC_NO_SUCH_COLUMN", Nothing)
        Dim _browser As Browser = Browser.Open("U1", Query())
        _browser.PostBack("btnSave", "txtdisval_100", "lost")
        Assert.Contains("ShowError('Error','Failed to save Discharge Summary.');", _browser.Html)
        Assert.Equal(0L, Summary("count(*)"))
    End Sub
End Class
