''' <summary>
''' Holds ten auto-properties, all typed String, as one record of text values; it has no logic, so
''' callers do any formatting.
''' </summary>
Public Class clsGrdData
    Public Property lDenpYmd As String
    Public Property sDataKbn As String
    Public Property sKmkCd As String
    Public Property sHojyoCd As String
    Public Property sMiseKoji As String
    Public Property lKojiCd As String
    Public Property sKoshuCd As String
    Public Property lDenpNo As String
    Public Property sNaiKmkCd As String
    Public Property sNaiMiseKoji As String
End Class
