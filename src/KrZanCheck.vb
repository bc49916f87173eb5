' Builds a balance check report for one accounting period. ZanCheck opens the accounting and
' common connections, loads fixed-account codes from KF04 and common settings from KF02, and then
' runs a chain of queries that fill shared lists. It finally prints the rows in m_pPrtMeisai
' through the report control. All state lives in Shared fields, so each step reads what earlier
' steps left there, and the methods must run in the order ZanCheck calls them. Temporary tables
' such as #MOT are built on the accounting connection before the queries that read them, and
' dropped in Finally blocks while that connection is still open. ChkLRKingaku puts the whole check
' behind two prerequisite dialogs and shows a pass summary.
Option Strict On
Option Explicit On
Imports System.Text
Imports System.Windows
Imports COMLIBRARY.DB

Partial Public Class KrZanCheck

#Region "フィールド"

#Region "一般 変更可能"
    ''' <summary>
    ''' Opened at the start of ZanCheck and closed in its Finally. Every query in the methods here,
    ''' including the KF02 settings read, goes through this connection, so it must be open before
    ''' any Get method runs.
    ''' </summary>
    Friend Shared f_clsConKei As COMLIBRARY.DataConnection                                              ' 経理DB接続
    Friend Shared f_clsConCom As COMLIBRARY.DataConnection                                              ' 共通DB接続        
    ''' <summary>
    ''' Filled by GetKF02 and disposed in ZanCheck's Finally. XlsPrintHead reads the company name
    ''' from its first row; that row exists because GetKF02 returns 2 on an empty table and ZanCheck
    ''' stops on that value.
    ''' </summary>
    Friend Shared f_dtbKF02 As DataTable                                                                ' 共通設定

    ''' <summary>
    ''' Holds the sFlg passed to the current ZanCheck run so parameterless shared methods can read
    ''' it. The print decision in ZanCheck itself uses the argument, not this field.
    ''' </summary>
    Friend Shared f_sFlg As Integer
    ''' <summary>
    ''' Read after the checks when sFlg is nonzero. A nonzero value triggers printing, and the value
    ''' is handed back to the caller through iRetErr.
    ''' </summary>
    Friend Shared f_iRetFlg As Integer
    Friend Shared m_clsVbRepCtrl As CKRVBRCONTROL.CkrVbrControlClass
    Friend Shared m_objVbrControl As CKRVBRCONTROL.CkrVbrControl
    Friend Shared m_docReport As AdvanceSoftware.VBReport.CellReport
    Friend Shared f_strSyoriYm As String
    ''' <summary>
    ''' Result lists for one run. ZanCheck replaces each with a new empty list before the checks, so
    ''' entries from an earlier run never carry over. m_pZan gets one clsZAN per KF10 row from
    ''' GetZanList, and m_pPrtMeisai holds the rows XlsPrintSub prints.
    ''' </summary>
    Public Shared m_pZan As List(Of clsZAN)
    Public Shared m_pKojNyu As List(Of clsKOJNYU)
    Public Shared m_pKojNyuM As List(Of clsKOJNYU)              '未成工事固定
    Public Shared m_pKojList As List(Of clsKOJLIST)
    Public Shared m_pKojUke As List(Of clsKOJUKE)
    Public Shared m_pKojYos As List(Of clsKOJYOS)
    Public Shared m_pPrtMeisai As List(Of clsPrtMaisai)

#End Region

#Region "パラメータ用"
    Friend Shared OwnerWindow As Window
    ''' <summary>
    ''' Passed as both names to the report control and also set as the printed page's name.
    ''' </summary>
    Friend Shared STR_SAVE_NAME As String = "残高チェック表"

    Friend Shared _SyoriMon As Integer
    ''' <summary>
    ''' Indexed by 固定科目No. GetKF04 stores the 内部科目コード of fixed accounts 1 to 13 here, so it never
    ''' writes slots 0 and 14 of the 15. The array is shared and never cleared, so a slot whose KF04
    ''' row is absent keeps the value from an earlier run.
    ''' </summary>
    Friend Shared f_sKotei(14) As Integer

#End Region

#End Region

#Region "シグニチャー"

    ''' <summary>
    ''' Handed to the report control in XlsPrintMain to choose how the report is output.
    ''' </summary>
    Public Shared _IsPrintMode As CKRBASELIBRARY.CkrDefinition.ENM_PRINT_MODE
    Public Shared Property IsPrintMode() As CKRBASELIBRARY.CkrDefinition.ENM_PRINT_MODE
        Get
            Return _IsPrintMode
        End Get
        Set(ByVal value As CKRBASELIBRARY.CkrDefinition.ENM_PRINT_MODE)
            _IsPrintMode = value
        End Set
    End Property

    Friend Shared Property SyoriMon() As Integer
        Get
            Return _SyoriMon
        End Get
        Set(ByVal value As Integer)
            _SyoriMon = value
        End Set
    End Property

    Public Shared _IsDispProgress As Boolean = True
    ''' <summary>
    ''' プログレスバーの状態を取得・設定[TRUE]表示する [FALSE]表示しない
    ''' </summary>
    Public Shared Property IsDispProgress() As Boolean
        Get
            Return _IsDispProgress
        End Get
        Set(ByVal value As Boolean)
            _IsDispProgress = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Runs the balance checks and prints the report. Returns the KF04 or KF02 result when either
    ''' is not 1, -1 when a step fails or throws, and otherwise iRetErr.
    ''' </summary>
    Public Shared Function ZanCheck(ByVal sOwnerWindow As Window, ByVal sMonNo As Integer, ByVal sFlg As Integer, ByRef iRetErr As Integer) As Integer

        '**  処理  **

        f_clsConKei = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringKei)
        f_clsConCom = New COMLIBRARY.DataConnection(CKRBASELIBRARY.CKRConnectionInfo.ConnectionStringCom)

        ' Stored in shared fields so the print and query methods, which take no parameters, can
        ' read the window, the month and the flag.
        OwnerWindow = sOwnerWindow
        SyoriMon = sMonNo
        f_sFlg = sFlg 'Ver5.8.0,by 2012.12.25

        ' The Catch covers the connection opens and every step. Any exception shows an error
        ' message and returns -1, while the Finally still closes both connections.
        Try

            f_clsConKei.Open()
            f_clsConCom.Open()

            '**  アイテムの準備  **
            m_pZan = New List(Of clsZAN)
            m_pKojNyu = New List(Of clsKOJNYU)
            m_pKojNyuM = New List(Of clsKOJNYU)
            m_pKojList = New List(Of clsKOJLIST)
            m_pKojUke = New List(Of clsKOJUKE)
            m_pKojYos = New List(Of clsKOJYOS)
            m_pPrtMeisai = New List(Of clsPrtMaisai)


            '--------------------------------------------------------
            ' 【残高チェック表】

            Dim iRet As Integer

            '＜マスタ情報取得＞
            '会社の設定情報を取得
            iRet = GetKF04()
            ' GetKF04 returns 2 when KF04 has no fixed-account rows and -1 on an exception. Either
            ' value goes back to the caller unchanged, so a 2 from ZanCheck means missing
            ' settings, not a check result.
            If iRet <> 1 Then
                Return iRet
            End If

            '　固定科目番号プロパティ設定
            '１－　１　科目と残が一致するかを確認
            '　　　　　　KF10の科目残高とKF12の補助残高を集計し
            '　　　　　　その額が固定科目なしの合計額と一致するか

            '２－１　補助残が一致するか
            '　　　　　　KF12の補助残高の合計が補助内訳の額と一致するか

            '３－　１　工事の損益勘定／工事内訳残金確認
            '　　　　　　完成工事原価科目の残高＋勘定科目を集計
            '　　　　　　１の額と工事科目の残高と一致するか

            '＜共通設定取得＞
            iRet = GetKF02()
            If iRet <> 1 Then
                Return iRet
            End If

            'チェック表
            iRet = GetZanList()
            ' GetZanList and GetKOJNYU stop the run only on -1. A 2 for an empty result lets the
            ' checks go on with empty lists.
            If iRet = -1 Then
                Return iRet
            End If

            iRet = GetKOJNYU()
            If iRet = -1 Then
                Return iRet
            End If

            ' This inner Try makes sure the temporary tables built from here on are dropped in its
            ' Finally before the outer Finally closes the connection they live on. An early Return
            ' from any step still runs both Finally blocks, inner first.
            Try    '#KAN#7#MOT#用, 2015.04.16 vvvv
                ' GetZanList builds these tables and drops them in its own Finally, so MergeK76
                ' and MakeMot run again here for the steps that follow.
                iRet = MergeK76(0)
                If iRet = -1 Then
                    Return iRet
                End If

                iRet = MakeMot()
                If iRet = -1 Then
                    Return iRet
                End If    '#KAN#7#MOT#用, 2015.04.16 ^^^^

                iRet = MakeKOJKAM()
                If iRet = -1 Then
                    Return -1
                End If

                iRet = GetKOJLIST()
                If iRet = -1 Then
                    Return -1
                End If

                iRet = GetKOJUKE()
                If iRet = -1 Then
                    Return -1
                End If

                iRet = GetKOJYOS()
                If iRet = -1 Then
                    Return -1
                End If

                ' Unlike the earlier steps, any result other than 1, including 2, ends the run
                ' with -1 and skips printing.
                iRet = MakeKOJLIST()    '② 最終
                If iRet <> 1 Then
                    Return -1
                End If

                '印刷処理 # 2012.11.27 ここから
                If sFlg = 0 Then
                    ' With sFlg 0 the report always prints and iRetErr is left as the caller
                    ' passed it, so the final Return hands that value back. With a nonzero sFlg
                    ' (ChkLRKingaku passes 1), printing happens only when f_iRetFlg is nonzero,
                    ' and f_iRetFlg becomes the return value. Example: f_iRetFlg 0 prints nothing
                    ' and ZanCheck returns 0.
                    XlsPrintMain()
                Else
                    If f_iRetFlg <> 0 Then
                        XlsPrintMain()
                    End If
                    iRetErr = f_iRetFlg
                End If
                '印刷処理 # 2012.11.27 ここまで
            Finally
                '#KAN#7#MOT#用, 2015.04.16 vvvv
                DropKOJKAM()    'Ver5.5.3,by 2011.08.21

                ' These drops run while f_clsConKei is still open, whether the steps above
                ' finished, returned early or threw.
                DropMOT()

                DropKF76()
                '#KAN#7#MOT#用, 2015.04.16 ^^^^
            End Try

        Catch ex As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(ex)
            Return -1
        Finally
            f_clsConKei.Close()
            f_clsConCom.Close()

            ' GetKF02 clears the field before querying, so it is Nothing when that query threw;
            ' the check keeps Dispose off a null reference.
            If Not f_dtbKF02 Is Nothing Then
                f_dtbKF02.Dispose()
            End If
            '----------------------------------------------------------

        End Try

        ' Reached only when every step succeeded; the print branch above decides what iRetErr
        ' holds.
        Return iRetErr

    End Function

    ''' <summary>
    ''' 貸借区分／損益区分チェック表
    ''' </summary>
    Public Shared Function ChkLRKingaku(ByVal sOwnerWindow As Window, ByVal sMonNo As Integer, ByVal intStYmd As Integer, ByVal intEdYmd As Integer, ByVal intChkNo As Integer) As Integer

        Dim intRetCode As Integer

        Dim dlg1 As ChkLRKingk = New ChkLRKingk(sOwnerWindow, sMonNo, intStYmd, intEdYmd, intChkNo)
        dlg1.Owner = sOwnerWindow
        ' Each dialog is shown only when its flag is 1 after construction. The next stage runs
        ' only when the flag is 0 afterwards, so the balance check runs only after both
        ' prerequisite dialogs report 0.
        If dlg1.f_ErrUm = 1 Then
            dlg1.ShowDialog()
        End If
        If dlg1.f_ErrUm = 0 Then
            Dim dlg2 As ChkCDUmu = New ChkCDUmu(sOwnerWindow, sMonNo)
            dlg2.Owner = sOwnerWindow
            If dlg2.f_ErrUm2 = 1 Then
                dlg2.ShowDialog()
            End If
            If dlg2.f_ErrUm2 = 0 Then
                'マスタ＆残高チェック表
                If ZanCheck(OwnerWindow, sMonNo, 1, intRetCode) = 0 Then
                    ' The all-pass summary appears only when ZanCheck returns 0 and only for check
                    ' number 1. With sFlg 1, a 0 means f_iRetFlg was 0 and no report was printed.
                    If intChkNo = 1 Then
                        CKRBASELIBRARY.CkrMessage.ShowInfomation("" & System.Environment.NewLine _
                                                                  & System.Environment.NewLine _
                                                                  & "◆　貸借ﾁｪｯｸ　　　　　　　　○" & System.Environment.NewLine _
                                                                  & "◆　削除番号使用ﾁｪｯｸ　　　　○" & System.Environment.NewLine _
                                                                  & "◆　貸借／損益　損益ﾁｪｯｸ　　○" & System.Environment.NewLine _
                                                                  & "◆　補助内訳残高ﾁｪｯｸ　　　　○" & System.Environment.NewLine _
                                                                  & "◆　未成工事支出金ﾁｪｯｸ　　　○" & System.Environment.NewLine _
                                                                  & "◆　完成工事原価ﾁｪｯｸ　　　　○" & System.Environment.NewLine _
                                                                  & "◆　完成工事高ﾁｪｯｸ　　　　　○" & System.Environment.NewLine _
                                                                  & "◆　工事未収入金ﾁｪｯｸ　　　　○" & System.Environment.NewLine _
                                                                  & System.Environment.NewLine)
                    End If
                End If
            End If
        End If

        ' Returns 1 whatever the dialogs or ZanCheck found. Results reach the user only through
        ' the dialogs, the message and the report.
        Return 1

    End Function

    Public Shared Function XlsPrintMain() As Boolean

        Dim bRet As Boolean = True

        Try

            Try
                ' A month of 0 gives the header the 期首残 label instead of a formatted year and
                ' month.
                If SyoriMon <> 0 Then
                    f_strSyoriYm = String.Format("{0}分", CKRBASELIBRARY.CkrCmnFunc.MakeShoriYmString(SyoriMon, CKRBASELIBRARY.CkrCmnFunc.ENM_MAKESHORIYM_MODE.iYYYYMM_Kanji))
                Else
                    f_strSyoriYm = "期首残"
                End If

                m_objVbrControl = New CKRVBRCONTROL.CkrVbrControl(STR_SAVE_NAME, STR_SAVE_NAME, True)
                m_objVbrControl.OwnerWindow = Nothing
                m_objVbrControl.IsPrintMode = IsPrintMode

                m_objVbrControl.IsShowSaveDialog = True
                ' AndAlso lets each later step run only while all earlier ones succeeded. If
                ' XlsPrintStart fails, XlsPrintSub and the final output are skipped and False is
                ' returned.
                bRet = bRet AndAlso m_objVbrControl.XlsPrintStart()

                ' XlsPrintSub and XlsPrintHead write through this shared reference, so it must be
                ' set after XlsPrintStart and before XlsPrintSub.
                m_clsVbRepCtrl = m_objVbrControl.VbReportCtrl

                bRet = bRet AndAlso XlsPrintSub()

                bRet = bRet AndAlso m_objVbrControl.XlsPrintMain()

            Finally
                ' Closes the report control whether the steps succeeded, returned False or threw.
                m_objVbrControl.Close()
            End Try

        Catch oExcept As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(oExcept)
            Return False
        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' Writes every m_pPrtMeisai entry as one detail block. It starts a new page with its header
    ''' whenever the page's row capacity, PageMeisaiCount times MeisaiRowCount, is reached. Example:
    ''' 20 details per page at 2 rows each gives a capacity of 40, so the 21st entry arrives at row
    ''' 40 and opens page 2 at row 0.
    ''' </summary>
    Public Shared Function XlsPrintSub() As Boolean

        Dim iPageCnt As Integer = 0         'ページカウント
        Dim iMeisaiCnt As Integer = 0       '明細行カウンタ
        ' -1 means no entry has been seen yet. A change in iKbn between consecutive entries leaves
        ' one empty detail block as a separator.
        Dim sKbn As Integer = -1            '工事・事務管理区分

        Try

            Dim objVbReport As CKRVBRCONTROL.CkrVbrControlClass

            objVbReport = m_objVbrControl.VbReportCtrl

            m_clsVbRepCtrl.ReportStart()        'ファイルを開く

            m_clsVbRepCtrl.ReportFile()

            m_clsVbRepCtrl.PageStart("Sheet1", "1")
            m_clsVbRepCtrl.PageName(STR_SAVE_NAME)
            m_clsVbRepCtrl.PageRepeat(1)

            For Each Dat1 As clsPrtMaisai In m_pPrtMeisai

                ' True for the first entry, so page 1 and its header are created only when there
                ' is something to print. An empty list still opens and closes the sheet but writes
                ' no header.
                If iPageCnt = 0 OrElse iMeisaiCnt >= (m_objVbrControl.PageMeisaiCount * m_objVbrControl.MeisaiRowCount) Then
                    If iPageCnt <> 0 Then
                        m_clsVbRepCtrl.PageNext()
                        m_clsVbRepCtrl.PageRepeat(1)
                    End If

                    iPageCnt += 1
                    iMeisaiCnt = 0

                    Call XlsPrintHead(iPageCnt)

                End If

                If sKbn = -1 Then
                    sKbn = Dat1.iKbn
                ElseIf sKbn <> Dat1.iKbn Then
                    ' The separator takes one detail's worth of rows. If that fills the page, the
                    ' new page starts at row 0 and the gap is dropped. Example: capacity 40, 19
                    ' entries of kind A end at row 38; the first kind B entry raises the count to
                    ' 40, so it starts page 2 at row 0.
                    iMeisaiCnt += m_objVbrControl.MeisaiRowCount
                    sKbn = Dat1.iKbn
                    If iPageCnt = 0 OrElse iMeisaiCnt >= (m_objVbrControl.PageMeisaiCount * m_objVbrControl.MeisaiRowCount) Then
                        If iPageCnt <> 0 Then
                            m_clsVbRepCtrl.PageNext()
                            m_clsVbRepCtrl.PageRepeat(1)
                        End If

                        iPageCnt += 1
                        iMeisaiCnt = 0

                        Call XlsPrintHead(iPageCnt)

                    End If
                End If

                objVbReport.SetCellValue("**CHECKKOMOKU", Dat1.pCheckKomoku, 0, iMeisaiCnt)
                objVbReport.SetCellValue("**KEKKA", Dat1.pKekka, 0, iMeisaiCnt)

                'Ver6.9.2,by 2023.09.05, インボイス対応
                objVbReport.SetCellValue("**KOMOKU1", Dat1.pName1, 0, iMeisaiCnt)
                ' The decimal amount is written only when its text form is not empty; otherwise
                ' the cell stays blank instead of showing a number.
                If Dat1.sKin1 <> "" Then
                    objVbReport.SetCellValue("**KINGAKU1", Dat1.dKin1, 0, iMeisaiCnt)
                End If
                objVbReport.SetCellValue("**KOMOKU2", Dat1.pName2, 0, iMeisaiCnt)
                If Dat1.sKin2 <> "" Then
                    objVbReport.SetCellValue("**KINGAKU2", Dat1.dKin2, 0, iMeisaiCnt)
                End If
                If Dat1.sSagaku <> "" Then
                    objVbReport.SetCellValue("**SAGAKU", Dat1.dSagaku, 0, iMeisaiCnt)
                End If

                objVbReport.SetCellValue("**BIKO", Dat1.pBiko, 0, iMeisaiCnt)

                iMeisaiCnt += m_objVbrControl.MeisaiRowCount

            Next

            m_clsVbRepCtrl.PageNext()           '次のページへ進める(現在のページを確定する)

            m_clsVbRepCtrl.PageEnd()            '最後の呼び出し
            m_clsVbRepCtrl.ReportEnd()

        Catch oExcept As Exception
            CKRBASELIBRARY.CkrMessage.ShowErrorMessage(oExcept)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Fills the page header with the page number, the period text prepared in XlsPrintMain, and
    ''' the company name from the first KF02 row. It depends on GetKF02 and XlsPrintMain having run
    ''' first.
    ''' </summary>
    Public Shared Sub XlsPrintHead(ByVal intPageCnt As Integer)

        m_clsVbRepCtrl.SetCellValue("**PAGE", intPageCnt)
        m_clsVbRepCtrl.SetCellValue("**YMD", f_strSyoriYm)
        m_clsVbRepCtrl.SetCellValue("**COMPNAME", CKRBASELIBRARY.CkrFunc.CnvCStr(f_dtbKF02.Rows(0)("会社名"), ""))

    End Sub

    ''' <summary>
    ''' KF04_会社の設定情報を取得
    ''' </summary>
    Public Shared Function GetKF04() As Integer

        '２－２　未成工事支出金勘定の　内部科目コードが存在するか
        '　　　　　　KF04_会社の設定情報を読み込む
        '　　　　　　該当内部科目コードがある場合、工事科目プロパティ＝True

        Dim strSQL As New StringBuilder

        ' Reads fixed accounts 1 to 13 in order. The range keeps each 固定科目No within the bounds of
        ' f_sKotei.
        With strSQL
            .AppendLine("SELECT ")
            .AppendLine(" * ")
            .AppendLine(" FROM ")
            .AppendLine(" KF04 ")
            .AppendLine("WHERE ")
            .AppendLine(" 固定科目No BETWEEN 1 AND 13 ")
            .AppendLine(" ORDER BY ")
            .AppendLine(" 固定科目No ")

        End With

        Try
            Dim dtbData As DataTable

            dtbData = f_clsConKei.GetTableSchema(strSQL.ToString, True)
            ' No rows means the fixed accounts are not set up; 2 is returned and ZanCheck stops
            ' with that value.
            If dtbData.Rows.Count = 0 Then
                Return 2
            End If

            Dim iKotCd As Integer

            For Each oRow As DataRow In dtbData.Rows

                iKotCd = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("固定科目No"), 0)
                ' If two rows share a 固定科目No, the one read last overwrites the earlier code.
                f_sKotei(iKotCd) = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("内部科目コード"), 0)

            Next

        Catch ex As Exception
            ' Any query or conversion error comes back only as -1, with no message; ZanCheck
            ' passes it straight through.
            Return -1
        End Try

        Return 1

    End Function

    ''' <summary>
    ''' KF02から共通設定を取得
    ''' </summary>
    Public Shared Function GetKF02() As Integer

        Try
            ' Cleared first so that, if the query throws, the field holds Nothing rather than an
            ' earlier table. ZanCheck's Finally checks for Nothing before disposing it.
            f_dtbKF02 = Nothing
            f_dtbKF02 = f_clsConKei.GetDataTable("SELECT * FROM KF02")
            ' An empty KF02 returns 2, which stops ZanCheck before XlsPrintHead could read a
            ' missing first row.
            If f_dtbKF02.Rows.Count = 0 Then
                Return 2
            End If
        Catch ex As Exception
            Return -1
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Builds one clsZAN per KF10 account. Each holds the account balance, sub-account balance,
    ''' completed-work and uncompleted-work amounts with tax, and the prior-period receivable;
    ''' balances are opening figures plus movement from #MOT. Returns 1 on success, the MergeK76 or
    ''' MakeMot result when either is not 1, 2 for an empty query result, and -1 on an exception.
    ''' </summary>
    Public Shared Function GetZanList() As Integer

        Dim strSQL As New StringBuilder
        Try
            Try

                Dim iRet As Integer

                '------------------------------------------------------------------------------------------
                '   基本演算
                '------------------------------------------------------------------------------------------

                '＜基本準備　〜 残高データ作成＞
                iRet = MergeK76(0)
                If iRet <> 1 Then
                    Return iRet
                End If
                iRet = MakeMot()
                If iRet <> 1 Then
                    Return iRet
                End If

                '------------------------------------------------------------------------------------------


                With strSQL
                    ' Each grouped sub-query yields one row per 内部科目コード and is left-joined to
                    ' KF10, so a part with no data becomes 0 through ISNULL. 補助有無 and 前期完成工事未収 are
                    ' not wrapped and stay NULL for accounts without a matching row.
                    .AppendLine("SELECT ")
                    .AppendLine("  KF10.* ")
                    .AppendLine(", ISNULL(KAM_KIS.期首残高, 0) + ISNULL(KAM_KIT.金額, 0) AS 科目残高 ")
                    .AppendLine(", HOJ_KIS.補助有無 ")
                    .AppendLine(", ISNULL(HOJ_KIS.期首残高, 0) + ISNULL(HOJ_KIT.金額, 0) AS 補助残高 ")
                    .AppendLine(", ISNULL(KAN_KIS.金額, 0) + ISNULL(KAN_KIT.金額, 0) AS 完金 ")
                    .AppendLine(", ISNULL(KAN_KIS.消費税, 0) + ISNULL(KAN_KIT.外税消費税, 0) + ISNULL(KAN_KIT.内税消費税, 0) AS 完消 ")
                    .AppendLine(", ISNULL(MIS_KIS.金額, 0) + ISNULL(MIS_KIT.金額, 0) AS 未金 ")
                    .AppendLine(", ISNULL(MIS_KIS.消費税, 0) + ISNULL(MIS_KIT.外税消費税, 0) + ISNULL(MIS_KIT.内税消費税, 0) AS 未消 ")
                    .AppendLine(", ZEN.前期完成工事未収 ")                                         'Ver5.4.1,by 2012.12.24
                    .AppendLine("  FROM KF10 ")
                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")
                    .AppendLine("  KF12.内部科目コード ")
                    .AppendLine(", KF12.期首残高 ")

                    .AppendLine("  FROM KF12 ")
                    .AppendLine("  WHERE KF12.補助コード = 0 ) ")
                    ' The account's own opening balance is the KF12 row with 補助コード 0. Sub-account
                    ' rows, with nonzero codes, are summed separately in HOJ_KIS.
                    .AppendLine("  AS KAM_KIS ON KAM_KIS.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")

                    .AppendLine("  #MOT.科目コード AS 内部科目コード ")

                    ' Movement is signed by the account's 貸借区分. For 貸借区分 1, an entry with 貸借発生 1
                    ' adds and any other subtracts; for other accounts the signs flip. Example:
                    ' entries of 1000 with 貸借発生 1 and 300 with 貸借発生 2 give 700 under 貸借区分 1 and
                    ' -700 otherwise.
                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.金額 ELSE -#MOT.金額 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.金額 ELSE #MOT.金額 END END) AS 金額 ")

                    .AppendLine("  FROM #MOT ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード ")
                    .AppendLine("  GROUP BY #MOT.科目コード) AS KAM_KIT ON KAM_KIT.内部科目コード = KF10.内部科目コード ")


                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")
                    .AppendLine("  KF12.内部科目コード ")
                    .AppendLine(", SUM(KF12.期首残高) AS 期首残高 ")
                    ' The constant 1 marks accounts with at least one sub-account row; accounts
                    ' without any get NULL from the left join.
                    .AppendLine(", 1 AS 補助有無 ")

                    .AppendLine("  FROM KF12 ")
                    .AppendLine("  WHERE KF12.補助コード != 0 ")
                    .AppendLine("  GROUP BY KF12.内部科目コード ) AS HOJ_KIS ON HOJ_KIS.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")

                    .AppendLine("  #MOT.科目コード AS 内部科目コード ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.金額 ELSE -#MOT.金額 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.金額 ELSE #MOT.金額 END END) AS 金額 ")

                    .AppendLine("  FROM #MOT ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード ")
                    ' Only movement posted to a sub-account counts toward 補助残高, matching the
                    ' nonzero-code filter on the opening side.
                    .AppendLine("  WHERE #MOT.補助コード <> 0 ")
                    .AppendLine("  GROUP BY ")
                    .AppendLine("  #MOT.科目コード ) AS HOJ_KIT ON HOJ_KIT.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")
                    .AppendLine("  KF80.内部科目コード ")
                    ' KF80 opening amounts follow the same sign rule as the movement: debit minus
                    ' credit for 貸借区分 1, credit minus debit otherwise. Tax is summed without a
                    ' sign change.
                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN KF80.借方 - KF80.貸方 ELSE KF80.貸方 - KF80.借方 END) AS 金額 ")
                    .AppendLine(", SUM(KF80.消費税) AS 消費税 ")

                    .AppendLine("  FROM KF80 ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード ")
                    .AppendLine("  GROUP BY KF80.内部科目コード ) AS KAN_KIS ON KAN_KIS.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")

                    .AppendLine("  #MOT.科目コード AS 内部科目コード ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.金額 ELSE -#MOT.金額 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.金額 ELSE #MOT.金額 END END) AS 金額 ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.外税消費税 ELSE -#MOT.外税消費税 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.外税消費税 ELSE #MOT.外税消費税 END END) AS 外税消費税 ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.内税消費税 ELSE -#MOT.内税消費税 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.内税消費税 ELSE #MOT.内税消費税 END END) AS 内税消費税 ")

                    .AppendLine("  FROM #MOT ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.科目コード ")
                    ' Completed-work movement takes construction-coded entries with no 未成工事内訳.
                    ' Entries that carry one go to MIS_KIT instead, so an entry counts in at most
                    ' one of the two.
                    .AppendLine("  WHERE #MOT.工事コード <> 0 ")
                    .AppendLine("  AND #MOT.未成工事内訳 = 0 ")
                    .AppendLine("  GROUP BY #MOT.科目コード ) AS KAN_KIT ON KAN_KIT.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")
                    .AppendLine("  KF80.内部科目コード ")
                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN KF80.借方未成 - KF80.貸方未成 ELSE KF80.貸方未成 - KF80.借方未成 END) AS 金額 ")
                    .AppendLine(", SUM(KF80.消費税未成) AS 消費税 ")

                    .AppendLine("  FROM KF80 ")
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = KF80.内部科目コード ")
                    .AppendLine("  GROUP BY KF80.内部科目コード ) AS MIS_KIS ON MIS_KIS.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    .AppendLine("  SELECT ")

                    .AppendLine("  #MOT.未成工事内訳 AS 内部科目コード ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.金額 ELSE -#MOT.金額 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.金額 ELSE #MOT.金額 END END) AS 金額 ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.外税消費税 ELSE -#MOT.外税消費税 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.外税消費税 ELSE #MOT.外税消費税 END END) AS 外税消費税 ")

                    .AppendLine(", SUM(CASE KF10.貸借区分 WHEN 1 THEN CASE #MOT.貸借発生 WHEN 1 THEN #MOT.内税消費税 ELSE -#MOT.内税消費税 END ELSE CASE #MOT.貸借発生 WHEN 1 THEN -#MOT.内税消費税 ELSE #MOT.内税消費税 END END) AS 内税消費税 ")

                    .AppendLine("  FROM #MOT ")
                    ' Here the entry is grouped and signed under the account named by 未成工事内訳, not
                    ' its own 科目コード, so the amount lands on that account's row.
                    .AppendLine("  LEFT JOIN KF10 ON KF10.内部科目コード = #MOT.未成工事内訳 ")
                    .AppendLine("  WHERE #MOT.工事コード <> 0 ")
                    .AppendLine("  AND #MOT.未成工事内訳 != 0 ")
                    .AppendLine("  GROUP BY #MOT.未成工事内訳 ) AS MIS_KIT ON MIS_KIT.内部科目コード = KF10.内部科目コード ")

                    .AppendLine("LEFT JOIN ( ")

                    ' A single-row sub-query pairs the code of the KF04 account with 固定科目No 3 and
                    ' 分類コード 2 with the total 前期末入金残 of KF25 rows where 登録月数 and 契約No are 0. The
                    ' receivable therefore appears only on that one account's row. If KF04 holds
                    ' more than one such row, the scalar sub-query raises an error and the method
                    ' returns -1.
                    .AppendLine("  SELECT ( ")
                    .AppendLine("    SELECT ")
                    .AppendLine("    KF04.内部科目コード ")
                    .AppendLine("    FROM KF04 ")
                    .AppendLine("    WHERE ")
                    .AppendLine("    KF04.固定科目No = 3 ")
                    .AppendLine("    AND KF04.分類コード = 2 ) AS 内部科目コード ")
                    .AppendLine(", SUM(KF25.前期末入金残) AS 前期完成工事未収 ")
                    .AppendLine("  FROM KF25 ")

                    .AppendLine("  WHERE ")
                    .AppendLine("  KF25.登録月数 = 0 ")
                    .AppendLine("  AND KF25.契約No = 0 ) ")
                    .AppendLine("   AS ZEN ON ZEN.内部科目コード = KF10.内部科目コード ")


                End With

                Dim dtbZAN As DataTable

                dtbZAN = f_clsConKei.GetTableSchema(strSQL.ToString, True)
                ' An empty result returns 2 after the Finally has dropped the temporary tables;
                ' ZanCheck treats 2 as non-fatal and continues.
                If dtbZAN.Rows.Count = 0 Then
                    Return 2
                End If

                For Each oRow As DataRow In dtbZAN.Rows
                    Dim clsTmp1 As clsZAN = New clsZAN
                    clsTmp1.sKmkCd = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("科目コード"), 0)                '科目コード
                    clsTmp1.sNaiKmkCd = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("内部科目コード"), 0)         '内部科目コード
                    clsTmp1.pKmkNm = CKRBASELIBRARY.CkrFunc.CnvCStr(oRow.Item("科目名"), "")                '科目名 
                    clsTmp1.cTsKbn = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("貸借区分"), 0)               '貸借区分 
                    clsTmp1.cKojiInKbn = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("工事入力区分"), 0)       '工事入力区分
                    clsTmp1.dKam = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("科目残高"), 0)                 '科目残高
                    clsTmp1.cHoj = CKRBASELIBRARY.CkrFunc.CnvCInt(oRow.Item("補助有無"), 0)                 '補助有無
                    clsTmp1.dHoj = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("補助残高"), 0)                 '補助残高 
                    clsTmp1.dKanKin = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("完金"), 0)                  '完成工事金額
                    clsTmp1.dKanZei = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("完消"), 0)                  '完成工事消費税
                    clsTmp1.dMisKin = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("未金"), 0)                  '未成工事金額
                    clsTmp1.dMisZei = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("未消"), 0)                  '未成工事消費税
                    clsTmp1.dZenMisyu = CKRBASELIBRARY.CkrFunc.CnvCDec(oRow.Item("前期完成工事未収"), 0)    '前期完成工事未収金  # 2012.11.26
                    m_pZan.Add(clsTmp1)
                Next

            Finally
                ' Runs whether the query succeeded, returned early or threw, so the connection no
                ' longer holds these tables when ZanCheck builds them again.
                DropMOT()           '#KAN#7#MOT#用, 2015.04.16
                DropKF76()         '#KAN#7#MOT#用, 2015.04.16
            End Try

        Catch ex As Exception
            ' The Catch wraps the inner Finally, so the drops run before -1 is returned; no
            ' message is shown.
            Return -1
        End Try
        Return 1

    End Function

End Class
