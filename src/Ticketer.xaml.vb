Imports System.Data.Odbc
''' <summary>Finds a ticket by its ID, typed or scanned from its barcode, and sets its status.</summary>
Public Class Ticketer
    Private tc As TicketControl
    ''' <summary>
    ''' Holds the result of the last search. While it is Nothing, the status box and the save button
    ''' stay disabled, so Button_Speichern_Click only runs after a ticket was found.
    ''' </summary>
    Private aktuell As Ticket

    Public Sub New(ByVal DbConnection As OdbcConnection)
        InitializeComponent()
        tc = New TicketControl(DbConnection)
    End Sub

    Private Sub Suche()
        ' getTicket matches the ID exactly, with no partial or filtered search.
        aktuell = tc.getTicket(TextBox_ID.Text)
        If aktuell Is Nothing Then
            TextBlock_Kunde.Text = ""
            cb_status.Text = ""
            TextBlock_Info.Text = "Ein Ticket mit der ID '" & TextBox_ID.Text & "' existiert nicht."
        Else
            TextBlock_Kunde.Text = aktuell.Kunde
            cb_status.Text = aktuell.Status
            TextBlock_Info.Text = ""
        End If
        ' Enabling follows the search result, so a failed search also locks editing of the
        ' previous ticket.
        cb_status.IsEnabled = aktuell IsNot Nothing
        Button_Speichern.IsEnabled = aktuell IsNot Nothing
    End Sub

    Private Sub Button_Suchen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Suchen.Click
        Suche()
    End Sub

    Private Sub TextBox_ID_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_ID.KeyDown
        ' The Return key, which ends a typed or scanned ID, starts the same search as the button.
        If e.Key = Key.Return Then
            Suche()
        End If
    End Sub

    Private Sub Button_Speichern_Click(sender As Object, e As RoutedEventArgs) Handles Button_Speichern.Click
        ' Keeps the ID and customer and changes only the status. If updateTicket returns False
        ' because the ticket is gone, the info text and the ID box stay as they are.
        If tc.updateTicket(aktuell.TID, New Ticket(aktuell.TID, cb_status.Text, aktuell.Kunde)) Then
            TextBlock_Info.Text = "Ticket '" & aktuell.TID & "' ist jetzt '" & cb_status.Text & "'."
            TextBox_ID.Clear()
            TextBox_ID.Focus()
        End If
    End Sub

    Private Sub Ticketer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Focus in the ID box lets the first scan land there at once.
        TextBox_ID.Focus()
    End Sub
End Class
