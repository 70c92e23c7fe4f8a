''' <summary>
''' Gives the size and position of a product tile, with PID linking to the product. Nothing here
''' checks that sizes are positive or that tiles do not overlap.
''' </summary>
Public Class SchnellzugriffItem
    Private _PID As String
    Private _Height As Integer
    Private _Width As Integer
    Private _X As Integer
    Private _Y As Integer

    ''' <summary>
    ''' Height comes before Width, followed by X and Y. All are integers, so swapped arguments still
    ''' compile.
    ''' </summary>
    Sub New(ByVal PID As String, ByVal Height As Integer, ByVal Width As Integer, ByVal X As Integer, ByVal Y As Integer)
        _PID = PID
        _Height = Height
        _Width = Width
        _X = X
        _Y = Y
    End Sub

    ''' <summary>
    ''' Die ID des Produkts
    ''' </summary>
    Public Property PID As String
        Get
            Return _PID
        End Get
        Set(value As String)
            _PID = value
        End Set
    End Property

    ''' <summary>
    ''' Die Höhe auf dem Tablet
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
    ''' Die Breite des Produkts auf dem Tablet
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
    ''' Die X-Position des Produkts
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
    ''' Die Y-Position des Produkts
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
