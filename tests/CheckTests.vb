''' <summary>
''' Checks A-F on the lists that ZanCheck's steps fill: the ○ header alone when a check passes;
''' the × header, its detail rows and one more failure counted when it fails.
''' </summary>
Public Class CheckTests
    Inherits Ledger

    ''' <summary>
    ''' Rows joins each printed row's eight fields with "|": check item, mark, name 1, amount 1,
    ''' name 2, amount 2, difference and note. A passing check therefore reads header, "○" and six
    ''' empty fields.
    ''' </summary>
    Private Shared Function Rows() As String()
        Return KrZanCheck.m_pPrtMeisai.ConvertAll(Function(p) String.Join("|", p.pCheckKomoku, p.pKekka, p.pName1, p.sKin1, p.pName2, p.sKin2, p.sSagaku, p.pBiko)).ToArray()
    End Function

    ''' <summary>
    ''' The single value `other` goes into dHoj, dKanKin, dMisKin and dZenMisyu at once. Each check
    ''' then compares dKam with whichever of these it reads. tsKbn defaults to 1 and hoj to 0.
    ''' </summary>
    Private Shared Sub AddZan(ByVal code As Integer, ByVal name As String, ByVal kind As Integer, ByVal kam As Decimal,
                              Optional ByVal other As Decimal = 0, Optional ByVal tsKbn As Integer = 1, Optional ByVal hoj As Integer = 0)
        KrZanCheck.m_pZan.Add(New clsZAN With {.sNaiKmkCd = code, .pKmkNm = name, .cKojiInKbn = kind, .dKam = kam, .cTsKbn = tsKbn,
                                               .cHoj = hoj, .dHoj = other, .dKanKin = other, .dMisKin = other, .dZenMisyu = other})
    End Sub

    ''' <summary>
    ''' The printed list is cleared first because each check appends to m_pPrtMeisai. The check must
    ''' return 1, print exactly its header row, and leave f_iRetFlg at the 0 that Ledger sets.
    ''' </summary>
    Private Shared Sub Passes(ByVal check As Func(Of Integer), ByVal header As String)
        KrZanCheck.m_pPrtMeisai.Clear()
        Assert.Equal(1, check())
        Assert.Equal({header & "|○||||||"}, Rows())
        Assert.Equal(0, KrZanCheck.f_iRetFlg)
    End Sub

    ''' <summary>
    ''' Each test calls Fails once, after Passes has left f_iRetFlg at 0. So the asserted 1 is the
    ''' one failure this check adds.
    ''' </summary>
    Private Shared Sub Fails(ByVal check As Func(Of Integer), ByVal ParamArray expected() As String)
        KrZanCheck.m_pPrtMeisai.Clear()
        Assert.Equal(1, check())
        Assert.Equal(expected, Rows())
        Assert.Equal(1, KrZanCheck.f_iRetFlg)
    End Sub

    <Fact>
    Public Sub CheckA_LeavesOutFixedAccount13_AndShowsBothStatementsWhenTheyDiffer()
        ' Fixed account 13 is set to 9350, and the 9350 row is then left out of the second
        ' statement. With that, cash gives 400 on one side (tsKbn 1), 5110 gives 400 on the other
        ' (tsKbn 2), and the check passes. Adding 9360 makes the second side 470, so the
        ' difference is 400 - 470 = -70.
        KrZanCheck.f_sKotei(13) = 9350
        AddZan(1100, "現金", 0, 400)
        AddZan(5110, "材料費", 0, 400, tsKbn:=2)
        AddZan(9350, "当期利益", 0, 70, tsKbn:=2)
        Passes(AddressOf KrZanCheck.CheckA, "◆　貸借／損益　損益チェック")

        AddZan(9360, "雑損失", 0, 70, tsKbn:=2)
        Fails(AddressOf KrZanCheck.CheckA, "◆　貸借／損益　損益チェック|×|【貸借対照表】|400|【損益計算書】|470|-70|")
    End Sub

    <Fact>
    Public Sub CheckB_ListsEachSubAccountMismatch()
        ' Only rows with hoj 1 are compared with their sub-account total. The 1220 row (hoj 0) is
        ' never listed, even though 100 differs from 0. In the failing case the differences are
        ' 500 - 480 = 20 and 200 - 250 = -50, both listed under one × header.
        AddZan(1210, "売掛金", 0, 300, 300, hoj:=1)
        AddZan(1220, "前払金", 0, 100, 0)
        Passes(AddressOf KrZanCheck.CheckB, "◆　補助内訳残高チェック")

        AddZan(1230, "貸付金", 0, 500, 480, hoj:=1)
        AddZan(2110, "買掛金", 0, 200, 250, hoj:=1)
        Fails(AddressOf KrZanCheck.CheckB,
              "◆　補助内訳残高チェック|×|【　科　目　】||【　補　助　】|||",
              "||貸付金|500||480|20|",
              "||買掛金|200||250|-50|")
    End Sub

    <Fact>
    Public Sub CheckC_ListsTheInProgressAccountsInTheCostRange_AndTheirTotal()
        ' Fixed accounts 6 and 7 set the range 5100 to 5199, so 5300 and its 100 fall outside. The
        ' in-range sums are 500 + 300 = 800, matching the 800 on the kind-2 row 1300. That row is
        ' m_pZan(3), the fourth added; raising it to 900 gives a total row of 900 against 800 with
        ' a difference of 100.
        KrZanCheck.f_sKotei(6) = 5100
        KrZanCheck.f_sKotei(7) = 5199
        AddZan(5110, "材料費", 3, 0, 500)
        AddZan(5120, "労務費", 3, 0, 300)
        AddZan(5300, "販売費", 3, 0, 100)
        AddZan(1300, "未成工事支出金", 2, 800)
        Passes(AddressOf KrZanCheck.CheckC, "◆　未成工事支出金チェック")

        KrZanCheck.m_pZan(3).dKam = 900
        Fails(AddressOf KrZanCheck.CheckC,
              "◆　未成工事支出金チェック|×|【　科　目　】||【　工　事　】|||",
              "||未成工事支出金|900|材料費|500||",
              "||||労務費|300||",
              "||■　合　計　■|900||800|100|")
    End Sub

    <Fact>
    Public Sub CheckD_ListsEveryCostAccountInTheRange_AndTheTotal()
        ' Every in-range account is listed once the check fails, including 材料費 with a difference
        ' of 0. 5300 stays out even though 100 differs from 0. The totals are 500 + 300 = 800 and
        ' 500 + 250 = 750, a difference of 50.
        KrZanCheck.f_sKotei(6) = 5100
        KrZanCheck.f_sKotei(7) = 5199
        AddZan(5110, "材料費", 3, 500, 500)
        AddZan(5300, "販売費", 3, 100, 0)
        Passes(AddressOf KrZanCheck.CheckD, "◆　完成工事原価チェック")

        AddZan(5120, "労務費", 3, 300, 250)
        Fails(AddressOf KrZanCheck.CheckD,
              "◆　完成工事原価チェック|×|【　科　目　】||【　工　事　】|||",
              "||材料費|500||500|0|",
              "||労務費|300||250|50|",
              "||■　合　計　■|800||750|50|")
    End Sub

    <Fact>
    Public Sub CheckE_ListsOnlyTheSalesAccountsThatDiffer()
        ' Unlike CheckD, only differing kind-5 rows are listed and no total row follows. 200 - 150
        ' gives 50.
        AddZan(4110, "完成工事高", 5, 1000, 1000)
        Passes(AddressOf KrZanCheck.CheckE, "◆　完成工事高チェック")

        AddZan(4120, "兼業売上高", 5, 200, 150)
        Fails(AddressOf KrZanCheck.CheckE,
              "◆　完成工事高チェック|×|【　科　目　】||【　工　事　】|||",
              "||兼業売上高|200||150|50|")
    End Sub

    <Fact>
    Public Sub CheckF_ListsTheReceivablesAgainstTheProjectLedgers_WithTheSideBusinessNote()
        ' Fixed accounts 3 and 4 name the two receivable rows 1200 and 1210. The 1210 row is
        ' compared with project 1001's dKinM for month 1, which is 80. The 1200 row is compared
        ' with an amount worked from dKansei 1000 and the receipts 300 and 400, which here comes
        ' to 500.
        KrZanCheck.SyoriMon = 1
        KrZanCheck.f_sKotei(3) = 1200
        KrZanCheck.f_sKotei(4) = 1210
        Dim nyu As New clsKOJNYU With {.lKojiCd = 1001, .dKansei = 1000}
        nyu(0) = 300
        nyu(1) = 400
        KrZanCheck.m_pKojNyu.Add(nyu)
        Dim nyuM As New clsKOJNYU With {.lKojiCd = 1001}
        nyuM.dKinM(1) = 80
        KrZanCheck.m_pKojNyuM.Add(nyuM)
        AddZan(1200, "完成工事未収入金", 4, 500, 200)
        AddZan(1210, "未成工事未収入金", 4, 80, 0)
        Passes(AddressOf KrZanCheck.CheckF, "◆　工事未収入金チェック")

        ' Side-business receipts of 50 and tax of 5 lower the expected credit to 445.
        KrZanCheck.m_pKojList.Add(New clsKOJLIST With {.lKojiCd = 2001, .dKanUke = 50, .dKanZei = 5})
        ' m_pZan(0) is the 1200 row. After the side-business figures are added it must be 445 to
        ' pass; the note "50＋5＝55" appears only on that row's detail line.
        KrZanCheck.m_pZan(0).dKam = 445
        Passes(AddressOf KrZanCheck.CheckF, "◆　工事未収入金チェック")

        KrZanCheck.m_pZan(0).dKam = 450
        KrZanCheck.m_pZan(1).dKam = 100
        Fails(AddressOf KrZanCheck.CheckF,
              "◆　工事未収入金チェック|×|【　科　目　】||【　工　事　】|||",
              "||完成工事未収入金|450||445|5|兼業売上高：50＋5＝55",
              "||未成工事未収入金|100||80|20|")
    End Sub
End Class
