' Stand-in for COMLIBRARY.DataConnection, the maker's data layer over SQL Server. Here it runs
' the same SQL on PostgreSQL through Npgsql, rewriting the few SQL Server forms the code uses.
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace COMLIBRARY

    Public Class DataConnection
        Private ReadOnly _connectionString As String
        ' One session while open, so the #tables made by one call are there for the next.
        Private _connection As NpgsqlConnection

        Public Sub New(ByVal connectionString As String)
            _connectionString = connectionString
        End Sub

        Public Sub Open()
            If _connection Is Nothing Then
                _connection = New NpgsqlConnection(_connectionString)
                _connection.Open()
            End If
        End Sub

        Public Sub Close()
            If _connection IsNot Nothing Then
                _connection.Dispose()
                _connection = Nothing
            End If
        End Sub

        Public Function ExecuteNonQuery(ByVal sql As String) As Integer
            Return Run(sql, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        ''' <summary>
        ''' The rows with their column types; the flag asks for the schema, which a filled table
        ''' always carries here.
        ''' </summary>
        Public Function GetTableSchema(ByVal sql As String, ByVal withSchema As Boolean) As DataTable
            Return GetDataTable(sql)
        End Function

        Public Function GetDataTable(ByVal sql As String) As DataTable
            Return Run(sql, Function(cmd)
                                Dim table As New DataTable
                                Using adapter As New NpgsqlDataAdapter(cmd)
                                    adapter.Fill(table)
                                End Using
                                Return table
                            End Function)
        End Function

        ''' <summary>
        ''' The first column of the first row, Nothing when there is no row.
        ''' </summary>
        Public Function ExecuteScaler(ByVal sql As String) As Object
            Return Run(sql, Function(cmd) cmd.ExecuteScalar())
        End Function

        ' A call made while closed opens for that call and closes after, as a data adapter does.
        Private Function Run(Of T)(ByVal sql As String, ByVal work As Func(Of NpgsqlCommand, T)) As T
            Dim openedHere As Boolean = _connection Is Nothing
            Open()
            Try
                Using cmd As New NpgsqlCommand(ToPostgres(sql), _connection)
                    Return work(cmd)
                End Using
            Finally
                If openedHere Then Close()
            End Try
        End Function

        ''' <summary>
        ''' #name becomes the temp table "#name" (made by SELECT ... INTO TEMP), ISNULL becomes
        ''' COALESCE and db.dbo.table becomes the schema-qualified db.table.
        ''' </summary>
        Private Shared Function ToPostgres(ByVal sql As String) As String
            sql = Regex.Replace(sql, "#(\w+)", """#$1""")
            sql = Regex.Replace(sql, "(?<!\bINSERT\s+)\bINTO(\s+)""#", "INTO TEMP$1""#", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\bISNULL\s*\(", "COALESCE(", RegexOptions.IgnoreCase)
            Return Regex.Replace(sql, "\b(\w+)\.dbo\.", "$1.", RegexOptions.IgnoreCase)
        End Function
    End Class

End Namespace
