''' <summary>
''' Both the symbol and the rate are strings. The rate must be parsed before any calculation, and
''' its format is not checked here.
''' </summary>
Public Class Waehrung
    Private _Symbol As String
    Private _Kurs As String

    Sub New(ByVal Symbol As String, ByVal Kurs As String)
        _Symbol = Symbol
        _Kurs = Kurs
    End Sub

    ''' <summary>
    ''' Das Symbol der Währung
    ''' </summary>
    Public Property Waehrungssymbol As String
        Get
            Return _Symbol
        End Get
        Set(value As String)
            _Symbol = value
        End Set
    End Property

    ''' <summary>
    ''' Der Umrechnungskurs der Währung zum Euro
    ''' </summary>
    Public Property Waehrungskurs As String
        Get
            Return _Kurs
        End Get
        Set(value As String)
            _Kurs = value
        End Set
    End Property

    ''' <summary>
    ''' Converts betrag from one currency into another over their rates to the euro (1 € = Kurs
    ''' units), so 10 € into a currency of rate "1,1" give 11. The rates are read in the current culture.
    ''' </summary>
    Public Shared Function Umrechnen(ByVal betrag As Double, ByVal von As Waehrung, ByVal nach As Waehrung) As Double
        Return betrag / CDbl(von.Waehrungskurs) * CDbl(nach.Waehrungskurs)
    End Function
End Class
