''' <summary>
''' Holds one Integer key plus three parallel Decimal arrays of 21 slots each (indices 0 to 20),
''' zeroed when the instance is created and reached only through indexed properties. dUke is the
''' default, so x(5) reads dUke(5). Only element values change through the properties, and an index
''' outside 0 to 20 throws IndexOutOfRangeException.
''' </summary>
Public Class clsKOJUKE
    Private _lKojiCd As Integer                                                   '꼵튉게
    Private _dUke(20) As Decimal
    Private _dZei(20) As Decimal
    Private _dYos(20) As Decimal

    Public Property lKojiCd() As Integer
        Get
            Return _lKojiCd
        End Get
        Set(ByVal value As Integer)
            _lKojiCd = value
        End Set
    End Property
    Default Public Property dUke(ByVal IDX As Integer) As Decimal
        Get
            Return _dUke(IDX)
        End Get
        Set(ByVal value As Decimal)
            _dUke(IDX) = value
        End Set
    End Property
    Public Property dZei(ByVal IDX As Integer) As Decimal
        Get
            Return _dZei(IDX)
        End Get
        Set(ByVal value As Decimal)
            _dZei(IDX) = value
        End Set
    End Property
    Public Property dYos(ByVal IDX As Integer) As Decimal
        Get
            Return _dYos(IDX)
        End Get
        Set(ByVal value As Decimal)
            _dYos(IDX) = value
        End Set
    End Property
End Class
