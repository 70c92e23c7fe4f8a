''' <summary>
''' Represents one note entry with a customer name, the note text, a date-time string and an
''' optional flag. Property names differ from the field names: Name maps to _Clientname.
''' </summary>
Public Class Message
    'Nachricht(Historieneintrag) für Kunden: repräsentiert inhaltlich genau 1 Notiz
    Private _Clientname As String
    Private _Message As String
    Private _Flag As String
    ''' <summary>
    ''' The timestamp is kept as text, so no date parsing or ordering happens here.
    ''' </summary>
    Private _DateTime As String
    ''' <summary>
    ''' The constructor takes the date before the flag, and Flag defaults to an empty string when
    ''' omitted.
    ''' </summary>
    Public Sub New(Clientname As String, Message As String, DateTime As String, Optional Flag As String = "")
        _Clientname = Clientname
        _Message = Message
        _DateTime = DateTime
        _Flag = Flag
    End Sub
    Public Property Name() As String
        Get
            Return _Clientname
        End Get
        Set(ByVal value As String)
            _Clientname = value
        End Set
    End Property
    ''' <summary>
    ''' Text returns the note text passed as the Message argument.
    ''' </summary>
    Public Property Text() As String
        Get
            Return _Message
        End Get
        Set(ByVal value As String)
            _Message = value
        End Set
    End Property
    Public Property Flag() As String
        Get
            Return _Flag
        End Get
        Set(ByVal value As String)
            _Flag = value
        End Set
    End Property
    Public Property DateTime() As String
        Get
            Return _DateTime
        End Get
        Set(ByVal value As String)
            _DateTime = value
        End Set
    End Property
End Class
