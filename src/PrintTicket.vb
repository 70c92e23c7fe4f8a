Imports System.Data.Odbc

''' <summary>
''' Ein Ticket auf dem Gutscheindrucker (Printer_Voucher_*).
''' </summary>
Public Class PrintTicket
    Inherits Beleg

    Private ReadOnly _t As Ticket
    Private ReadOnly _titel As String
    ''' <summary>
    ''' Kept only for the customer line in Zeilen; a ticket without a customer never uses it.
    ''' </summary>
    Private ReadOnly _conn As OdbcConnection

    Public Sub New(ByVal t As Ticket, ByVal title As String, ByVal conn As OdbcConnection)
        _t = t
        _titel = title
        _conn = conn
        Gutscheindrucker()
    End Sub

    ''' <summary>
    ''' Print and preview both build from this list, so they show the same lines in the same order.
    ''' </summary>
    Friend Function Zeilen() As List(Of Zeile)
        Dim z As New List(Of Zeile)
        Hinzu(z, Zeilenart.Gross, _titel)
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintTicketTextBefore)
        z.Add(New Zeile(Zeilenart.Normal, "Ticket-Nr.: " & _t.TID))
        ' An empty status leaves its line out.
        If _t.Status <> "" Then z.Add(New Zeile(Zeilenart.Normal, "Status: " & _t.Status))
        ' The customer field may hold a freely typed name; Kundenname then returns it unchanged,
        ' because no customer has that ID.
        If _t.Kunde <> "" Then z.Add(New Zeile(Zeilenart.Normal, "Kunde: " & CheckoutDesk.PrintVoucher.Kundenname(_conn, _t.Kunde)))
        If My.Settings.BarcodeTicket Then z.Add(New Zeile(Zeilenart.Barcode, _t.TID))
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintTicketTextAfter)
        Return z
    End Function

    ''' <summary>
    ''' Druckt das Ticket.
    ''' </summary>
    Public Sub PrintVoucher()
        Ausgeben(Zeilen())
    End Sub

    Public Sub ShowPreview()
        Vorschau(Zeilen())
    End Sub

End Class
