' Loads per-project data from the KF tables into the shared lists m_pKojList and m_pKojUke, and
' drops the #KOJKAM, #MOT and #KF76 temporary tables. GetKOJLIST reads projects registered up to
' the processing month SyoriMon and keeps those that KojDecision classifies as KRS_ZENKIKOJI. It
' copies their monthly progress rates and transfer dates, then calls GetMonth to turn the last
' month with a work-in-progress transfer into a KF05 year-month. GetKOJUKE pivots KF25 amounts
' into twenty month slots per project. The Get functions share result codes: 1 for success, 2 for
' no rows or an unsupported mode, and -1 for any exception.
Imports COMLIBRARY
Imports CKRBASELIBRARY
Imports System.Text

Partial Public Class KrZanCheck
    '#KOJKAMテーブル削除
    Public Shared Function DropKOJKAM() As Boolean
        Dim strSQL As String
        ' A # table exists only in the session that created it, so this drop succeeds only on
        ' f_clsConKei's session; any failure, including a table that does not exist, becomes False
        ' instead of an exception, and the other two Drop functions follow the same pattern.
        strSQL = "DROP TABLE #KOJKAM"
        Try
            f_clsConKei.ExecuteNonQuery(strSQL)
        Catch Ex As Exception
            Return False
        End Try
        Return True
    End Function

    '#MOTテーブル削除
    Public Shared Function DropMOT() As Boolean
        Dim strSQL As String
        strSQL = "DROP TABLE #MOT"
        Try
            f_clsConKei.ExecuteNonQuery(strSQL)
        Catch Ex As Exception
            Return False
        End Try
        Return True
    End Function

    '#KF76テーブル削除
    Public Shared Function DropKF76() As Boolean
        Dim strSQL As String
        strSQL = "DROP TABLE #KF76"
        Try
            f_clsConKei.ExecuteNonQuery(strSQL)
        Catch Ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Looks up the KF05 row whose 処理月数 equals intTuki and, in mode 0, returns its 年月 through lYm;
    ''' e.g. GetMonth(4, 0, x) sets x to the 年月 of the row with 処理月数 4 and returns 1.
    ''' </summary>
    Public Shared Function GetMonth(ByVal intTuki As Integer, ByVal intKbn As Integer, ByRef lYm As Integer) As Integer
        Dim strSQL As New StringBuilder
        Dim tblYear As DataTable
        Dim Tbl_Year As DataRow
        ' Cleared first so that the caller sees 0 when the result is 2, including when no row
        ' matches or the mode is not 0.
        lYm = 0
        With strSQL
            .AppendLine("SELECT ")
            .AppendLine(" * ")
            .AppendLine(" FROM ")
            .AppendLine(" KF05 ")
            .AppendLine("WHERE ")
            .AppendLine(String.Format(" 処理月数 = {0} ", intTuki))
        End With
        Try
            tblYear = f_clsConKei.GetTableSchema(strSQL.ToString, True)
            If tblYear.Rows.Count = 0 Then
                Return 2
            End If
            For Each Tbl_Year In tblYear.Rows
                ' Only mode 0 is handled, and any other intKbn returns 2 on the first row; if
                ' several rows match, the 年月 of the last one is kept.
                Select Case intKbn
                    Case 0
                        lYm = CnvCInt(Tbl_Year("年月"), 0)
                    Case Else
                        Return 2
                End Select
            Next
        Catch Ex As Exception
            ' A failed query or conversion gives -1.
            Return -1
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Fills m_pKojList with one clsKOJLIST per qualifying project, returning 1, 2 when the query
    ''' finds no project, or the first non-1 code from GetMonth or -1.
    ''' </summary>
    Public Shared Function GetKOJLIST() As Integer
        Dim strSQL As New StringBuilder
        Dim tblKOJLIST As DataTable
        Dim Tbl_LIST As DataRow
        Dim lKCd As Integer
        Dim pTable As clsKOJLIST
        Dim strColName As String
        Dim i As Integer
        Dim lCnt As Integer
        Dim lRet As Integer

        With strSQL
            .AppendLine("SELECT ")
            .AppendLine("  KF22.* ")
            .AppendLine(", KF20.業種名 ")
            .AppendLine(", KF21.担当者名 ")
            .AppendLine("  FROM ")
            .AppendLine("  KF22 ")
            ' KF22 has no database prefix, so it resolves in the database of f_clsConCom's
            ' connection, while KF20 and KF21 are named through InitialDatabaseKei; LEFT JOIN
            ' keeps projects with no master row and leaves 業種名 or 担当者名 NULL.
            .AppendLine(String.Format("LEFT JOIN {0}.dbo.KF20 AS KF20 ON KF20.業種コード = KF22.業種コード ", CKRConnectionInfo.InitialDatabaseKei))
            .AppendLine(String.Format("LEFT JOIN {0}.dbo.KF21 AS KF21 ON KF21.担当者コード = KF22.現場代理人 ", CKRConnectionInfo.InitialDatabaseKei))
            .AppendLine("WHERE ")
            ' Projects registered after SyoriMon are excluded; the ORDER BY sets the order of
            ' entries in m_pKojList.
            .AppendLine(String.Format(" KF22.登録月数 <= {0} ", SyoriMon))
            .AppendLine("  ORDER BY ")
            .AppendLine("  KF22.業種コード ")
            .AppendLine(", KF22.工事コード ")
        End With

        Try
            tblKOJLIST = f_clsConCom.GetTableSchema(strSQL.ToString, True)
            ' 2 only when the query itself is empty; if every row is skipped below, the result is
            ' still 1 with nothing added.
            If tblKOJLIST.Rows.Count = 0 Then
                Return 2
            End If
            For Each Tbl_LIST In tblKOJLIST.Rows
                pTable = New clsKOJLIST
                lKCd = CnvCInt(Tbl_LIST("工事コード"), 0)
                ' Rows not classified as KRS_ZENKIKOJI for the processing month are skipped, and
                ' the clsKOJLIST already created for them is dropped.
                If CkrCmnFunc.KojDecision(SyoriMon, lKCd) <> CkrCmn.KrsEnm.KRS_ZENKIKOJI Then
                    Continue For
                End If
                pTable.lKojiCd = lKCd
                pTable.sGyoCd = CnvCInt(Tbl_LIST("業種コード"), 0)
                pTable.sEntryMonNo = CnvCInt(Tbl_LIST("登録月数"), 0)
                pTable.pShortNm = CnvCStr(Tbl_LIST("略名称"), "")
                pTable.sHojoCd = CnvCInt(Tbl_LIST("補助コード"), 0)
                pTable.pHachuNm = CnvCStr(Tbl_LIST("発注者名"), "")
                pTable.sDairi = CnvCInt(Tbl_LIST("現場代理人"), 0)
                pTable.sJikoRistu = CnvCDec(Tbl_LIST("実行予算率"), 0)
                'ADD START 3.50.1 2012.08.27 進捗率０か月目がＳＱＬを読んでいない不具合対応
                For i = 1 To 12
                    ' The indexer, lMiseKojiFuri and lKanKojiFuri share one slot layout: 1–12 are
                    ' the months of the period, 13 is the closing, and 14–19 are next-period
                    ' months 1–6, so 進捗率月別翌期2ヶ月目 lands in slot 15; slot 0 is never set here.
                    strColName = String.Format("進捗率月別{0}ヶ月目", i)
                    pTable(i) = CnvCDec(Tbl_LIST(strColName), 0)
                Next
                pTable(13) = CnvCDec(Tbl_LIST("進捗率月別決算"), 0)
                For i = 1 To 6
                    strColName = String.Format("進捗率月別翌期{0}ヶ月目", i)
                    pTable(i + 13) = CnvCDec(Tbl_LIST(strColName), 0)
                Next
                'ADD E N D 3.50.1 2012.08.27 進捗率０か月目がＳＱＬを読んでいない不具合対応

                pTable.pGyoNm = CnvCStr(Tbl_LIST("業種名"), "")
                pTable.pTantoNm = CnvCStr(Tbl_LIST("担当者名"), "")
                pTable.cKeiyakuKbn = CnvCInt(Tbl_LIST("契約区分"), 0)
                pTable.cMiseKojiKbn = CnvCInt(Tbl_LIST("未成工事取扱区分"), 0)

                For i = 1 To 12
                    strColName = String.Format("未成工事支出金振替日{0}ヶ月目", i)
                    pTable.lMiseKojiFuri(i) = CnvCInt(Tbl_LIST(strColName), 0)
                Next

                pTable.lMiseKojiFuri(13) = CnvCInt(Tbl_LIST("未成工事支出金振替日決算"), 0)

                For i = 1 To 6
                    strColName = String.Format("未成工事支出金振替日翌期{0}ヶ月目", i)
                    pTable.lMiseKojiFuri(i + 13) = CnvCInt(Tbl_LIST(strColName), 0)
                Next
                For i = 1 To 12
                    strColName = String.Format("完成工事未成振替日{0}ヶ月目", i)
                    pTable.lKanKojiFuri(i) = CnvCInt(Tbl_LIST(strColName), 0)
                Next
                pTable.lKanKojiFuri(13) = CnvCInt(Tbl_LIST("完成工事未成振替日決算"), 0)
                For i = 1 To 6
                    strColName = String.Format("完成工事未成振替日翌期{0}ヶ月目", i)
                    pTable.lKanKojiFuri(i + 13) = CnvCInt(Tbl_LIST(strColName), 0)
                Next
                ' lCnt becomes the highest month from 1 to SyoriMon whose work-in-progress
                ' transfer date is nonzero; e.g. with SyoriMon 5 and nonzero dates only in slots 2
                ' and 4, lCnt is 4; slots after SyoriMon are ignored, and SyoriMon must stay
                ' within lMiseKojiFuri's upper index.
                lCnt = 0
                For i = 1 To SyoriMon
                    If pTable.lMiseKojiFuri(i) <> 0 Then
                        lCnt = i
                    End If
                Next
                If lCnt <> 0 Then
                    ' Turns that month number into the KF05 year-month held in KanNenGet; a 2 or
                    ' -1 from GetMonth stops the whole load, and projects already added stay in
                    ' m_pKojList.
                    lRet = GetMonth(lCnt, 0, pTable.KanNenGet)
                    If lRet <> 1 Then
                        Return lRet
                    End If
                Else
                    ' 0 marks a project with no transfer up to the processing month.
                    pTable.KanNenGet = 0
                End If
                ' The list is only appended to here and never cleared.
                m_pKojList.Add(pTable)
            Next
        Catch ex As Exception

            ' Any exception, such as a column name missing from the row, gives -1, and rows added
            ' before it remain.
            Return -1
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Builds one clsKOJUKE per KF22 project, with no month or KojDecision filter, holding 請負金, 消費税
    ''' and 実行予算合計 summed per registration month 0–19 from KF25.
    ''' </summary>
    Public Shared Function GetKOJUKE() As Integer
        Dim strSQL As New StringBuilder
        Dim tblKOJUKE As DataTable
        Dim Tbl_Uke As DataRow
        Dim pTable As clsKOJUKE
        Dim i As Integer
        Dim strColName As String

        With strSQL
            .AppendLine("SELECT ")
            ' Here KF22 is prefixed with InitialDatabaseCom, while KF25 has no prefix and resolves
            ' in the database of f_clsConKei's connection.
            .AppendLine(String.Format(" {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(", 請負金00, 消費税00, 予算00 ")
            .AppendLine(", 請負金01, 消費税01, 予算01 ")
            .AppendLine(", 請負金02, 消費税02, 予算02 ")
            .AppendLine(", 請負金03, 消費税03, 予算03 ")
            .AppendLine(", 請負金04, 消費税04, 予算04 ")
            .AppendLine(", 請負金05, 消費税05, 予算05 ")
            .AppendLine(", 請負金06, 消費税06, 予算06 ")
            .AppendLine(", 請負金07, 消費税07, 予算07 ")
            .AppendLine(", 請負金08, 消費税08, 予算08 ")
            .AppendLine(", 請負金09, 消費税09, 予算09 ")
            .AppendLine(", 請負金10, 消費税10, 予算10 ")
            .AppendLine(", 請負金11, 消費税11, 予算11 ")
            .AppendLine(", 請負金12, 消費税12, 予算12 ")
            .AppendLine(", 請負金13, 消費税13, 予算13 ")
            .AppendLine(", 請負金14, 消費税14, 予算14 ")
            .AppendLine(", 請負金15, 消費税15, 予算15 ")
            .AppendLine(", 請負金16, 消費税16, 予算16 ")
            .AppendLine(", 請負金17, 消費税17, 予算17 ")
            .AppendLine(", 請負金18, 消費税18, 予算18 ")
            .AppendLine(", 請負金19, 消費税19, 予算19 ")
            .AppendLine("  FROM ")
            .AppendLine(String.Format(" {0}.dbo.KF22 ", CKRConnectionInfo.InitialDatabaseCom))
            'UPD START 3.00D 2012.03.12 全体的に使っているKF25を消化に変更
            .AppendLine("LEFT JOIN ( ")
            .AppendLine("SELECT ")
            .AppendLine("  KF25.工事コード ")
            ' Each CASE passes the amount only for rows of one 登録月数, so SUM per project gives that
            ' month's total; e.g. two KF25 rows in month 3 with 請負金 1000 and 500 give 請負金03 =
            ' 1500; months outside 0–19 are ignored, and a month with no rows sums to NULL.
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  0 THEN 請負金 END) AS 請負金00 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  0 THEN 消費税 END) AS 消費税00 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  0 THEN 実行予算合計 END) AS 予算00 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  1 THEN 請負金 END) AS 請負金01 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  1 THEN 消費税 END) AS 消費税01 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  1 THEN 実行予算合計 END) AS 予算01 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  2 THEN 請負金 END) AS 請負金02 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  2 THEN 消費税 END) AS 消費税02 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  2 THEN 実行予算合計 END) AS 予算02 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  3 THEN 請負金 END) AS 請負金03 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  3 THEN 消費税 END) AS 消費税03 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  3 THEN 実行予算合計 END) AS 予算03 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  4 THEN 請負金 END) AS 請負金04 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  4 THEN 消費税 END) AS 消費税04 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  4 THEN 実行予算合計 END) AS 予算04 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  5 THEN 請負金 END) AS 請負金05 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  5 THEN 消費税 END) AS 消費税05 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  5 THEN 実行予算合計 END) AS 予算05 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  6 THEN 請負金 END) AS 請負金06 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  6 THEN 消費税 END) AS 消費税06 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  6 THEN 実行予算合計 END) AS 予算06 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  7 THEN 請負金 END) AS 請負金07 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  7 THEN 消費税 END) AS 消費税07 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  7 THEN 実行予算合計 END) AS 予算07 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  8 THEN 請負金 END) AS 請負金08 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  8 THEN 消費税 END) AS 消費税08 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  8 THEN 実行予算合計 END) AS 予算08 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  9 THEN 請負金 END) AS 請負金09 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  9 THEN 消費税 END) AS 消費税09 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN  9 THEN 実行予算合計 END) AS 予算09 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 10 THEN 請負金 END) AS 請負金10 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 10 THEN 消費税 END) AS 消費税10 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 10 THEN 実行予算合計 END) AS 予算10 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 11 THEN 請負金 END) AS 請負金11 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 11 THEN 消費税 END) AS 消費税11 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 11 THEN 実行予算合計 END) AS 予算11 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 12 THEN 請負金 END) AS 請負金12 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 12 THEN 消費税 END) AS 消費税12 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 12 THEN 実行予算合計 END) AS 予算12 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 13 THEN 請負金 END) AS 請負金13 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 13 THEN 消費税 END) AS 消費税13 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 13 THEN 実行予算合計 END) AS 予算13 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 14 THEN 請負金 END) AS 請負金14 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 14 THEN 消費税 END) AS 消費税14 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 14 THEN 実行予算合計 END) AS 予算14 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 15 THEN 請負金 END) AS 請負金15 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 15 THEN 消費税 END) AS 消費税15 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 15 THEN 実行予算合計 END) AS 予算15 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 16 THEN 請負金 END) AS 請負金16 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 16 THEN 消費税 END) AS 消費税16 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 16 THEN 実行予算合計 END) AS 予算16 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 17 THEN 請負金 END) AS 請負金17 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 17 THEN 消費税 END) AS 消費税17 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 17 THEN 実行予算合計 END) AS 予算17 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 18 THEN 請負金 END) AS 請負金18 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 18 THEN 消費税 END) AS 消費税18 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 18 THEN 実行予算合計 END) AS 予算18 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 19 THEN 請負金 END) AS 請負金19 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 19 THEN 消費税 END) AS 消費税19 ")
            .AppendLine(", SUM(CASE KF25.登録月数 WHEN 19 THEN 実行予算合計 END) AS 予算19 ")
            .AppendLine("FROM KF25 ")
            .AppendLine("GROUP BY KF25.工事コード ")
            ' The LEFT JOIN keeps projects that have no KF25 rows, with all sixty amount columns
            ' NULL.
            .AppendLine(String.Format(") AS UKE ON UKE.工事コード = {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
            'UPD E N D 3.00D 2012.03.12 全体的に使っているKF25を消化に変更
            .AppendLine("  ORDER BY ")
            .AppendLine(String.Format(" {0}.dbo.KF22.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
        End With

        Try
            tblKOJUKE = f_clsConKei.GetTableSchema(strSQL.ToString, True)
            ' 2 only when KF22 has no rows at all.
            If tblKOJUKE.Rows.Count = 0 Then
                Return 2
            End If
            For Each Tbl_Uke In tblKOJUKE.Rows
                pTable = New clsKOJUKE
                pTable.lKojiCd = CnvCInt(Tbl_Uke("工事コード"), 0)
                ' Slot i of the default indexer, dZei and dYos holds 登録月数 i, so slot 0 is filled
                ' here, and NULL sums are passed through CnvCDec with 0 as its second argument.
                For i = 0 To 19
                    strColName = String.Format("請負金{0:D2}", i)
                    pTable(i) = CnvCDec(Tbl_Uke(strColName), 0)
                    strColName = String.Format("消費税{0:D2}", i)
                    pTable.dZei(i) = CnvCDec(Tbl_Uke(strColName), 0)
                    strColName = String.Format("予算{0:D2}", i)
                    pTable.dYos(i) = CnvCDec(Tbl_Uke(strColName), 0)
                Next
                ' Appended without clearing, in 工事コード order.
                m_pKojUke.Add(pTable)
            Next
        Catch ex As Exception

            ' Any exception gives -1, and projects added before it stay in m_pKojUke.
            Return -1
        End Try

        Return 1
    End Function

End Class
