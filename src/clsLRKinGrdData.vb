''' <summary>
''' One grid row built by GetDspData; all four values are preformatted strings.
''' </summary>
Public Class clsLRKinGrdData
    Public Property lDenpYmd As String

    Public Property dLKingk As String

    Public Property dRKingk As String

    Public Property dSagaku As String
End Class
