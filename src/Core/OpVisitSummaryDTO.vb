Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>One field of the outpatient visit summary form.</summary>
    Public Class OpVisitSummaryDTO
        Public Property ColumnName As String
        Public Property OpVstSummText As String
        Public Property OpVstSummDate As Date
        ''' <summary>"T" text, "N" number, "D" date; "" for a field that gives nothing to save.</summary>
        Public Property textmode As String = ""
    End Class
End Namespace
