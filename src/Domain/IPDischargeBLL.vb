Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPDischargeBLL

        ''' <summary>
        ''' Mode "": the user who holds the discharge summary open (USER_OPEN, UserName); where nobody
        ''' does, the signed-in user takes it. Mode "C": the signed-in user lets it go.
        ''' </summary>
        Public Function CheckDSOpenUser(ByVal ptNo As String, ByVal ipNo As String, ByVal cvSlno As String, ByVal mode As String) As DataTable
            Dim _session As SessionState.HttpSessionState = HttpContext.Current.Session
            If mode = "C" Then
                DataAccess.ExecuteNonQuery("DELETE FROM ds_open_user WHERE pt_no = @p0 AND ip_no = @p1 AND cv_slno = @p2 AND user_open = @p3",
                                           ptNo & "", ipNo & "", cvSlno & "", _session("UserCode") & "")
                Return New DataTable
            End If
            Return DataAccess.GetDataTable("INSERT INTO ds_open_user (pt_no, ip_no, cv_slno, user_open, username) VALUES (@p0, @p1, @p2, @p3, @p4) ON CONFLICT DO NOTHING;" &
                                           " SELECT user_open, username FROM ds_open_user WHERE pt_no = @p0 AND ip_no = @p1 AND cv_slno = @p2",
                                           ptNo & "", ipNo & "", cvSlno & "", _session("UserCode") & "", _session("UserName") & "")
        End Function
    End Class
End Namespace
