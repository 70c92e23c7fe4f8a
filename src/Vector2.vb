''' <summary>
''' Mutable pair of Double coordinates. The game uses it both for positions and for the heading, and
''' changes X and Y in place through the two read-write properties.
''' </summary>
Public Class Vector2
    'Vector-Class to replace the Vector of the .NET Framework 4.00
    Dim _x As Double
    Dim _y As Double

    Public Sub New(x As Double, y As Double)
        Position_X = x
        Position_Y = y
    End Sub

    Public Property Position_X As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property

    Public Property Position_Y As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property
End Class
