''' <summary>
''' Holds a voucher record: an identifier, an amount, the giving and receiving customer, issue and
''' redemption values, and a flag named infinitely. The constructor fills every field at once, and
''' each property reads or replaces one without checks; the VID property maps to the _ID field.
''' </summary>
Public Class Gutschein
    Private _ID As String
    Private _Betrag As Double
    Private _vonKunde As String
    Private _fuerKunde As String
    Private _ausgestellt As String
    ''' <summary>
    ''' Redemption is stored as free text like the issue value, and nothing here interprets an empty
    ''' or filled value.
    ''' </summary>
    Private _eingeloest As String
    Private _infinitely As Boolean
    ''' <summary>
    ''' infinitely defaults to False when the caller omits it.
    ''' </summary>
    Public Sub New(ID As String, Betrag As Double, vonKunde As String, fuerKunde As String, ausgestellt As String, eingeloest As String, Optional infinitely As Boolean = False)
        _ID = ID
        _vonKunde = vonKunde
        _fuerKunde = fuerKunde
        _ausgestellt = ausgestellt
        _eingeloest = eingeloest
        ' Betrag is a Double with no range check, so negative or zero amounts are kept as passed.
        _Betrag = Betrag
        _infinitely = infinitely
    End Sub
    Public Property VID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property
    Public Property Betrag() As Double
        Get
            Return _Betrag
        End Get
        Set(ByVal value As Double)
            _Betrag = value
        End Set
    End Property
    Public Property vonKunde() As String
        Get
            Return _vonKunde
        End Get
        Set(ByVal value As String)
            _vonKunde = value
        End Set
    End Property
    Public Property fuerKunde() As String
        Get
            Return _fuerKunde
        End Get
        Set(ByVal value As String)
            _fuerKunde = value
        End Set
    End Property
    Public Property ausgestellt() As String
        Get
            Return _ausgestellt
        End Get
        Set(ByVal value As String)
            _ausgestellt = value
        End Set
    End Property
    Public Property eingeloest() As String
        Get
            Return _eingeloest
        End Get
        Set(ByVal value As String)
            _eingeloest = value
        End Set
    End Property
    Public Property infinitely() As Boolean
        Get
            Return _infinitely
        End Get
        Set(ByVal value As Boolean)
            _infinitely = value
        End Set
    End Property
End Class
