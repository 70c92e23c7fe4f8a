''' <summary>
''' Pairs a name with a path string, both set by the constructor and readable or replaceable through
''' properties without validation.
''' </summary>
Public Class BenutzerRechnung
    Private _Name As String
    ''' <summary>
    ''' The path is never checked for existence or format.
    ''' </summary>
    Private _Path As String
    Public Sub New(Name As String, Path As String)
        _Name = Name
        _Path = Path
    End Sub
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
        End Set
    End Property
End Class
