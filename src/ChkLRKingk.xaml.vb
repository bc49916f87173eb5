' Shows, for one processing month and an inclusive date range, each day on which the summed debit
' and credit amounts in KF76 differ. The constructor stores its arguments in shared fields, opens
' two connections and immediately runs GetDspData. GetDspData walks the range day by day, calls
' ChkTaisyaku for each day's two sums, and appends one formatted row per mismatched day, plus a
' final total row, to the shared grid collection. The Loaded handler then binds that collection to
' the grid, and the confirm button only closes the window. f_ErrUm tells the caller whether any
' mismatch was found.
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Windows
Imports COMLIBRARY
Imports CKRBASELIBRARY

Class ChkLRKingk
    ''' <summary>
    ''' These fields are Shared, so every instance reads the values last set by any constructor
    ''' call; ChkTaisyaku reads SyoriMon, and GetDspData reads both dates as yyyymmdd integers.
    ''' </summary>
    Friend Shared _SyoriMon As Integer                '処理年月
    Friend Shared _lStYmd As Integer                  '開始年月日
    Friend Shared _lEdYmd As Integer                  '終了年月日
    Friend Shared _ChkNo As Integer                   'チェック№
    Friend Shared OwnerWindow As System.Windows.Window
    Friend Shared f_clsConKei As DataConnection
    Friend Shared f_clsConCom As DataConnection
    ''' <summary>
    ''' Stays 0 unless GetDspData finds at least one day whose sums differ, in which case it becomes
    ''' 1; it is public so the caller can read it after the window closes.
    ''' </summary>
    Public f_ErrUm As Integer
    ''' <summary>
    ''' GetDspData replaces this with a new collection on each call, and the Loaded handler binds
    ''' the current one to the grid.
    ''' </summary>
    Public Shared m_pGrdData As ObservableCollection(Of clsLRKinGrdData)

    Friend Shared Property SyoriMon() As Integer
        Get
            Return _SyoriMon
        End Get
        Set(ByVal Value As Integer)
            _SyoriMon = Value
        End Set
    End Property
    Friend Shared Property lStYmd() As Integer
        Get
            Return _lStYmd
        End Get
        Set(ByVal Value As Integer)
            _lStYmd = Value
        End Set
    End Property
    Friend Shared Property lEdYmd() As Integer
        Get
            Return _lEdYmd
        End Get
        Set(ByVal Value As Integer)
            _lEdYmd = Value
        End Set
    End Property
    Friend Shared Property ChkNo() As Integer
        Get
            Return _ChkNo
        End Get
        Set(ByVal Value As Integer)
            _ChkNo = Value
        End Set
    End Property
    ''' <summary>
    ''' The connections must exist before GetDspData runs, because ChkTaisyaku queries through
    ''' f_clsConKei.
    ''' </summary>
    Public Sub New(ByVal sOwnerWindow As System.Windows.Window, ByVal intSyoriMon As Integer, _
                    ByVal intStYmd As Integer, ByVal intEdYmd As Integer, ByVal intChkNo As Integer)
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        '呼び出し元のフォームをセット
        f_clsConKei = New DataConnection(CKRConnectionInfo.ConnectionStringKei)
        f_clsConCom = New DataConnection(CKRConnectionInfo.ConnectionStringCom)

        OwnerWindow = sOwnerWindow
        SyoriMon = intSyoriMon
        lStYmd = intStYmd
        lEdYmd = intEdYmd
        ChkNo = intChkNo
        f_ErrUm = 0

        '一覧データの取得
        If (GetDspData() <> 1) Then
            Me.Close()
        End If

    End Sub

    '*****************************************************************
    '関数名：ChkLRKingk_Loaded
    '機能　：フォームロード時処理（起動時処理）
    '戻り値：なし
    '*****************************************************************
    Private Sub ChkLRKingk_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' By this point the constructor has already filled the collection.
        xdgdMain.DataSource = m_pGrdData
    End Sub

    '*****************************************************************
    '関数名：xbtnEnter_Click
    '機能　：確定ボタンクリック時処理
    '戻り値：なし
    '*****************************************************************
    Private Sub xbtnEnter_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles xbtnEnter.Click

        Me.Close()

    End Sub

    '*****************************************************************
    '関数名：GetDspData
    '機能　：データ取得
    '戻り値：integer           正常 "1",差額なし "2"
    '引数　：
    '備考　：
    '*****************************************************************
    Private Function GetDspData() As Integer
        Dim DspRtn As Integer
        Dim dt As Date
        Dim edDate As Date
        Dim strYmd As String

        'グリッドバインド用変数追加 (Ver.2019.11.22) -----------------------------------------------------------
        m_pGrdData = New ObservableCollection(Of clsLRKinGrdData)

        '①開始・終了チェック
        Dim iYear As Integer = (lStYmd \ 10000)
        ' Splits yyyymmdd arithmetically: 20240315 \ 10000 = 2024, (20240315 Mod 10000) \ 100 = 3,
        ' and 20240315 Mod 100 = 15; a value that gives an impossible date makes the Date
        ' constructor throw.
        Dim iMonth As Integer = (lStYmd Mod 10000) \ 100
        Dim iDay As Integer = lStYmd Mod 100
        Dim stDate As New Date(iYear, iMonth, iDay)

        iYear = (lEdYmd \ 10000)
        iMonth = (lEdYmd Mod 10000) \ 100
        iDay = lEdYmd Mod 100
        edDate = New Date(iYear, iMonth, iDay)


        Dim intJyoken As Integer = 1
        Dim intSonojiYmd As Integer
        Dim dLKingk As Decimal
        Dim dRKingk As Decimal
        Dim intCount As Integer = 0
        Dim dbl_LKingk_kei As Decimal
        Dim dbl_RKingk_kei As Decimal
        Dim dbl_Sagaku As Decimal
        dt = stDate

        ' The start day is always checked once. The loop then stops once the next day is past
        ' edDate, so edDate itself is checked: 20240301 to 20240303 checks the 1st to the 3rd.
        While intJyoken
            'set
            strYmd = dt.ToString("yyyyMMdd")
            ' Formatting as yyyyMMdd and converting back gives the same integer form that the
            ' query compares against 伝票日付.
            intSonojiYmd = CnvCInt(strYmd, 0)
            ' ChkTaisyaku resets both sums to 0 first, so a day with no matching rows counts as
            ' balanced and adds no row.
            DspRtn = ChkTaisyaku(intSonojiYmd, dLKingk, dRKingk)
            If DspRtn <> 1 Then
                GetDspData = DspRtn
                Exit Function
            End If
            If dLKingk <> dRKingk Then
                intCount = intCount + 1
                Dim Data = New clsLRKinGrdData()           'バインディングデータ

                ''伝票日付
                iMonth = (intSonojiYmd Mod 10000) \ 100
                iDay = intSonojiYmd Mod 100
                strYmd = String.Format("{0}/{1}", iMonth, iDay)
                Data.lDenpYmd = strYmd
                ''借方金額
                Data.dLKingk = String.Format("{0:#,0}", dLKingk)
                ''貸方金額
                Data.dRKingk = String.Format("{0:#,0}", dRKingk)

                ''差額
                dbl_Sagaku = dLKingk - dRKingk
                ' A negative difference means the credit side is larger.
                Data.dSagaku = String.Format("{0:#,0}", dbl_Sagaku)

                'バインドデータに追加 (Ver.2019.11.22)
                m_pGrdData.Add(Data)

                ' Only mismatched days are added, so the total row covers those days alone, not
                ' the whole range.
                dbl_LKingk_kei = dbl_LKingk_kei + dLKingk
                dbl_RKingk_kei = dbl_RKingk_kei + dRKingk

                'システムチェックに使用
                f_ErrUm = 1
            End If

            dt = dt.AddDays(1)

            If dt > edDate Then
                intJyoken = 0
            End If
        End While
        '終了データ
        If intCount <> 0 Then
            intCount = intCount + 1
            Dim Data = New clsLRKinGrdData()           'バインディングデータ

            ''伝票日付
            Data.lDenpYmd = "合 計"

            ''借方金額
            Data.dLKingk = String.Format("{0:#,0}", dbl_LKingk_kei)

            ''貸方金額
            Data.dRKingk = String.Format("{0:#,0}", dbl_RKingk_kei)

            ''差額
            dbl_Sagaku = dbl_LKingk_kei - dbl_RKingk_kei
            Data.dSagaku = String.Format("{0:#,0}", dbl_Sagaku)

            'バインドデータに追加 (Ver.2019.11.22)
            m_pGrdData.Add(Data)

            'OK返信
            GetDspData = 1
        Else
            GetDspData = 2
        End If

    End Function

    '***************************************************************************************
    '関数名： ChkTaisyaku
    '機能　： 合計対象・部門残高の残高をチェック
    '戻り値：
    '  Integer:1=正常
    '引数　：
    '
    '補足　：
    '
    '履歴　： 2011.08.24
    '***************************************************************************************
    Private Function ChkTaisyaku(ByVal intYmd As Integer, ByRef dLKingk As Decimal, ByRef dRKingk As Decimal) As Integer
        ' Each side sums the amount and both tax columns over KF76 rows with データ区分 50, the shared
        ' month and the given date, excluding 削除FLG 3. Because the grouping columns are the same
        ' ones fixed by equality filters, at most one row comes back.
        Dim strSyori As New StringBuilder()

        dLKingk = 0
        dRKingk = 0
        With strSyori
            .AppendLine("SELECT ")
            .AppendLine("  SUM(借方金額 + 借方内税消費税 + 借方外税消費税) AS 借方金額 ")
            .AppendLine(", SUM(貸方金額 + 貸方内税消費税 + 貸方外税消費税) AS 貸方金額  ")
            .AppendLine("FROM KF76 ")
            .AppendLine("WHERE ")
            .AppendLine("  データ区分  =  50 ")
            .AppendLine(String.Format(" AND 月数    = {0}", SyoriMon))
            .AppendLine(String.Format(" AND 伝票日付 = {0} ", intYmd))
            .AppendLine("  AND 削除FLG <> 3 ")
            .AppendLine("GROUP BY ")                                             '2012.04.11
            .AppendLine("  データ区分, 月数, 伝票日付 ")
        End With
        Dim dstkfM As DataTable
        dstkfM = f_clsConKei.GetTableSchema(strSyori.ToString, True)

        ' With at most one row, the loop sets each sum once; when no rows come back, both sums
        ' keep the 0 set above.
        For Each drow As DataRow In dstkfM.Rows
            dLKingk = CnvCDec(drow("借方金額"), 0)
            dRKingk = CnvCDec(drow("貸方金額"), 0)
        Next

        ' Every path here returns 1, so this code never triggers GetDspData's early exit for a
        ' non-1 result.
        Return (1)

    End Function
End Class
