Imports System.Data.Odbc

''' <summary>"Daten auf den Server laden": copies this till's products, customers, tickets and vouchers to the database server.</summary>
Public Class AssistImportDbServer
    Private GlobalDbConnection As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
    End Sub

    Private Sub Button_Start_Click(sender As Object, e As RoutedEventArgs) Handles Button_Start.Click
        ' Without an open connection nothing is copied: the message appears and the window stays
        ' open, because DialogResult is left unset.
        If GlobalDbConnection Is Nothing OrElse GlobalDbConnection.State <> ConnectionState.Open Then
            MessageBox.Show("Es besteht keine Datenbankverbindung.", "Keine Datenbankverbindung", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        ' Only the server changes here; the local lists are only read, so unlike the export wizard
        ' no save to the working directory follows.
        ImportToDbServer(GlobalDbConnection)
        MessageBox.Show("Die Daten wurden auf den Datenbankserver übertragen.", "Daten auf den Server laden", MessageBoxButton.OK, MessageBoxImage.Information)
        ' Setting DialogResult closes the window.
        DialogResult = True
    End Sub
End Class
