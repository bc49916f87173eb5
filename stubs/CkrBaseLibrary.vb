' Stand-in for CKRBASELIBRARY, the maker's base library: connection settings, value conversion,
' messages and the period and project look-ups that the checks call.
Imports System.Windows

Namespace CKRBASELIBRARY

    ''' <summary>
    ''' The two databases, Kei (accounting) and Com (common), are two schemas of one PostgreSQL
    ''' database. The server part comes from the LANNEDEX_SERVER setting (an environment
    ''' variable, e.g. Host=...;Port=...;Username=...;Database=...); the schema names from
    ''' LANNEDEX_KEI and LANNEDEX_COM, kei and com unless set.
    ''' </summary>
    Public Class CKRConnectionInfo
        Public Shared ReadOnly Property InitialDatabaseKei As String
            Get
                Return If(Environment.GetEnvironmentVariable("LANNEDEX_KEI"), "kei")
            End Get
        End Property

        Public Shared ReadOnly Property InitialDatabaseCom As String
            Get
                Return If(Environment.GetEnvironmentVariable("LANNEDEX_COM"), "com")
            End Get
        End Property

        Public Shared ReadOnly Property ConnectionStringKei As String
            Get
                Return ForSchema(InitialDatabaseKei)
            End Get
        End Property

        Public Shared ReadOnly Property ConnectionStringCom As String
            Get
                Return ForSchema(InitialDatabaseCom)
            End Get
        End Property

        ' Each connection resolves unqualified tables in its own database.
        Private Shared Function ForSchema(ByVal schema As String) As String
            Return Environment.GetEnvironmentVariable("LANNEDEX_SERVER") & ";Search Path=" & schema
        End Function
    End Class

    Public Module CkrFunc
        Public Function CnvCInt(ByVal value As Object, ByVal defaultValue As Integer) As Integer
            Return Cnv(value, defaultValue, Function(v) CInt(v))
        End Function

        Public Function CnvCDec(ByVal value As Object, ByVal defaultValue As Decimal) As Decimal
            Return Cnv(value, defaultValue, Function(v) CDec(v))
        End Function

        Public Function CnvCStr(ByVal value As Object, ByVal defaultValue As String) As String
            Return Cnv(value, defaultValue, Function(v) CStr(v))
        End Function

        ' The converted value, or the default for Nothing, DBNull or a value that doesn't convert.
        Private Function Cnv(Of T)(ByVal value As Object, ByVal defaultValue As T, ByVal convert As Func(Of Object, T)) As T
            Try
                Return If(value Is Nothing OrElse IsDBNull(value), defaultValue, convert(value))
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function
    End Module

    Public Class CkrMessage
        Public Shared Sub ShowInfomation(ByVal text As String)
            MessageBox.Show(text, "", MessageBoxButton.OK, MessageBoxImage.Information)
        End Sub

        Public Shared Sub ShowErrorMessage(ByVal ex As Exception, Optional ByVal caption As String = "")
            MessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Sub
    End Class

    Public Class CkrCmn
        Public Enum KrsEnm
            ''' <summary>Registered at or before the processing month.</summary>
            KRS_ZENKIKOJI
            ''' <summary>Registered after the processing month, or not registered at all.</summary>
            KRS_MITOUROKUKOJI
        End Enum
    End Class

    Public Class CkrDefinition
        Public Enum ENM_PRINT_MODE
            PRINT
            PREVIEW
        End Enum
    End Class

    Public Class CkrCmnFunc
        Public Enum ENM_MAKESHORIYM_MODE
            iYYYYMM_Kanji
        End Enum

        ''' <summary>
        ''' KF05's 年月 (yyyymm) of the processing month, as yyyy年MM月.
        ''' </summary>
        Public Shared Function MakeShoriYmString(ByVal month As Integer, ByVal mode As ENM_MAKESHORIYM_MODE) As String
            Dim ym As Integer = CnvCInt(Scalar(CKRConnectionInfo.ConnectionStringKei, "SELECT 年月 FROM KF05 WHERE 処理月数 = @p", month), 0)
            Return String.Format("{0:D4}年{1:D2}月", ym \ 100, ym Mod 100)
        End Function

        Public Shared Function KojDecision(ByVal month As Integer, ByVal kojiCd As Integer) As CkrCmn.KrsEnm
            Dim entry As Object = Scalar(CKRConnectionInfo.ConnectionStringCom, "SELECT 登録月数 FROM KF22 WHERE 工事コード = @p", kojiCd)
            If entry IsNot Nothing AndAlso Not IsDBNull(entry) AndAlso CInt(entry) <= month Then
                Return CkrCmn.KrsEnm.KRS_ZENKIKOJI
            End If
            Return CkrCmn.KrsEnm.KRS_MITOUROKUKOJI
        End Function

        Private Shared Function Scalar(ByVal connectionString As String, ByVal sql As String, ByVal value As Integer) As Object
            Using con As New Npgsql.NpgsqlConnection(connectionString)
                con.Open()
                Using cmd As New Npgsql.NpgsqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("p", value)
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function
    End Class

End Namespace
