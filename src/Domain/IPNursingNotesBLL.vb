Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPNursingNotesBLL

        ''' <summary>
        ''' The templates stored under typeCode for template column columnSlno: of department dpCode, or
        ''' of any department where dpCode is "".
        ''' </summary>
        Public Function LoadTemplate(ByVal typeCode As String, ByVal dpCode As String, ByVal columnSlno As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT tmc_slno, tmc_desc, dtc_default FROM ds_template_text WHERE tmc_typecode = @p0 AND dtc_slno = @p2" &
                                           " AND (@p1 = '' OR dp_code = @p1) ORDER BY tmc_slno", typeCode & "", dpCode & "", columnSlno)
        End Function
    End Class
End Namespace
