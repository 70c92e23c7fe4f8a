''' <summary>
''' Holds one product's data in plain get/set properties, and the constructor copies its arguments
''' in and sets three derived fields. A new product stands for one unit: Amount starts at 1 and
''' OverAllPrice starts equal to Preis. None of the setters recomputes another field. A caller that
''' changes Preis or Amount must also set OverAllPrice if the total should stay consistent. Lager
''' and MwSt are kept as text, so any number in them is parsed elsewhere, not here.
''' </summary>
Public Class Produkt
    Private _ID As String
    Private _Name As String
    Private _Preis As Double
    Private _ekPreis As Double
    Private _Beschr As String
    Private _Lager As String
    Private _MwSt As String
    Private _Bild As String
    Private _erledigt As Boolean
    Private _OverAllPrice As Double
    ''' <summary>
    ''' Amount is a Double, so fractional quantities can be stored as well as whole units.
    ''' </summary>
    Private _Amount As Double
    Private _BestandMarkierung As String

    ''' <summary>
    ''' EKPreis comes last, after Erledigt, which is not the order of the fields. Preis and EKPreis
    ''' are both Double, so swapped arguments still compile.
    ''' </summary>
    Sub New(ID As String,
            Name As String,
            Preis As Double,
            Beschr As String,
            Lager As String,
            MwSt As String,
            Bild As String,
            Erledigt As Boolean,
            EKPreis As Double)

        _ID = ID
        _Name = Name
        _Preis = Preis
        _ekPreis = EKPreis
        _Beschr = Beschr
        _Lager = Lager
        _MwSt = MwSt
        _Bild = Bild
        _erledigt = Erledigt
        ' With Amount fixed at 1, the total equals the unit price. For example, Preis 2.5 gives
        ' OverAllPrice 2.5.
        _OverAllPrice = Preis
        _Amount = 1
        ' Every new product gets the green-flag image path whatever value Lager has. The
        ' constructor does not derive the marker from the stock value.
        _BestandMarkierung = "Images\Daten\Bestand\Flag_green.png"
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
    Public Property Preis As Double
        Get
            Return _Preis
        End Get
        Set(value As Double)
            _Preis = value
        End Set
    End Property

    ''' <summary>
    ''' EKPreis is stored separately from Preis and is filled only from the constructor's last
    ''' argument.
    ''' </summary>
    Public Property EKPreis As Double
        Get
            Return _ekPreis
        End Get
        Set(value As Double)
            _ekPreis = value
        End Set
    End Property

    ''' <summary>
    ''' Die Produktbeschreibung
    ''' </summary>
    Public Property Beschr As String
        Get
            Return _Beschr
        End Get
        Set(value As String)
            _Beschr = value
        End Set
    End Property

    ''' <summary>
    ''' Der Lagerbestand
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
    ''' Der Mehrwertsteuersatz des Produkts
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
    ''' Der Produktverweis
    ''' </summary>
    Public Property Bild As String
        Get
            Return _Bild
        End Get
        Set(value As String)
            _Bild = value
        End Set
    End Property

    ''' <summary>
    ''' Markiert das Produkt als erledigt
    ''' </summary>
    Public Property Erledigt As Boolean
        Get
            Return _erledigt
        End Get
        Set(value As Boolean)
            _erledigt = value
        End Set
    End Property

    ''' <summary>
    ''' Speichert die Gesamtsumme aller offenen Produkte in der Rechnung
    ''' </summary>
    Public Property OverAllPrice As Double
        Get
            Return _OverAllPrice
        End Get
        Set(value As Double)
            ' The setter stores the value exactly as given. It does not multiply by Amount or read
            ' Preis.
            _OverAllPrice = value
        End Set
    End Property

    ''' <summary>
    ''' Die Anzahl der offenen Produkte gleicher Art
    ''' </summary>
    Public Property Amount As Double
        Get
            Return _Amount
        End Get
        Set(value As Double)
            ' Changing Amount leaves OverAllPrice untouched. With Preis 2.5, setting Amount to 3
            ' still reports 2.5 until a caller sets OverAllPrice to 7.5.
            _Amount = value
        End Set
    End Property

    ''' <summary>
    ''' Speichert den relativen Lagerbestand als Verweis auf ein Bild
    ''' </summary>
    Public Property BestandMarkierung As String
        Get
            Return _BestandMarkierung
        End Get
        Set(value As String)
            _BestandMarkierung = value
        End Set
    End Property
End Class
