''' <summary>
''' Holds three strings for an older invoice record: a number, a customer and a date. The
''' constructor sets them together, and each property reads or replaces one without checks.
''' </summary>
Public Class AlteRechnung
    Private _RNr As String
    Private _Kunde As String
    ''' <summary>
    ''' The date is kept as text, so no parsing or format check happens here.
    ''' </summary>
    Private _Datum As String
    Public Sub New(RNr As String, Kunde As String, Datum As String)
        _RNr = RNr
        _Kunde = Kunde
        _Datum = Datum
    End Sub
    Public Property RNr() As String
        Get
            Return _RNr
        End Get
        Set(ByVal value As String)
            _RNr = value
        End Set
    End Property
    Public Property Kunde() As String
        Get
            Return _Kunde
        End Get
        Set(ByVal value As String)
            _Kunde = value
        End Set
    End Property
    Public Property Datum() As String
        Get
            Return _Datum
        End Get
        Set(ByVal value As String)
            _Datum = value
        End Set
    End Property
End Class
