''' <summary>
''' The ticket ID, status and customer are plain text. No set of allowed status values is enforced
''' here.
''' </summary>
Public Class Ticket

    Private _TID As String
    Private _Status As String
    Private _Kunde As String

    ''' <summary>
    ''' All three values are required because none has a default.
    ''' </summary>
    Sub New(ByVal TID As String, ByVal Status As String, ByVal Kunde As String)
        _TID = TID
        _Status = Status
        _Kunde = Kunde
    End Sub

    ''' <summary>
    ''' Die ID des Tickets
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
    ''' Der Status des Tickets
    ''' </summary>
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            _Status = value
        End Set
    End Property

    ''' <summary>
    ''' Der Kunde, von welchem das Ticket stammt
    ''' </summary>
    Public Property Kunde As String
        Get
            Return _Kunde
        End Get
        Set(value As String)
            _Kunde = value
        End Set
    End Property
End Class
