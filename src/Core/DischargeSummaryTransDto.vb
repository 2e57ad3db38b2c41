Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>One field of the discharge summary form.</summary>
    Public Class DischargeSummaryTransDto
        ''' <summary>The summary column of the field.</summary>
        Public Property ColumnName As String
        ''' <summary>The template column (SLNO) of the field.</summary>
        Public Property ColumnCode As String
        Public Property DischargeText As String
        Public Property textmode As String = ""
    End Class
End Namespace
