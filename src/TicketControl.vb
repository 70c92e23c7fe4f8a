Imports System.Data.Odbc

''' <summary>The tickets: the table ticket with an open connection, else LoadAndSaveDatabases.TicketDatabase.</summary>
Public Class TicketControl
    Private ReadOnly store As KeyedTable(Of Ticket)

    Public Sub New(DbConnection As OdbcConnection)
        store = New KeyedTable(Of Ticket)(DbConnection, "ticket", "tid, status, kunde", TicketDatabase,
                                          Function(t) t.TID,
                                          Function(t) New Object() {t.TID, t.Status, t.Kunde},
                                          Function(r) New Ticket(Convert.ToString(r(0)), Convert.ToString(r(1)), Convert.ToString(r(2))))
    End Sub

    ''' <returns>The ticket with exactly this ID, or Nothing.</returns>
    Public Function getTicket(tid As String) As Ticket
        Return store.Find(tid)
    End Function

    ''' <param name="filter">The callers pass "" only, for all tickets.</param>
    Public Function getTickets(filter As String) As List(Of Ticket)
        Return store.All()
    End Function

    ''' <summary>Adds the ticket; a ticket with the same ID stays as it is.</summary>
    Public Sub insertTicket(t As Ticket)
        store.Insert(t)
    End Sub

    ''' <returns>False if there is no ticket with this ID.</returns>
    Public Function updateTicket(tid As String, t As Ticket) As Boolean
        Return store.Update(tid, t)
    End Function

    ''' <returns>False if there is no ticket with this ID.</returns>
    Public Function dropTicket(tid As String) As Boolean
        Return store.Drop(tid)
    End Function
End Class
