''' <summary>
''' Places a table on the floor plan with the same size and position fields as a quick-access tile.
''' </summary>
Public Class TischuebersichtItem
    Private _TID As String
    Private _Height As Integer
    Private _Width As Integer
    Private _X As Integer
    Private _Y As Integer

    ''' <summary>
    ''' Height comes before Width here too.
    ''' </summary>
    Sub New(ByVal TID As String, ByVal Height As Integer, ByVal Width As Integer, ByVal X As Integer, ByVal Y As Integer)
        _TID = TID
        _Height = Height
        _Width = Width
        _X = X
        _Y = Y
    End Sub

    ''' <summary>
    ''' Die ID des Tischs
    ''' </summary>
    Public Property TID As String
        Get
            Return _TID
        End Get
        Set(value As String)
            _TID = value
        End Set
    End Property

    ''' <summary>
    ''' Die Höhe des Tischs auf dem Schematischen Grundriss
    ''' </summary>
    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            _Height = value
        End Set
    End Property

    ''' <summary>
    ''' Die Breite des Tischs auf dem Schematischen Grundriss
    ''' </summary>
    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            _Width = value
        End Set
    End Property

    ''' <summary>
    ''' Die X-Position des Tischs auf dem Schematischen Grundriss
    ''' </summary>
    Public Property X As Integer
        Get
            Return _X
        End Get
        Set(value As Integer)
            _X = value
        End Set
    End Property

    ''' <summary>
    ''' Die Y-Position des Tischs auf dem Schematischen Grundriss
    ''' </summary>
    Public Property Y As Integer
        Get
            Return _Y
        End Get
        Set(value As Integer)
            _Y = value
        End Set
    End Property
End Class
