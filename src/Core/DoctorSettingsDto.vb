Namespace Cylaza.Mediware.CAS.Core
    Public Class DoctorSettingsDto
        ''' <summary>"Y" where the doctor's last outpatient consultation fills the clinical section.</summary>
        Public Property DisplayOPConsultDatatoDS As String = "N"
    End Class
End Namespace
