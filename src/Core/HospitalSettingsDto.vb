Namespace Cylaza.Mediware.CAS.Core
    Public Class HospitalSettingsDto
        ''' <summary>True where the hospital keeps discharge summary templates by department.</summary>
        Public Property DeptwiseTemplates As Boolean
        ''' <summary>Address of the hospital's image file server.</summary>
        Public Property WebImagePath As String
    End Class
End Namespace
