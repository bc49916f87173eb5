' The host's part, as the accounting program calls LANNEDEX at period end:
'   Example <month> <startYmd> <endYmd>   the whole period check (ChkLRKingaku), with its dialogs
'   Example <month>                       the balance check report alone (ZanCheck, always printed)
Module Program
    <STAThread>
    Sub Main(ByVal args() As String)
        ' The connection setting: the server holding the kei and com schemas.
        If Environment.GetEnvironmentVariable("LANNEDEX_SERVER") Is Nothing Then
            Environment.SetEnvironmentVariable("LANNEDEX_SERVER", "Host=localhost;Username=postgres;Database=lannedex")
        End If

        Dim month As Integer = CInt(args(0))
        If args.Length >= 3 Then
            LANNEDEX.KrZanCheck.ChkLRKingaku(Nothing, month, CInt(args(1)), CInt(args(2)), 1)
        Else
            Dim iRetErr As Integer
            Console.WriteLine("ZanCheck returned {0}", LANNEDEX.KrZanCheck.ZanCheck(Nothing, month, 0, iRetErr))
        End If
    End Sub
End Module
