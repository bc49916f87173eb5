Imports System.IO
Imports Npgsql

' KrZanCheck keeps its state in Shared fields, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts on the two schemas made anew from the shipped schema files, connected as
''' ZanCheck connects, with empty lists, and loads its own rows with Add.
''' </summary>
Public MustInherit Class Ledger
    Implements IDisposable

    ''' <summary>
    ''' Both schemas are dropped with CASCADE and rebuilt from Database/kei.sql and com.sql in the
    ''' output folder. search_path is set in the same batch, so each file's unqualified names land
    ''' in its own schema. xUnit builds a new instance for each test. This constructor therefore
    ''' also opens KrZanCheck's two connections and replaces or clears every shared list, f_sKotei
    ''' and f_iRetFlg, so nothing carries over from the test before.
    ''' </summary>
    Protected Sub New()
        Exec("DROP SCHEMA IF EXISTS kei, com CASCADE; CREATE SCHEMA kei; CREATE SCHEMA com;")
        For Each schema As String In {"kei", "com"}
            Exec($"SET search_path = {schema};" & File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Database", schema & ".sql")))
        Next
        KrZanCheck.f_clsConKei = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringKei)
        KrZanCheck.f_clsConCom = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringCom)
        KrZanCheck.f_clsConKei.Open()
        KrZanCheck.f_clsConCom.Open()
        KrZanCheck.m_pZan = New List(Of clsZAN)
        KrZanCheck.m_pKojNyu = New List(Of clsKOJNYU)
        KrZanCheck.m_pKojNyuM = New List(Of clsKOJNYU)
        KrZanCheck.m_pKojList = New List(Of clsKOJLIST)
        KrZanCheck.m_pKojUke = New List(Of clsKOJUKE)
        KrZanCheck.m_pKojYos = New List(Of clsKOJYOS)
        KrZanCheck.m_pPrtMeisai = New List(Of clsPrtMaisai)
        Array.Clear(KrZanCheck.f_sKotei)
        KrZanCheck.f_iRetFlg = 0
    End Sub

    ''' <summary>
    ''' xUnit calls this after each test. It closes the two connections that the constructor opened,
    ''' including any work tables still held on them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        KrZanCheck.f_clsConKei.Close()
        KrZanCheck.f_clsConCom.Close()
    End Sub

    ''' <summary>
    ''' Adds one row to schema.table from column/value pairs; the numeric columns not named are 0.
    ''' </summary>
    Protected Shared Sub Add(ByVal table As String, ParamArray ByVal pairs() As Object)
        ' The table must be written as schema.table; a name without a dot fails at parts(1). The
        ' lower-cased parts are used only for the catalog lookup, while the INSERT below uses
        ' table exactly as given.
        Dim parts As String() = table.ToLowerInvariant().Split("."c)
        Dim given As New Dictionary(Of String, Object)
        ' Arguments alternate name and value. An odd count fails at pairs(i + 1), and a repeated
        ' name keeps its last value.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            given(CStr(pairs(i)).ToLowerInvariant()) = pairs(i + 1)
        Next
        Using con As New NpgsqlConnection(Environment.GetEnvironmentVariable("LANNEDEX_SERVER"))
            con.Open()
            Dim columns As New List(Of String)
            Using cmd As New NpgsqlCommand("SELECT column_name, data_type FROM information_schema.columns WHERE table_schema = @s AND table_name = @t ORDER BY ordinal_position", con)
                cmd.Parameters.AddWithValue("s", parts(0))
                cmd.Parameters.AddWithValue("t", parts(1))
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        columns.Add(reader.GetString(0))
                        ' Every column that is not named and is not character varying gets 0,
                        ' whatever its type. Unnamed text columns are left to the table's default.
                        If Not given.ContainsKey(reader.GetString(0)) AndAlso reader.GetString(1) <> "character varying" Then given(reader.GetString(0)) = 0
                    End While
                End Using
            End Using
            ' This keeps the table's column order and drops names that are not in the table
            ' without an error. For example, passing "x", 1 for a table with no column x simply
            ' inserts nothing for it.
            columns = columns.FindAll(Function(c) given.ContainsKey(c))
            ' Parameters are named p0, p1 and so on by each column's position in the filtered
            ' list, and the same index names each value below.
            Using cmd As New NpgsqlCommand($"INSERT INTO {table} ({String.Join(",", columns)}) VALUES ({String.Join(",", columns.ConvertAll(Function(c) "@p" & columns.IndexOf(c)))})", con)
                For Each c As String In columns
                    cmd.Parameters.AddWithValue("p" & columns.IndexOf(c), given(c))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each call opens its own connection from LANNEDEX_SERVER and runs the whole string, several
    ''' statements included, as one command.
    ''' </summary>
    Private Shared Sub Exec(ByVal sql As String)
        Using con As New NpgsqlConnection(Environment.GetEnvironmentVariable("LANNEDEX_SERVER"))
            con.Open()
            Using cmd As New NpgsqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
