Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL

        ''' <summary>The id of the patient's latest outpatient consultation with the doctor; 0 when none.</summary>
        Public Function GetLastConsultation(ByVal ptNo As String, ByVal doCode As String) As Long
            Dim _dt As DataTable = DataAccess.GetDataTable("SELECT con_id FROM op_consultation WHERE pt_no = @p0 AND do_code = @p1 ORDER BY con_date DESC, con_id DESC LIMIT 1", ptNo & "", doCode & "")
            If _dt.Rows.Count = 0 Then Return 0
            Return _dt.Rows(0)("con_id")
        End Function

        ''' <summary>The complaints and history (EDC_REMARKS) of consultation conId.</summary>
        Public Function GetComplaintsAndHistory(ByVal conId As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT edc_remarks FROM op_complaint WHERE con_id = @p0 ORDER BY edc_slno", conId)
        End Function
    End Class
End Namespace
