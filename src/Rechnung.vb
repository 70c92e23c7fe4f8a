''' <summary>
''' An invoice holds its ID, its number, the customer and the list of open products.
''' </summary>
Public Class Rechnung
    Private _RechnungsID As String
    Private _RechnungsNummer As String
    Private _Kunde As String

    Public Event RechnungsnummerChanged()

    Private _Products As List(Of Produkt)
    Private _ClearAfterPay As Boolean

    ''' <summary>
    ''' Kunde defaults to an empty string when the caller leaves it out.
    ''' </summary>
    Sub New(ByVal Rechnungs_ID As String, ByVal Products As List(Of Produkt), ByVal ClearAfterPay As Boolean, ByVal RechnungsNummer As String, Optional ByVal Kunde As String = "")
        _RechnungsID = Rechnungs_ID
        ' The list is kept as the same reference, so later changes made through the caller's list
        ' show up here too.
        _Products = Products
        _ClearAfterPay = ClearAfterPay
        ' The field is set directly, so creating an invoice never raises RechnungsnummerChanged.
        _RechnungsNummer = RechnungsNummer
        _Kunde = Kunde
    End Sub

    Public Property RID As String
        Get
            Return _RechnungsID
        End Get
        Set(value As String)
            _RechnungsID = value
        End Set
    End Property

    ''' <summary>
    ''' Die gültige Rechnungsnummer dieser Rechnung
    ''' </summary>
    Public Property RNr As String
        Get
            Return _RechnungsNummer
        End Get
        Set(value As String)
            _RechnungsNummer = value
            ' The event fires on every assignment, even when the number is unchanged.
            RaiseEvent RechnungsnummerChanged()
        End Set
    End Property

    ''' <summary>
    ''' Der Kunde, dem die Rechnung geschickt wird
    ''' </summary>
    Public Property Kunde As String
        Get
            Return _Kunde
        End Get
        Set(value As String)
            _Kunde = value
        End Set
    End Property

    ''' <summary>
    ''' Die Liste aller offenen Produkte und deren Anzahl
    ''' </summary>
    Public Property Products As List(Of Produkt)
        Get
            Return _Products
        End Get
        Set(value As List(Of Produkt))
            _Products = value
        End Set
    End Property


    ''' <summary>
    ''' Wenn True: Alle noch offenen Produkte werden als nachträgliche Bestellung verbucht
    ''' </summary>
    Public Property ClearAfterPay As Boolean
        Get
            Return _ClearAfterPay
        End Get
        Set(value As Boolean)
            _ClearAfterPay = value
        End Set
    End Property
End Class
