Imports System.IO

''' <summary>
''' The balance check report job: ZanCheck's steps in its order (its own signature holds a WPF
''' Window, which can't load here), then the report it writes.
''' </summary>
Public Class ReportTests
    Inherits Ledger

    ''' <summary>
    ''' The master reads must return 1, but any list read passes unless it returns -1. The Finally
    ''' block drops the three work tables even when an assert fails. A second MergeK76 on the same
    ''' connection returns -1, as SqlTests shows.
    ''' </summary>
    Friend Shared Sub RunZanCheck(ByVal month As Integer)
        KrZanCheck.SyoriMon = month
        Assert.Equal(1, KrZanCheck.GetKF04())
        Assert.Equal(1, KrZanCheck.GetKF02())
        Assert.NotEqual(-1, KrZanCheck.GetZanList())
        Assert.NotEqual(-1, KrZanCheck.GetKOJNYU())
        Try
            Assert.Equal(1, KrZanCheck.MergeK76(0))
            Assert.Equal(1, KrZanCheck.MakeMot())
            Assert.Equal(1, KrZanCheck.MakeKOJKAM())
            Assert.NotEqual(-1, KrZanCheck.GetKOJLIST())
            Assert.NotEqual(-1, KrZanCheck.GetKOJUKE())
            Assert.NotEqual(-1, KrZanCheck.GetKOJYOS())
            Assert.Equal(1, KrZanCheck.MakeKOJLIST())
            Assert.True(KrZanCheck.XlsPrintMain())
        Finally
            KrZanCheck.DropKOJKAM()
            KrZanCheck.DropMOT()
            KrZanCheck.DropKF76()
        End Try
    End Sub

    ''' <summary>
    ''' The report is read from STR_SAVE_NAME plus ".csv", resolved against the current directory.
    ''' </summary>
    Friend Shared Function ReportLines() As String()
        Return File.ReadAllLines(KrZanCheck.STR_SAVE_NAME & ".csv")
    End Function

    <Fact>
    Public Sub ZanCheck_PrintsPassedAndFailedChecksFromTheLedger()
        ' Fixed accounts are mapped to 9001 and up, so none of them is 1100 or 4110. The cash and
        ' sales pair balances for CheckA. CheckE then fails with 1000 on the ledger side, 0 from
        ' projects and a difference of 1000. The first line combines page 1, KF05's 202404 for
        ' month 1, and the company name.
        Add("kei.KF02", "会社名", "山田建設")
        Add("kei.KF05", "処理月数", 1, "年月", 202404)
        For Each no As Integer In {1, 2, 3, 4, 6, 7, 13}
            Add("kei.KF04", "固定科目No", no, "内部科目コード", 9000 + no)
        Next
        Add("kei.KF10", "内部科目コード", 1100, "科目コード", 110, "科目名", "現金", "貸借区分", 1)
        Add("kei.KF10", "内部科目コード", 4110, "科目コード", 411, "科目名", "完成工事高", "貸借区分", 2, "工事入力区分", 5)
        ' Sales of 1,000 in cash with no project: the ledger balances, but no project carries them.
        Add("kei.KF76", "データ区分", 50, "月数", 1, "伝票No", 1, "伝票日付", 20240410, "削除FLG", 1,
            "借方科目コード", 1100, "借方金額", 1000, "貸方科目コード", 4110, "貸方金額", 1000)

        RunZanCheck(1)

        Dim lines As String() = ReportLines()
        Assert.Equal("1,2024年04月分,山田建設", lines(0))
        Assert.Equal("◆　貸借／損益　損益チェック,○,,,", lines(1))
        Assert.Contains("◆　完成工事高チェック,×,【　科　目　】,【　工　事　】,", lines)
        Assert.Contains(",,完成工事高,1000,,0,1000,", lines)
        Assert.Equal(1, KrZanCheck.f_iRetFlg)
    End Sub

    <Fact>
    Public Sub XlsPrintMain_RepeatsTheHeaderOnEachPage_AndSkipsARowWhereTheCheckChanges()
        ' Month 0 prints 期首残 in the header instead of a year-month. The company name comes from
        ' f_dtbKF02, filled here directly instead of through GetKF02.
        KrZanCheck.SyoriMon = 0
        KrZanCheck.f_dtbKF02 = New DataTable
        KrZanCheck.f_dtbKF02.Columns.Add("会社名")
        KrZanCheck.f_dtbKF02.Rows.Add("山田建設")
        KrZanCheck.m_pPrtMeisai.Add(New clsPrtMaisai With {.iKbn = 0, .pCheckKomoku = "a"})
        For i As Integer = 1 To 45
            KrZanCheck.m_pPrtMeisai.Add(New clsPrtMaisai With {.iKbn = 1, .pCheckKomoku = "b" & i})
        Next

        Assert.True(KrZanCheck.XlsPrintMain())

        ' A page holds 40 rows: "a", a skipped row, then b1 to b38; b39 starts page 2.
        Dim lines As String() = ReportLines()
        ' Page 1 is the header, "a" and b1 to b38, 40 lines in all. The skipped row takes a row of
        ' the page but writes no line to the file. Page 2 is its header and b39 to b45, 8 lines,
        ' giving 40 + 8 = 48.
        Assert.Equal(48, lines.Length)
        Assert.Equal({"1,期首残,山田建設", "a,,,,", "b1,,,,"}, lines.Take(3))
        Assert.Equal({"b38,,,,", "2,期首残,山田建設", "b39,,,,"}, lines.Skip(39).Take(3))
    End Sub
End Class
