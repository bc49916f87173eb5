' Builds one SQL Server statement as text and runs it to create the session temp table #KOJKAM.
' Its base rows are a cross product of KF22 rows from the InitialDatabaseCom database and KF10
' accounts. Four grouped LEFT JOINs widen each construction/account pair. KANKIS and MISKIS sum
' KF80 into slot 00 of the 完 and 未 columns. KANZAN and MISZAN spread signed #MOT amounts over
' slots 01 to 19 by 月数. #MOT must already exist in the session and #KOJKAM must not; the function
' returns 1 when the statement runs and -1 when it throws.
Partial Public Class KrZanCheck

#Region "一時ファイルの作成(#KOJKAM)"
    ''' <summary>
    ''' 概　要:一時ファイルの作成(#KOJKAM)
    ''' </summary>
    Public Shared Function MakeKOJKAM() As Integer

        ' The statement is assembled fragment by fragment with AppendLine, so every fragment ends
        ' in a line break that SQL treats as whitespace. Nothing is parameterised: the database
        ' name from CKRConnectionInfo and SyoriMon are formatted straight into the text. A value
        ' that does not render as valid SQL at those spots breaks the parse, and the Catch below
        ' then reports -1.
        Dim strSQL As New System.Text.StringBuilder

        With strSQL

            .AppendLine(" SELECT")
            ' SELECT * INTO takes the temp table's column names and types from the outermost
            ' derived table's select list. Renaming any alias below therefore renames a #KOJKAM
            ' column for every later query that reads it. Under SQL Server, SELECT INTO raises an
            ' error if #KOJKAM already exists in the session, so a second call in the same session
            ' needs the table dropped first.
            .AppendLine(" * INTO #KOJKAM")

            ' This opens the outer derived table. Its own FROM holds the nested cross product,
            ' then the four aggregate LEFT JOINs and two lookup joins. The matching close and
            ' alias are at the very end of the builder.
            .AppendLine(" FROM (")

            .AppendLine(" SELECT")
            ' 工事コード and 科目コード come from the inner cross product, where 科目コード is KF10's 内部科目コード.
            ' This internal code is the key that every aggregate join matches on.
            .AppendLine("  #KOJKAM.業種コード")
            .AppendLine(", #KOJKAM.工事コード")
            .AppendLine(", #KOJKAM.略名称")
            .AppendLine(", #KOJKAM.契約区分")
            .AppendLine(", #KOJKAM.科目コード")
            ' KF10.科目コード is renamed 外部科目コード because the column name 科目コード is already taken by the
            ' internal code above. The descriptive KF10 columns come from the KF10 joined at the
            ' bottom, not from the cross product.
            .AppendLine(", KF10.科目コード AS 外部科目コード")
            .AppendLine(", KF10.科目名")
            .AppendLine(", KF10.貸借区分")
            .AppendLine(", KF10.工事入力区分")
            .AppendLine(", KF10.工事要素区分")


            ' Slot 00 of the 完 figures comes from the KANKIS sum over KF80, while slots 01 to 19
            ' come from KANZAN, one per #MOT.月数 value. A pair with no source rows gets NULL here
            ' rather than 0, because these are LEFT JOINs. Readers of #KOJKAM must treat NULL as
            ' no figure.
            .AppendLine(", KANKIS.金額00 AS 完金00, KANKIS.消費税00 AS 完税00")
            .AppendLine(", KANZAN.金額01 AS 完金01, KANZAN.消費税01 AS 完税01")
            .AppendLine(", KANZAN.金額02 AS 完金02, KANZAN.消費税02 AS 完税02")
            .AppendLine(", KANZAN.金額03 AS 完金03, KANZAN.消費税03 AS 完税03")
            .AppendLine(", KANZAN.金額04 AS 完金04, KANZAN.消費税04 AS 完税04")
            .AppendLine(", KANZAN.金額05 AS 完金05, KANZAN.消費税05 AS 完税05")
            .AppendLine(", KANZAN.金額06 AS 完金06, KANZAN.消費税06 AS 完税06")
            .AppendLine(", KANZAN.金額07 AS 完金07, KANZAN.消費税07 AS 完税07")
            .AppendLine(", KANZAN.金額08 AS 完金08, KANZAN.消費税08 AS 完税08")
            .AppendLine(", KANZAN.金額09 AS 完金09, KANZAN.消費税09 AS 完税09")
            .AppendLine(", KANZAN.金額10 AS 完金10, KANZAN.消費税10 AS 完税10")
            .AppendLine(", KANZAN.金額11 AS 完金11, KANZAN.消費税11 AS 完税11")
            .AppendLine(", KANZAN.金額12 AS 完金12, KANZAN.消費税12 AS 完税12")
            .AppendLine(", KANZAN.金額13 AS 完金13, KANZAN.消費税13 AS 完税13")
            .AppendLine(", KANZAN.金額14 AS 完金14, KANZAN.消費税14 AS 完税14")
            .AppendLine(", KANZAN.金額15 AS 完金15, KANZAN.消費税15 AS 完税15")
            .AppendLine(", KANZAN.金額16 AS 完金16, KANZAN.消費税16 AS 完税16")
            .AppendLine(", KANZAN.金額17 AS 完金17, KANZAN.消費税17 AS 完税17")
            .AppendLine(", KANZAN.金額18 AS 完金18, KANZAN.消費税18 AS 完税18")
            .AppendLine(", KANZAN.金額19 AS 完金19, KANZAN.消費税19 AS 完税19")

            ' The 未 columns keep the same layout as the 完 ones: slot 00 from MISKIS over KF80's 未成
            ' fields, and slots 01 to 19 from MISZAN over #MOT. Unmatched pairs again give NULL.
            .AppendLine(", MISKIS.金額00 AS 未金00, MISKIS.消費税00 AS 未税00")
            .AppendLine(", MISZAN.金額01 AS 未金01, MISZAN.消費税01 AS 未税01")
            .AppendLine(", MISZAN.金額02 AS 未金02, MISZAN.消費税02 AS 未税02")
            .AppendLine(", MISZAN.金額03 AS 未金03, MISZAN.消費税03 AS 未税03")
            .AppendLine(", MISZAN.金額04 AS 未金04, MISZAN.消費税04 AS 未税04")
            .AppendLine(", MISZAN.金額05 AS 未金05, MISZAN.消費税05 AS 未税05")
            .AppendLine(", MISZAN.金額06 AS 未金06, MISZAN.消費税06 AS 未税06")
            .AppendLine(", MISZAN.金額07 AS 未金07, MISZAN.消費税07 AS 未税07")
            .AppendLine(", MISZAN.金額08 AS 未金08, MISZAN.消費税08 AS 未税08")
            .AppendLine(", MISZAN.金額09 AS 未金09, MISZAN.消費税09 AS 未税09")
            .AppendLine(", MISZAN.金額10 AS 未金10, MISZAN.消費税10 AS 未税10")
            .AppendLine(", MISZAN.金額11 AS 未金11, MISZAN.消費税11 AS 未税11")
            .AppendLine(", MISZAN.金額12 AS 未金12, MISZAN.消費税12 AS 未税12")
            .AppendLine(", MISZAN.金額13 AS 未金13, MISZAN.消費税13 AS 未税13")
            .AppendLine(", MISZAN.金額14 AS 未金14, MISZAN.消費税14 AS 未税14")
            .AppendLine(", MISZAN.金額15 AS 未金15, MISZAN.消費税15 AS 未税15")
            .AppendLine(", MISZAN.金額16 AS 未金16, MISZAN.消費税16 AS 未税16")
            .AppendLine(", MISZAN.金額17 AS 未金17, MISZAN.消費税17 AS 未税17")
            .AppendLine(", MISZAN.金額18 AS 未金18, MISZAN.消費税18 AS 未税18")
            .AppendLine(", MISZAN.金額19 AS 未金19, MISZAN.消費税19 AS 未税19")

            ' The base rows come from a nested derived table. Every aggregate below is LEFT JOINed
            ' to it, so the number of base rows fixes the minimum row count of #KOJKAM.
            .AppendLine(" FROM(")

            .AppendLine(" SELECT")
            ' KF22 is qualified with the database named by InitialDatabaseCom, while KF10, KF80
            ' and #MOT are left unqualified and resolve in the connection's current database.
            .AppendLine(String.Format("  {0}.dbo.KF22.業種コード", CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(", {0}.dbo.KF22.工事コード", CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(", {0}.dbo.KF22.略名称", CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(", {0}.dbo.KF22.契約区分", CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(", KF10.内部科目コード AS 科目コード")
            .AppendLine(" FROM")
            ' KF22 and KF10 are listed with a comma and no join predicate, giving a cross product.
            ' Every construction that passes the month filter is paired with every account that
            ' passes the input-kind filter. For example, 3 constructions and 40 qualifying
            ' accounts give 120 base rows before any amounts are attached.
            .AppendLine(String.Format("{0}.dbo.KF22", CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(", KF10")
            .AppendLine(" WHERE")
            ' Only KF22 rows whose 登録月数 is at most SyoriMon are kept. With SyoriMon formatted as
            ' 6, a construction with 登録月数 7 gets no rows at all in #KOJKAM, even if KF80 or #MOT
            ' hold figures for it.
            .AppendLine(String.Format("{0}.dbo.KF22.登録月数 <= {1}", CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom, SyoriMon))
            ' The account side is limited to 工事入力区分 3, 4 or 5. Accounts with any other value, or
            ' NULL, never appear in #KOJKAM, so any amounts recorded against them are dropped by
            ' the LEFT JOINs below.
            .AppendLine(" AND KF10.工事入力区分 IN(3, 4, 5)")
            ' This derived table is aliased #KOJKAM, the same name as the temp table being
            ' created. Every #KOJKAM.column reference in the joins and in the outer select list
            ' resolves to this alias, not to a table.
            .AppendLine(") AS #KOJKAM")

            .AppendLine(" LEFT JOIN(")


            ' KANKIS groups KF80 by construction and internal account, so it holds at most one row
            ' per pair and its LEFT JOIN cannot multiply the base rows.
            .AppendLine(" SELECT")
            .AppendLine(" KF80.工事コード")
            .AppendLine(", KF80.内部科目コード AS 科目コード")

            ' The sign depends on the account. When KF10.工事要素区分 is 8 or 7, the value is always 貸方
            ' minus 借方. Otherwise it is 借方 minus 貸方 when 貸借区分 is 1, and 貸方 minus 借方 for anything
            ' else. Example: 借方 500 and 貸方 200 give 300 on a 貸借区分 1 account, but -300 on an
            ' account with 工事要素区分 8. If KF10 has no match, both 区分 are NULL, so the row falls
            ' through to 貸方 minus 借方.
            .AppendLine(", SUM(CASE KF10.工事要素区分 WHEN 8 THEN KF80.貸方 - KF80.借方 ELSE CASE KF10.工事要素区分 " +
                           "WHEN 7 THEN KF80.貸方 - KF80.借方 ELSE  " +
                           "CASE KF10.貸借区分 WHEN 1 THEN KF80.借方 - KF80.貸方 ELSE KF80.貸方 - KF80.借方 END END END) AS 金額00")
            ' 消費税00 is a plain sum of KF80.消費税 with none of the sign switching applied to 金額00.
            ' Its sign is whatever KF80 stores.
            .AppendLine(", SUM(KF80.消費税) AS 消費税00")

            .AppendLine(" FROM")
            .AppendLine(" KF80")
            ' The LEFT JOIN keeps KF80 rows whose account is missing from KF10. They are still
            ' summed, using the fallback sign described above.
            .AppendLine(" LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード")

            .AppendLine(" GROUP BY")
            .AppendLine(" KF80.工事コード")
            .AppendLine(", KF80.内部科目コード")
            ' The join matches both construction and internal account. Base pairs that have no
            ' KF80 rows receive NULL in 完金00 and 完税00.
            .AppendLine(") AS KANKIS ON KANKIS.工事コード = #KOJKAM.工事コード AND KANKIS.科目コード = #KOJKAM.科目コード")

            .AppendLine(" LEFT JOIN(")
            .AppendLine(" SELECT")
            ' KANZAN reads #MOT, which must already exist as a temp table in this session;
            ' otherwise the whole statement fails and the function returns -1. Rows are grouped by
            ' construction and #MOT.科目コード, and each row feeds exactly one month column chosen by
            ' 月数.
            .AppendLine(" #MOT.工事コード")
            .AppendLine(", #MOT.科目コード")

            ' A row adds to 金額01 only when 月数 is 1. For any other month the outer CASE yields
            ' NULL, which SUM skips, so a pair with no month-1 rows gets NULL rather than 0. For a
            ' KF10.工事要素区分 8 account, a row counts 0 when the counter account's KF10A.工事要素区分 is 9.
            ' Otherwise it counts -金額 when 貸借発生 is 1, and +金額 when it is anything else. Example:
            ' 月数 1, 金額 1000, 貸借発生 1 with a counter account that is not 9 adds -1000.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額01")
            ' For a KF10.工事要素区分 7 account, only rows whose counter account has KF10A.工事要素区分 9
            ' count: +金額 when 貸借発生 is 1, -金額 otherwise. That inner CASE has no ELSE, so a row with
            ' any other counter account yields NULL and contributes nothing to the month.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額02")
            ' All remaining accounts follow 貸借区分. When it is 1, 貸借発生 1 adds +金額 and anything else
            ' subtracts it. When 貸借区分 is not 1, the signs flip. Example: 金額 250 in month 3 with
            ' 貸借発生 2 on a 貸借区分 1 account adds -250 to 金額03.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額03")
            ' Months 4 to 19 repeat the same nested expression, changing only the 月数 literal and
            ' the alias. A change to the sign rule has to be copied into all 19 金額 columns here
            ' and all 19 消費税 columns below, or the months will disagree.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額04")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額05")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額06")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額07")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額08")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額09")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN" +
                " CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額10")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額11")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額12")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額13")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額14")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額15")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN" +
                " CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額16")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額17")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額18")
            ' 月数 values outside 1 to 19 match none of these columns, so such #MOT rows affect no
            ' KANZAN figure. Nothing in the statement checks that range.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END END) AS 金額19")


            ' The 消費税 columns reuse the 金額 logic, with 外税消費税 + 内税消費税 in place of 金額. Tax therefore
            ' follows the same signs, including the 0 for 工事要素区分 8 against a counter account of 9.
            ' Under SQL arithmetic, a NULL in either tax part makes the sum NULL, so that row adds
            ' nothing.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税01")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税02")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税03")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税04")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税05")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税06")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税07")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税08")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税09")
            ' As in the 金額10 column, the space before the next CASE sits at the start of the
            ' following string piece. The concatenated SQL is identical to the other months, so
            ' either placement is fine as long as one space remains.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN" +
                " CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税10")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税11")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税12")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税13")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税14")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税15")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税16")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税17")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税18")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE KF10.工事要素区分 WHEN 8 THEN CASE KF10A.工事要素区分 WHEN 9 THEN 0 " +
                "ELSE CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END WHEN 7 THEN CASE KF10A.工事要素区分 WHEN 9 THEN " +
                "CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END END ELSE " +
                "CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END END) AS 消費税19")


            .AppendLine(" FROM")
            .AppendLine(" #MOT")
            ' KF10 describes the row's own account. KF10A, a second copy of KF10, describes the
            ' counter account in 相手科目コード. Both are LEFT JOINs, so an unknown counter account gives
            ' NULL in KF10A.工事要素区分, which the CASE treats as not 9.
            .AppendLine(" LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード")
            .AppendLine(" LEFT JOIN KF10 AS KF10A ON KF10A.内部科目コード = #MOT.相手科目コード")
            .AppendLine(" GROUP BY")
            .AppendLine(" #MOT.工事コード")
            .AppendLine(", #MOT.科目コード")
            ' Grouping by construction and account gives KANZAN at most one row per pair, matching
            ' the key of the base rows it is joined to.
            .AppendLine(") AS KANZAN ON KANZAN.工事コード = #KOJKAM.工事コード AND KANZAN.科目コード = #KOJKAM.科目コード ")


            .AppendLine(" LEFT JOIN(")

            ' MISKIS is the 未成 counterpart of KANKIS: the same KF80 source and grouping, but it
            ' reads the 借方未成, 貸方未成 and 消費税未成 fields.
            .AppendLine(" SELECT")
            .AppendLine(" KF80.工事コード")
            .AppendLine(", KF80.内部科目コード AS 科目コード")

            ' Accounts with KF10.工事要素区分 8 contribute 0. Every other account takes 借方未成 minus 貸方未成
            ' when 貸借区分 is 1, and 貸方未成 minus 借方未成 otherwise. Example: 借方未成 800 and 貸方未成 300 give
            ' 500 on a 貸借区分 1 account and -500 on any other. Unlike KANKIS, 工事要素区分 7 gets no
            ' separate branch here.
            .AppendLine(", SUM(CASE KF10.工事要素区分 WHEN 8 THEN 0 ELSE CASE KF10.貸借区分 WHEN 1 THEN KF80.借方未成 - KF80.貸方未成 ELSE KF80.貸方未成 - KF80.借方未成 END END) AS 金額00")
            ' The tax is summed without sign switching and is not zeroed for 工事要素区分 8, unlike 金額00
            ' just above.
            .AppendLine(", SUM(KF80.消費税未成) AS 消費税00")

            .AppendLine(" FROM")
            .AppendLine(" KF80 ")
            .AppendLine(" LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード")
            .AppendLine(" GROUP BY")
            .AppendLine(" KF80.工事コード")
            .AppendLine(", KF80.内部科目コード")
            ' MISKIS joins on construction and internal account like KANKIS, so 未金00 and 未税00 line
            ' up with the same pairs as the 完 slot 00.
            .AppendLine(") AS MISKIS ON MISKIS.工事コード = #KOJKAM.工事コード AND MISKIS.科目コード = #KOJKAM.科目コード")

            .AppendLine(" LEFT JOIN(")

            .AppendLine(" SELECT")
            .AppendLine("#MOT.工事コード")
            ' The first half of MISZAN keys #MOT rows by 未成工事内訳 rather than by the row's own
            ' account. It renames that column 科目コード so the final join can use the same account
            ' column as the other aggregates.
            .AppendLine(", #MOT.未成工事内訳 AS 科目コード")

            ' The sign comes from 貸借区分 on the KF10 row of the 未成工事内訳 account, with no 工事要素区分
            ' branch. Example: 金額 400 in month 1 with 貸借発生 1, on a breakdown account whose 貸借区分 is
            ' 2, gives -400 in 金額01. Months without rows give NULL, as in KANZAN.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額01")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額02")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額03")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額04")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額05")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額06")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額07")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額08")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額09")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額10")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額11")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額12")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額13")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額14")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額15")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額16")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額17")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額18")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.金額) ELSE -(#MOT.金額) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.金額) ELSE (#MOT.金額) END END END) AS 金額19")

            ' The tax half applies the same 貸借区分 and 貸借発生 signs to 外税消費税 + 内税消費税, month by month.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税01")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税02")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税03")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税04")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税05")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税06")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税07")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税08")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税09")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税10")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税11")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税12")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税13")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税14")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税15")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税16")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税17")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税18")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN (#MOT.外税消費税 + #MOT.内税消費税) ELSE -(#MOT.外税消費税 + #MOT.内税消費税) END ELSE " +
                "CASE #MOT.貸借発生 WHEN 1 THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END END) AS 消費税19")

            .AppendLine(" FROM")
            .AppendLine(" #MOT")
            ' Here KF10 is joined on 未成工事内訳, so 貸借区分 above belongs to the breakdown account and
            ' not to #MOT.科目コード. #MOT rows with a NULL 未成工事内訳 form their own group, which the
            ' equality join to the base rows never matches.
            .AppendLine(" LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.未成工事内訳")
            .AppendLine(" GROUP BY")
            .AppendLine(" #MOT.工事コード")
            .AppendLine(", #MOT.未成工事内訳")
            ' UNION ALL appends the second grouping without removing duplicates. Columns match by
            ' position, so this branch must keep the same count and order: two keys, 19 amounts
            ' and 19 taxes, 40 in all. If one construction/account pair appears in both branches,
            ' MISZAN holds two rows for it, and the LEFT JOIN gives #KOJKAM two rows for that
            ' pair.
            .AppendLine(" UNION ALL(")
            .AppendLine(" SELECT")
            .AppendLine(" #MOT.工事コード")
            ' The second branch keys by the row's own 科目コード instead of 未成工事内訳.
            .AppendLine(", #MOT.科目コード AS 科目コード")

            ' This branch ignores 貸借区分. 貸借発生 1 subtracts 金額 and any other value adds it. Example:
            ' month 2, 金額 700, 貸借発生 1 gives -700 in 月02, which by position lands in MISZAN.金額02.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月01")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月02")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月03")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月04")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月05")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月06")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月07")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月08")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月09")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月10")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月11")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月12")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月13")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月14")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月15")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月16")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月17")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月18")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.金額) ELSE (#MOT.金額) END END) AS 月19")

            ' The tax columns reuse the aliases 月01 to 月19 already taken by the amounts above.
            ' That is accepted inside a UNION branch, because only the first branch's names are
            ' kept, and position alone places these values in 消費税01 to 消費税19.
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  1 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月01")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  2 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月02")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  3 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月03")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  4 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月04")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  5 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月05")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  6 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月06")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  7 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月07")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  8 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月08")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN  9 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月09")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 10 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月10")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 11 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月11")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 12 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月12")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 13 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月13")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 14 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月14")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 15 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月15")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 16 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月16")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 17 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月17")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 18 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月18")
            .AppendLine(", SUM(CASE #MOT.月数 WHEN 19 THEN CASE #MOT.貸借発生 WHEN 1	THEN -(#MOT.外税消費税 + #MOT.内税消費税) ELSE (#MOT.外税消費税 + #MOT.内税消費税) END END) AS 月19")
            .AppendLine(" FROM ")
            .AppendLine(" #MOT ")
            .AppendLine(" LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード ")
            .AppendLine(" WHERE ")
            ' Only rows whose own account has KF10.工事要素区分 7 enter this branch. Filtering in WHERE
            ' on the LEFT-JOINed KF10 also drops rows whose account is missing from KF10.
            .AppendLine(" (KF10.工事要素区分 IN(7)) ")
            .AppendLine(" GROUP BY ")
            .AppendLine(" #MOT.工事コード ")
            .AppendLine(", #MOT.科目コード) ")
            ' MISZAN joins on construction and account like the others. Pairs with no #MOT rows in
            ' either branch get NULL in 未金01 to 未金19 and 未税01 to 未税19.
            .AppendLine(") AS MISZAN ON MISZAN.工事コード = #KOJKAM.工事コード AND MISZAN.科目コード = #KOJKAM.科目コード ")


            ' The closing joins attach KF22 from the InitialDatabaseCom database by 工事コード, and
            ' KF10 by internal account. The KF10 columns supply 外部科目コード, 科目名 and the three 区分
            ' fields in the select list. A 工事コード or 内部科目コード that repeats in these tables
            ' multiplies the corresponding #KOJKAM rows.
            .AppendLine(String.Format("LEFT JOIN {0}.dbo.KF22 ON {1}.dbo.KF22.工事コード = #KOJKAM.工事コード ", _
                CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom, _
                CKRBASELIBRARY.CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine("LEFT JOIN KF10 ON KF10.内部科目コード = #KOJKAM.科目コード ")
            ' The outer derived table is also aliased #KOJKAM, and the SELECT * INTO at the top
            ' reads it. The temp table therefore gets exactly the columns listed at the start of
            ' the builder.
            .AppendLine(") AS #KOJKAM")


        End With

        Try
            ' Local temp tables are visible only within the session that created them. This
            ' statement must run in the session where #MOT was built, and #KOJKAM is visible only
            ' in that session afterwards.
            f_clsConKei.ExecuteNonQuery(strSQL.ToString)
        Catch objExcept As Exception
            ' Any exception is swallowed and reported only as -1, and its message is discarded.
            ' Causes include a missing #MOT, an existing #KOJKAM, or a value that breaks the SQL
            ' text. Callers must check for -1 to notice the failure.
            Return -1
        End Try

        ' A return of 1 only means the statement ran. #KOJKAM can still hold zero rows when no
        ' KF22 row passes the month filter or no KF10 row has 工事入力区分 3, 4 or 5.
        Return 1

    End Function
#End Region


End Class
