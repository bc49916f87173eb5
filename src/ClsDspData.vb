''' <summary>
''' Plain holder of six auto-properties, two Integer and four String, with no behaviour.
''' </summary>
Public Class ClsDspData
    Public Property SHAINCD As Integer 'IntegerプロバティでSHAINCDを定義
    Public Property SHAINNM As String 'StringプロバティでSHAINNMを定義
    Public Property NENREI As Integer
    Public Property KOMOKU As String
    Public Property JYOTAI As String
    Public Property TAISHO As String
End Class
