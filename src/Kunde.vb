''' <summary>
''' Bundles one customer's contact and address data as strings. A fifteen-argument constructor sets
''' them all at once, and properties then read or replace them one field at a time. No property
''' validates, trims or converts its value, so dates, postal codes and the picture value keep
''' whatever text the caller passed. Callers must pass the constructor arguments in declared order,
''' where Anrede comes last although it is the second field; because every parameter is a String, a
''' swapped argument is stored silently.
''' </summary>
Public Class Kunde
    'Repräsentiert eine kunde, da die ganzen Werte übersichtlicher sind
    Private _id As String
    Private _Anrede As String
    Private _Name As String
    Private _Vorname As String
    Private _EMail As String
    Private _Telefon As String
    Private _Mobil As String
    ''' <summary>
    ''' The birth date is held as text, so sorting or comparing by this field works on characters,
    ''' not on calendar order.
    ''' </summary>
    Private _GebDatum As String
    ''' <summary>
    ''' The street value is exposed through the Adresse property, not under a Strasse name.
    ''' </summary>
    Private _Strasse As String
    ''' <summary>
    ''' As a string, the postal code keeps any leading zeros it is given.
    ''' </summary>
    Private _PLZ As String
    Private _Ort As String
    Private _Land As String
    Private _Bemerkungen As String
    Private _Status As String
    ''' <summary>
    ''' Bild is only stored as text; this class never loads or checks what it refers to.
    ''' </summary>
    Private _Bild As String
    Public Sub New(ID As String, Name As String, Vorname As String, EMail As String, Telefon As String, Mobil As String, GebDatum As String, Strasse As String, PLZ As String, Ort As String, Land As String, Bemerkungen As String, Status As String, Bild As String, Anrede As String)
        _id = ID
        _Name = Name
        _Vorname = Vorname
        _EMail = EMail
        _Telefon = Telefon
        _Mobil = Mobil
        _GebDatum = GebDatum
        _Strasse = Strasse
        _PLZ = PLZ
        _Ort = Ort
        _Land = Land
        _Bemerkungen = Bemerkungen
        _Status = Status
        _Bild = Bild
        ' Anrede is assigned last because it is the constructor's final parameter.
        _Anrede = Anrede
    End Sub
    ''' <summary>
    ''' ID is a String, so identifiers compare as text.
    ''' </summary>
    Public Property ID() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property
    Public Property Anrede() As String
        Get
            Return _Anrede
        End Get
        Set(ByVal value As String)
            _Anrede = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property Vorname() As String
        Get
            Return _Vorname
        End Get
        Set(ByVal value As String)
            _Vorname = value
        End Set
    End Property
    Public Property EMail() As String
        Get
            Return _EMail
        End Get
        Set(ByVal value As String)
            _EMail = value
        End Set
    End Property
    Public Property Telefon() As String
        Get
            Return _Telefon
        End Get
        Set(ByVal value As String)
            _Telefon = value
        End Set
    End Property
    Public Property Mobil() As String
        Get
            Return _Mobil
        End Get
        Set(ByVal value As String)
            _Mobil = value
        End Set
    End Property
    Public Property GebDatum() As String
        Get
            Return _GebDatum
        End Get
        Set(ByVal value As String)
            _GebDatum = value
        End Set
    End Property
    ''' <summary>
    ''' Adresse reads and writes _Strasse; there is no separate address field.
    ''' </summary>
    Public Property Adresse() As String
        Get
            Return _Strasse
        End Get
        Set(ByVal value As String)
            _Strasse = value
        End Set
    End Property
    Public Property PLZ() As String
        Get
            Return _PLZ
        End Get
        Set(ByVal value As String)
            _PLZ = value
        End Set
    End Property
    Public Property Ort() As String
        Get
            Return _Ort
        End Get
        Set(ByVal value As String)
            _Ort = value
        End Set
    End Property
    Public Property Land() As String
        Get
            Return _Land
        End Get
        Set(ByVal value As String)
            _Land = value
        End Set
    End Property
    Public Property Bemerkungen() As String
        Get
            Return _Bemerkungen
        End Get
        Set(ByVal value As String)
            _Bemerkungen = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property
    Public Property Bild() As String
        Get
            Return _Bild
        End Get
        Set(ByVal value As String)
            _Bild = value
        End Set
    End Property
End Class
