''' <summary>
''' Holds thirteen auto-properties, every one typed Integer whatever its name prefix, several of
''' them paired with a following check value. It has no logic of its own, so the meaning and range
''' of each value are set entirely by the code that fills and reads it.
''' </summary>
Public Class clsHYOJI
    '<summary>伝票日付</summary>
    Public Property lDenpYmd As Integer
    '<summary>データ区分</summary>
    Public Property sDataKbn As Integer
    '<summary>内訳科目コード</summary>
    Public Property sNaiKmkCd As Integer
    '<summary>チェック・内訳科目</summary>
    Public Property sChkNaiKmk As Integer
    '<summary>補助コード</summary>
    Public Property sHojyoCd As Integer
    '<summary>チェック･補助</summary>
    Public Property sChkHojyo As Integer
    '<summary>見積工事</summary>
    Public Property sMiseKoji As Integer
    '<summary>選択チェック</summary>
    Public Property sChkMisei As Integer
    '<summary>工事コード</summary>
    Public Property lKojiCd As Integer
    '<summary>チェック･工事</summary>
    Public Property lChkKoji As Integer
    '<summary>工種コード</summary>
    Public Property sKoshuCd As Integer
    '<summary>チェック･工種</summary>
    Public Property sChkKshu As Integer
    '<summary>伝票番号</summary>
    Public Property lDenpNo As Integer
End Class
