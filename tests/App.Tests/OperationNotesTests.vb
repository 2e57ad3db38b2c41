Imports System.Net.Http
Imports System.Text

''' <summary>The operation notes and discharge images of an admission's summary.</summary>
Public Class OperationNotesTests
    Private ReadOnly _dpCode As String
    Private ReadOnly _doCode As String
    Private ReadOnly _ipNo As String = NewCode("IP")
    Private ReadOnly _ptNo As String = NewCode("PT")

    Public Sub New()
        _doCode = NewDoctor(_dpCode)
    End Sub

    ''' <summary>
    ''' Inserts an IP operation note for this test's patient under the given admission and returns
    ''' the generated otnote_code, which the surgeon and image rows then reference.
    ''' </summary>
    Private Function AddNote(ByVal ipNo As String, ByVal otDate As String, ByVal procedure As String) As Object
        Return Exec("INSERT INTO ot_note (pt_no, opip, ip_no, ot_date, oprprocedure, desc_proc, oper_findings) VALUES (@p0, 'IP', @p1, @p2::timestamp, @p3, 'Under general anaesthesia', 'Inflamed')" &
                    " RETURNING otnote_code", _ptNo, ipNo, otDate, procedure)
    End Function

    <Fact>
    Public Sub OperationNotesListTheCurrentAdmissionsNotesWithImages()
        Dim _current As Object = AddNote(_ipNo, "2026-12-10 09:30", "Appendectomy, scar <2cm")
        ' An earlier note for the same patient under another admission checks how notes outside
        ' the current admission are shown.
        AddNote(NewCode("IP"), "2025-03-01 11:00", "Hernia repair")
        Exec("INSERT INTO ot_note_surgeon (otnote_code, sp_name) VALUES (@p0, 'Dr Surgeon'), (@p0, 'Dr Assistant')", _current)
        Exec("INSERT INTO ot_note_image (otnote_code, phy_desc, filename) VALUES (@p0, 'OTNotes', 'scar.png')", _current)
        ' The file path is the patient number, then OTNotes, then the filename, which lines up
        ' with the phy_desc and filename stored in ot_note_image.
        WriteImage(_ptNo & "/OTNotes/scar.png", {1, 2, 3})

        Dim _html As String = Browser.Open("U1", "?IpNo=" & _ipNo & "&Pt_No=" & _ptNo & "&DoCode=" & _doCode).Html
        Assert.Contains("<tr><td> 10/12/2026 <span", _html)
        ' The other admission's note is a hidden row with class clsOtherdata, while the current
        ' one is a plain row, each dated day/month/year.
        Assert.Contains("<tr class='clsOtherdata' style='display:none;'><td> 01/03/2025 ", _html)
        Assert.True(_html.IndexOf("Appendectomy") < _html.IndexOf("Hernia repair"))
        Assert.Contains("<td >Under general anaesthesia</td>", _html)
        Assert.Contains("<td >Appendectomy, scar &lt;2cm</td>", _html)
        Assert.Contains("<td >Appendectomy, scar &amp;lt;2cm</td>", _html)
        ' The bytes 1, 2, 3 encode to AQID in base64, so this proves the file's content is
        ' embedded inline.
        Assert.Contains("src=""data:image/png;base64, AQID""", _html)
        ' Splitting on the marker gives one more piece than there are occurrences, so two surgeons
        ' give three pieces and a count of two.
        Assert.Equal(2, _html.Split({"class='clsoperselect'"}, StringSplitOptions.None).Length - 1)
        Assert.DoesNotContain("</tr><td>", _html)

        ' The same admission opened with an unknown patient number shows the no-data message.
        _html = Browser.Open("U1", "?IpNo=" & _ipNo & "&Pt_No=" & NewCode("PT") & "&DoCode=" & _doCode).Html
        Assert.Contains("<div id=""divSurgeryDet"" style=""margin-top: 34px;overflow:auto;padding:5px;"">Data Not Available..</div>", _html)
    End Sub

    <Fact>
    Public Sub PageMethodEmbedsTheSummarysImages()
        Dim _dsSlno As Object = Exec("INSERT INTO discharge_summary (ip_no, do_code) VALUES (@p0, @p1) RETURNING ds_slno", _ipNo, _doCode)
        ' A DYN image takes its path from icc_data under EMRForms, and a FILE image is found by
        ' its filename under DischargeSummaryFiles and the patient number. The labels number the
        ' images in order and use the filename when edc_desc is NULL.
        Exec("INSERT INTO ds_image (ds_slno, imagefrom, icc_data, edc_desc) VALUES (@p0, 'DYN', @p1, 'Wound drawing'), (@p0, 'FILE', 'xray.png', NULL)", _dsSlno, "EMRForms/" & _ptNo & "/drawing.png")
        WriteImage("EMRForms/" & _ptNo & "/drawing.png", {4, 5, 6})
        WriteImage("DischargeSummaryFiles/" & _ptNo & "/xray.png", {7, 8, 9})

        Dim _json As String = LoadDischargeImages(_ipNo, _ptNo)
        Assert.Contains("1. Wound drawing", _json)
        Assert.Contains("2. xray.png", _json)
        ' BAUG and BwgJ are the base64 forms of bytes 4, 5, 6 and 7, 8, 9, one for each image.
        Assert.Contains("base64, BAUG", _json)
        Assert.Contains("base64, BwgJ", _json)
        ' An unknown admission returns NO, and so does a patient number with a parent-directory
        ' prefix.
        Assert.Equal("{""d"":""NO""}", LoadDischargeImages(NewCode("IP"), _ptNo))
        Assert.Equal("{""d"":""NO""}", LoadDischargeImages(_ipNo, "../" & _ptNo))
    End Sub

    Private Function LoadDischargeImages(ByVal ipNo As String, ByVal ptNo As String) As String
        Dim _browser As New Browser
        ' The arguments are wrapped in paramData, and the page method's reply comes back wrapped
        ' in d.
        Dim _body As String = "{""paramData"":{""IPNO"":""" & ipNo & """,""CVSLNO"":"""",""TRSLNo"":"""",""DoCode"":""" & _doCode & """,""PT_NO"":""" & ptNo & """}}"
        _browser.Request(HttpMethod.Post, Browser.PagePath & "/loadDischargeImages", New StringContent(_body, Encoding.UTF8, "application/json"))
        Return _browser.Html
    End Function
End Class
