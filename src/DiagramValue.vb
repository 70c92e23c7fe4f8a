' Provides a serializable key and number pair, with an empty constructor for serializers and a
' second constructor that turns a text value into a Double.
Imports System.ComponentModel

<Serializable()> _
Public Class DiagramValue
    Public Sub New()

    End Sub

    Public Sub New(key As String, value As String)
        _key = key
        ' CDbl follows the current culture, so "1,5" and "1.5" may read differently, and
        ' non-numeric text throws InvalidCastException.
        _value = CDbl(value)
    End Sub

    Private _key As String
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property key() As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property

    Private _value As Double
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property value() As Double
        Get
            Return _value
        End Get
        Set(value As Double)
            _value = value
        End Set
    End Property
End Class
