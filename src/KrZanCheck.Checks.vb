' Five shared checks read the balance records in m_pZan and append result rows to m_pPrtMeisai,
' tagging each row with iKbn 0 to 4 for the check that made it. Each check adds up two totals over
' chosen records and writes a header row marked "○" when the totals are exactly equal or "×" when
' they differ. On a mismatch it increments f_iRetFlg, and CheckB to CheckE then add detail rows.
' m_pZan and m_pPrtMeisai must be set before any call, and CheckA, CheckC and CheckD also read
' code bounds from f_sKotei. The rows land in m_pPrtMeisai in the order the checks are called;
' each returns 1 when done and -1 when an exception occurs, and any rows added before the
' exception stay in the list.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports BASELIB

Partial Public Class KrZanCheck
    '入力データを保持

    '------------------------------------------------------
    'CheckA ：貸借・損益チェック
    '引数   ：
    'その他 : 
    Public Shared Function CheckA() As Integer
        ' Index 0 collects the balance sheet side and index 1 the income statement side; the array
        ' has three slots but only the first two are summed or compared.
        Dim dKin1(2) As Decimal  '貸借対照表／損益計算書
        Dim pCheck As clsPrtMaisai

        Try
            For ii As Integer = 0 To 2
                dKin1(ii) = 0
            Next

            For Each mdata In m_pZan
                ' Balance sheet side: codes 1–2199, 3100–3399 and 4100–4799 all add to dKin1(0).
                ' cTsKbn = 1 adds dKam and any other value subtracts it; for example, code 1500
                ' with dKam 1000 adds 1000 when cTsKbn is 1 and -1000 otherwise. Codes outside
                ' every listed range, such as 2200–3099, add to neither total.
                If 1 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 2199 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(0) += mdata.dKam
                    Else
                        dKin1(0) += (mdata.dKam * -1)
                    End If
                End If

                '諸収入
                If 3100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 3399 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(0) += mdata.dKam
                    Else
                        dKin1(0) += (mdata.dKam * -1)
                    End If
                End If

                '売上高
                If 4100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 4799 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(0) += mdata.dKam
                    Else
                        dKin1(0) += (mdata.dKam * -1)
                    End If
                End If

                '完成工事原価
                If 5100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 5199 Then
                    ' From here on the income statement side uses the opposite sign rule: cTsKbn =
                    ' 1 subtracts dKam from dKin1(1) and any other value adds it. So code 5150
                    ' with cTsKbn 1 and dKam 300 lowers dKin1(1) by 300. A side that balances
                    ' therefore ends up equal to the balance sheet sum.
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                If 5200 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 5999 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '兼業事業売上原価。
                If 6100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 6299 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '完成工事総利益
                If 7100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 7199 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '売上総利益金額
                If 7200 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 7299 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '完成工事総利益
                If 8100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 8199 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '完成総利益
                If 8200 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 8299 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '兼業事業総利益
                If 9100 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 9199 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '営業利益
                If 9200 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 9299 Then
                    If 1 = mdata.cTsKbn Then
                        dKin1(1) += (mdata.dKam * -1)
                    Else
                        dKin1(1) += mdata.dKam
                    End If
                End If

                '経常利益
                If 9300 <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= 9399 Then
                    ' Inside 9300–9399, the one code equal to f_sKotei(13) is left out of the
                    ' income statement total. Every other code in that band is summed like the
                    ' bands above.
                    If f_sKotei(13) <> mdata.sNaiKmkCd Then
                        If 1 = mdata.cTsKbn Then
                            dKin1(1) += (mdata.dKam * -1)
                        Else
                            dKin1(1) += mdata.dKam
                        End If
                    End If
                End If
            Next

            '出力データを作成
            pCheck = New clsPrtMaisai
            pCheck.iKbn = 0
            pCheck.pCheckKomoku = "◆　貸借／損益　損益チェック"
            ' Exact Decimal equality decides the result, so any difference at all, even 1, marks
            ' the check "×".
            If dKin1(0) = dKin1(1) Then
                pCheck.pKekka = "○"
                pCheck.pName1 = ""
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = ""
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            Else
                ' f_iRetFlg goes up once per failing check, not once per mismatching record.
                f_iRetFlg += 1
                pCheck.pKekka = "×"
                pCheck.pName1 = "【貸借対照表】"
                pCheck.dKin1 = dKin1(0)
                ' The same total is stored in both the numeric field and the s-prefixed field. The
                ' s field also takes "" in the passing branch, so one of these assignments depends
                ' on the implicit conversion that Option Strict Off allows.
                pCheck.sKin1 = dKin1(0)
                pCheck.pName2 = "【損益計算書】"
                pCheck.dKin2 = dKin1(1)
                pCheck.sKin2 = dKin1(1)
                ' The difference is balance sheet minus income statement; with totals 1000 and 900
                ' it shows 100, and with 900 and 1000 it shows -100.
                pCheck.dSagaku = dKin1(0) - dKin1(1)
                pCheck.sSagaku = dKin1(0) - dKin1(1)
                pCheck.pBiko = ""
            End If
            m_pPrtMeisai.Add(pCheck)

        Catch ex As Exception
            ' The exception is not reported further. The caller sees only -1, and if the failure
            ' came before the Add below, this check leaves no row.
            Return -1
        End Try
        Return 1
    End Function

    '------------------------------------------------------
    'CheckB ：補助内訳残高チェック
    '引数   ：pCheckDataList　②入力データ （参照渡し）
    '               (In) clsZAN  　　財務残高データ
    '            m_pPrtMeisai　①出力データ （参照渡し）
    '               (In) clsPrtMaisai　チェックリスト（明細）
    '           
    '戻り値 : 1       　チェック終了
    '        -1       　チェック時エラー
    '機能説明 : 科目金額と補助科目金額の差額の計算
    '          -------------------------------------------
    '          　  貸借対照表         損益計算書
    '             科目   補助科目  科目   補助科目
    '           --------------------------------
    '           　      A      B     C     D      
    '
    '           A－B : 科目金額－補助科目金額
    '           C－D : 科目金額－補助科目金額
    '           　 計（A－B）－（C－D）
    'その他 : 
    Public Shared Function CheckB() As Integer
        Dim iRes As Integer = 0
        Dim pCheck As clsPrtMaisai

        Try
            ' The first pass only decides pass or fail. It stops at the first record with cHoj = 1
            ' whose dKam differs from dHoj. Records with any other cHoj value are ignored here and
            ' in the listing pass.
            For Each mdata In m_pZan
                If 1 = mdata.cHoj Then
                    If mdata.dKam <> mdata.dHoj Then
                        iRes = 1
                        Exit For
                    End If
                End If
            Next

            '出力データを作成
            pCheck = New clsPrtMaisai
            pCheck.iKbn = 1
            pCheck.pCheckKomoku = "◆　補助内訳残高チェック"
            If 0 = iRes Then
                pCheck.pKekka = "○"
                pCheck.pName1 = ""
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = ""
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            Else
                ' The failing header shows only the column labels with zero or empty amounts; the
                ' per-record amounts follow as separate rows.
                pCheck.pKekka = "×"
                pCheck.pName1 = "【　科　目　】"
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = "【　補　助　】"
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            End If
            m_pPrtMeisai.Add(pCheck)

            '補助金額を持ちリストを作成
            If 0 = iRes Then
                Return 1
            End If

            ' Only reached on a mismatch, because the matching case has already returned 1.
            f_iRetFlg += 1

            ' The second pass scans all of m_pZan again, so every mismatching record is listed,
            ' not just the one that ended the first loop. No total row follows for this check.
            For Each mdata In m_pZan
                If 1 = mdata.cHoj Then
                    If mdata.dKam <> mdata.dHoj Then
                        pCheck = New clsPrtMaisai
                        pCheck.iKbn = 1
                        pCheck.pCheckKomoku = ""
                        pCheck.pKekka = ""
                        pCheck.pName1 = mdata.pKmkNm
                        pCheck.dKin1 = mdata.dKam
                        pCheck.sKin1 = mdata.dKam
                        pCheck.pName2 = ""
                        pCheck.dKin2 = mdata.dHoj
                        pCheck.sKin2 = mdata.dHoj
                        ' The difference is account amount minus sub-account amount; for example,
                        ' dKam 5000 and dHoj 4800 give 200.
                        pCheck.dSagaku = mdata.dKam - mdata.dHoj
                        pCheck.sSagaku = mdata.dKam - mdata.dHoj
                        pCheck.pBiko = ""
                        m_pPrtMeisai.Add(pCheck)
                    End If
                End If
            Next

        Catch ex As Exception
            Return -1
        End Try
        Return 1
    End Function

    '------------------------------------------------------
    'CheckC：未成工事支出金チェック
    '引数   ：pCheckDataList　②入力データ （参照渡し）
    '               (In) clsZAN  　　財務残高データ
    '            m_pPrtMeisai　①出力データ （参照渡し）
    '               (In) clsPrtMaisai　チェックリスト（明細）
    '           
    '戻り値 : 1       　チェック終了
    '        -1       　チェック時エラー
    '機能説明 : 科目金額の計算(工事ﾏｽﾀ)　　と補助科目金額の差額の計算(科目マスタ)
    '          -------------------------------------------
    '          　  　金額（工事ﾏｽﾀ）      科目金額(科目マスタ)
    'その他 : 
    Public Shared Function CheckC() As Integer
        Dim iRes As Integer = 0
        ' Index 0 sums dKam over records with cKojiInKbn = 2, whatever their code. Index 1 sums
        ' dMisKin over records with cKojiInKbn = 3 whose code lies from f_sKotei(6) to
        ' f_sKotei(7), both ends included.
        Dim iSagaku(2) As Decimal
        Dim pCheck As clsPrtMaisai

        Try
            For ii As Integer = 0 To 2
                iSagaku(ii) = 0
            Next

            For Each mdata In m_pZan
                If 2 = mdata.cKojiInKbn Then
                    iSagaku(0) += mdata.dKam
                End If

                ' Both bounds are inclusive, and the same range test is repeated in the listing
                ' loop below, so the listed records are exactly those summed into iSagaku(1).
                If f_sKotei(6) <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= f_sKotei(7) Then
                    If 3 = mdata.cKojiInKbn Then
                        iSagaku(1) += mdata.dMisKin
                    End If
                End If
            Next

            '出力データを作成

            '明細行カウント 0 : 先頭行(科目行) , 1以上 : 以降の行
            iRes = 0
            pCheck = New clsPrtMaisai
            pCheck.iKbn = 2
            pCheck.pCheckKomoku = "◆　未成工事支出金チェック"
            ' As in the other checks, the comparison is an exact Decimal equality between the two
            ' totals.
            If iSagaku(0) = iSagaku(1) Then
                pCheck.pKekka = "○"
                pCheck.pName1 = ""
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = ""
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            Else
                pCheck.pKekka = "×"
                pCheck.pName1 = "【　科　目　】"
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = "【　工　事　】"
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            End If
            m_pPrtMeisai.Add(pCheck)

            '工事金額を持つリストを作成
            If iSagaku(0) = iSagaku(1) Then
                Return 1
            End If

            f_iRetFlg += 1

            ' Every in-range record with cKojiInKbn = 3 is listed, including ones whose own amount
            ' looks fine, because this check has no per-record comparison. Only the first listed
            ' row carries the iSagaku(0) total on the left, and later rows leave the left side
            ' blank. If no such record exists, only the header and the total row are written.
            For Each mdata In m_pZan
                If f_sKotei(6) <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= f_sKotei(7) Then
                    If 3 = mdata.cKojiInKbn Then
                        If 0 = iRes Then
                            pCheck = New clsPrtMaisai
                            pCheck.iKbn = 2
                            pCheck.pCheckKomoku = ""
                            pCheck.pKekka = ""
                            pCheck.pName1 = "未成工事支出金"
                            pCheck.dKin1 = iSagaku(0)
                            pCheck.sKin1 = iSagaku(0)
                            pCheck.pName2 = mdata.pKmkNm
                            pCheck.dKin2 = mdata.dMisKin
                            pCheck.sKin2 = mdata.dMisKin
                            ' Detail rows carry no difference; the overall difference appears only
                            ' in the closing total row.
                            pCheck.dSagaku = 0
                            pCheck.sSagaku = ""
                            pCheck.pBiko = ""
                            m_pPrtMeisai.Add(pCheck)
                            iRes += 1
                        Else
                            pCheck = New clsPrtMaisai
                            pCheck.iKbn = 2
                            pCheck.pCheckKomoku = ""
                            pCheck.pKekka = ""
                            pCheck.pName1 = ""
                            pCheck.dKin1 = 0
                            pCheck.sKin1 = ""
                            pCheck.pName2 = mdata.pKmkNm
                            pCheck.dKin2 = mdata.dMisKin
                            pCheck.sKin2 = mdata.dMisKin
                            pCheck.dSagaku = 0
                            pCheck.sSagaku = ""
                            pCheck.pBiko = ""
                            m_pPrtMeisai.Add(pCheck)
                            iRes += 1
                        End If
                    End If
                End If
            Next

            '最後に合計額を入れる    (     科目金額(科目マスタ)     ,     金額（工事ﾏｽﾀ）     )
            pCheck = New clsPrtMaisai
            ' The total row is always written after a mismatch. Example: iSagaku(0) = 10000 with
            ' listed amounts 6000 and 3500 shows 10000 against 9500 and a difference of 500.
            pCheck.iKbn = 2
            pCheck.pCheckKomoku = ""
            pCheck.pKekka = ""
            pCheck.pName1 = "■　合　計　■"
            pCheck.dKin1 = iSagaku(0)
            pCheck.sKin1 = iSagaku(0)
            pCheck.pName2 = ""
            pCheck.dKin2 = iSagaku(1)
            pCheck.sKin2 = iSagaku(1)
            pCheck.dSagaku = iSagaku(0) - iSagaku(1)
            pCheck.sSagaku = iSagaku(0) - iSagaku(1)
            pCheck.pBiko = ""
            m_pPrtMeisai.Add(pCheck)


        Catch ex As Exception
            Return -1
        End Try
        Return 1
    End Function

    '------------------------------------------------------
    'CheckD：完成工事原価チェック
    '引数   ：pCheckDataList　②入力データ （参照渡し）
    '               (In) clsZAN  　　財務残高データ
    '            m_pPrtMeisai　①出力データ （参照渡し）
    '               (In) clsPrtMaisai　チェックリスト（明細）
    '           
    '戻り値 : 1       　チェック終了
    '        -1       　チェック時エラー
    '機能説明 : 科目金額の計算　　と完成工事原価の差額の計算
    '          -------------------------------------------
    '          　  　科目金額           完成工事原価    
    '           --------------------------------
    '           　    科目金額計     　　工事完成ﾌﾗｸﾞon 　
    '
    '           科目金額合計  :  科目金額を計
    '           完成工事原価  :  完成工事原価金額を計
    'その他 : 
    Public Shared Function CheckD() As Integer
        ' Both totals come from the same records: in-range codes from f_sKotei(6) to f_sKotei(7)
        ' with cKojiInKbn = 3. Index 0 sums dKam and index 1 sums dKanKin.
        Dim iSagaku(2) As Decimal
        Dim pCheck As clsPrtMaisai

        Try
            For ii As Integer = 0 To 2
                iSagaku(ii) = 0
            Next

            For Each mdata In m_pZan
                If f_sKotei(6) <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= f_sKotei(7) Then
                    If 3 = mdata.cKojiInKbn Then
                        iSagaku(0) += mdata.dKam
                        iSagaku(1) += mdata.dKanKin
                    End If
                End If
            Next

            '出力データを作成
            pCheck = New clsPrtMaisai
            pCheck.iKbn = 3
            pCheck.pCheckKomoku = "◆　完成工事原価チェック"
            If iSagaku(0) = iSagaku(1) Then
                pCheck.pKekka = "○"
                pCheck.pName1 = ""
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = ""
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            Else
                pCheck.pKekka = "×"
                pCheck.pName1 = "【　科　目　】"
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = "【　工　事　】"
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            End If
            m_pPrtMeisai.Add(pCheck)

            '工事金額を持つリストを作成
            If iSagaku(0) = iSagaku(1) Then
                Return 1
            End If

            f_iRetFlg += 1

            ' Unlike CheckB and CheckE, every qualifying record is listed, including ones whose
            ' dKam equals dKanKin. Each row shows its own difference, dKam minus dKanKin.
            For Each mdata In m_pZan
                If f_sKotei(6) <= mdata.sNaiKmkCd And mdata.sNaiKmkCd <= f_sKotei(7) Then
                    If 3 = mdata.cKojiInKbn Then
                        pCheck = New clsPrtMaisai
                        pCheck.iKbn = 3
                        pCheck.pCheckKomoku = ""
                        pCheck.pKekka = ""
                        pCheck.pName1 = mdata.pKmkNm
                        pCheck.dKin1 = mdata.dKam
                        pCheck.sKin1 = mdata.dKam
                        pCheck.pName2 = ""
                        pCheck.dKin2 = mdata.dKanKin
                        pCheck.sKin2 = mdata.dKanKin
                        pCheck.dSagaku = mdata.dKam - mdata.dKanKin
                        pCheck.sSagaku = mdata.dKam - mdata.dKanKin
                        pCheck.pBiko = ""
                        m_pPrtMeisai.Add(pCheck)
                    End If
                End If
            Next

            '最後に合計額を入れる
            pCheck = New clsPrtMaisai
            ' The closing row repeats both totals, and its difference equals the sum of the
            ' per-record differences listed above it.
            pCheck.iKbn = 3
            pCheck.pCheckKomoku = ""
            pCheck.pKekka = ""
            pCheck.pName1 = "■　合　計　■"
            pCheck.dKin1 = iSagaku(0)
            pCheck.sKin1 = iSagaku(0)
            pCheck.pName2 = ""
            pCheck.dKin2 = iSagaku(1)
            pCheck.sKin2 = iSagaku(1)
            pCheck.dSagaku = iSagaku(0) - iSagaku(1)
            pCheck.sSagaku = iSagaku(0) - iSagaku(1)
            pCheck.pBiko = ""
            m_pPrtMeisai.Add(pCheck)


        Catch ex As Exception
            Return -1
        End Try
        Return 1
    End Function

    '------------------------------------------------------
    'CheckE：完成工事高チェック
    '引数   ：pCheckDataList　②入力データ （参照渡し）
    '               (In) clsZAN  　　財務残高データ
    '            m_pPrtMeisai　①出力データ （参照渡し）
    '               (In) clsPrtMaisai　チェックリスト（明細）
    '           
    '戻り値 : 1       　チェック終了
    '        -1       　チェック時エラー
    '機能説明 : 科目金額と原価金額の差額の計算　　と完成工事原価の差額の計算
    '          -------------------------------------------
    '          　  　科目金額           完成工事原価    
    '           --------------------------------
    '           　    科目金額計 　  　原価金額計    
    '
    '           科目金額合計  :  科目金額を計
    'その他 : 
    Public Shared Function CheckE() As Integer
        Dim iSagaku(2) As Decimal
        Dim pCheck As clsPrtMaisai

        Try
            For ii As Integer = 0 To 2
                iSagaku(ii) = 0
            Next

            For Each mdata In m_pZan
                ' This check uses no code range. Any record with cKojiInKbn = 5 adds its dKam to
                ' index 0 and its dKanKin to index 1.
                If 5 = mdata.cKojiInKbn Then
                    iSagaku(0) += mdata.dKam
                    iSagaku(1) += mdata.dKanKin
                End If
            Next

            '出力データを作成
            pCheck = New clsPrtMaisai
            pCheck.iKbn = 4
            pCheck.pCheckKomoku = "◆　完成工事高チェック"
            If iSagaku(0) = iSagaku(1) Then
                pCheck.pKekka = "○"
                pCheck.pName1 = ""
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = ""
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            Else
                pCheck.pKekka = "×"
                pCheck.pName1 = "【　科　目　】"
                pCheck.dKin1 = 0
                pCheck.sKin1 = ""
                pCheck.pName2 = "【　工　事　】"
                pCheck.dKin2 = 0
                pCheck.sKin2 = ""
                pCheck.dSagaku = 0
                pCheck.sSagaku = ""
                pCheck.pBiko = ""
            End If
            m_pPrtMeisai.Add(pCheck)

            ' Unequal totals mean at least one record's dKam differs from its dKanKin, so a
            ' failing check always adds at least one detail row after the header.
            If iSagaku(0) = iSagaku(1) Then
                Return 1
            End If

            f_iRetFlg += 1

            '差額が発生した科目について、科目金額/完成工事高を出力する。
            For Each mdata In m_pZan
                ' Only records whose own amounts differ are listed, and no total row follows. For
                ' example, dKam 8000 and dKanKin 7700 produce a row with a difference of 300.
                If 5 = mdata.cKojiInKbn Then
                    If mdata.dKam <> mdata.dKanKin Then
                        pCheck = New clsPrtMaisai
                        pCheck.iKbn = 4
                        pCheck.pCheckKomoku = ""
                        pCheck.pKekka = ""
                        pCheck.pName1 = mdata.pKmkNm
                        pCheck.dKin1 = mdata.dKam
                        pCheck.sKin1 = mdata.dKam
                        pCheck.pName2 = ""
                        pCheck.dKin2 = mdata.dKanKin
                        pCheck.sKin2 = mdata.dKanKin
                        pCheck.dSagaku = mdata.dKam - mdata.dKanKin
                        pCheck.sSagaku = mdata.dKam - mdata.dKanKin
                        pCheck.pBiko = ""
                        m_pPrtMeisai.Add(pCheck)
                    End If
                End If
            Next

        Catch ex As Exception
            ' Rows already added to m_pPrtMeisai and the f_iRetFlg increment stay in place when
            ' this returns -1.
            Return -1
        End Try
        Return 1
    End Function


End Class
