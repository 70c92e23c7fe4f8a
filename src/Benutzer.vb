''' <summary>
''' Holds a user's name, password and rank as plain strings, filled by the constructor and returned
''' unchanged through read-write properties.
''' </summary>
Public Class Benutzer
    Private _Name As String
    ''' <summary>
    ''' The password is stored and returned exactly as given; nothing here transforms or compares
    ''' it.
    ''' </summary>
    Private _Pass As String
    Private _Rang As String
    Public Sub New(Name As String, Pass As String, Rang As String)
        _Name = Name
        _Pass = Pass
        _Rang = Rang
    End Sub
    Public Property BenutzerName() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property BenutzerPasswort() As String
        Get
            Return _Pass
        End Get
        Set(ByVal value As String)
            _Pass = value
        End Set
    End Property
    Public Property BenutzerRang() As String
        Get
            Return _Rang
        End Get
        Set(ByVal value As String)
            _Rang = value
        End Set
    End Property
End Class
