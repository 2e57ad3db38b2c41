Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class OperationNotesBLL

        ''' <summary>The images saved with operation note otnoteCode (PHY_DESC, FILENAME): image imgSlno, or all for 0.</summary>
        Public Function GetSavedImages(ByVal otnoteCode As Long, ByVal imgSlno As Long) As DataTable
            Return DataAccess.GetDataTable("SELECT img_slno, phy_desc, filename FROM ot_note_image WHERE otnote_code = @p0 AND (@p1 = 0 OR img_slno = @p1) ORDER BY img_slno", otnoteCode, imgSlno)
        End Function
    End Class
End Namespace
