''' <summary>
''' Holds an Integer key, a second Integer field cKojiYosoKbn and two 3-by-21 Decimal grids, with
''' the first index running 0 to 2 and the second 0 to 20, giving 63 cells each. All cells are
''' zeroed when the instance is created. dKin is the default property, so y(1, 4) reads or writes
''' dKin cell (1, 4), while dZei must be named. Either index out of range throws
''' IndexOutOfRangeException, and the grids themselves are never exposed.
''' </summary>
Public Class clsKOJYOS
    Private _lKojiCd As Integer                                                   '꼵튉게
    Private _cKojiYosoKbn As Integer                                                 '꼵Ėۑ؟¯ ‹æ•Ş
    Private _dKin(2, 20) As Decimal                                        'زوÀŋ¸ŢÀ
    Private _dZei(2, 20) As Decimal

    Public Property lKojiCd() As Integer
        Get
            Return _lKojiCd
        End Get
        Set(ByVal value As Integer)
            _lKojiCd = value
        End Set
    End Property
    Public Property cKojiYosoKbn() As Integer
        Get
            Return _cKojiYosoKbn
        End Get
        Set(ByVal value As Integer)
            _cKojiYosoKbn = value
        End Set
    End Property
    Default Public Property dKin(ByVal IDX As Integer, ByVal IDX2 As Integer) As Decimal
        Get
            Return _dKin(IDX, IDX2)
        End Get
        Set(ByVal value As Decimal)
            _dKin(IDX, IDX2) = value
        End Set
    End Property
    Public Property dZei(ByVal IDX As Integer, ByVal IDX2 As Integer) As Decimal
        Get
            Return _dZei(IDX, IDX2)
        End Get
        Set(ByVal value As Decimal)
            _dZei(IDX, IDX2) = value
        End Set
    End Property
End Class
