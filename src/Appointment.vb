''' <summary>
''' Spiegelt einen Termin wider
''' </summary>
Class Appointment
    Private _AppointmentID As Integer
    Private _Subject As String
    Private _Location As String
    Private _Details As String
    ''' <summary>
    ''' Either time may be Nothing; the setters never compare StartTime with EndTime.
    ''' </summary>
    Private _StartTime As Nullable(Of Date)
    Private _EndTime As Nullable(Of Date)
    ''' <summary>
    ''' Id des Termins.
    ''' </summary>
    Public Property AppointmentID() As Integer
        Get
            Return _AppointmentID
        End Get
        Set(ByVal value As Integer)
            ' This class raises no change notification, so these compare-before-assign guards only
            ' skip an identical assignment.
            If _AppointmentID <> value Then
                _AppointmentID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Betreff des Termins.
    ''' </summary>
    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            ' String.Equals is ordinal and case-sensitive, so a change in letter case alone is
            ' stored; two Nothing values count as equal.
            If Not String.Equals(_Subject, value) Then
                _Subject = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Ort des Termins.
    ''' </summary>
    Public Property Location() As String
        Get
            Return _Location
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_Location, value) Then
                _Location = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Details des Termins.
    ''' </summary>
    Public Property Details() As String
        Get
            Return _Details
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_Details, value) Then
                _Details = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Startzeit des Termins.
    ''' </summary>
    Public Property StartTime() As Nullable(Of Date)
        Get
            Return _StartTime
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Nullable Equals compares HasValue and then the value, so Nothing against Nothing is
            ' equal and nothing is assigned.
            If Not _StartTime.Equals(value) Then
                _StartTime = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Endzeit des Termins.
    ''' </summary>
    Public Property EndTime() As Nullable(Of Date)
        Get
            Return _EndTime
        End Get
        Set(ByVal value As Nullable(Of Date))
            If Not _EndTime.Equals(value) Then
                _EndTime = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Das Datum, an dem der Termin angelegt wurde.
    ''' Ziel ist es, gleichzeitiges bearbeiten von Terminen zu erkennen und diese abzufangen.
    ''' </summary>
    Public Property reccreatedDate() As Date
        Get
            Return _reccreatedDate
        End Get
        Set(ByVal value As Date)
            ' Date is not nullable here; until it is set, this holds Date.MinValue, which any
            ' concurrency comparison must allow for.
            If _reccreatedDate <> value Then
                _reccreatedDate = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' siehe Property reccreatedDate
    ''' </summary>
    Private _reccreatedDate As Date
End Class
