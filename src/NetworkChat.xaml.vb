Imports System.Data.Odbc

''' <summary>
''' The chat between the tills: every message stored in the database, each with its till and
''' time. MainWindow's server timer calls RefreshMessages when messages come in.
''' </summary>
Public Class NetworkChat
    Public window_closed As Boolean = False
    Private mc As MessageControl
    Private Messages As New List(Of Message)

    Public Sub New(DbConnection As OdbcConnection)
        InitializeComponent()
        mc = New MessageControl(DbConnection)
    End Sub

    ''' <summary>The messages are read and shown only once the rights check has passed.</summary>
    Private Sub NetworkChat_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' "Chat" in the settings lets users other than the boss in without a password.
        If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_Chat = False Then
            If Not GetAdminRights(Me, MainInstance.GlobalDbConnection, True) Then
                Close()
                Return
            End If
        End If
        ListView_Messages.ItemsSource = Messages
        RefreshMessages()
    End Sub

    Private Sub NetworkChat_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>Adds the messages sent since the last call and shows the newest.</summary>
    Public Sub RefreshMessages()
        Messages.AddRange(mc.getMessagesSince(Messages.Count))
        ListView_Messages.Items.Refresh()
        ScrollToLastItem()
    End Sub

    Public Sub ScrollToLastItem()
        If Messages.Count > 0 Then ListView_Messages.ScrollIntoView(Messages.Last)
    End Sub

    Private Sub Button_Send_Click(sender As Object, e As RoutedEventArgs) Handles Button_Send.Click
        If TextBox_Message.Text = "" Then Exit Sub
        mc.sendMessage(Environment.MachineName, TextBox_Message.Text)
        TextBox_Message.Text = ""
        RefreshMessages()
        TextBox_Message.Focus()
    End Sub
End Class
