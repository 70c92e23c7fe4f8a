''' <summary>
''' Holds a record identifier, a sender, a numeric type, a description and a picture value. The
''' constructor sets them all together, and each is exposed through a read-write property with no
''' validation.
''' </summary>
Public Class SpecialMessage
    ''' <summary>
    ''' The record identifier is a String, unlike the Integer Type field.
    ''' </summary>
    Private _record_id As String
    Private _Sender As String
    ''' <summary>
    ''' Type is an Integer and accepts any value; this class gives no meaning to particular numbers.
    ''' </summary>
    Private _Type As Integer
    Private _Beschr As String
    Private _Bild As String
    Public Sub New(record_id As String, Sender As String, Type As Integer, Beschr As String, Bild As String)
        _record_id = record_id
        _Sender = Sender
        _Type = Type
        _Beschr = Beschr
        _Bild = Bild
    End Sub
    Public Property record_id() As String
        Get
            Return _record_id
        End Get
        Set(ByVal value As String)
            _record_id = value
        End Set
    End Property
    Public Property Sender() As String
        Get
            Return _Sender
        End Get
        Set(ByVal value As String)
            _Sender = value
        End Set
    End Property
    Public Property Type() As Integer
        Get
            Return _Type
        End Get
        Set(ByVal value As Integer)
            _Type = value
        End Set
    End Property
    Public Property Beschr() As String
        Get
            Return _Beschr
        End Get
        Set(ByVal value As String)
            _Beschr = value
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
