Imports System.Data.Odbc

''' <summary>
''' "Daten vom Server laden": replaces this till's products, customers, tickets and vouchers with the
''' database server's and saves them to the working directory.
''' </summary>
Public Class AssistExportDbServer
    Private GlobalDbConnection As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
    End Sub

    Private Sub Button_Start_Click(sender As Object, e As RoutedEventArgs) Handles Button_Start.Click
        If GlobalDbConnection Is Nothing OrElse GlobalDbConnection.State <> ConnectionState.Open Then
            MessageBox.Show("Es besteht keine Datenbankverbindung.", "Keine Datenbankverbindung", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        ExportFromDbServer(GlobalDbConnection)
        AutoSaveDatabases(My.Settings.WorkingDirectory)
        MessageBox.Show("Die Daten des Datenbankservers wurden übernommen.", "Daten vom Server laden", MessageBoxButton.OK, MessageBoxImage.Information)
        DialogResult = True
    End Sub
End Class
