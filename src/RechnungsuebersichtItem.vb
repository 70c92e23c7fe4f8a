''' <summary>
''' One row of the invoice overview. Every value, including price and amount, is held as text.
''' </summary>
Public Class RechnungsuebersichtItem
    Private _ID As String
    Private _Name As String
    Private _Price As String
    Private _Descr As String
    Private _Lager As String
    Private _MwSt As String
    Private _Pic As String
    Private _RID As String
    Private _Amount As String

    ''' <summary>
    ''' The order is fixed: ID, Name, Price, Descr, Lager and MwSt, and then come Image, RID and
    ''' Amount. All parameters are strings, so swapped arguments still compile.
    ''' </summary>
    Sub New(ByVal ID As String, ByVal Name As String,
            ByVal Price As String, ByVal Descr As String,
            ByVal Lager As String, ByVal MwSt As String,
            ByVal Image As String, ByVal RID As String,
            ByVal Amount As String)

        _ID = ID
        _Name = Name
        _Price = Price
        _Descr = Descr
        _Lager = Lager
        _MwSt = MwSt
        _Pic = Image
        _RID = RID
        _Amount = Amount
    End Sub

    ''' <summary>
    ''' Die ID des Produkts
    ''' </summary>
    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' Der Produktname
    ''' </summary>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Der Verkaufspreis
    ''' </summary>
    Public Property Price As String
        Get
            Return _Price
        End Get
        Set(value As String)
            _Price = value
        End Set
    End Property

    ''' <summary>
    ''' Die Produktbeschreibung
    ''' </summary>
    Public Property Descr As String
        Get
            Return _Descr
        End Get
        Set(value As String)
            _Descr = value
        End Set
    End Property

    ''' <summary>
    ''' Lagerbestand des Produkts
    ''' </summary>
    Public Property Lager As String
        Get
            Return _Lager
        End Get
        Set(value As String)
            _Lager = value
        End Set
    End Property

    ''' <summary>
    ''' Die Mehrwertsteuer des Produkts
    ''' </summary>
    Public Property MwSt As String
        Get
            Return _MwSt
        End Get
        Set(value As String)
            _MwSt = value
        End Set
    End Property

    ''' <summary>
    ''' Der relative Produktbildverweis
    ''' </summary>
    Public Property Pic As String
        Get
            Return _Pic
        End Get
        Set(value As String)
            _Pic = value
        End Set
    End Property

    ''' <summary>
    ''' Die Rechnungs ID des Produkts
    ''' </summary>
    Public Property RID As String
        Get
            Return _RID
        End Get
        Set(value As String)
            _RID = value
        End Set
    End Property

    ''' <summary>
    ''' This Amount is text, unlike Produkt.Amount, which is a Double. Any conversion has to happen
    ''' where rows are built or read.
    ''' </summary>
    Public Property Amount As String
        Get
            Return _Amount
        End Get
        Set(value As String)
            _Amount = value
        End Set
    End Property
End Class
