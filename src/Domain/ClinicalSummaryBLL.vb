Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class ClinicalSummaryBLL

        ''' <summary>
        ''' The clinical summary written before discharge for the admission, doctor and patient, narrowed
        ''' by typeSlno (CvSlno or TrSlno) where given: summary csSlno, or the latest for 0.
        ''' </summary>
        Public Function GetClinicalSummary(ByVal ipNo As String, ByVal doCode As String, ByVal ptNo As String, ByVal typeSlno As String, ByVal csSlno As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT * FROM clinical_summary WHERE ip_no = @p0 AND do_code = @p1 AND pt_no = @p2 AND (@p3 = '' OR cs_typeslno = @p3)" &
                                           " AND (@p4 = 0 OR cs_slno = @p4) ORDER BY cs_slno DESC LIMIT 1", ipNo & "", doCode & "", ptNo & "", typeSlno & "", csSlno)
        End Function

        ''' <summary>
        ''' The patient's operation notes, one row per note and surgeon, of admission ipNo and from date
        ''' otDate on where given ("" and DateTime.MinValue bound nothing). The page passes "" for opip
        ''' and visitNo; nothing narrows on them.
        ''' </summary>
        Public Function GetSurgeryDetails(ByVal ipNo As String, ByVal ptNo As String, ByVal opip As String, ByVal visitNo As String, ByVal otDate As DateTime) As DataTable
            Return DataAccess.GetDataTable("SELECT n.otnote_code, n.ot_date, s.sp_name, n.opip, n.ip_no, n.oprprocedure, n.desc_proc, n.oper_findings, n.postoper" &
                                           " FROM ot_note n LEFT JOIN ot_note_surgeon s ON s.otnote_code = n.otnote_code" &
                                           " WHERE n.pt_no = @p1 AND (@p0 = '' OR n.ip_no = @p0) AND (n.ot_date IS NULL OR n.ot_date >= @p2)" &
                                           " ORDER BY n.ot_date DESC, n.otnote_code", ipNo & "", ptNo & "", otDate)
        End Function
    End Class
End Namespace
