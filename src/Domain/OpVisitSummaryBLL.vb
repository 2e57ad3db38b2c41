Imports Cylaza.Mediware.CAS.Core
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>Outpatient visit summary: one row per patient, visit and doctor, a column per section.</summary>
    Public Class OpVisitSummaryBLL

        ''' <summary>
        ''' The department's visit summary template columns in display order. The page passes "" for
        ''' the other three; nothing narrows on them.
        ''' </summary>
        Public Function GetOpSumTemp(ByVal dpCode As String, ByVal description As String, ByVal mode As String, ByVal ctrlType As String) As DataTable
            Return DataAccess.GetDataTable("SELECT otc_slno, otc_displaydesc, otc_ctrltype, otc_texttype, otc_dbcolumnname FROM op_summary_template_column" &
                                           " WHERE dp_code = @p0 ORDER BY otc_order, otc_slno", dpCode & "")
        End Function

        Public Function GetOpvisitSummary(ByVal ptNo As String, ByVal visitNo As String, ByVal doCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT * FROM op_visit_summary WHERE pt_no = @p0 AND visit_no = @p1 AND do_code = @p2", ptNo & "", visitNo & "", doCode & "")
        End Function

        ''' <summary>
        ''' Adds or updates the visit's summary, each item into its column: "N" as a number, "D" as a
        ''' date, else as text. False when the database refused.
        ''' </summary>
        Public Function SaveEditOpVisitSummary(ByVal items As List(Of OpVisitSummaryDTO), ByVal ptNo As String, ByVal visitNo As String, ByVal doCode As String) As Boolean
            Try
                Using _con As NpgsqlConnection = DataAccess.OpenConnection(), _trans As NpgsqlTransaction = _con.BeginTransaction()
                    DataAccess.CreateCommand(_con, _trans, "INSERT INTO op_visit_summary (pt_no, visit_no, do_code) VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING",
                                             ptNo & "", visitNo & "", doCode & "").ExecuteNonQuery()
                    For Each _item As OpVisitSummaryDTO In items
                        Dim _value As Object = DataAccess.UnDouble(_item.OpVstSummText)
                        If _item.textmode = "N" Then
                            _value = CDec(Val(_item.OpVstSummText))
                        ElseIf _item.textmode = "D" Then
                            _value = _item.OpVstSummDate.Date
                        End If
                        DataAccess.CreateCommand(_con, _trans, "UPDATE op_visit_summary SET " & DataAccess.QuoteColumn(_item.ColumnName) & " = @p3 WHERE pt_no = @p0 AND visit_no = @p1 AND do_code = @p2",
                                                 ptNo & "", visitNo & "", doCode & "", _value).ExecuteNonQuery()
                    Next
                    _trans.Commit()
                End Using
                Return True
            Catch ex As NpgsqlException
                Dim _gen As New GenFunction
                _gen.AddToLogFile("Method : SaveEditOpVisitSummary , Exception: " & ex.Message, ex, ptNo, visitNo)
                Return False
            End Try
        End Function
    End Class
End Namespace
