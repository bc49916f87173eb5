' Builds per-project monthly receipt figures for the receipts list and stores them as clsKOJNYU
' objects in two shared collections. GetKOJNYU first calls MergeK76(1) and then MakeMot, which
' fills the #MOT temporary table. It then runs two SQL queries that join every KF22 project to
' KF80 totals and to #MOT month sums, read through KF10 category codes. The first query fills
' m_pKojNyu with 完成高 and the months 月00 to 月19; the second fills m_pKojNyuM from category 7 lines
' only. Whether the method succeeds, returns early or throws, DropMOT and DropKF76 run afterwards.
Imports System.Text
Imports COMLIBRARY
Imports CKRBASELIBRARY
Partial Public Class KrZanCheck
    '''<summary>
    '''工事毎の入金一覧表のデータを取得
    ''' </summary>
    '''<returns cref="Integer">1 = 成功, -1 = エラー</returns>
    Public Shared Function GetKOJNYU() As Integer
        ' sb holds the main receipts query and sbM the query limited to category 7 lines; both are
        ' sent to f_clsConKei.GetTableSchema as plain text.
        Dim sb As New StringBuilder
        Dim sbM As New StringBuilder
        Dim sbK As New StringBuilder

        ' The inner Try/Finally drops the temporary tables before the outer Catch turns any
        ' exception into -1. An exception raised inside DropMOT or DropKF76 is also caught and
        ' gives -1.
        Try
            Try

                '仮想テーブルへのマージ(K76)
                Dim ret As Integer = MergeK76(1)
                ' Any code other than 1 from MergeK76 is returned unchanged, not mapped to -1. The
                ' Finally block still calls DropMOT and DropKF76, even though MakeMot has not run
                ' yet.
                If ret <> 1 Then Return ret

                '仮想テーブルへのマージ(月別データ・SQLはMakeMot内)
                ret = MakeMot()
                ' Both queries below read #MOT. #MOT is a SQL Server local temporary table, so
                ' they only find it when they run in the same session in which MakeMot created it.
                If ret <> 1 Then Return ret

                With sb
                    .AppendLine("SELECT ")
                    ' KF22 is qualified with the common database name, while KF80 and KF10 in the
                    ' subqueries are not, so those resolve against the connection's current
                    ' database. Every join is a LEFT JOIN, so each KF22 project gives exactly one
                    ' row, even when it has no postings.
                    .AppendLine(String.Format(" {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    ' Sales total is URI credit minus debit plus tax, with missing sums counted as
                    ' 0. For example, credit 5000, debit 200 and tax 480 give 5000 - 200 + 480 =
                    ' 5280.
                    .AppendLine(", (ISNULL(URI.貸方, 0) - ISNULL(URI.借方, 0) + ISNULL(URI.消費税, 0)) AS 完成高 ")
                    ' Month 00 is the opening balance: net credit of category 8 lines plus net
                    ' credit of category 7 lines from KF80. For example, NYU credit 3000, debit 0
                    ' and MAE credit 500, debit 100 give 3000 + 400 = 3400. Tax is not included
                    ' here, unlike 完成高.
                    .AppendLine(", ((ISNULL(NYU.貸方, 0) - ISNULL(NYU.借方, 0)) + (ISNULL(MAE.貸方, 0) - ISNULL(MAE.借方, 0))) AS 月00 ")
                    ' TOR columns are NULL when a project has no qualifying #MOT rows, or no rows
                    ' for a given month. The row loop below then relies on the conversion helper's
                    ' fallback argument.
                    .AppendLine(", TOR.月01 ")
                    .AppendLine(", TOR.月02 ")
                    .AppendLine(", TOR.月03 ")
                    .AppendLine(", TOR.月04 ")
                    .AppendLine(", TOR.月05 ")
                    .AppendLine(", TOR.月06 ")
                    .AppendLine(", TOR.月07 ")
                    .AppendLine(", TOR.月08 ")
                    .AppendLine(", TOR.月09 ")
                    .AppendLine(", TOR.月10 ")
                    .AppendLine(", TOR.月11 ")
                    .AppendLine(", TOR.月12 ")
                    .AppendLine(", TOR.月13 ")
                    .AppendLine(", TOR.月14 ")
                    .AppendLine(", TOR.月15 ")
                    .AppendLine(", TOR.月16 ")
                    .AppendLine(", TOR.月17 ")
                    .AppendLine(", TOR.月18 ")
                    .AppendLine(", TOR.月19 ")
                    .AppendLine(String.Format(" FROM {0}.dbo.KF22 ", CKRConnectionInfo.InitialDatabaseCom))
                    '過去伝票の取得
                    .AppendLine("LEFT JOIN ( ")
                    .AppendLine("  SELECT ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(", SUM(KF80.借方) AS 借方 ")
                    .AppendLine(", SUM(KF80.貸方) AS 貸方 ")
                    .AppendLine(", SUM(KF80.消費税) AS 消費税 ")
                    .AppendLine("  FROM KF80 ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード ")
                    ' The WHERE test on KF10 drops KF80 rows that have no matching KF10 account,
                    ' so this LEFT JOIN acts like an inner join. MAE sums only category 7
                    ' accounts.
                    .AppendLine("  WHERE KF10.工事要素区分 IN(7) ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(String.Format(") AS MAE ON MAE.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    '入金伝票の取得
                    .AppendLine("LEFT JOIN ( ")
                    .AppendLine("  SELECT ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(", SUM(KF80.借方) AS 借方 ")
                    .AppendLine(", SUM(KF80.貸方) AS 貸方 ")
                    .AppendLine(", SUM(KF80.消費税) AS 消費税 ")
                    .AppendLine("  FROM KF80 ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード ")
                    ' NYU sums only category 8 accounts, using the same structure as MAE.
                    .AppendLine("  WHERE KF10.工事要素区分 IN(8) ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(String.Format(") AS NYU ON NYU.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    '売上伝票の取得
                    .AppendLine("LEFT JOIN ( ")
                    .AppendLine("  SELECT ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(", SUM(KF80.借方) AS 借方 ")
                    .AppendLine(", SUM(KF80.貸方) AS 貸方 ")
                    .AppendLine(", SUM(KF80.消費税) AS 消費税 ")
                    .AppendLine("  FROM KF80 ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード ")
                    ' URI sums only category 9 accounts; these totals feed only 完成高.
                    .AppendLine("  WHERE KF10.工事要素区分 IN(9) ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(String.Format(") AS URI ON URI.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    '作成したデータテーブルから月別データ集計のSQL文生成
                    .AppendLine("LEFT JOIN ( ")
                    .AppendLine("  SELECT ")
                    .AppendLine("  #MOT.工事コード ")
                    ' Each column adds up 金額 + 内税消費税 for one 月数 value. The CASE has no ELSE
                    ' branch, so other months give NULL, and SUM skips NULL. The sign depends on
                    ' 貸借発生 and the KF10 category: with 貸借発生 = 1, category 8 is negated and
                    ' category 7 is kept; otherwise the signs flip. Example: a month-3 row with
                    ' 貸借発生 1, category 8, 金額 1000 and tax 100 adds -1100 to 月03.
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月01 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月02 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月03 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月04 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月05 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月06 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月07 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月08 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月09 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  10 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月10 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  11 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月11 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  12 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月12 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  13 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月13 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  14 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月14 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  15 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月15 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  16 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月16 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  17 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月17 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  18 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月18 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  19 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE KF10.工事要素区分 WHEN 8 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END ELSE CASE KF10.工事要素区分 WHEN 8 THEN (#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END END END) AS 月19 ")
                    .AppendLine("  FROM #MOT ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード ")
                    .AppendLine("  LEFT JOIN KF10 AS KF10A ON KF10A.内部科目コード = #MOT.相手科目コード ")
                    .AppendLine("  WHERE ")
                    ' Category 8 lines count unless their counterpart account is category 9. A
                    ' missing counterpart is read as 0 by ISNULL, so it passes this test.
                    .AppendLine("  (KF10.工事要素区分 IN(8) AND ISNULL(KF10A.工事要素区分, 0) <> 9) ")
                    ' Category 7 lines count only when their counterpart is category 9. A NULL
                    ' counterpart fails IN(9), so such lines are excluded.
                    .AppendLine("  OR (KF10.工事要素区分 IN(7) AND KF10A.工事要素区分 IN(9)) ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  #MOT.工事コード ")
                    .AppendLine(String.Format(") AS TOR ON TOR.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    .AppendLine("ORDER BY ")
                    .AppendLine(String.Format("  {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                End With

                '月別データを取得
                Dim dt As DataTable = f_clsConKei.GetTableSchema(sb.ToString(), True)
                Dim sKey As String
                ' When no rows come back, nothing is added to m_pKojNyu, and the method still goes
                ' on to the second query.
                If dt.Rows.Count <> 0 Then
                    For Each dtR As DataRow In dt.Rows
                        Dim KojNyu As New clsKOJNYU
                        ' The project code is converted with 0 given as the fallback argument.
                        KojNyu.lKojiCd = CkrFunc.CnvCInt(dtR.Item("工事コード"), 0)
                        '完成高の取得
                        KojNyu.dKansei = CkrFunc.CnvCDec(dtR.Item("完成高"), 0)

                        '各月のデータの作成
                        For i As Integer = 0 To 19
                            ' The column name is built from the loop index padded to two digits;
                            ' for example, i = 5 gives "月05" and i = 0 gives "月00". Index 0 holds
                            ' the opening balance and 1 to 19 hold the TOR month sums.
                            sKey = String.Format("月{0:D2}", i)
                            ' Values are stored through clsKOJNYU's default indexer, using the
                            ' same index as the column number.
                            KojNyu(i) = CkrFunc.CnvCDec(dtR.Item(sKey), 0)
                        Next
                        ' Rows are appended in project-code order, matching the ORDER BY. The
                        ' collection is not cleared in this method, so entries from earlier calls
                        ' stay in it.
                        m_pKojNyu.Add(KojNyu)
                    Next
                End If

                With sbM
                    .AppendLine("SELECT ")
                    .AppendLine(String.Format(" {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    ' Month 00 here is the net of the 未成 columns (credit minus debit) on category
                    ' 7 KF80 lines. For example, 貸方未成 800 and 借方未成 300 give 500.
                    .AppendLine(", (ISNULL(MAE.貸方未成, 0) - ISNULL(MAE.借方未成, 0)) AS 月00 ")
                    .AppendLine(", TOR.月01 ")
                    .AppendLine(", TOR.月02 ")
                    .AppendLine(", TOR.月03 ")
                    .AppendLine(", TOR.月04 ")
                    .AppendLine(", TOR.月05 ")
                    .AppendLine(", TOR.月06 ")
                    .AppendLine(", TOR.月07 ")
                    .AppendLine(", TOR.月08 ")
                    .AppendLine(", TOR.月09 ")
                    .AppendLine(", TOR.月10 ")
                    .AppendLine(", TOR.月11 ")
                    .AppendLine(", TOR.月12 ")
                    .AppendLine(", TOR.月13 ")
                    .AppendLine(", TOR.月14 ")
                    .AppendLine(", TOR.月15 ")
                    .AppendLine(", TOR.月16 ")
                    .AppendLine(", TOR.月17 ")
                    .AppendLine(", TOR.月18 ")
                    .AppendLine(", TOR.月19 ")
                    .AppendLine(String.Format(" FROM {0}.dbo.KF22 ", CKRConnectionInfo.InitialDatabaseCom))
                    '過去伝票の取得
                    .AppendLine("LEFT JOIN ( ")
                    .AppendLine("  SELECT ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(", SUM(KF80.借方未成) AS 借方未成 ")
                    .AppendLine(", SUM(KF80.貸方未成) AS 貸方未成 ")
                    .AppendLine("  FROM KF80 ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード ")
                    .AppendLine("  WHERE KF10.工事要素区分 IN(7) ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  KF80.工事コード ")
                    .AppendLine(String.Format(") AS MAE ON MAE.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    '作成したデータテーブルから月別データ集計のSQL文生成
                    .AppendLine("LEFT JOIN ( ")
                    .AppendLine("  SELECT ")
                    .AppendLine("  #MOT.工事コード ")
                    ' Both branches of the inner KF10A CASE give the same value, so the sign
                    ' depends only on 貸借発生. A row with 貸借発生 = 1 is negated and any other value is
                    ' kept positive. Example: a month-2 row with 貸借発生 1, 金額 2000 and tax 200 adds
                    ' -2200 to 月02.
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月01 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月02 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月03 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月04 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月05 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月06 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月07 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月08 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月09 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月10 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月11 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月12 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月13 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月14 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月15 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月16 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月17 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月18 ")
                    .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE #MOT.貸借発生 WHEN 1 THEN CASE  KF10A.工事要素区分	WHEN 9 THEN -(#MOT.金額 + #MOT.内税消費税) ELSE -(#MOT.金額 + #MOT.内税消費税) END ELSE CASE  KF10A.工事要素区分 WHEN 9 THEN (#MOT.金額 + #MOT.内税消費税) ELSE (#MOT.金額 + #MOT.内税消費税) END END END) AS 月19 ")
                    .AppendLine("  FROM #MOT ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード ")
                    .AppendLine("  LEFT JOIN KF10 AS KF10A ON KF10A.内部科目コード = #MOT.相手科目コード ")
                    .AppendLine("  WHERE ")
                    ' Only category 7 lines are summed, whatever their counterpart account is,
                    ' unlike the first query's TOR filter.
                    .AppendLine("  (KF10.工事要素区分 IN(7)) ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  #MOT.工事コード ")
                    .AppendLine(String.Format(") AS TOR ON TOR.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                    .AppendLine("ORDER BY ")
                    .AppendLine(String.Format("  {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
                End With
                '月別データを取得
                Dim dtM As DataTable = f_clsConKei.GetTableSchema(sbM.ToString(), True)
                If dtM.Rows.Count <> 0 Then
                    For Each dtRM As DataRow In dtM.Rows
                        Dim KojNyuM As New clsKOJNYU
                        KojNyuM.lKojiCd = CkrFunc.CnvCInt(dtRM.Item("工事コード"), 0)
                        ' 完成高 is always 0 for this list because sbM selects no sales total.
                        KojNyuM.dKansei = 0
                        '各月のデータの作成
                        For i As Integer = 0 To 19
                            sKey = String.Format("月{0:D2}", i)
                            ' This list writes to dKinM instead of the default indexer used for
                            ' m_pKojNyu; the column keys 月00 to 月19 are the same.
                            KojNyuM.dKinM(i) = CkrFunc.CnvCDec(dtRM.Item(sKey), 0)
                        Next
                        ' Rows are appended to m_pKojNyuM, which this method also does not clear
                        ' first.
                        m_pKojNyuM.Add(KojNyuM)
                    Next
                End If

            Finally
                '仮想テーブル(月別データ)の削除
                DropMOT()
                '仮想テーブルの削除
                DropKF76()
            End Try
        Catch ex As Exception
            ' Every exception gives -1. Rows already added to either collection before the failure
            ' stay there.
            Return -1
        End Try
        ' 1 is returned only when both merges returned 1 and both queries and loops completed
        ' without an exception.
        Return 1
    End Function

End Class
