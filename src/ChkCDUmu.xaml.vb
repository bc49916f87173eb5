' Checks one month's vouchers for codes that have no matching master record, and lists the
' offending entries in a grid. The constructor runs MergeKF76 before the window appears. MergeKF76
' gathers the month's KF76, KF71 and KF72 rows into a temp table and splits each row into a debit
' line and a credit line, left-joined against the account, sub-code, construction and work-type
' masters. It keeps only lines whose non-zero code found no match, and turns them into display
' records using GetKbnNm and GetGaiKmkCd on the still-open connection. The records go into the
' shared m_pGrdData, which the Loaded handler binds to the grid; all SQL runs on f_clsConKei, and
' the temp tables are dropped before it closes.
Option Explicit On
Imports System
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Windows
Imports Infragistics.Windows.DataPresenter
Imports Infragistics.Controls.Grids
Imports COMLIBRARY
Imports CKRBASELIBRARY
Imports CKRVBRCONTROL
Imports System.Windows.Media.Animation

Partial Public Class ChkCDUmu
    Inherits System.Windows.Window
    ''' <summary>
    ''' Month number that MergeKF76 filters the combined voucher rows on (月数). Being Shared, each
    ''' newly constructed window overwrites it for every instance.
    ''' </summary>
    Friend Shared Property SyoriMon As Integer
    Dim m_blnEnable As Boolean
    Friend Shared OwnerWindow As Window
    ''' <summary>
    ''' Every query in this class runs on this connection. #KF76 and #HYOJI are local temporary
    ''' tables, which SQL Server keeps only for the session that created them, so creating them,
    ''' reading them and dropping them all happen between one Open and one Close in MergeKF76.
    ''' </summary>
    Friend Shared f_clsConKei As DataConnection
    Friend Shared f_clsConCom As DataConnection
    ''' <summary>
    ''' Stays 0 unless at least one entry is put into the grid (1) or the check fails (-1).
    ''' </summary>
    Public f_ErrUm2 As Integer
    ''' <summary>
    ''' Raw rows from the final check query, with each column converted to Integer; MergeKF76
    ''' replaces the list with a new one on every call.
    ''' </summary>
    Public Shared m_pHyoji As List(Of clsHYOJI)
    ''' <summary>
    ''' Formatted rows shown in the grid. It is filled in the constructor, before Loaded binds it,
    ''' so the grid sees the complete set.
    ''' </summary>
    Public Shared m_pGrdData As ObservableCollection(Of clsGrdData)
    Public Sub New(ByVal sOwnerWindow As Window, ByVal intSyoriMon As Integer)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' A new pair of connections is made for each window and replaces the Shared ones, so
        ' MergeKF76 below always uses the connection just created.
        f_clsConKei = New DataConnection(CKRConnectionInfo.ConnectionStringKei)
        f_clsConCom = New DataConnection(CKRConnectionInfo.ConnectionStringCom)

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        OwnerWindow = sOwnerWindow
        SyoriMon = intSyoriMon

        f_ErrUm2 = 0
        ' The whole check runs before the window is shown. 1 means entries were listed, 2 means
        ' nothing to list, and -1 means an exception. Any result other than 1 closes the window.
        If MergeKF76() <> 1 Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Only binds the grid. The rows were already computed in the constructor, and a binding
    ''' failure is reported and closes the window.
    ''' </summary>
    Private Sub ChkCDUmu_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            xdgdMain.DataSource = m_pGrdData
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            Me.Close()
        End Try

    End Sub

    Private Sub xbtnEnter_Click(sender As Object, e As RoutedEventArgs) Handles xbtnEnter.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds four SQL statements and runs them in a fixed order: fill #KF76, create #HYOJI from
    ''' debit sides, append credit sides, then select unmatched lines. It then maps the result into
    ''' m_pGrdData. The Finally block drops both temp tables and closes the connection on every exit
    ''' path, including the early Return 2.
    ''' </summary>
    Function MergeKF76() As Integer

        Dim cls76 As StringBuilder = New StringBuilder
        Dim strWork1 As StringBuilder = New StringBuilder
        Dim strWork2 As StringBuilder = New StringBuilder
        Dim strWork3 As StringBuilder = New StringBuilder

        m_pHyoji = New List(Of clsHYOJI)
        m_pGrdData = New ObservableCollection(Of clsGrdData)

        ' Unions KF76 with KF71 and KF72 rows reshaped into KF76's column layout. With UNION ALL
        ' the column names come from the first branch (KF76.*), so the later branches must list
        ' their values in KF76's column order; their aliases do not name anything.
        With cls76
            .AppendLine(" SELECT * ")
            .AppendLine(" INTO #KF76 ")
            .AppendLine(" FROM ( ")
            .AppendLine("  SELECT KF76.* ")
            .AppendLine("  FROM KF76 ")
            .AppendLine("  UNION ALL ")
            ' KF71 rows put their own account, sub-code and construction fields on the debit side.
            ' The credit side gets the payable account (未払科目コード) with the vendor (業者コード) as its
            ' sub-code, and zeros fill every column that has no source.
            .AppendLine("  SELECT ")
            .AppendLine("  KF71.データ区分 AS データ区分 ")
            .AppendLine(", KF71.月数 AS 月数 ")
            .AppendLine(", KF71.伝票No AS 伝票No ")
            .AppendLine(", KF71.伝票日付 AS 伝票日付 ")
            .AppendLine(", KF71.品名コード AS 品名摘要コード ")
            .AppendLine(", KF71.品名 AS 品名摘要名 ")
            .AppendLine(", KF71.科目コード AS 借方科目コード ")
            .AppendLine(", KF71.補助コード AS 借方補助コード ")
            .AppendLine(", KF71.未成工事支出金内訳 AS 借方未成工事内訳 ")
            .AppendLine(", 0 AS 借方発注者コード ")
            .AppendLine(", KF71.金額 AS 借方金額 ")
            .AppendLine(", KF71.消費税取引区分 AS 借方消費税取引区分 ")
            .AppendLine(", KF71.消費税課税区分 AS 借方消費税課税区分 ")
            .AppendLine(", KF71.消費税課税区分修正 AS 借方消費税課税区分修正 ")
            .AppendLine(", KF71.事業区分 AS 借方事業区分 ")
            .AppendLine(", KF71.税率区分 AS 借方税率区分 ")
            .AppendLine(", KF71.新旧区分 AS 借方新旧区分 ")
            .AppendLine(", KF71.外税消費税 AS 借方外税消費税 ")
            .AppendLine(", KF71.内税消費税 AS 借方内税消費税 ")
            .AppendLine(", KF71.工事コード AS 借方工事コード ")
            .AppendLine(", KF71.工種コード AS 借方工種コード ")
            .AppendLine(", KF71.未払科目コード AS 貸方科目コード ")
            .AppendLine(", KF71.業者コード AS 貸方補助コード ")
            .AppendLine(", 0 AS 貸方未成工事内訳 ")
            .AppendLine(", 0 AS 貸方発注者コード ")
            ' The credit amount is the gross total, for example 金額 1000 + 内税 0 + 外税 100 gives
            ' 1100. The debit side keeps the net 金額 and the taxes separately.
            .AppendLine(", KF71.金額 + KF71.内税消費税 + KF71.外税消費税 AS 貸方金額 ")
            .AppendLine(", 0 AS 貸方消費税取引区分 ")
            .AppendLine(", 0 AS 貸方消費税課税区分 ")
            .AppendLine(", 0 AS 貸方消費税課税区分修正 ")
            .AppendLine(", 0 AS 貸方事業区分 ")
            .AppendLine(", 0 AS 貸方率区分 ")
            .AppendLine(", 0 AS 貸方新旧区分 ")
            .AppendLine(", 0 AS 貸方外税消費税 ")
            .AppendLine(", 0 AS 貸方内税消費税 ")
            .AppendLine(", 0 AS 貸方工事コード ")
            .AppendLine(", 0 AS 貸方工種コード ")
            .AppendLine(", 0 AS 数量 ")
            .AppendLine(", 0 AS 単価 ")
            .AppendLine(", KF71.削除ＦＬＧ AS 削除FLG ")
            .AppendLine(", KF71.業種コード AS 借方業種コード ")
            .AppendLine(", 0 AS 貸方業種コード ")
            .AppendLine(", 0 AS 仕訳伝票番号 ")
            .AppendLine("  FROM KF71 ")
            .AppendLine("  UNION ALL ")
            ' KF72 is the mirror of KF71: the payable account and vendor go on the debit side with
            ' the gross amount, and KF72's own codes and tax fields go on the credit side.
            .AppendLine("  SELECT ")
            .AppendLine("  KF72.データ区分 AS データ区分 ")
            .AppendLine(", KF72.月数 AS 月数 ")
            .AppendLine(", KF72.伝票No AS 伝票No ")
            .AppendLine(", KF72.伝票日付 AS 伝票日付 ")
            .AppendLine(", KF72.品名コード AS 品名摘要コード ")
            .AppendLine(", KF72.品名 AS 品名摘要名 ")
            .AppendLine(", KF72.未払科目コード AS 借方科目コード ")
            .AppendLine(", KF72.業者コード AS 借方補助コード ")
            .AppendLine(", 0 AS 借方未成工事内訳 ")
            .AppendLine(", 0 AS 借方発注者コード ")
            .AppendLine(", KF72.金額 + KF72.内税消費税 + KF72.外税消費税 AS 借方金額 ")
            .AppendLine(", 0 AS 借方消費税取引区分 ")
            .AppendLine(", 0 AS 借方消費税課税区分 ")
            .AppendLine(", 0 AS 借方消費税課税区分修正 ")
            .AppendLine(", 0 AS 借方事業区分 ")
            .AppendLine(", 0 AS 借方税率区分 ")
            .AppendLine(", 0 AS 借方新旧区分 ")
            .AppendLine(", 0 AS 借方外税消費税 ")
            .AppendLine(", 0 AS 借方内税消費税 ")
            .AppendLine(", 0 AS 借方工事コード ")
            .AppendLine(", 0 AS 借方工種コード ")
            .AppendLine(", KF72.科目コード AS 貸方科目コード ")
            .AppendLine(", KF72.補助コード AS 貸方補助コード ")
            .AppendLine(", KF72.未成工事支出金内訳 AS 貸方未成工事内訳 ")
            .AppendLine(", 0 AS 貸方発注者コード ")
            .AppendLine(", KF72.金額 AS 貸方金額 ")
            .AppendLine(", KF72.消費税取引区分 AS 貸方消費税取引区分 ")
            .AppendLine(", KF72.消費税課税区分 AS 貸方消費税課税区分 ")
            .AppendLine(", KF72.消費税課税区分修正 AS 貸方消費税課税区分修正 ")
            .AppendLine(", KF72.事業区分 AS 貸方事業区分 ")
            .AppendLine(", KF72.税率区分 AS 貸方率区分 ")
            .AppendLine(", KF72.新旧区分 AS 貸方新旧区分 ")
            .AppendLine(", KF72.外税消費税 AS 貸方外税消費税 ")
            .AppendLine(", KF72.内税消費税 AS 貸方内税消費税 ")
            .AppendLine(", KF72.工事コード AS 貸方工事コード ")
            .AppendLine(", KF72.工種コード AS 貸方工種コード ")
            .AppendLine(", 0 AS 数量 ")
            .AppendLine(", 0 AS 単価 ")
            .AppendLine(", KF72.削除ＦＬＧ AS 削除FLG ")
            .AppendLine(", 0 AS 借方業種コード ")
            .AppendLine(", KF72.業種コード AS 貸方業種コード ")
            .AppendLine(", 0 AS 仕訳伝票番号 ")
            .AppendLine("  FROM KF72 ")
            .AppendLine(" ) AS #KF76 ")
            ' The filter applies to the whole union, so only rows flagged 1 or 2 in 削除FLG for the
            ' chosen month reach #KF76. SyoriMon is an Integer, so it is formatted straight into
            ' the SQL text.
            .AppendLine(String.Format(" WHERE #KF76.削除FLG IN(1, 2) AND #KF76.月数 = {0} ", SyoriMon))
        End With

        ' Creates #HYOJI from the debit side of each #KF76 row, tagged 貸借 = 1. Each チェック column
        ' holds the matching master key, or NULL when the LEFT JOIN found no match.
        With strWork1
            .AppendLine("  SELECT ")
            .AppendLine("  #HYOJI.データ区分 AS データ区分 ")
            .AppendLine(", #HYOJI.月数 AS 月数 ")
            .AppendLine(", #HYOJI.伝票No AS 伝票No ")
            .AppendLine(", #HYOJI.伝票日付 AS 伝票日付 ")
            .AppendLine(", #HYOJI.削除FLG AS 削除FLG ")
            .AppendLine(", 1 AS 貸借 ")
            .AppendLine(", #HYOJI.科目コード AS 科目コード ")
            .AppendLine(", A.内部科目コード AS チェック科目コード ")
            .AppendLine(", #HYOJI.補助コード AS 補助コード ")
            .AppendLine(", B.補助コード AS チェック補助コード ")
            .AppendLine(", #HYOJI.未成工事内訳 AS 未成工事内訳 ")
            .AppendLine(", C.内部科目コード AS チェック未成内訳 ")
            .AppendLine(", #HYOJI.工事コード AS 工事コード ")
            .AppendLine(", D.工事コード AS チェック工事コード ")
            .AppendLine(", #HYOJI.工種コード AS 工種コード ")
            .AppendLine(", E.工種コード AS チェック工種コード ")
            .AppendLine("  INTO #HYOJI ")
            .AppendLine("  FROM ( ")
            .AppendLine("  SELECT ")
            .AppendLine("  #KF76.データ区分 AS データ区分 ")
            .AppendLine(", #KF76.月数 AS 月数 ")
            .AppendLine(", #KF76.伝票No AS 伝票No ")
            .AppendLine(", #KF76.伝票日付 AS 伝票日付 ")
            .AppendLine(", #KF76.削除FLG AS 削除FLG ")
            .AppendLine(", #KF76.借方科目コード AS 科目コード ")
            .AppendLine(", #KF76.借方補助コード AS 補助コード ")
            .AppendLine(", #KF76.借方未成工事内訳 AS 未成工事内訳 ")
            .AppendLine(", #KF76.借方工事コード AS 工事コード ")
            .AppendLine(", #KF76.借方工種コード AS 工種コード ")
            .AppendLine("  FROM #KF76 ) AS #HYOJI ")
            .AppendLine("  LEFT JOIN ( SELECT KF10.内部科目コード FROM KF10 ) AS A ON A.内部科目コード = #HYOJI.科目コード ")
            .AppendLine("  LEFT JOIN ( SELECT KF12.内部科目コード , KF12.補助コード FROM KF12 ) AS B ")
            ' Sub-codes are checked as an account/sub-code pair in KF12, not on their own.
            .AppendLine("       ON B.内部科目コード = #HYOJI.科目コード AND B.補助コード = #HYOJI.補助コード ")
            .AppendLine("  LEFT JOIN ( SELECT KF10.内部科目コード FROM KF10 ) AS C ON C.内部科目コード = #HYOJI.未成工事内訳 ")
            ' KF22 and KF23 are read from the database named by InitialDatabaseCom through a
            ' three-part name, still on the same connection as the temp tables.
            .AppendLine(String.Format(" LEFT JOIN ( SELECT {0}.dbo.KF22.工事コード FROM ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format("      {0}.dbo.KF22 ) AS D ON D.工事コード = #HYOJI.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(" LEFT JOIN ( SELECT {0}.dbo.KF23.工事コード, ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format("      {0}.dbo.KF23.工種コード FROM ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format("      {0}.dbo.KF23 ) AS E ", CKRConnectionInfo.InitialDatabaseCom))
            ' Work types are validated as a construction/work-type pair in KF23.
            .AppendLine("       ON E.工事コード = #HYOJI.工事コード AND E.工種コード = #HYOJI.工種コード ")
        End With

        ' Appends the credit side of the same #KF76 rows with 貸借 = 2, using the same joins. It
        ' needs #HYOJI to exist already, so it has to run after strWork1.
        With strWork2
            .AppendLine(" INSERT INTO #HYOJI ( ")
            .AppendLine("  データ区分 ")
            .AppendLine(", 月数 ")
            .AppendLine(", 伝票No ")
            .AppendLine(", 伝票日付 ")
            .AppendLine(", 削除FLG ")
            .AppendLine(", 貸借 ")
            .AppendLine(", 科目コード ")
            .AppendLine(", チェック科目コード ")
            .AppendLine(", 補助コード ")
            .AppendLine(", チェック補助コード ")
            .AppendLine(", 未成工事内訳 ")
            .AppendLine(", チェック未成内訳 ")
            .AppendLine(", 工事コード ")
            .AppendLine(", チェック工事コード ")
            .AppendLine(", 工種コード ")
            .AppendLine(", チェック工種コード ")
            .AppendLine(" ) ")
            .AppendLine(" SELECT ")
            .AppendLine("  #HYOJI.データ区分 AS データ区分 ")
            .AppendLine(", #HYOJI.月数 AS 月数 ")
            .AppendLine(", #HYOJI.伝票No AS 伝票No ")
            .AppendLine(", #HYOJI.伝票日付 AS 伝票日付 ")
            .AppendLine(", #HYOJI.削除FLG AS 削除FLG ")
            .AppendLine(", 2 AS 貸借 ")
            .AppendLine(", #HYOJI.科目コード AS 科目コード ")
            .AppendLine(", A.内部科目コード AS チェック科目コード ")
            .AppendLine(", #HYOJI.補助コード AS 補助コード ")
            .AppendLine(", B.補助コード AS チェック補助コード ")
            .AppendLine(", #HYOJI.未成工事内訳 AS 未成工事内訳 ")
            .AppendLine(", C.内部科目コード AS チェック未成内訳 ")
            .AppendLine(", #HYOJI.工事コード AS 工事コード ")
            .AppendLine(", D.工事コード AS チェック工事コード ")
            .AppendLine(", #HYOJI.工種コード AS 工種コード ")
            .AppendLine(", E.工種コード AS チェック工種コード ")
            .AppendLine("  FROM ( ")
            .AppendLine("  SELECT ")
            .AppendLine("  #KF76.データ区分 AS データ区分 ")
            .AppendLine(", #KF76.月数 AS 月数 ")
            .AppendLine(", #KF76.伝票No AS 伝票No ")
            .AppendLine(", #KF76.伝票日付 AS 伝票日付 ")
            .AppendLine(", #KF76.削除FLG AS 削除FLG ")
            .AppendLine(", #KF76.貸方科目コード AS 科目コード ")
            .AppendLine(", #KF76.貸方補助コード AS 補助コード ")
            .AppendLine(", #KF76.貸方未成工事内訳 AS 未成工事内訳 ")
            .AppendLine(", #KF76.貸方工事コード AS 工事コード ")
            .AppendLine(", #KF76.貸方工種コード AS 工種コード ")
            .AppendLine("  FROM #KF76 ) AS #HYOJI ")
            .AppendLine("  LEFT JOIN ( SELECT KF10.内部科目コード FROM KF10 ) AS A ON A.内部科目コード = #HYOJI.科目コード ")
            .AppendLine("  LEFT JOIN ( SELECT KF12.内部科目コード , KF12.補助コード FROM KF12 ) AS B ")
            .AppendLine("       ON B.内部科目コード = #HYOJI.科目コード AND B.補助コード = #HYOJI.補助コード ")
            .AppendLine("  LEFT JOIN ( SELECT KF10.内部科目コード FROM KF10 ) AS C ON C.内部科目コード = #HYOJI.未成工事内訳 ")
            .AppendLine(String.Format(" LEFT JOIN ( SELECT {0}.dbo.KF22.工事コード FROM ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format("      {0}.dbo.KF22 ) AS D ON D.工事コード = #HYOJI.工事コード ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format(" LEFT JOIN ( SELECT {0}.dbo.KF23.工事コード,  ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format("      {0}.dbo.KF23.工種コード FROM ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine(String.Format("      {0}.dbo.KF23 ) AS E ", CKRConnectionInfo.InitialDatabaseCom))
            .AppendLine("       ON E.工事コード = #HYOJI.工事コード AND E.工種コード = #HYOJI.工種コード ")
        End With

        ' Keeps a line when a non-zero code has no master match. A zero code is never reported,
        ' because zero means the field is empty.
        With strWork3
            .AppendLine(" SELECT * FROM #HYOJI WHERE ")
            .AppendLine(" (#HYOJI.科目コード != 0 AND #HYOJI.チェック科目コード IS NULL) OR ")
            ' Sub-codes are tested only when the account itself was found, so a line with an
            ' unknown account is reported once under the account condition and not again for its
            ' sub-code. Work types are tested the same way under their construction code.
            .AppendLine(" (#HYOJI.科目コード != 0 AND #HYOJI.チェック科目コード IS NOT NULL AND ")
            .AppendLine("  #HYOJI.補助コード != 0 AND #HYOJI.チェック補助コード IS NULL) OR ")
            .AppendLine(" (#HYOJI.未成工事内訳 != 0 AND #HYOJI.チェック未成内訳 IS NULL) OR ")
            .AppendLine(" (#HYOJI.工事コード != 0 AND #HYOJI.チェック工事コード IS NULL) OR ")
            .AppendLine(" (#HYOJI.工事コード != 0 AND #HYOJI.チェック工事コード IS NOT NULL AND ")
            .AppendLine("  #HYOJI.工種コード != 0 AND #HYOJI.チェック工種コード IS NULL) ")
            ' Within one voucher, ordering by 貸借 puts the debit line (1) before the credit line
            ' (2).
            .AppendLine(" ORDER BY #HYOJI.伝票日付, #HYOJI.データ区分, #HYOJI.伝票No, #HYOJI.貸借 ")
        End With

        Try
            f_clsConKei.Open()
            ' These three statements must run in this order, because each one reads the temp table
            ' made by the one before it.
            f_clsConKei.ExecuteNonQuery(cls76.ToString)
            f_clsConKei.ExecuteNonQuery(strWork1.ToString)
            f_clsConKei.ExecuteNonQuery(strWork2.ToString)

            Dim Tbl As DataTable = f_clsConKei.GetTableSchema(strWork3.ToString, True)
            ' An empty result returns 2, leaving the grid empty and f_ErrUm2 at 0; the Finally
            ' block still drops the temp tables.
            If Tbl.Rows.Count = 0 Then
                Return 2
            End If

            Dim c76 As DataRow
            For Each c76 In Tbl.Rows
                Dim clsTmpHyoji As clsHYOJI = New clsHYOJI
                ' Every column, including the NULL-able チェック columns, is read with a default of 0.
                ' The loop below treats a check value of 0 as a code with no master record.
                clsTmpHyoji.lDenpYmd = CkrFunc.CnvCInt(c76.Item("伝票日付"), 0)
                clsTmpHyoji.sDataKbn = CkrFunc.CnvCInt(c76.Item("データ区分"), 0)
                clsTmpHyoji.sNaiKmkCd = CkrFunc.CnvCInt(c76.Item("科目コード"), 0)
                clsTmpHyoji.sChkNaiKmk = CkrFunc.CnvCInt(c76.Item("チェック科目コード"), 0)
                clsTmpHyoji.sHojyoCd = CkrFunc.CnvCInt(c76.Item("補助コード"), 0)
                clsTmpHyoji.sChkHojyo = CkrFunc.CnvCInt(c76.Item("チェック補助コード"), 0)
                clsTmpHyoji.sMiseKoji = CkrFunc.CnvCInt(c76.Item("未成工事内訳"), 0)
                clsTmpHyoji.sChkMisei = CkrFunc.CnvCInt(c76.Item("チェック未成内訳"), 0)
                clsTmpHyoji.lKojiCd = CkrFunc.CnvCInt(c76.Item("工事コード"), 0)
                clsTmpHyoji.lChkKoji = CkrFunc.CnvCInt(c76.Item("チェック工事コード"), 0)
                clsTmpHyoji.sKoshuCd = CkrFunc.CnvCInt(c76.Item("工種コード"), 0)
                clsTmpHyoji.sChkKshu = CkrFunc.CnvCInt(c76.Item("チェック工種コード"), 0)
                clsTmpHyoji.lDenpNo = CkrFunc.CnvCInt(c76.Item("伝票No"), 0)
                m_pHyoji.Add(clsTmpHyoji)
            Next

            Dim strWork As String
            Dim intGaiKmkCd As Integer
            ' This loop repeats the SQL conditions on the converted values, to decide which codes
            ' to show on each grid row and which to blank.
            For Each clsHyoji As clsHYOJI In m_pHyoji
                Dim clsGrdDatas As New clsGrdData

                ' Only the last four digits of the stored date are used, split into two-digit
                ' pairs; for example, 123456 gives "34/56".
                strWork = String.Format("{0:D2}", (clsHyoji.lDenpYmd \ 100) Mod 100) + "/" + String.Format("{0:D2}", clsHyoji.lDenpYmd Mod 100)
                clsGrdDatas.lDenpYmd = strWork
                ' An unknown data type shows as blank rather than stopping the check.
                If Not GetKbnNm(clsHyoji.sDataKbn, clsGrdDatas.sDataKbn) Then clsGrdDatas.sDataKbn = ""

                ' In VB, And binds tighter than OrElse, so this reads (account set and not found)
                ' OrElse (account found and sub-code set and not found), matching the SQL.
                If clsHyoji.sNaiKmkCd <> 0 And clsHyoji.sChkNaiKmk = 0 OrElse (clsHyoji.sNaiKmkCd <> 0 And clsHyoji.sChkNaiKmk <> 0 And clsHyoji.sHojyoCd <> 0 And clsHyoji.sChkHojyo = 0) Then
                    clsGrdDatas.sNaiKmkCd = String.Format("{0:D4}", clsHyoji.sNaiKmkCd)
                    intGaiKmkCd = 0
                    ' When the account itself is missing from KF10, this lookup finds no row and
                    ' intGaiKmkCd keeps its 0, so the external code shows as "0000" next to the
                    ' internal code.
                    Call GetGaiKmkCd(clsHyoji.sNaiKmkCd, intGaiKmkCd)
                    clsGrdDatas.sKmkCd = String.Format("{0:D4}", intGaiKmkCd)
                Else
                    clsGrdDatas.sKmkCd = ""
                    clsGrdDatas.sNaiKmkCd = ""
                End If
                ' The sub-code is shown only in the pair-mismatch case. When the account is
                ' unknown, only the account columns are filled.
                If clsHyoji.sNaiKmkCd <> 0 And clsHyoji.sChkNaiKmk <> 0 And clsHyoji.sHojyoCd <> 0 And clsHyoji.sChkHojyo = 0 Then
                    clsGrdDatas.sHojyoCd = String.Format("{0:D4}", clsHyoji.sHojyoCd)
                Else
                    clsGrdDatas.sHojyoCd = ""
                End If
                If clsHyoji.sMiseKoji <> 0 And clsHyoji.sChkMisei = 0 Then
                    clsGrdDatas.sNaiMiseKoji = String.Format("{0:D4}", clsHyoji.sMiseKoji)
                    intGaiKmkCd = 0
                    ' The same KF10 lookup converts the 未成工事内訳 internal code. It is always
                    ' unmatched in this branch, so it yields "0000".
                    Call GetGaiKmkCd(clsHyoji.sMiseKoji, intGaiKmkCd)
                    clsGrdDatas.sMiseKoji = String.Format("{0:D4}", intGaiKmkCd)
                Else
                    clsGrdDatas.sNaiMiseKoji = ""
                    clsGrdDatas.sMiseKoji = ""
                End If
                If clsHyoji.lKojiCd <> 0 And clsHyoji.lChkKoji = 0 OrElse (clsHyoji.lKojiCd <> 0 And clsHyoji.lChkKoji <> 0 And clsHyoji.sKoshuCd <> 0 And clsHyoji.sChkKshu = 0) Then
                    ' Construction codes are padded to seven digits, so 12345 becomes "0012345".
                    clsGrdDatas.lKojiCd = String.Format("{0:D7}", clsHyoji.lKojiCd)
                Else
                    clsGrdDatas.lKojiCd = ""
                End If
                If clsHyoji.lKojiCd <> 0 And clsHyoji.lChkKoji <> 0 And clsHyoji.sKoshuCd <> 0 And clsHyoji.sChkKshu = 0 Then
                    clsGrdDatas.sKoshuCd = String.Format("{0:D4}", clsHyoji.sKoshuCd)
                Else
                    clsGrdDatas.sKoshuCd = ""
                End If
                clsGrdDatas.lDenpNo = String.Format("{0}", clsHyoji.lDenpNo)
                m_pGrdData.Add(clsGrdDatas)
                ' Set on every row; after the loop it is 1 whenever at least one line was listed.
                f_ErrUm2 = 1
            Next
            Return 1
        Catch ex As Exception
            CkrMessage.ShowErrorMessage(ex, "")
            f_ErrUm2 = -1
            Return -1
        Finally
            Call DropKF76()
            Call DropHYOJI()
            f_clsConKei.Close()
        End Try

    End Function

    ''' <summary>
    ''' Drops #KF76 and swallows any error, such as when the table was never created because the
    ''' first statement failed. MergeKF76 ignores the Boolean it returns.
    ''' </summary>
    Function DropKF76() As Boolean

        Dim strSQL As String
        strSQL = "DROP TABLE #KF76"

        Try
            f_clsConKei.ExecuteNonQuery(strSQL)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Same as DropKF76 for #HYOJI, which is missing if strWork1 never ran.
    ''' </summary>
    Function DropHYOJI() As Boolean

        Dim strSQL As String
        strSQL = "DROP TABLE #HYOJI"

        Try
            f_clsConKei.ExecuteNonQuery(strSQL)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Looks up the short name of a data type in KF06 and writes it to pKbnNm. It returns False
    ''' with pKbnNm untouched when no row exists. It must be called while f_clsConKei is open.
    ''' </summary>
    Function GetKbnNm(ByVal sKbnCd As Integer, ByRef pKbnNm As String) As Boolean

        Dim strKbnSQL As System.Text.StringBuilder = New System.Text.StringBuilder
        With strKbnSQL
            .AppendLine("  SELECT ")
            .AppendLine("  システム区分略称 ")
            .AppendLine("  FROM ")
            .AppendLine("  KF06")
            .AppendLine("  WHERE")
            .AppendLine(String.Format(" データ区分 = {0} ", sKbnCd))
        End With

        Dim tblKbnNm As DataTable
        Dim rowKbnNm As DataRow
        tblKbnNm = f_clsConKei.GetTableSchema(strKbnSQL.ToString, True)
        If tblKbnNm.Rows.Count = 0 Then
            Return False
        End If
        For Each rowKbnNm In tblKbnNm.Rows
            ' If several rows match, the last one read wins.
            pKbnNm = CkrFunc.CnvCStr(rowKbnNm.Item("システム区分略称"), "")
        Next

        Return True

    End Function

    ''' <summary>
    ''' Converts an internal account code to the 科目コード stored in KF10. When no row exists it returns
    ''' False and leaves sGaiKmkCd as the caller set it, which MergeKF76 presets to 0.
    ''' </summary>
    Function GetGaiKmkCd(ByVal sNaiKmkCd As Integer, ByRef sGaiKmkCd As Integer) As Boolean

        Dim strNKmkSQL As System.Text.StringBuilder = New System.Text.StringBuilder
        With strNKmkSQL
            .AppendLine("  SELECT ")
            .AppendLine("  科目コード ")
            .AppendLine("  FROM ")
            .AppendLine("  KF10")
            .AppendLine("  WHERE")
            .AppendLine(String.Format(" 内部科目コード = {0} ", sNaiKmkCd))
        End With

        Dim tblKmkCd As DataTable
        Dim rowKmkCd As DataRow
        tblKmkCd = f_clsConKei.GetTableSchema(strNKmkSQL.ToString, True)
        If tblKmkCd.Rows.Count = 0 Then
            Return False
        End If
        For Each rowKmkCd In tblKmkCd.Rows
            ' A NULL 科目コード becomes 0, and with several matching rows the last one wins.
            sGaiKmkCd = CkrFunc.CnvCInt(rowKmkCd.Item("科目コード"), 0)
        Next

        Return True

    End Function
End Class
