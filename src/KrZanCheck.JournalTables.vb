' Builds two SQL temporary tables, one after the other, for consumption-tax checking, both run
' through the shared connection f_clsConKei. MergeK76 unions KF76 with KF71 and KF72, mapping them
' into KF76's column layout, and saves the result as #KF76. MakeMot then reads #KF76 and expands
' it into #MOT: each journal row becomes a debit-view row and a credit-view row, and separate rows
' post the tax amounts to the accounts that KF04 gives for fixed account numbers 1 and 2. Because
' # tables live only in the connection's session, MergeK76 must run first on the same connection.
' Neither method drops a table, so a repeat call in one session hits an existing target for SELECT
' INTO. Both methods return 1 on success or -1 if the statement throws.
Imports COMLIBRARY
Imports CKRBASELIBRARY
Imports CKRVBRCONTROL


Imports VBReport.CellReport
Imports System.Text

Partial Public Class KrZanCheck
    '-----------------------------------------------------------------------------------------
    '   ②勘定科目別月計表全体部位
    '-----------------------------------------------------------------------------------------

    '-------------------------------------------------------------------------------
    ' 機能      :消費税計算用の一時ファイル作成
    ' 返り値    :  エラー内容
    ' 機能説明  :  エラー内容
    ' 備考      :
    '-------------------------------------------------------------------------------
    Public Shared Function MergeK76(intKbn As Integer) As Integer
        '-------------------------------------------------------------------------------
        '   処理概要： 仕訳データと未払振替データを統合する
        '   　　○
        '   変数説明： 　
        '      　
        '   備　　考：
        '-------------------------------------------------------------------------------
        Dim strSQL As New StringBuilder

        ' UNION ALL matches columns by position, not by alias, so every later branch must list its
        ' columns in exactly KF76's order and count. The resulting columns take KF76's own names,
        ' so the aliases below only document intent, and MakeMot's names such as 貸方率区分 resolve
        ' against KF76's actual column names. UNION ALL keeps duplicate rows.
        With strSQL
            .AppendLine("Select")
            .AppendLine("  * INTO #KF76")
            .AppendLine("FROM")
            .AppendLine("  (")
            .AppendLine("    SELECT")
            .AppendLine("      KF76.*")
            .AppendLine("    FROM")
            .AppendLine("      KF76")
            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            ' KF71 rows become journals with the KF71 account on the debit side, carrying all the
            ' tax detail, and the unpaid account plus vendor code on the credit side.
            .AppendLine("      KF71.データ区分 AS データ区分,")
            .AppendLine("      KF71.月数 AS 月数,")
            .AppendLine("      KF71.伝票No AS 伝票No,")
            .AppendLine("      KF71.伝票日付 AS 伝票日付,")
            .AppendLine("      KF71.品名コード AS 品名摘要コード,")
            .AppendLine("      KF71.品名 AS 品名摘要名,")
            .AppendLine("      KF71.科目コード AS 借方科目コード,")
            .AppendLine("      KF71.補助コード AS 借方補助コード,")
            .AppendLine("      KF71.未成工事支出金内訳 AS 借方未成工事内訳,")
            ' Literal zeros fill columns that KF71 has no source for; each must convert implicitly
            ' to the type of the matching KF76 column, or the whole statement fails.
            .AppendLine("      0 AS 借方発注者コード,")
            .AppendLine("      KF71.金額 AS 借方金額,")
            .AppendLine("      KF71.消費税取引区分 AS 借方消費税取引区分,")
            .AppendLine("      KF71.消費税課税区分 AS 借方消費税課税区分,")
            .AppendLine("      KF71.消費税課税区分修正 AS 借方消費税課税区分修正,")
            .AppendLine("      KF71.事業区分 AS 借方事業区分,")
            .AppendLine("      KF71.税率区分 AS 借方税率区分,")
            .AppendLine("      KF71.新旧区分 AS 借方新旧区分,")
            .AppendLine("      KF71.外税消費税 AS 借方外税消費税,")
            .AppendLine("      KF71.内税消費税 AS 借方内税消費税,")
            .AppendLine("      KF71.工事コード AS 借方工事コード,")
            .AppendLine("      KF71.工種コード AS 借方工種コード,")
            .AppendLine("      KF71.未払科目コード AS 貸方科目コード,")
            .AppendLine("      KF71.業者コード AS 貸方補助コード,")
            .AppendLine("      0 AS 貸方未成工事内訳,")
            .AppendLine("      0 AS 貸方発注者コード,")
            ' The credit amount is tax-inclusive. For example, 金額 10000, 外税 1000 and 内税 0 give a
            ' debit of 10000 with 外税 1000, against a credit of 11000.
            .AppendLine("      KF71.金額 + KF71.内税消費税 + KF71.外税消費税 AS 貸方金額,")
            .AppendLine("      0 AS 貸方消費税取引区分,")
            .AppendLine("      0 AS 貸方消費税課税区分,")
            .AppendLine("      0 AS 貸方消費税課税区分修正,")
            .AppendLine("      0 AS 貸方事業区分,")
            .AppendLine("      0 AS 貸方率区分,")
            .AppendLine("      0 AS 貸方新旧区分,")
            .AppendLine("      0 AS 貸方外税消費税,")
            .AppendLine("      0 AS 貸方内税消費税,")
            .AppendLine("      0 AS 貸方工事コード,")
            .AppendLine("      0 AS 貸方工種コード,")
            .AppendLine("      0 AS 数量,")
            .AppendLine("      0 AS 単価,")
            .AppendLine("      KF71.削除ＦＬＧ AS 削除FLG,")
            .AppendLine("      KF71.業種コード AS 借方業種コード,")
            .AppendLine("      0 AS 貸方業種コード,")
            .AppendLine("      0 AS 仕訳伝票番号")
            .AppendLine("    FROM")
            .AppendLine("      KF71")
            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            ' KF72 is the mirror image of KF71: the unpaid account and vendor go on the debit side
            ' with the tax-inclusive amount, and the KF72 account goes on the credit side with the
            ' tax detail. For example, 金額 5000 with 外税 500 gives a debit of 5500 and a credit of
            ' 5000.
            .AppendLine("      KF72.データ区分 AS データ区分,")
            .AppendLine("      KF72.月数 AS 月数,")
            .AppendLine("      KF72.伝票No AS 伝票No,")
            .AppendLine("      KF72.伝票日付 AS 伝票日付,")
            .AppendLine("      KF72.品名コード AS 品名摘要コード,")
            .AppendLine("      KF72.品名 AS 品名摘要名,")
            .AppendLine("      KF72.未払科目コード AS 借方科目コード,")
            .AppendLine("      KF72.業者コード AS 借方補助コード,")
            .AppendLine("      0 AS 借方未成工事内訳,")
            .AppendLine("      0 AS 借方発注者コード,")
            ' This is the same inclusive sum as the KF71 branch, so a row from either source
            ' balances only once its tax rows are added in MakeMot.
            .AppendLine("      KF72.金額 + KF72.内税消費税 + KF72.外税消費税 AS 借方金額,")
            .AppendLine("      0 AS 借方消費税取引区分,")
            .AppendLine("      0 AS 借方消費税課税区分,")
            .AppendLine("      0 AS 借方消費税課税区分修正,")
            .AppendLine("      0 AS 借方事業区分,")
            .AppendLine("      0 AS 借方税率区分,")
            .AppendLine("      0 AS 借方新旧区分,")
            .AppendLine("      0 AS 借方外税消費税,")
            .AppendLine("      0 AS 借方内税消費税,")
            .AppendLine("      0 AS 借方工事コード,")
            .AppendLine("      0 AS 借方工種コード,")
            .AppendLine("      KF72.科目コード AS 貸方科目コード,")
            .AppendLine("      KF72.補助コード AS 貸方補助コード,")
            .AppendLine("      KF72.未成工事支出金内訳 AS 貸方未成工事内訳,")
            .AppendLine("      0 AS 貸方発注者コード,")
            .AppendLine("      KF72.金額 AS 貸方金額,")
            .AppendLine("      KF72.消費税取引区分 AS 貸方消費税取引区分,")
            .AppendLine("      KF72.消費税課税区分 AS 貸方消費税課税区分,")
            .AppendLine("      KF72.消費税課税区分修正 AS 貸方消費税課税区分修正,")
            .AppendLine("      KF72.事業区分 AS 貸方事業区分,")
            .AppendLine("      KF72.税率区分 AS 貸方率区分,")
            .AppendLine("      KF72.新旧区分 AS 貸方新旧区分,")
            .AppendLine("      KF72.外税消費税 AS 貸方外税消費税,")
            .AppendLine("      KF72.内税消費税 AS 貸方内税消費税,")
            .AppendLine("      KF72.工事コード AS 貸方工事コード,")
            .AppendLine("      KF72.工種コード AS 貸方工種コード,")
            .AppendLine("      0 AS 数量,")
            .AppendLine("      0 AS 単価,")
            .AppendLine("      KF72.削除ＦＬＧ AS 削除FLG,")
            .AppendLine("      0 AS 借方業種コード,")
            .AppendLine("      KF72.業種コード AS 貸方業種コード,")
            .AppendLine("      0 AS 仕訳伝票番号")
            .AppendLine("    FROM")
            .AppendLine("      KF72")
            ' The outer WHERE filters the derived table through this alias; INTO #KF76 above is
            ' what actually creates the temporary table.
            .AppendLine("  ) AS #KF76")
            .AppendLine("WHERE")
            ' Only rows flagged 1 or 2 are kept. Any other flag value is excluded, and so is NULL,
            ' because NULL IN (...) is never true.
            .AppendLine("  #KF76.削除FLG In(1, 2)")
            ' When intKbn is 0, rows are limited to months 0 through SyoriMon inclusive; any other
            ' value keeps every month. For example, SyoriMon = 3 keeps months 0, 1, 2 and 3.
            ' SyoriMon is read when the string is built and inserted as literal text.
            If intKbn = 0 Then
                .AppendLine($"  AND #KF76.月数 BETWEEN 0 And {SyoriMon}")
            End If

        End With


        ' The table is created in f_clsConKei's session, so MakeMot must run on this same
        ' connection, and #KF76 must not already exist there.
        Try
            f_clsConKei.ExecuteNonQuery(strSQL.ToString)
        Catch ex As Exception
            ' Any failure, such as a type mismatch in the union or #KF76 already existing, is
            ' swallowed and reported only as -1, so callers must check the result before calling
            ' MakeMot.
            Return -1
        End Try

        '-----------------------------------------------------------------------------------------
        MergeK76 = 1
    End Function

    '-------------------------------------------------------------------------------
    ' 機能      :消費税計算用の一時ファイル作成
    ' 返り値    :  エラー内容
    ' 機能説明  :  エラー内容
    ' 備考      :
    '-------------------------------------------------------------------------------
    Public Shared Function MakeMot() As Integer
        '-------------------------------------------------------------------------------
        '   処理概要： 
        '   　　○
        '   変数説明： 　
        '      　
        '   備　　考：
        '-------------------------------------------------------------------------------

        Dim strSQL As New StringBuilder

        ' There are six UNION ALL branches. The first two turn every #KF76 row into one row per
        ' side, with that side's account as 科目 and the opposite side as 相手. The last four add a
        ' tax row for each side whose transaction class is 1 or 2 and whose tax is nonzero. All
        ' branches must keep the same column order and count.
        With strSQL
            .AppendLine("SELECT")
            .AppendLine("  * INTO #MOT")
            .AppendLine("FROM")
            .AppendLine("  (")
            .AppendLine("    SELECT")
            .AppendLine("       #KF76.データ区分 AS データ区分")
            .AppendLine("      ,#KF76.月数 AS 月数")
            .AppendLine("      ,#KF76.伝票No AS 伝票No")
            .AppendLine("      ,#KF76.伝票日付 AS 伝票日付")
            .AppendLine("      ,#KF76.品名摘要名 AS 品名摘要名")
            ' 貸借発生 1 marks a row seen from the debit side, and 2 marks one seen from the credit
            ' side. The tax branches reuse these values to show which side produced the tax.
            .AppendLine("      ,1 AS 貸借発生")
            .AppendLine("      ,#KF76.借方科目コード AS 科目コード")
            .AppendLine("      ,#KF76.借方補助コード AS 補助コード")
            .AppendLine("      ,#KF76.借方未成工事内訳 AS 未成工事内訳")
            .AppendLine("      ,#KF76.借方発注者コード AS 発注者コード")
            .AppendLine("      ,#KF76.借方金額 AS 金額")
            .AppendLine("      ,#KF76.借方消費税取引区分 AS 消費税取引区分")
            .AppendLine("      ,#KF76.借方消費税課税区分 AS 消費税課税区分")
            .AppendLine("      ,#KF76.借方事業区分 AS 事業区分")
            .AppendLine("      ,#KF76.借方税率区分 AS 税率区分")
            .AppendLine("      ,#KF76.借方外税消費税 AS 外税消費税")
            .AppendLine("      ,#KF76.借方内税消費税 AS 内税消費税")
            .AppendLine("      ,#KF76.借方工事コード AS 工事コード")
            .AppendLine("      ,#KF76.借方工種コード AS 工種コード")
            .AppendLine("      ,#KF76.貸方科目コード AS 相手科目コード")
            .AppendLine("      ,#KF76.貸方補助コード AS 相手補助コード")
            .AppendLine("      ,#KF76.貸方未成工事内訳 AS 相手未成工事内訳")
            .AppendLine("      ,#KF76.貸方発注者コード AS 相手発注者コード")
            .AppendLine("      ,#KF76.貸方金額 AS 相手金額")
            .AppendLine("      ,#KF76.貸方消費税取引区分 AS 相手消費税取引区分")
            .AppendLine("      ,#KF76.貸方消費税課税区分 AS 相手消費税課税区分")
            .AppendLine("      ,#KF76.貸方事業区分 AS 相手事業区分")
            .AppendLine("      ,#KF76.貸方率区分 AS 相手税率区分")
            .AppendLine("      ,#KF76.貸方外税消費税 AS 相手外税消費税")
            .AppendLine("      ,#KF76.貸方内税消費税 AS 相手内税消費税")
            .AppendLine("      ,#KF76.貸方工事コード AS 相手工事コード")
            .AppendLine("      ,#KF76.貸方工種コード AS 相手工種コード")
            .AppendLine("      ,#KF76.借方業種コード AS 借方業種コード")
            .AppendLine("      ,#KF76.貸方業種コード AS 貸方業種コード")
            .AppendLine("    FROM")
            .AppendLine("      #KF76")
            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            .AppendLine("      #KF76.データ区分 AS データ区分")
            .AppendLine("      ,#KF76.月数 AS 月数")
            .AppendLine("      ,#KF76.伝票No AS 伝票No")
            .AppendLine("      ,#KF76.伝票日付 AS 伝票日付")
            .AppendLine("      ,#KF76.品名摘要名 AS 品名摘要名")
            ' Every column pairs with the first branch but with the sides swapped, so a single
            ' journal yields two rows that each name the other as 相手.
            .AppendLine("      ,2 AS 貸借発生")
            .AppendLine("      ,#KF76.貸方科目コード AS 科目コード")
            .AppendLine("      ,#KF76.貸方補助コード AS 補助コード")
            .AppendLine("      ,#KF76.貸方未成工事内訳 AS 未成工事内訳")
            .AppendLine("      ,#KF76.貸方発注者コード AS 発注者コード")
            .AppendLine("      ,#KF76.貸方金額 AS 金額")
            .AppendLine("      ,#KF76.貸方消費税取引区分 AS 消費税取引区分")
            .AppendLine("      ,#KF76.貸方消費税課税区分 AS 消費税課税区分")
            .AppendLine("      ,#KF76.貸方事業区分 AS 事業区分")
            ' The own-side rate comes from 貸方率区分 and the counter-side rate from 借方税率区分, following
            ' the column names that #KF76 inherits from KF76.
            .AppendLine("      ,#KF76.貸方率区分 AS 税率区分")
            .AppendLine("      ,#KF76.貸方外税消費税 AS 外税消費税")
            .AppendLine("      ,#KF76.貸方内税消費税 AS 内税消費税")
            .AppendLine("      ,#KF76.貸方工事コード AS 工事コード")
            .AppendLine("      ,#KF76.貸方工種コード AS 工種コード")
            .AppendLine("      ,#KF76.借方科目コード AS 相手科目コード")
            .AppendLine("      ,#KF76.借方補助コード AS 相手補助コード")
            .AppendLine("      ,#KF76.借方未成工事内訳 AS 相手未成工事内訳")
            .AppendLine("      ,#KF76.借方発注者コード AS 相手発注者コード")
            .AppendLine("      ,#KF76.借方金額 AS 相手金額")
            .AppendLine("      ,#KF76.借方消費税取引区分 AS 相手消費税取引区分")
            .AppendLine("      ,#KF76.借方消費税課税区分 AS 相手消費税課税区分")
            .AppendLine("      ,#KF76.借方事業区分 AS 相手事業区分")
            .AppendLine("      ,#KF76.借方税率区分 AS 相手税率区分")
            .AppendLine("      ,#KF76.借方外税消費税 AS 相手外税消費税")
            .AppendLine("      ,#KF76.借方内税消費税 AS 相手内税消費税")
            .AppendLine("      ,#KF76.借方工事コード AS 相手工事コード")
            .AppendLine("      ,#KF76.借方工種コード AS 相手工種コード")
            .AppendLine("      ,#KF76.借方業種コード AS 借方業種コード")
            .AppendLine("      ,#KF76.貸方業種コード AS 貸方業種コード")
            .AppendLine("    FROM")
            .AppendLine("      #KF76")

            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            .AppendLine("      #KF76.データ区分 AS データ区分")
            .AppendLine("      ,#KF76.月数 AS 月数")
            .AppendLine("      ,#KF76.伝票No AS 伝票No")
            .AppendLine("      ,#KF76.伝票日付 AS 伝票日付")
            .AppendLine("      ,#KF76.品名摘要名 AS 品名摘要名")
            .AppendLine("      ,1 AS 貸借発生")
            ' The account is a scalar subquery on KF04. If no row matches, it yields NULL and the
            ' final filter drops the row. If more than one row matches, the statement raises an
            ' error and the method returns -1.
            .AppendLine("      ,(Select 内部科目コード FROM KF04 WHERE KF04.固定科目No = 1) AS 科目コード") '仮受消費税
            .AppendLine("      ,0 AS 補助コード")
            .AppendLine("      ,0 AS 未成工事内訳")
            .AppendLine("      ,0 AS 発注者コード")
            ' The tax amount is the sum of both debit tax columns. For example, 内税 0 and 外税 800
            ' give 800.
            .AppendLine("      ,#KF76.借方内税消費税 + #KF76.借方外税消費税 AS 金額")
            .AppendLine("      ,0 AS 消費税取引区分")
            .AppendLine("      ,0 AS 消費税課税区分")
            .AppendLine("      ,0 AS 事業区分")
            .AppendLine("      ,0 AS 税率区分")
            .AppendLine("      ,0 AS 外税消費税")
            .AppendLine("      ,0 AS 内税消費税")
            .AppendLine("      ,0 AS 工事コード")
            .AppendLine("      ,0 AS 工種コード")
            ' The counter columns still describe the opposite side of the original journal, so
            ' each tax row can be traced back to the account it was generated against.
            .AppendLine("      ,#KF76.貸方科目コード AS 相手科目コード")
            .AppendLine("      ,#KF76.貸方補助コード AS 相手補助コード")
            .AppendLine("      ,#KF76.貸方未成工事内訳 AS 相手未成工事内訳")
            .AppendLine("      ,#KF76.貸方発注者コード AS 相手発注者コード")
            .AppendLine("      ,#KF76.貸方金額 AS 相手金額")
            .AppendLine("      ,#KF76.貸方消費税取引区分 AS 相手消費税取引区分")
            .AppendLine("      ,#KF76.貸方消費税課税区分 AS 相手消費税課税区分")
            .AppendLine("      ,#KF76.貸方事業区分 AS 相手事業区分")
            .AppendLine("      ,#KF76.貸方率区分 AS 相手税率区分")
            .AppendLine("      ,#KF76.貸方外税消費税 AS 相手外税消費税")
            .AppendLine("      ,#KF76.貸方内税消費税 AS 相手内税消費税")
            .AppendLine("      ,#KF76.貸方工事コード AS 相手工事コード")
            .AppendLine("      ,#KF76.貸方工種コード AS 相手工種コード")
            .AppendLine("      ,#KF76.借方業種コード AS 借方業種コード")
            .AppendLine("      ,#KF76.貸方業種コード AS 貸方業種コード")
            .AppendLine("    FROM")
            .AppendLine("      #KF76")
            ' Only debit sides with transaction class 1 and some nonzero tax produce this row.
            ' Class 2 goes to the next branch, and any other class produces no debit tax row.
            .AppendLine("      WHERE #KF76.借方消費税取引区分 = 1 AND (#KF76.借方外税消費税 <> 0 OR #KF76.借方内税消費税 <> 0)")

            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            .AppendLine("      #KF76.データ区分 AS データ区分")
            .AppendLine("      ,#KF76.月数 AS 月数")
            .AppendLine("      ,#KF76.伝票No AS 伝票No")
            .AppendLine("      ,#KF76.伝票日付 AS 伝票日付")
            .AppendLine("      ,#KF76.品名摘要名 AS 品名摘要名")
            .AppendLine("      ,1 AS 貸借発生")
            ' This is the same as the previous branch except that the account comes from fixed
            ' account number 2 and the filter below requires transaction class 2.
            .AppendLine("      ,(SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 2) AS 科目コード") '仮払消費税
            .AppendLine("      ,0 AS 補助コード")
            .AppendLine("      ,0 AS 未成工事内訳")
            .AppendLine("      ,0 AS 発注者コード")
            .AppendLine("      ,#KF76.借方内税消費税 + #KF76.借方外税消費税 AS 金額")
            .AppendLine("      ,0 AS 消費税取引区分")
            .AppendLine("      ,0 AS 消費税課税区分")
            .AppendLine("      ,0 AS 事業区分")
            .AppendLine("      ,0 AS 税率区分")
            .AppendLine("      ,0 AS 外税消費税")
            .AppendLine("      ,0 AS 内税消費税")
            .AppendLine("      ,0 AS 工事コード")
            .AppendLine("      ,0 AS 工種コード")
            .AppendLine("      ,#KF76.貸方科目コード AS 相手科目コード")
            .AppendLine("      ,#KF76.貸方補助コード AS 相手補助コード")
            .AppendLine("      ,#KF76.貸方未成工事内訳 AS 相手未成工事内訳")
            .AppendLine("      ,#KF76.貸方発注者コード AS 相手発注者コード")
            .AppendLine("      ,#KF76.貸方金額 AS 相手金額")
            .AppendLine("      ,#KF76.貸方消費税取引区分 AS 相手消費税取引区分")
            .AppendLine("      ,#KF76.貸方消費税課税区分 AS 相手消費税課税区分")
            .AppendLine("      ,#KF76.貸方事業区分 AS 相手事業区分")
            .AppendLine("      ,#KF76.貸方率区分 AS 相手税率区分")
            .AppendLine("      ,#KF76.貸方外税消費税 AS 相手外税消費税")
            .AppendLine("      ,#KF76.貸方内税消費税 AS 相手内税消費税")
            .AppendLine("      ,#KF76.貸方工事コード AS 相手工事コード")
            .AppendLine("      ,#KF76.貸方工種コード AS 相手工種コード")
            .AppendLine("      ,#KF76.借方業種コード AS 借方業種コード")
            .AppendLine("      ,#KF76.貸方業種コード AS 貸方業種コード")
            .AppendLine("    FROM")
            .AppendLine("      #KF76")
            .AppendLine("      WHERE #KF76.借方消費税取引区分 = 2 AND (#KF76.借方外税消費税 <> 0 OR #KF76.借方内税消費税 <> 0)")

            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            .AppendLine("      #KF76.データ区分 AS データ区分")
            .AppendLine("      ,#KF76.月数 AS 月数")
            .AppendLine("      ,#KF76.伝票No AS 伝票No")
            .AppendLine("      ,#KF76.伝票日付 AS 伝票日付")
            .AppendLine("      ,#KF76.品名摘要名 AS 品名摘要名")
            ' This branch and the next one repeat the debit tax rows for the credit side, using
            ' 貸借発生 2, the credit tax columns, and the debit side as counterpart.
            .AppendLine("      ,2 AS 貸借発生")
            .AppendLine("      ,(SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 1) AS 科目コード") '仮受消費税
            .AppendLine("      ,0 AS 補助コード")
            .AppendLine("      ,0 AS 未成工事内訳")
            .AppendLine("      ,0 AS 発注者コード")
            ' Both credit tax columns are added, so a credit with 内税 300 and 外税 0 yields 300.
            .AppendLine("      ,#KF76.貸方内税消費税 + #KF76.貸方外税消費税 AS 金額")
            .AppendLine("      ,0 AS 消費税取引区分")
            .AppendLine("      ,0 AS 消費税課税区分")
            .AppendLine("      ,0 AS 事業区分")
            .AppendLine("      ,0 AS 税率区分")
            .AppendLine("      ,0 AS 外税消費税")
            .AppendLine("      ,0 AS 内税消費税")
            .AppendLine("      ,0 AS 工事コード")
            .AppendLine("      ,0 AS 工種コード")
            .AppendLine("      ,#KF76.借方科目コード AS 相手科目コード")
            .AppendLine("      ,#KF76.借方補助コード AS 相手補助コード")
            .AppendLine("      ,#KF76.借方未成工事内訳 AS 相手未成工事内訳")
            .AppendLine("      ,#KF76.借方発注者コード AS 相手発注者コード")
            .AppendLine("      ,#KF76.借方金額 AS 相手金額")
            .AppendLine("      ,#KF76.借方消費税取引区分 AS 相手消費税取引区分")
            .AppendLine("      ,#KF76.借方消費税課税区分 AS 相手消費税課税区分")
            .AppendLine("      ,#KF76.借方事業区分 AS 相手事業区分")
            .AppendLine("      ,#KF76.借方税率区分 AS 相手税率区分")
            .AppendLine("      ,#KF76.借方外税消費税 AS 相手外税消費税")
            .AppendLine("      ,#KF76.借方内税消費税 AS 相手内税消費税")
            .AppendLine("      ,#KF76.借方工事コード AS 相手工事コード")
            .AppendLine("      ,#KF76.借方工種コード AS 相手工種コード")
            .AppendLine("      ,#KF76.借方業種コード AS 借方業種コード")
            .AppendLine("      ,#KF76.貸方業種コード AS 貸方業種コード")
            .AppendLine("    FROM")
            .AppendLine("      #KF76")
            ' Credit sides with class 1 use fixed account number 1, matching the debit rule above.
            .AppendLine("      WHERE #KF76.貸方消費税取引区分 = 1 AND (#KF76.貸方外税消費税 <> 0 OR #KF76.貸方内税消費税 <> 0)")

            .AppendLine("    UNION ALL")
            .AppendLine("    SELECT")
            .AppendLine("      #KF76.データ区分 AS データ区分")
            .AppendLine("      ,#KF76.月数 AS 月数")
            .AppendLine("      ,#KF76.伝票No AS 伝票No")
            .AppendLine("      ,#KF76.伝票日付 AS 伝票日付")
            .AppendLine("      ,#KF76.品名摘要名 AS 品名摘要名")
            .AppendLine("      ,2 AS 貸借発生")
            .AppendLine("      ,(SELECT 内部科目コード FROM KF04 WHERE KF04.固定科目No = 2) AS 科目コード") '仮払消費税
            .AppendLine("      ,0 AS 補助コード")
            .AppendLine("      ,0 AS 未成工事内訳")
            .AppendLine("      ,0 AS 発注者コード")
            .AppendLine("      ,#KF76.貸方内税消費税 + #KF76.貸方外税消費税 AS 金額")
            .AppendLine("      ,0 AS 消費税取引区分")
            .AppendLine("      ,0 AS 消費税課税区分")
            .AppendLine("      ,0 AS 事業区分")
            .AppendLine("      ,0 AS 税率区分")
            .AppendLine("      ,0 AS 外税消費税")
            .AppendLine("      ,0 AS 内税消費税")
            .AppendLine("      ,0 AS 工事コード")
            .AppendLine("      ,0 AS 工種コード")
            .AppendLine("      ,#KF76.借方科目コード AS 相手科目コード")
            .AppendLine("      ,#KF76.借方補助コード AS 相手補助コード")
            .AppendLine("      ,#KF76.借方未成工事内訳 AS 相手未成工事内訳")
            .AppendLine("      ,#KF76.借方発注者コード AS 相手発注者コード")
            .AppendLine("      ,#KF76.借方金額 As 相手金額")
            .AppendLine("      ,#KF76.借方消費税取引区分 AS 相手消費税取引区分")
            .AppendLine("      ,#KF76.借方消費税課税区分 AS 相手消費税課税区分")
            .AppendLine("      ,#KF76.借方事業区分 AS 相手事業区分")
            .AppendLine("      ,#KF76.借方税率区分 AS 相手税率区分")
            .AppendLine("      ,#KF76.借方外税消費税 AS 相手外税消費税")
            .AppendLine("      ,#KF76.借方内税消費税 AS 相手内税消費税")
            .AppendLine("      ,#KF76.借方工事コード AS 相手工事コード")
            .AppendLine("      ,#KF76.借方工種コード AS 相手工種コード")
            .AppendLine("      ,#KF76.借方業種コード AS 借方業種コード")
            .AppendLine("      ,#KF76.貸方業種コード AS 貸方業種コード")
            .AppendLine("    FROM")
            .AppendLine("      #KF76")
            ' Credit sides with class 2 and nonzero tax use fixed account number 2; any other
            ' class yields no credit tax row.
            .AppendLine("      WHERE #KF76.貸方消費税取引区分 = 2 AND (#KF76.貸方外税消費税 <> 0 OR #KF76.貸方内税消費税 <> 0)")

            .AppendLine("  ) AS #MOT")
            .AppendLine("WHERE")
            ' This drops rows whose account is 0, such as the zero-filled debit side of a
            ' KF72-derived journal whose unpaid account is 0. Rows whose KF04 lookup returned NULL
            ' are also dropped, because NULL <> 0 is not true.
            .AppendLine("  #MOT.科目コード <> 0")

        End With

        ' The statement fails if #KF76 does not exist in f_clsConKei's session, for example when
        ' MergeK76 was not called or failed, or if #MOT already exists.
        Try
            f_clsConKei.ExecuteNonQuery(strSQL.ToString)
        Catch ex As Exception
            ' The cause of the error is discarded; -1 is the only signal, and #MOT is not created.
            Return -1
        End Try

        '-----------------------------------------------------------------------------------------
        MakeMot = 1
    End Function


End Class
