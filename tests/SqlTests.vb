''' <summary>
''' The SQL steps of ZanCheck on the schema's tables: the balances per account, the project
''' receipts per month, and the error results that stop or skip a run.
''' </summary>
Public Class SqlTests
    Inherits Ledger

    ''' <summary>
    ''' Each slip puts the same amount on the debit and credit sides. Any extra column/value pairs
    ''' are appended to fill project or sub-account codes.
    ''' </summary>
    Private Shared Sub Slip(ByVal month As Integer, ByVal debit As Integer, ByVal credit As Integer, ByVal amount As Decimal, ParamArray ByVal more() As Object)
        Add("kei.KF76", {"データ区分", 50, "月数", month, "削除FLG", 1, "借方科目コード", debit, "借方金額", amount,
                         "貸方科目コード", credit, "貸方金額", amount}.Concat(more).ToArray())
    End Sub

    ''' <summary>
    ''' Account 1100 is signed by its balance side: 100 + 1000 - 300 - 200 = 600, and the month-2
    ''' slip of 50 is left out for month 1. 2100 takes its 1000 credit as dKam, while sub-account 7
    ''' gives cHoj 1 and dHoj 40 + 1000 = 1040. Of 5110's 500, the 300 with a project alone is
    ''' dKanKin. The 200 with breakdown 1300 appears as 1300's dMisKin.
    ''' </summary>
    <Fact>
    Public Sub GetZanList_SignsByBalanceSide_AndSplitsSubAccountsCompletedAndInProgress()
        Add("kei.KF10", "内部科目コード", 1100, "貸借区分", 1)
        Add("kei.KF10", "内部科目コード", 1300, "貸借区分", 1)
        Add("kei.KF10", "内部科目コード", 2100, "貸借区分", 2)
        Add("kei.KF10", "内部科目コード", 5110, "貸借区分", 1)
        Add("kei.KF12", "内部科目コード", 1100, "補助コード", 0, "期首残高", 100)
        Add("kei.KF12", "内部科目コード", 2100, "補助コード", 7, "期首残高", 40)
        Slip(1, 1100, 2100, 1000, "貸方補助コード", 7)
        Slip(1, 5110, 1100, 300, "借方工事コード", 1001)
        Slip(1, 5110, 1100, 200, "借方工事コード", 1001, "借方未成工事内訳", 1300)
        Slip(2, 5110, 1100, 50)
        KrZanCheck.SyoriMon = 1

        Assert.Equal(1, KrZanCheck.GetZanList())

        Dim zan = KrZanCheck.m_pZan.ToDictionary(Function(z) z.sNaiKmkCd)
        Assert.Equal(600D, zan(1100).dKam)
        Assert.Equal(0, zan(1100).cHoj)
        Assert.Equal(1000D, zan(2100).dKam)
        Assert.Equal(1, zan(2100).cHoj)
        Assert.Equal(1040D, zan(2100).dHoj)
        Assert.Equal(500D, zan(5110).dKam)
        Assert.Equal(300D, zan(5110).dKanKin)
        Assert.Equal(200D, zan(1300).dMisKin)
    End Sub

    <Fact>
    Public Sub GetKOJNYU_PutsEachProjectsReceiptsInTheirMonths()
        ' KF80's credit of 300 on 1200 fills nyu(0). The month-2 slip on 1200 (element 8) fills
        ' nyu(2). The month-3 slip on 2300 (element 7) goes to nyuM's dKinM(3) instead.
        Add("com.KF22", "工事コード", 1001)
        Add("kei.KF10", "内部科目コード", 1100, "貸借区分", 1)
        Add("kei.KF10", "内部科目コード", 1200, "貸借区分", 1, "工事要素区分", 8)
        Add("kei.KF10", "内部科目コード", 2300, "貸借区分", 2, "工事要素区分", 7)
        Add("kei.KF80", "工事コード", 1001, "内部科目コード", 1200, "貸方", 300)
        Slip(2, 1100, 1200, 1000, "貸方工事コード", 1001)
        Slip(3, 1100, 2300, 500, "貸方工事コード", 1001)

        Assert.Equal(1, KrZanCheck.GetKOJNYU())

        Dim nyu As clsKOJNYU = Assert.Single(KrZanCheck.m_pKojNyu)
        Assert.Equal({300D, 0D, 1000D, 0D}, Enumerable.Range(0, 4).Select(Function(i) nyu(i)))
        Dim nyuM As clsKOJNYU = Assert.Single(KrZanCheck.m_pKojNyuM)
        Assert.Equal({0D, 0D, 0D, 500D}, Enumerable.Range(0, 4).Select(Function(i) nyuM.dKinM(i)))
    End Sub

    <Fact>
    Public Sub EmptyMastersStopTheRun_AndASecondMergeOnOneConnectionFails()
        ' With empty KF04 and KF02, both reads return 2. The first merge returns 1, but a second
        ' one on the same open connection returns -1.
        Assert.Equal(2, KrZanCheck.GetKF04())
        Assert.Equal(2, KrZanCheck.GetKF02())
        Assert.Equal(1, KrZanCheck.MergeK76(0))
        Assert.Equal(-1, KrZanCheck.MergeK76(0))
    End Sub
End Class
