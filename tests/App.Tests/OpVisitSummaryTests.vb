''' <summary>
''' The outpatient visit summary (OPIP=OP). The department's fields lie as: txtdisval_100 Complaints
''' (text area), txtdisval1_100 Next review (date), txtdisval_101 Weight (number), txtdisval1_101
''' Diagnosis (text).
''' </summary>
Public Class OpVisitSummaryTests
    Private ReadOnly _dpCode As String
    Private ReadOnly _doCode As String
    ''' <summary>
    ''' Fresh visit and patient numbers for each test instance keep each test's op_visit_summary
    ''' rows apart, so Saved and count(*) see only this test's data.
    ''' </summary>
    Private ReadOnly _visitNo As String = NewCode("VS")
    Private ReadOnly _ptNo As String = NewCode("PT")

    Public Sub New()
        ' The four columns below get otc_order 1 to 4 and, as the assertions show, render two per
        ' row: order 1 and 2 become txtdisval_100 and txtdisval1_100, order 3 and 4 become
        ' txtdisval_101 and txtdisval1_101.
        _doCode = NewDoctor(_dpCode)
        AddColumn(_dpCode, 1, "Complaints", "TA", "T", "OVS_COMPLAINTS")
        AddColumn(_dpCode, 2, "Next review", "TB", "D", "OVS_REVIEW_DATE")
        AddColumn(_dpCode, 3, "Weight", "TB", "N", "OVS_WEIGHT")
        AddColumn(_dpCode, 4, "Diagnosis", "TB", "T", "OVS_DIAGNOSIS")
    End Sub

    Private Shared Sub AddColumn(ByVal dpCode As String, ByVal order As Integer, ByVal desc As String, ByVal ctrlType As String, ByVal textType As String, ByVal column As String)
        Exec("INSERT INTO op_summary_template_column (dp_code, otc_order, otc_displaydesc, otc_ctrltype, otc_texttype, otc_dbcolumnname) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
             dpCode, order, desc, ctrlType, textType, column)
    End Sub

    Private Function Query(ByVal doCode As String) As String
        Return "?OPIP=OP&Pt_No=" & _ptNo & "&VisitNo=" & _visitNo & "&DoCode=" & doCode
    End Function

    ''' <summary>
    ''' The column text is placed straight into the SQL, so callers can pass count(*) as well as a
    ''' column name; rows are matched on this instance's patient and visit numbers.
    ''' </summary>
    Private Function Saved(ByVal column As String) As Object
        Return Exec("SELECT " & column & " FROM op_visit_summary WHERE pt_no = @p0 AND visit_no = @p1", _ptNo, _visitNo)
    End Function

    <Fact>
    Public Sub OpenShowsTheSavedVisitSummary()
        Exec("INSERT INTO op_visit_summary (pt_no, visit_no, do_code, ovs_complaints, ovs_review_date, ovs_weight, ovs_diagnosis) VALUES (@p0, @p1, @p2, 'Headache', '2027-01-05', 72.5, 'Migraine')",
             _ptNo, _visitNo, _doCode)
        Dim _browser As Browser = Browser.Open("U1", Query(_doCode))
        Assert.Contains(">VISIT SUMMARY</div>", _browser.Html)
        Assert.Equal("Headache", _browser.Field("txtdisval_100"))
        ' The stored date 2027-01-05 comes back as day/month/year, and the weight 72.5 comes back
        ' with two decimals.
        Assert.Equal("05/01/2027", _browser.Field("txtdisval1_100"))
        Assert.Equal("72.50", _browser.Field("txtdisval_101"))
        Assert.Equal("Migraine", _browser.Field("txtdisval1_101"))
        ' The same visit opened with EntryFrom=CA shows the discharge summary heading instead.
        Assert.Contains(">DISCHARGE SUMMARY</div>", Browser.Open("U1", Query(_doCode) & "&EntryFrom=CA").Html)
    End Sub

    <Fact>
    Public Sub SaveAddsTheVisitSummaryThenEditsIt()
        Dim _browser As Browser = Browser.Open("U1", Query(_doCode))
        ' The apostrophe in the complaint checks that the text is stored exactly as typed.
        _browser.PostBack("btnSave", "txtdisval_100", "patient's headache", "txtdisval1_100", "05/01/2027", "txtdisval_101", "72.5")
        Assert.Contains("ShowSuccess();", _browser.Html)
        Assert.Equal("patient's headache", Saved("ovs_complaints"))
        Assert.Equal(New Date(2027, 1, 5), CDate(Saved("ovs_review_date")))
        Assert.Equal(72.5D, CDec(Saved("ovs_weight")))

        ' This save posts only weight and diagnosis, so the review date from the first save must
        ' survive, and a count of one shows the existing row was edited rather than a second one
        ' added.
        _browser.PostBack("btnSave", "txtdisval_101", "80", "txtdisval1_101", "Migraine")
        Assert.Equal(80D, CDec(Saved("ovs_weight")))
        Assert.Equal("Migraine", Saved("ovs_diagnosis"))
        Assert.Equal(New Date(2027, 1, 5), CDate(Saved("ovs_review_date")))
        Assert.Equal(1L, Saved("count(*)"))
    End Sub

    <Fact>
    Public Sub FormOfEmptyNumberAndDateFieldsIsRefused()
        Dim _otherDept As String = ""
        Dim _otherDoctor As String = NewDoctor(_otherDept)
        AddColumn(_otherDept, 1, "Weight", "TB", "N", "OVS_WEIGHT")
        AddColumn(_otherDept, 2, "Next review", "TB", "D", "OVS_REVIEW_DATE")
        Dim _browser As Browser = Browser.Open("U1", Query(_otherDoctor))
        ' A save with every field left blank is refused with an error and writes no row.
        _browser.PostBack("btnSave")
        Assert.Contains("ShowError('Info','All fields cannot be blank.');", _browser.Html)
        Assert.Equal(0L, Saved("count(*)"))
    End Sub
End Class
