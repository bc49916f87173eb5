''' <summary>
''' MakeKOJLIST: each project's totals from the receipt, element and contract lists, then the
''' journalled tax that GetKariZei reads from #KF76.
''' </summary>
Public Class ProjectTests
    Inherits Ledger

    ''' <summary>
    ''' MakeKOJLIST fills this same object in m_pKojList, so each test reads its results from
    ''' _project.
    ''' </summary>
    Private ReadOnly _project As New clsKOJLIST With {.lKojiCd = 1001}

    ''' <summary>
    ''' Fixed accounts 2 and 3 map to 1510 and 1200. These are the credit and debit accounts of the
    ''' tax journal in the first test.
    ''' </summary>
    Public Sub New()
        Add("kei.KF04", "固定科目No", 2, "内部科目コード", 1510)
        Add("kei.KF04", "固定科目No", 3, "内部科目コード", 1200)
        KrZanCheck.m_pKojList.Add(_project)
    End Sub

    ''' <summary>
    ''' MergeK76 has to run before MakeKOJLIST, because the journalled tax that MakeKOJLIST needs is
    ''' read from the #KF76 that MergeK76 builds.
    ''' </summary>
    Private Sub Run(ByVal month As Integer)
        KrZanCheck.SyoriMon = month
        Assert.Equal(1, KrZanCheck.MergeK76(0))
        Assert.Equal(1, KrZanCheck.MakeKOJLIST())
    End Sub

    ''' <summary>
    ''' The element's first index selects the amount: 0 for kan and 1 for mis. month is the second
    ''' index, and the tax goes in dZei(0, month).
    ''' </summary>
    Private Sub AddElement(ByVal kbn As Integer, ByVal month As Integer, ByVal kan As Decimal, ByVal mis As Decimal, Optional ByVal zei As Decimal = 0)
        Dim yos As New clsKOJYOS With {.lKojiCd = 1001, .cKojiYosoKbn = kbn}
        yos(0, month) = kan
        yos(1, month) = mis
        yos.dZei(0, month) = zei
        KrZanCheck.m_pKojYos.Add(yos)
    End Sub

    <Fact>
    Public Sub MakeKOJLIST_AddsTheJournalledTaxToTheReceiptsTax()
        ' Class 9 carries the receipts, 20,000 with 2,000 tax. The 3,000 journalled for project
        ' 1001 makes dKanZei 2,000 + 3,000 = 5,000.
        AddElement(9, 1, 20000, 0, 2000)
        ' 3,000 of tax journalled from fixed account 2 to fixed account 3 for the project.
        Add("kei.KF76", "データ区分", 50, "月数", 1, "削除FLG", 1, "借方科目コード", 1200, "借方工事コード", 1001,
            "借方金額", 3000, "貸方科目コード", 1510, "貸方金額", 3000)

        Run(1)

        Assert.Equal(20000D, _project.dKanUke)
        Assert.Equal(5000D, _project.dKanZei)
    End Sub

    <Fact>
    Public Sub MakeKOJLIST_SortsElementClassesUpToTheMonth_AndLeavesNoContractUnfinishedAtZero()
        ' Classes 1 to 6 add up to 100 + 200 + ... + 600 = 2,100 in dKanGen. Class 9's 700 goes to
        ' dKanUke, class 4's 400 to dKanGai, and classes 5 and 6 give 500 + 600 = 1,100 and 50 +
        ' 60 = 110. The month-3 amounts of 99999 must stay out because the run is for month 2.
        ' With no contract, dMisUke and dMisZei stay 0.
        Dim kbn As Integer() = {1, 2, 3, 4, 5, 6, 9}
        For i As Integer = 0 To kbn.Length - 1
            AddElement(kbn(i), 2, 100 * (i + 1), 10 * (i + 1))
            AddElement(kbn(i), 3, 99999, 99999)
        Next

        Run(2)

        Assert.Equal(300D, _project.dKanZai)
        Assert.Equal(30D, _project.dMisZai)
        Assert.Equal(300D, _project.dKanRou)
        Assert.Equal(400D, _project.dKanGai)
        Assert.Equal(1100D, _project.dKanKei)
        Assert.Equal(110D, _project.dMisKei)
        Assert.Equal(2100D, _project.dKanGen)
        Assert.Equal(700D, _project.dKanUke)
        Assert.Equal(0D, _project.dMisUke)
        Assert.Equal(0D, _project.dMisZei)
    End Sub

    <Fact>
    Public Sub MakeKOJLIST_TakesUnfinishedSalesAndProgressFromTheMonthsRate()
        ' The contract is 1,000,000 with an expected cost of 800,000, and the receipts are
        ' 400,000. dMisUke is 1,000,000 - 400,000 = 600,000. The rate 250 gives dMisSinP 25, and
        ' the asserted dMisDek fits 600,000 × 25% = 150,000.
        Dim contract As New clsKOJUKE With {.lKojiCd = 1001}
        contract(0) = 1000000
        contract.dYos(0) = 800000
        KrZanCheck.m_pKojUke.Add(contract)
        AddElement(9, 1, 400000, 0)
        _project(1) = 250

        Run(1)

        Assert.Equal(600000D, _project.dMisUke)
        Assert.Equal(150000D, _project.dMisDek)
        Assert.Equal(25D, _project.dMisSinP)
        ' 400,000 of 1,000,000 received is 40% of the 800,000 expected.
        Assert.Equal(320000D, _project.dKanJks)
    End Sub
End Class
