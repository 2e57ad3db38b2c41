Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' The PostgreSQL database of the EMR (connection string EMR). Values are passed as parameters
    ''' @p0, @p1 ... in the order given.
    ''' </summary>
    Public Class DataAccess

        Public Shared Function OpenConnection() As NpgsqlConnection
            Dim _con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            _con.Open()
            Return _con
        End Function

        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim _dt As New DataTable
            Using _con As NpgsqlConnection = OpenConnection(), _adapter As New NpgsqlDataAdapter(CreateCommand(_con, Nothing, sql, values))
                _adapter.Fill(_dt)
            End Using
            Return _dt
        End Function

        Public Shared Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using _con As NpgsqlConnection = OpenConnection()
                Return CreateCommand(_con, Nothing, sql, values).ExecuteNonQuery()
            End Using
        End Function

        Public Shared Function CreateCommand(ByVal con As NpgsqlConnection, ByVal trans As NpgsqlTransaction, ByVal sql As String, ByVal ParamArray values() As Object) As NpgsqlCommand
            Dim _cmd As New NpgsqlCommand(sql, con, trans)
            For i = 0 To values.Length - 1
                _cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return _cmd
        End Function

        ''' <summary>
        ''' A column name as a quoted identifier. The page names columns in upper case; the tables
        ''' hold them in lower case.
        ''' </summary>
        Public Shared Function QuoteColumn(ByVal name As String) As String
            Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
        End Function

        ''' <summary>
        ''' The pages double single quotes for SQL literals; with parameters the text is stored as typed.
        ''' </summary>
        Public Shared Function UnDouble(ByVal text As String) As String
            Return (text & "").Replace("''", "'")
        End Function
    End Class
End Namespace
