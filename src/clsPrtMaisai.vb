' Carries one row of values: an Integer iKbn, text fields, and three amounts each kept twice, once
' as a Decimal and once as a String. Every property only reads or writes its own field, so the two
' forms of an amount are independent. For example, setting dKin1 = 1200D leaves sKin1 Nothing
' until text is assigned.
Option Explicit On
Option Strict On

Public Class clsPrtMaisai
    ''' <summary>
    ''' Defaults to 0 and accepts any Integer; no set of allowed values is checked.
    ''' </summary>
    Private _iKbn As Integer
    Private _pCheckKomoku As String                                                 'Śü¬
    ''' <summary>
    ''' This and the other String fields start as Nothing, so callers must assign them or handle
    ''' Nothing before calling string members on them.
    ''' </summary>
    Private _pKekka As String
    Private _pName1 As String
    Private _dKin1 As Decimal
    Private _sKin1 As String
    Private _pName2 As String
    Private _dKin2 As Decimal
    Private _sKin2 As String
    ''' <summary>
    ''' Not derived from _dKin1 and _dKin2: with 1500D and 1200D stored there, it stays 0 until a
    ''' caller assigns a value such as 300D.
    ''' </summary>
    Private _dSagaku As Decimal
    ''' <summary>
    ''' Text twin of _dSagaku, kept separately, so the two can disagree if only one of them is set.
    ''' </summary>
    Private _sSagaku As String
    Private _pBiko As String

    Public Property iKbn() As Integer
        Get
            Return _iKbn
        End Get
        Set(ByVal value As Integer)
            _iKbn = value
        End Set
    End Property
    Public Property pCheckKomoku() As String
        Get
            Return _pCheckKomoku
        End Get
        Set(ByVal value As String)
            _pCheckKomoku = value
        End Set
    End Property
    Public Property pKekka() As String
        Get
            Return _pKekka
        End Get
        Set(ByVal value As String)
            _pKekka = value
        End Set
    End Property
    Public Property pName1() As String
        Get
            Return _pName1
        End Get
        Set(ByVal value As String)
            _pName1 = value
        End Set
    End Property
    Public Property dKin1() As Decimal
        Get
            Return _dKin1
        End Get
        Set(ByVal value As Decimal)
            _dKin1 = value
        End Set
    End Property
    Public Property sKin1() As String
        Get
            Return _sKin1
        End Get
        Set(ByVal value As String)
            _sKin1 = value
        End Set
    End Property
    Public Property pName2() As String
        Get
            Return _pName2
        End Get
        Set(ByVal value As String)
            _pName2 = value
        End Set
    End Property
    Public Property dKin2() As Decimal
        Get
            Return _dKin2
        End Get
        Set(ByVal value As Decimal)
            _dKin2 = value
        End Set
    End Property
    Public Property sKin2() As String
        Get
            Return _sKin2
        End Get
        Set(ByVal value As String)
            _sKin2 = value
        End Set
    End Property
    Public Property dSagaku() As Decimal
        Get
            Return _dSagaku
        End Get
        Set(ByVal value As Decimal)
            _dSagaku = value
        End Set
    End Property
    Public Property sSagaku() As String
        Get
            Return _sSagaku
        End Get
        Set(ByVal value As String)
            _sSagaku = value
        End Set
    End Property
    ''' <summary>
    ''' Last property; like the others, it returns a String that is Nothing until set.
    ''' </summary>
    Public Property pBiko() As String
        Get
            Return _pBiko
        End Get
        Set(ByVal value As String)
            _pBiko = value
        End Set
    End Property
End Class
