' Reconciles the ledger's construction receivables against totals rebuilt from the construction
' ledgers, and appends the outcome as report rows to m_pPrtMeisai. CheckF first sums
' completed-transfer and untransferred amounts over months 0 to SyoriMon. It then totals ledger
' credits and prior receivables for rows with cKojiInKbn 4, and deducts side-business sales plus
' tax taken from m_pKojList. Once these totals are built, one summary row is added. Only when they
' differ does it increment f_iRetFlg and add a detail row per ledger account whose code matches
' f_sKotei(3) or f_sKotei(4).
Option Strict Off
Option Explicit On

Partial Public Class KrZanCheck

    ''' <summary>
    ''' Returns 1 both when the check passes and when it fails; a failure shows only through
    ''' f_iRetFlg and the added rows. Any exception returns -1, including an index past 20 into the
    ''' clsKOJNYU arrays, and rows added before it stay in m_pPrtMeisai.
    ''' </summary>
    Public Shared Function CheckF() As Integer

        ' Only element 0 (ledger credits) and element 1 (prior receivables plus rebuilt amounts)
        ' are used; element 2 is only reset.
        Dim curZanG(2) As Decimal '元帳minus

        Try

            Dim curKmkG As Decimal
            Dim curKmkK As Decimal '工事台帳（完成振替額）
            Dim curKmkMinus As Decimal
            Dim curKmkM As Decimal '工事台帳(未振)
            Dim curMSyu As Decimal
            Dim curZei As Decimal

            For i As Integer = 0 To 2
                curZanG(i) = 0
            Next i

            curKmkG = 0
            curKmkK = 0
            curKmkMinus = 0
            curKmkM = 0
            curZei = 0
            curMSyu = 0

            'インフォメーション←消費税ありの時に+COしないとならない
            '工事台帳(完成振替額)
            For Each pKojNyu As clsKOJNYU In m_pKojNyu
                ' When SyoriMon is 0 both branches add just dKinK(0); a negative SyoriMon makes
                ' the loop add nothing.
                If SyoriMon <> 0 Then
                    For j As Integer = 0 To SyoriMon
                        curKmkG += pKojNyu.dKinK(j)
                    Next j
                Else
                    curKmkG += pKojNyu.dKinK(0) '期のとき
                End If
                curKmkK += pKojNyu.dKansei
            Next

            '帳票で出している
            For Each pZan As clsZAN In m_pZan
                If pZan.cKojiInKbn = 5 Then
                    ' Ledger rows with cKojiInKbn 5 add their completion amount and its tax, so
                    ' curKmkK mixes ledger and construction-ledger figures.
                    curKmkK += pZan.dKanKin + pZan.dKanZei
                End If
            Next pZan

            ' Example: dKansei totals 800 and cKojiInKbn-5 rows add 200, so curKmkK is 1000; with
            ' monthly dKinK summing to 700, curKmkMinus is 300.
            curKmkMinus = curKmkK - curKmkG

            '工事台帳(未振)
            For Each pKojNyu As clsKOJNYU In m_pKojNyuM
                ' Unlike the loop above there is no separate SyoriMon = 0 branch; month 0 alone is
                ' summed then.
                For j As Integer = 0 To SyoriMon
                    curKmkM += pKojNyu.dKinM(j)
                Next j
            Next pKojNyu

            '元帳(工事未収入金)
            For Each pZan As clsZAN In m_pZan
                If pZan.cKojiInKbn = 4 Then
                    '元帳の当月振替（貸)
                    curZanG(0) += pZan.dKam
                    '元帳の当月未振（借)
                    curZanG(1) += pZan.dZenMisyu
                End If
            Next pZan

            ' Continuing the example, with dZenMisyu totalling 100 and curKmkM 50, curZanG(1)
            ' becomes 100 + 300 + 50 = 450.
            curZanG(1) += curKmkMinus + curKmkM

            '工事台帳兼業消費税額
            For Each pKOJLIST As clsKOJLIST In m_pKojList
                ' Only constructions with zero contract amount including tax, a nonzero dKanUke
                ' and zero dKanSyu feed curMSyu and curZei, which are deducted from the expected
                ' receivables.
                If pKOJLIST.dKeiyaku + pKOJLIST.dKiykZei = 0 Then
                    If pKOJLIST.dKanUke <> 0 Then

                        If pKOJLIST.dKanSyu = 0 Then

                            curMSyu += pKOJLIST.dKanUke
                            curZei += pKOJLIST.dKanZei


                        End If
                    End If
                End If
            Next pKOJLIST

            'チェックを元帳のみに 2018/06/15 start------------------->>>>>
            Dim pPrtMeisai As New clsPrtMaisai
            pPrtMeisai.iKbn = 5

            pPrtMeisai.pCheckKomoku = "◆　工事未収入金チェック"

            ' Passes when ledger credits equal expected receivables less side-business sales and
            ' tax; in the example, with curMSyu 40 and curZei 10, curZanG(0) must be 450 - 50 =
            ' 400. On failure this row carries only labels, and the amounts go in the detail rows
            ' below.
            If curZanG(0) = curZanG(1) - (curMSyu + curZei) Then '不要メッセージ帳票には出さない
                pPrtMeisai.pKekka = "○"
                pPrtMeisai.pName1 = "" : pPrtMeisai.dKin1 = 0 : pPrtMeisai.sKin1 = ""
                pPrtMeisai.pName2 = "" : pPrtMeisai.dKin2 = 0 : pPrtMeisai.sKin2 = ""
                pPrtMeisai.dSagaku = 0 : pPrtMeisai.sSagaku = "" : pPrtMeisai.pBiko = ""
            Else
                pPrtMeisai.pKekka = "×"
                pPrtMeisai.pName1 = "【　科　目　】" : pPrtMeisai.dKin1 = 0 : pPrtMeisai.sKin1 = ""
                pPrtMeisai.pName2 = "【　工　事　】" : pPrtMeisai.dKin2 = 0 : pPrtMeisai.sKin2 = ""
                pPrtMeisai.dSagaku = 0 : pPrtMeisai.sSagaku = "" : pPrtMeisai.pBiko = ""
            End If
            m_pPrtMeisai.Add(pPrtMeisai)
            '終わり------------------------------------------------------<<<<<

            If curZanG(0) = curZanG(1) - (curMSyu + curZei) Then '不要メッセージを帳票には出さない。
                Return 1
            Else
                f_iRetFlg += 1
            End If

            ' Each matching account's expected value uses its own dZenMisyu, while curKmkMinus,
            ' curKmkM, curMSyu and curZei are totals over all rows; an account matching neither
            ' code adds no row.
            For Each pZAN As clsZAN In m_pZan

                '内科目コード=ビジネス定義.工事未収入金の完成振替
                If pZAN.sNaiKmkCd = f_sKotei(3) Then
                    '元帳に計上されている科目の当月振替（貸）と成約台帳等に基づき算定される完成振替金額の一致を確認する。
                    If pZAN.dKam <> (curKmkMinus + pZAN.dZenMisyu) - (curMSyu + curZei) Then
                        With pZAN
                            Dim pPrtMeisai2 As New clsPrtMaisai
                            pPrtMeisai2.iKbn = 5
                            pPrtMeisai2.pCheckKomoku = ""
                            pPrtMeisai2.pKekka = ""
                            pPrtMeisai2.pName1 = .pKmkNm
                            pPrtMeisai2.dKin1 = .dKam
                            ' These string columns receive Decimal values directly, which Option
                            ' Strict Off permits through implicit conversion.
                            pPrtMeisai2.sKin1 = .dKam
                            pPrtMeisai2.pName2 = ""
                            pPrtMeisai2.dKin2 = (curKmkMinus + pZAN.dZenMisyu) - (curMSyu + curZei)
                            pPrtMeisai2.sKin2 = (curKmkMinus + pZAN.dZenMisyu) - (curMSyu + curZei)
                            ' Difference is ledger minus expected, so a positive value means the
                            ' ledger credit is the larger.
                            pPrtMeisai2.dSagaku = .dKam - ((curKmkMinus + pZAN.dZenMisyu) - (curMSyu + curZei))
                            pPrtMeisai2.sSagaku = .dKam - ((curKmkMinus + pZAN.dZenMisyu) - (curMSyu + curZei))
                            ' The remark shows the side-business deduction only when it is
                            ' nonzero, e.g. 兼業売上高：40＋10＝50.
                            If (curMSyu + curZei) <> 0 Then
                                pPrtMeisai2.pBiko = String.Format("兼業売上高：{0}＋{1}＝{2}", curMSyu, curZei, curMSyu + curZei)
                            Else
                                pPrtMeisai2.pBiko = ""
                            End If
                            m_pPrtMeisai.Add(pPrtMeisai2)
                        End With
                    End If
                End If

                If pZAN.sNaiKmkCd = f_sKotei(4) Then
                    '元帳に計上されている科目の当月振替（貸）と成約台帳等に基づき算定される完成振替金額の一致を確認する。
                    If pZAN.dKam <> (curKmkM + pZAN.dZenMisyu) Then
                        With pZAN

                            Dim pPrtMeisai3 As New clsPrtMaisai
                            pPrtMeisai3.iKbn = 5
                            pPrtMeisai3.pCheckKomoku = ""
                            pPrtMeisai3.pKekka = ""
                            pPrtMeisai3.pName1 = .pKmkNm
                            pPrtMeisai3.dKin1 = .dKam
                            pPrtMeisai3.sKin1 = .dKam
                            pPrtMeisai3.pName2 = ""
                            pPrtMeisai3.dKin2 = (curKmkM + pZAN.dZenMisyu)
                            pPrtMeisai3.sKin2 = (curKmkM + pZAN.dZenMisyu)
                            pPrtMeisai3.dSagaku = .dKam - (curKmkM + pZAN.dZenMisyu)
                            pPrtMeisai3.sSagaku = .dKam - (curKmkM + pZAN.dZenMisyu)
                            pPrtMeisai3.pBiko = ""
                            m_pPrtMeisai.Add(pPrtMeisai3)
                        End With
                    End If
                End If
            Next pZAN

        Catch ex As Exception
            Return -1
        End Try

        Return 1

    End Function

End Class

''' <summary>
''' Holds one ledger account's codes, classification flags and amounts; CheckF reads only
''' cKojiInKbn, sNaiKmkCd, pKmkNm, dKam, dKanKin, dKanZei and dZenMisyu.
''' </summary>
Public Class clsZAN
    Public Property sKmkCd As Integer
    Public Property sNaiKmkCd As Integer
    Public Property pKmkNm As String
    Public Property pShortNm As String
    Public Property cTsKbn As Integer
    Public Property cSzToriKbn As Integer
    Public Property cSKazei_S As Integer
    Public Property cSKazei_T As Integer
    Public Property cSHika_S As Integer
    Public Property cSHika_T As Integer
    Public Property cSZeigai_S As Integer
    Public Property cSZeigai_T As Integer
    Public Property cUKazei_S As Integer
    Public Property cUKazei_T As Integer
    Public Property cUHika_S As Integer
    Public Property cUHika_T As Integer
    Public Property cUZeigai_S As Integer
    Public Property cUZeigai_T As Integer
    Public Property cJigyoKbn As Integer
    Public Property cZrKbn As Integer
    Public Property cKojiInKbn As Integer
    Public Property cKojiYosoKbn As Integer
    Public Property sKessanNo As Integer
    Public Property cUchiJinkenKbn As Integer
    Public Property dYosan As Decimal
    Public Property dZenkiZan As Decimal
    Public Property cGyousyuKbn As Integer
    Public Property dKam As Decimal
    Public Property cHoj As Integer
    Public Property dHoj As Decimal
    Public Property dKanKin As Decimal
    Public Property dKanZei As Decimal
    Public Property dMisKin As Decimal
    Public Property dMisZei As Decimal
    Public Property dZenMisyu As Decimal
End Class

''' <summary>
''' dKansei is the completed total, and dKinK and dKinM each hold one value per month index 0
''' through 20; any other index throws.
''' </summary>
Public Class clsKOJNYU
    Public Property lKojiCd As Integer
    Public Property dKansei As Decimal
    Private _dKinK(20) As Decimal
    Private _dKinM(20) As Decimal

    ''' <summary>
    ''' As the Default property, dKinK can also be reached as pKojNyu(j).
    ''' </summary>
    Default Public Property dKinK(ByVal IDX As Integer) As Decimal
        Get
            Return _dKinK(IDX)
        End Get
        Set(ByVal value As Decimal)
            _dKinK(IDX) = value
        End Set
    End Property

    Public Property dKinM(ByVal IDX As Integer) As Decimal
        Get
            Return _dKinM(IDX)
        End Get
        Set(ByVal value As Decimal)
            _dKinM(IDX) = value
        End Set
    End Property
End Class
