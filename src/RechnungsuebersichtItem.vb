''' <summary>
''' One row of the invoice overview. Every value, including price and amount, is held as text.
''' </summary>
Public Class RechnungsuebersichtItem
    Private _cell0 As String
    Private _cell1 As String
    Private _cell2 As String
    Private _cell3 As String
    Private _cell4 As String
    Private _cell5 As String
    Private _cell6 As String
    Private _cell7 As String
    Private _n As String

    ''' <summary>
    ''' The order is fixed: c0 to c5 become ID, Name, Price, Descr, Lager and MwSt, and then come
    ''' Image, RID and n. All parameters are strings, so swapped arguments still compile.
    ''' </summary>
    Sub New(ByVal c0 As String, ByVal c1 As String,
            ByVal c2 As String, ByVal c3 As String,
            ByVal c4 As String, ByVal c5 As String,
            ByVal Image As String, ByVal RID As String,
            ByVal n As String)

        _cell0 = c0
        _cell1 = c1
        _cell2 = c2
        _cell3 = c3
        _cell4 = c4
        _cell5 = c5
        _cell6 = Image
        _cell7 = RID
        _n = n
    End Sub

    ''' <summary>
    ''' Die ID des Produkts
    ''' </summary>
    Public Property ID As String
        Get
            Return _cell0
        End Get
        Set(value As String)
            _cell0 = value
        End Set
    End Property

    ''' <summary>
    ''' Der Produktname
    ''' </summary>
    Public Property Name As String
        Get
            Return _cell1
        End Get
        Set(value As String)
            _cell1 = value
        End Set
    End Property

    ''' <summary>
    ''' Der Verkaufspreis
    ''' </summary>
    Public Property Price As String
        Get
            Return _cell2
        End Get
        Set(value As String)
            _cell2 = value
        End Set
    End Property

    ''' <summary>
    ''' Die Produktbeschreibung
    ''' </summary>
    Public Property Descr As String
        Get
            Return _cell3
        End Get
        Set(value As String)
            _cell3 = value
        End Set
    End Property

    ''' <summary>
    ''' Lagerbestand des Produkts
    ''' </summary>
    Public Property Lager As String
        Get
            Return _cell4
        End Get
        Set(value As String)
            _cell4 = value
        End Set
    End Property

    ''' <summary>
    ''' Die Mehrwertsteuer des Produkts
    ''' </summary>
    Public Property MwSt As String
        Get
            Return _cell5
        End Get
        Set(value As String)
            _cell5 = value
        End Set
    End Property

    ''' <summary>
    ''' Der relative Produktbildverweis
    ''' </summary>
    Public Property Pic As String
        Get
            Return _cell6
        End Get
        Set(value As String)
            _cell6 = value
        End Set
    End Property

    ''' <summary>
    ''' Die Rechnungs ID des Produkts
    ''' </summary>
    Public Property RID As String
        Get
            Return _cell7
        End Get
        Set(value As String)
            _cell7 = value
        End Set
    End Property

    ''' <summary>
    ''' This Amount is text, unlike Produkt.Amount, which is a Double. Any conversion has to happen
    ''' where rows are built or read.
    ''' </summary>
    Public Property Amount As String
        Get
            Return _n
        End Get
        Set(value As String)
            _n = value
        End Set
    End Property
End Class
