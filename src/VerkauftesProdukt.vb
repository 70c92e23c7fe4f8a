''' <summary>
''' Records one completed sale line: the product's ID and name, sale and purchase price, amount,
''' date, selling user, station, payment method and tax rate. The class only stores these values and
''' computes nothing from them. Each constructor argument is copied into its field, and properties
''' read or overwrite those fields directly.
''' </summary>
Public Class VerkauftesProdukt
    Private _ID As String
    Private _Name As String
    Private _method As String
    ''' <summary>
    ''' The date is kept as a string, so the class neither parses nor checks it, and whatever format
    ''' the caller passes is kept unchanged.
    ''' </summary>
    Private _Date As String
    Private _Price As Double
    Private _EKPrice As Double
    Private _amount As Double
    Private _Benutzer As String
    Private _Station As String
    Private _mwst As String

    ''' <summary>
    ''' The argument order differs from the field order: Price, amount, Datum, Benutzer, EKPreis.
    ''' Price, amount and EKPreis are all Double, so swapping any two of them still compiles. The
    ''' three optional trailing arguments default to "Bar" for method, "/" for mwst and an empty
    ''' station.
    ''' </summary>
    Sub New(ByVal ID As String, ByVal Name As String, ByVal Price As Double, ByVal amount As Double, ByVal Datum As String, ByVal Benutzer As String, ByVal EKPreis As Double, Optional ByVal method As String = "Bar", Optional ByVal mwst As String = "/", Optional ByVal station As String = "")
        _Date = Datum
        _Name = Name
        _Price = Price
        _amount = amount
        _EKPrice = EKPreis
        _Benutzer = Benutzer
        _ID = ID
        _method = method
        ' When the caller gives no rate, mwst holds the text "/" rather than a number, so code
        ' reading it cannot assume a numeric value.
        _mwst = mwst
        _Station = station
    End Sub

    ''' <summary>
    ''' Die ProduktID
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
    ''' Zahlungsmethode
    ''' </summary>
    Public Property method As String
        Get
            Return _method
        End Get
        Set(value As String)
            _method = value
        End Set
    End Property

    ''' <summary>
    ''' Das Verkaufsdatum
    ''' </summary>
    Public Property Datum As String
        Get
            Return _Date
        End Get
        Set(value As String)
            _Date = value
        End Set
    End Property

    ''' <summary>
    ''' Der Verkaufspreis
    ''' </summary>
    Public Property Price As Double
        Get
            Return _Price
        End Get
        Set(value As Double)
            _Price = value
        End Set
    End Property

    ''' <summary>
    ''' Der Produkteinkaufspreis (Wird benötigt um den Reingewinn zu berechnen)
    ''' </summary>
    Public Property EKPrice As Double
        Get
            Return _EKPrice
        End Get
        Set(value As Double)
            _EKPrice = value
        End Set
    End Property

    ''' <summary>
    ''' Anzahl der verkauften Produkte 
    ''' </summary>
    Public Property amount As Double
        Get
            Return _amount
        End Get
        Set(value As Double)
            _amount = value
        End Set
    End Property

    ''' <summary>
    ''' Der Benutzer, der das Produkt verkauft hat
    ''' </summary>
    Public Property Benutzer As String
        Get
            Return _Benutzer
        End Get
        Set(value As String)
            _Benutzer = value
        End Set
    End Property

    ''' <summary>
    ''' Die Station an welcher das Produkt verkauft wurde
    ''' </summary>
    Public Property Station As String
        Get
            Return _Station
        End Get
        Set(value As String)
            _Station = value
        End Set
    End Property

    ''' <summary>
    ''' Der Mehrwertsteuersatz des Produkts
    ''' </summary>
    Public Property mwst As String
        Get
            Return _mwst
        End Get
        Set(value As String)
            _mwst = value
        End Set
    End Property
End Class
