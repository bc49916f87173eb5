' Builds the per-project cost, receipt and profit figures for a balance adjustment check list,
' then runs checks A to F. GetKOJYOS groups the #KOJKAM rows by project code and element kind and
' appends one item per group to the shared list m_pKojYos, each holding twenty periods of
' completed and outstanding amounts and taxes. GetKOJYOS must run before MakeKOJLIST, which reads
' that list. MakeKOJLIST walks every project in m_pKojList, adds up matching entries from the
' payment, corrected-payment, element and contract lists, and adds the net tax figure that
' GetKariZei reads from #KF76. It then derives outstanding amounts, performance, sales, profits
' and rates in place on each project. Return codes are 1 for success and -1 for an exception, plus
' 2 for an empty grouping in GetKOJYOS and 0 for a failed tax lookup in MakeKOJLIST; MakeKOJLIST
' also passes on the first code other than 1 that a check returns.
Option Strict Off
Option Explicit On

Imports System.Text
Imports COMLIBRARY
Imports CKRBASELIBRARY.CkrConst
Imports CKRBASELIBRARY.CkrFunc
Imports CKRBASELIBRARY.CkrLog
Imports CKRVBRCONTROL.CkrException
Imports CKRVBRCONTROL.CkrVbrFunc

Partial Public Class KrZanCheck

    '入金データ
    '入金データ（修正分）
    '工事マスターデータ
    '受取データ
    '要素データ
    ''' <summary>
    ''' KOJYOSテーブルをコピー
    ''' </summary>
    Public Shared Function GetKOJYOS() As Integer
        ' The SELECT sums each of the twenty period columns of completed (完金/完税) and outstanding
        ' (未金/未税) amounts per project code and element kind. ISNULL turns missing values into 0,
        ' so a null in one row does not blank the group total. The ORDER BY sets the order in
        ' which items are appended to m_pKojYos.
        Dim SQL As New StringBuilder()

        With SQL
            .AppendLine("SELECT ")
            .AppendLine("  #KOJKAM.工事コード ")
            .AppendLine(", #KOJKAM.工事要素区分 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金00, 0)) AS 完金00, SUM(ISNULL(#KOJKAM.完税00, 0)) AS 完税00 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金01, 0)) AS 完金01, SUM(ISNULL(#KOJKAM.完税01, 0)) AS 完税01 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金02, 0)) AS 完金02, SUM(ISNULL(#KOJKAM.完税02, 0)) AS 完税02 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金03, 0)) AS 完金03, SUM(ISNULL(#KOJKAM.完税03, 0)) AS 完税03 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金04, 0)) AS 完金04, SUM(ISNULL(#KOJKAM.完税04, 0)) AS 完税04 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金05, 0)) AS 完金05, SUM(ISNULL(#KOJKAM.完税05, 0)) AS 完税05 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金06, 0)) AS 完金06, SUM(ISNULL(#KOJKAM.完税06, 0)) AS 完税06 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金07, 0)) AS 完金07, SUM(ISNULL(#KOJKAM.完税07, 0)) AS 完税07 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金08, 0)) AS 完金08, SUM(ISNULL(#KOJKAM.完税08, 0)) AS 完税08 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金09, 0)) AS 完金09, SUM(ISNULL(#KOJKAM.完税09, 0)) AS 完税09 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金10, 0)) AS 完金10, SUM(ISNULL(#KOJKAM.完税10, 0)) AS 完税10 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金11, 0)) AS 完金11, SUM(ISNULL(#KOJKAM.完税11, 0)) AS 完税11 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金12, 0)) AS 完金12, SUM(ISNULL(#KOJKAM.完税12, 0)) AS 完税12 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金13, 0)) AS 完金13, SUM(ISNULL(#KOJKAM.完税13, 0)) AS 完税13 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金14, 0)) AS 完金14, SUM(ISNULL(#KOJKAM.完税14, 0)) AS 完税14 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金15, 0)) AS 完金15, SUM(ISNULL(#KOJKAM.完税15, 0)) AS 完税15 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金16, 0)) AS 完金16, SUM(ISNULL(#KOJKAM.完税16, 0)) AS 完税16 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金17, 0)) AS 完金17, SUM(ISNULL(#KOJKAM.完税17, 0)) AS 完税17 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金18, 0)) AS 完金18, SUM(ISNULL(#KOJKAM.完税18, 0)) AS 完税18 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.完金19, 0)) AS 完金19, SUM(ISNULL(#KOJKAM.完税19, 0)) AS 完税19 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金00, 0)) AS 未金00, SUM(ISNULL(#KOJKAM.未税00, 0)) AS 未税00 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金01, 0)) AS 未金01, SUM(ISNULL(#KOJKAM.未税01, 0)) AS 未税01 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金02, 0)) AS 未金02, SUM(ISNULL(#KOJKAM.未税02, 0)) AS 未税02 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金03, 0)) AS 未金03, SUM(ISNULL(#KOJKAM.未税03, 0)) AS 未税03 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金04, 0)) AS 未金04, SUM(ISNULL(#KOJKAM.未税04, 0)) AS 未税04 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金05, 0)) AS 未金05, SUM(ISNULL(#KOJKAM.未税05, 0)) AS 未税05 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金06, 0)) AS 未金06, SUM(ISNULL(#KOJKAM.未税06, 0)) AS 未税06 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金07, 0)) AS 未金07, SUM(ISNULL(#KOJKAM.未税07, 0)) AS 未税07 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金08, 0)) AS 未金08, SUM(ISNULL(#KOJKAM.未税08, 0)) AS 未税08 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金09, 0)) AS 未金09, SUM(ISNULL(#KOJKAM.未税09, 0)) AS 未税09 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金10, 0)) AS 未金10, SUM(ISNULL(#KOJKAM.未税10, 0)) AS 未税10 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金11, 0)) AS 未金11, SUM(ISNULL(#KOJKAM.未税11, 0)) AS 未税11 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金12, 0)) AS 未金12, SUM(ISNULL(#KOJKAM.未税12, 0)) AS 未税12 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金13, 0)) AS 未金13, SUM(ISNULL(#KOJKAM.未税13, 0)) AS 未税13 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金14, 0)) AS 未金14, SUM(ISNULL(#KOJKAM.未税14, 0)) AS 未税14 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金15, 0)) AS 未金15, SUM(ISNULL(#KOJKAM.未税15, 0)) AS 未税15 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金16, 0)) AS 未金16, SUM(ISNULL(#KOJKAM.未税16, 0)) AS 未税16 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金17, 0)) AS 未金17, SUM(ISNULL(#KOJKAM.未税17, 0)) AS 未税17 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金18, 0)) AS 未金18, SUM(ISNULL(#KOJKAM.未税18, 0)) AS 未税18 ")
            .AppendLine(", SUM(ISNULL(#KOJKAM.未金19, 0)) AS 未金19, SUM(ISNULL(#KOJKAM.未税19, 0)) AS 未税19 ")
            .AppendLine("FROM #KOJKAM ")
            .AppendLine("GROUP BY ")
            .AppendLine("  #KOJKAM.工事コード ")
            .AppendLine(", #KOJKAM.工事要素区分 ")
            .AppendLine("ORDER BY ")
            .AppendLine("  #KOJKAM.工事コード ")
            .AppendLine(", #KOJKAM.工事要素区分 ")
        End With

        Try

            ' The query runs through f_clsConKei. The return code is 2 when nothing was grouped,
            ' -1 on any exception and 1 otherwise. m_pKojYos is only appended to, so items added
            ' before an exception stay in it, and a second call adds a second set.
            Dim dt As DataTable = f_clsConKei.GetTableSchema(SQL.ToString(), True)
            If dt.Rows.Count = 0 Then
                Return 2
            End If

            '取得したデータをセットする
            For Each dr As DataRow In dt.Rows
                Dim KEY As String

                '要素項目クラスに列項目を取得
                Dim YosoItem As New clsKOJYOS
                '工事コード
                YosoItem.lKojiCd = CnvCInt(dr.Item("工事コード"), 0)
                '工事要素区分
                YosoItem.cKojiYosoKbn = CnvCInt(dr.Item("工事要素区分"), 0)


                ' For each period i, the D2 format pads the index to two digits, so i = 5 reads
                ' the columns aliased 完金05, 未金05, 完税05 and 未税05. These names must match the SQL
                ' aliases exactly, because DataRow.Item throws on an unknown column and the whole
                ' load then returns -1. Amounts go into the default two-index indexer, with row 0
                ' for completed and row 1 for outstanding; taxes go into dZei with the same
                ' layout.
                For i As Integer = 0 To 19

                    KEY = String.Format("完金{0:D2}", i)
                    YosoItem(0, i) = CnvCDec(dr.Item(KEY), 0)
                    KEY = String.Format("未金{0:D2}", i)
                    YosoItem(1, i) = CnvCDec(dr.Item(KEY), 0)
                    KEY = String.Format("完税{0:D2}", i)
                    YosoItem.dZei(0, i) = CnvCDec(dr.Item(KEY), 0)
                    KEY = String.Format("未税{0:D2}", i)
                    YosoItem.dZei(1, i) = CnvCDec(dr.Item(KEY), 0)
                Next

                m_pKojYos.Add(YosoItem)

            Next

        Catch ex As Exception
            Return -1
        End Try

        ' Reached only after every grouped row has been turned into an item and appended.
        Return 1
    End Function
    ''' <summary>
    ''' 工事マスター明細作成
    ''' </summary>
    Public Shared Function MakeKOJLIST() As Integer

        ' Any exception in the totals or in the checks ends the method with -1.
        Try

            Dim Keiyaku As Decimal  '契約額
            Dim YosoP As Decimal    '予想額
            Dim KiykZei As Decimal  '契約税
            Dim KariZei As Decimal  '仮受建設消費税

            '---------------------------------------------------------------------------
            '処理開始
            '---------------------------------------------------------------------------
            For Each KojList As clsKOJLIST In m_pKojList

                ' The three contract accumulators are reset for each project. The KojList fields
                ' themselves are only added to with +=, so they start from whatever values the
                ' item already carried. Running this method twice over the same list doubles the
                ' payment, cost and receipt totals.
                Keiyaku = 0
                YosoP = 0
                KiykZei = 0
                '-----------------------------------------------------------------------
                '工事マスターに入金データセット
                '-----------------------------------------------------------------------
                For Each KojNyu As clsKOJNYU In m_pKojNyu
                    ' Only the first payment entry for a project code is used, because of Exit
                    ' For. Periods 0 through SyoriMon inclusive are summed, so with SyoriMon = 2
                    ' three periods contribute.
                    If KojList.lKojiCd = KojNyu.lKojiCd Then

                        For i As Integer = 0 To SyoriMon

                            KojList.dKanSyu += KojNyu(i)

                        Next

                        Exit For

                    End If
                Next
                '-----------------------------------------------------------------------
                '工事マスターに入金データ（修正分）セット
                '-----------------------------------------------------------------------
                For Each KojNyu As clsKOJNYU In m_pKojNyuM
                    ' The same first-match rule applies to the corrected payments, but here the
                    ' sum reads dKinM instead of the default indexer and feeds dMisSyu.
                    If KojList.lKojiCd = KojNyu.lKojiCd Then

                        For i As Integer = 0 To SyoriMon

                            KojList.dMisSyu += KojNyu.dKinM(i)

                        Next

                        Exit For

                    End If
                Next

                '-----------------------------------------------------------------------
                '工事マスター要素データセット
                '-----------------------------------------------------------------------
                For Each KojYos As clsKOJYOS In m_pKojYos

                    ' Unlike the payment loops, this loop has no Exit For, because GetKOJYOS
                    ' yields one row per project and element kind and a project can match several
                    ' rows. Kinds 1 and 2 feed materials, 3 labour, 4 outsourcing, 5 and 6
                    ' expenses, and 9 the received amount with its tax; any other kind is ignored.
                    If KojList.lKojiCd = KojYos.lKojiCd Then

                        '　工事マスター材料額データセット
                        If KojYos.cKojiYosoKbn = 1 _
                        Or KojYos.cKojiYosoKbn = 2 Then
                            For i As Integer = 0 To SyoriMon

                                KojList.dKanZai += KojYos(0, i)
                                KojList.dMisZai += KojYos(1, i)

                            Next
                        End If

                        '　工事マスター労務額データセット
                        If KojYos.cKojiYosoKbn = 3 Then
                            For i As Integer = 0 To SyoriMon

                                KojList.dKanRou += KojYos(0, i)
                                KojList.dMisRou += KojYos(1, i)

                            Next
                        End If

                        '　工事マスター外注額データセット
                        If KojYos.cKojiYosoKbn = 4 Then
                            For i As Integer = 0 To SyoriMon

                                KojList.dKanGai += KojYos(0, i)
                                KojList.dMisGai += KojYos(1, i)

                            Next
                        End If

                        '　工事マスター経費額データセット
                        If KojYos.cKojiYosoKbn = 5 _
                        Or KojYos.cKojiYosoKbn = 6 Then
                            For i As Integer = 0 To SyoriMon

                                KojList.dKanKei += KojYos(0, i)
                                KojList.dMisKei += KojYos(1, i)

                            Next
                        End If

                        '　工事マスター受取額データセット
                        If KojYos.cKojiYosoKbn = 9 Then
                            ' For kind 9, only the completed side is taken: the amount goes into
                            ' dKanUke and the completed tax into dKanZei. The outstanding amounts
                            ' of these rows are not used here.
                            For i As Integer = 0 To SyoriMon

                                KojList.dKanUke += KojYos(0, i)
                                KojList.dKanZei += KojYos.dZei(0, i)

                            Next
                        End If

                    End If
                Next

                '　工事マスター仮受の消費税
                KariZei = 0
                ' A failed tax lookup returns 0 at once. Projects before this one keep their
                ' updated figures, the rest stay untouched, and the checks are skipped.
                If GetKariZei(KojList.lKojiCd, KariZei) = False Then
                    Return 0
                End If
                ' The net figure from GetKariZei is added on top of the kind-9 tax. The completed
                ' and outstanding costs that follow are the sums of the four cost groups.
                KojList.dKanZei += KariZei

                '工事マスター完了原価
                KojList.dKanGen = KojList.dKanZai + KojList.dKanRou + KojList.dKanGai + KojList.dKanKei
                '工事マスター未済原価
                KojList.dMisGen = KojList.dMisZai + KojList.dMisRou + KojList.dMisGai + KojList.dMisKei

                '-----------------------------------------------------------------------
                '工事マスター契約額・契約消費税
                '-----------------------------------------------------------------------
                For Each KojUke As clsKOJUKE In m_pKojUke

                    ' Contract rows are summed across all twenty periods, not just up to SyoriMon,
                    ' and every matching row counts. dYos supplies the expected amount YosoP used
                    ' in the performance figures below.
                    If KojList.lKojiCd = KojUke.lKojiCd Then

                        For CNT As Integer = 0 To 19

                            Keiyaku += KojUke(CNT)
                            KiykZei += KojUke.dZei(CNT)
                            YosoP += KojUke.dYos(CNT)

                        Next

                    End If

                Next

                ' The contract amount and tax are stored on the project; YosoP stays local and
                ' feeds only the calculations below.
                KojList.dKeiyaku = Keiyaku
                KojList.dKiykZei = KiykZei

                '-----------------------------------------------------------------------
                '工事マスター未済受額、未済消費税
                '-----------------------------------------------------------------------
                If Keiyaku + KiykZei = 0 Then
                    ' With no contract amount and no contract tax, the outstanding receipt and
                    ' outstanding tax are forced to 0 instead of going negative from completed
                    ' receipts. Otherwise, Keiyaku 1000 and dKanUke 400 give dMisUke 600, and the
                    ' outstanding uncollected amount is then dMisUke + dMisZei - dMisSyu.
                    KojList.dMisUke = 0
                    KojList.dMisZei = 0
                Else
                    KojList.dMisUke = Keiyaku - KojList.dKanUke
                    KojList.dMisZei = KiykZei - KojList.dKanZei
                End If


                '-----------------------------------------------------------------------
                '工事マスター未済未収額
                '-----------------------------------------------------------------------
                KojList.dMisMiSyu = KojList.dMisUke + KojList.dMisZei - KojList.dMisSyu

                '-----------------------------------------------------------------------
                '工事マスター完了未収額
                '-----------------------------------------------------------------------
                If KojList.dKeiyaku = 0 _
                    And KojList.dKanUke <> 0 _
                    And KojList.dKanSyu = 0 Then
                    ' Completed uncollected is forced to 0 only when there is no contract, a
                    ' completed receipt exists and nothing was paid; VB's And evaluates all three
                    ' tests. Otherwise it is the received amount plus tax less payments, e.g. 400
                    ' + 40 - 300 = 140.
                    KojList.dKanMiSyu = 0
                Else
                    KojList.dKanMiSyu = KojList.dKanUke + KojList.dKanZei - KojList.dKanSyu
                End If

                '-----------------------------------------------------------------------
                '工事マスター完了実績
                '-----------------------------------------------------------------------
                If Keiyaku = 0 _
                Or KojList.dKanUke = 0 Then
                    ' Zero when there is no contract or no completed receipt; the Keiyaku test
                    ' also keeps the division below from dividing by zero.
                    KojList.dKanJks = 0
                Else
                    ' Completed performance takes the share of the expected amount in proportion
                    ' to completed receipts. YosoP 800, dKanUke 400 and Keiyaku 1000 give 320, and
                    ' the outstanding performance computed next is the remainder, 800 - 320 = 480.
                    KojList.dKanJks = YosoP * KojList.dKanUke / Keiyaku
                End If

                '-----------------------------------------------------------------------
                '工事マスター未済実績
                '-----------------------------------------------------------------------
                KojList.dMisJks = YosoP - KojList.dKanJks

                '-----------------------------------------------------------------------
                '工事マスター完了予想利益
                '-----------------------------------------------------------------------
                KojList.dKanYsz = KojList.dKanJks - KojList.dKanGen

                '-----------------------------------------------------------------------
                '工事マスター未済予想利益
                '-----------------------------------------------------------------------
                KojList.dMisYsz = KojList.dMisJks - KojList.dMisGen

                '-----------------------------------------------------------------------
                '工事マスター完了売上
                '-----------------------------------------------------------------------
                KojList.dKanDek = KojList.dKanUke

                '-----------------------------------------------------------------------
                '工事マスター未済売上
                '-----------------------------------------------------------------------
                KojList.dMisDek = KojList.dMisUke * KojList(SyoriMon) / 1000

                '-----------------------------------------------------------------------
                '工事マスター完了粗利益
                '-----------------------------------------------------------------------
                KojList.dKanAri = KojList.dKanDek - KojList.dKanGen

                '-----------------------------------------------------------------------
                '工事マスター未済粗利益
                '-----------------------------------------------------------------------
                KojList.dMisAri = KojList.dMisDek - KojList.dMisGen


                '-----------------------------------------------------------------------
                '工事マスター完了進捗率
                '-----------------------------------------------------------------------
                If KojList.dKanUke = 0 Then
                    ' dKanSinP is all or nothing: it is 100 whenever any completed receipt exists.
                    ' The outstanding sales above scale dMisUke by KojList(SyoriMon) / 1000, while
                    ' dMisSinP below uses the same value / 10. A value of 250 turns dMisUke 600
                    ' into sales of 150 and gives a rate of 25.
                    KojList.dKanSinP = 0
                Else
                    KojList.dKanSinP = 100
                End If

                '-----------------------------------------------------------------------
                '工事マスター未済進捗率
                '-----------------------------------------------------------------------
                KojList.dMisSinP = KojList(SyoriMon) / 10

                '-----------------------------------------------------------------------
                '工事マスター完了予想利益率
                '-----------------------------------------------------------------------
                If KojList.dKanUke = 0 Then
                    ' Each rate below divides only after checking its own divisor against zero,
                    ' and is scaled by 100. With the figures above, 320 / 400 * 100 gives 80.
                    KojList.dKanYosP = 0
                Else
                    KojList.dKanYosP = KojList.dKanJks / KojList.dKanUke * 100
                End If

                '-----------------------------------------------------------------------
                '工事マスター未済予想利益率
                '-----------------------------------------------------------------------
                If KojList.dMisUke = 0 Then
                    KojList.dMisYosP = 0
                Else
                    ' The outstanding expected rate uses dMisUke as its divisor, so 480 / 600 *
                    ' 100 also gives 80.
                    KojList.dMisYosP = KojList.dMisJks / KojList.dMisUke * 100
                End If

                '-----------------------------------------------------------------------
                '工事マスター完了粗利益率
                '-----------------------------------------------------------------------
                If KojList.dKanUke = 0 Then
                    KojList.dKanRekP = 0
                Else
                    ' Because dKanDek equals dKanUke, this rate is the completed gross profit as a
                    ' percentage of completed receipts, e.g. (400 - 300) / 400 * 100 = 25.
                    KojList.dKanRekP = (KojList.dKanDek - KojList.dKanGen) / KojList.dKanUke * 100
                End If

                '-----------------------------------------------------------------------
                '工事マスター未済粗利益率
                '-----------------------------------------------------------------------
                If KojList.dMisDek = 0 Then
                    KojList.dMisRekP = 0
                Else
                    ' This rate divides by dMisDek rather than dMisUke, so the guard tests
                    ' dMisDek. When the progress value is 0, the sales are 0 and the rate stays 0.
                    KojList.dMisRekP = KojList.dMisAri / KojList.dMisDek * 100
                End If

            Next

            '---------------------------------------------------------------------------
            '残高調整チェックリスト作成
            '---------------------------------------------------------------------------
            f_iRetFlg = 0

            ' f_iRetFlg is cleared just before the checks. CheckA through CheckF run in this set
            ' order, and the first one that does not return 1 ends the method with its own code,
            ' so the later checks are skipped.
            Dim rtn As Integer

            'チェックA
            rtn = CheckA()
            If rtn <> 1 Then
                Return rtn
            End If

            'チェックB
            rtn = CheckB()
            If rtn <> 1 Then
                Return rtn
            End If

            'チェックC
            rtn = CheckC()
            If rtn <> 1 Then
                Return rtn
            End If

            'チェックD
            rtn = CheckD()
            If rtn <> 1 Then
                Return rtn
            End If

            'チェックE
            rtn = CheckE()
            If rtn <> 1 Then
                Return rtn
            End If

            'チェックF
            rtn = CheckF()
            If rtn <> 1 Then
                Return rtn
            End If

        Catch ex As Exception
            Return -1
        End Try

        Return 1

    End Function
    ''' <summary>
    ''' 仮受の消費税を取得
    ''' </summary>
    Public Shared Function GetKariZei(ByVal KojiCode As Integer, ByRef ShoZei As Decimal) As Boolean
        Dim strSQL As New StringBuilder()

        ' ShoZei is zeroed before anything else, so a caller sees 0 if the query throws.
        ShoZei = 0

        ' Journal rows are read from #KF76 between the two accounts that KF04 maps to 固定科目No
        ' values 2 and 3. Rows with the project on the debit side add amount plus inclusive tax,
        ' and rows with the accounts swapped and the project on the credit side subtract it. For
        ' example, 1100 debited and 300 credited give 800. ISNULL makes a missing account code
        ' compare as 0.
        With strSQL
            .AppendLine("  SELECT ")
            .AppendLine("  SUM(金額) AS 金額 ")
            .AppendLine(", 工事コード ")
            .AppendLine("  FROM( ")
            .AppendLine("  SELECT ")
            .AppendLine("  #KF76.借方工事コード AS 工事コード ")
            .AppendLine(", SUM(#KF76.借方金額 + #KF76.借方内税消費税)  AS 金額 ")
            .AppendLine("  FROM #KF76 ")
            .AppendLine("  WHERE ")
            .AppendLine("  ISNULL(#KF76.貸方科目コード, 0) = (SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 2) ")
            .AppendLine("  AND ISNULL(#KF76.借方科目コード, 0) = (SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 3) ")
            ' KojiCode is an Integer, so the text formatted into the filter consists only of
            ' digits and an optional sign.
            .AppendLine(String.Format(" AND #KF76.借方工事コード = {0} ", KojiCode))
            .AppendLine("  GROUP BY ")
            .AppendLine("  #KF76.借方工事コード ")
            ' UNION ALL keeps both halves even when they carry equal values; a plain UNION would
            ' merge two identical rows and lose one amount.
            .AppendLine("  UNION ALL ")
            .AppendLine("  SELECT ")
            .AppendLine("  #KF76.貸方工事コード AS 工事コード ")
            .AppendLine(", SUM(-(#KF76.貸方金額 + #KF76.貸方内税消費税))  AS 金額 ")
            .AppendLine("  FROM #KF76 ")
            .AppendLine("  WHERE ")
            .AppendLine("  ISNULL(#KF76.借方科目コード, 0) = (SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 2) ")
            .AppendLine("  AND ISNULL(#KF76.貸方科目コード, 0) = (SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 3) ")
            .AppendLine(String.Format(" AND #KF76.貸方工事コード = {0} ", KojiCode))
            .AppendLine("  GROUP BY ")
            .AppendLine("  #KF76.貸方工事コード ")
            ' The outer grouping merges both directions into one row; both halves are filtered to
            ' KojiCode, and the total is the first column, the one the scalar read takes.
            .AppendLine("  ) AS TEST ")
            .AppendLine("  GROUP BY 工事コード ")

        End With

        Try

            ' The single value returned is converted with CnvCDec, with 0 as its fallback
            ' argument. False is returned only when an exception escapes, which MakeKOJLIST turns
            ' into return code 0.
            ShoZei = CnvCDec(f_clsConKei.ExecuteScaler(strSQL.ToString), 0)

        Catch ex As Exception
            Return False
        End Try

        ' True means the lookup ran; ShoZei may still be 0 when no journal rows match.
        Return True


    End Function

End Class
