Imports System.Data.Odbc

''' <summary>
''' The requests of the customer order screens (Kundenbestellung): staff help and payment. MainWindow's
''' server timer calls RefreshMessages when requests come in.
''' </summary>
Public Class SpecialMessages
    Public window_closed As Boolean = False
    Private sc As SpecialMessagesControl
    Private Messages As New List(Of SpecialMessage)

    Public Sub New(DbConnection As OdbcConnection)
        InitializeComponent()
        sc = New SpecialMessagesControl(DbConnection)
        ListView_Messages.ItemsSource = Messages
        RefreshMessages()
    End Sub

    Private Sub SpecialMessages_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>Adds the requests sent since the last call and shows the newest.</summary>
    Public Sub RefreshMessages()
        Messages.AddRange(sc.getMessagesSince(Messages.Count))
        ListView_Messages.Items.Refresh()
        ScrollToLastItem()
    End Sub

    Public Sub ScrollToLastItem()
        If Messages.Count > 0 Then ListView_Messages.ScrollIntoView(Messages.Last)
    End Sub
End Class
