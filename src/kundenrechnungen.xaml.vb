Imports System
Imports System.Data.Odbc
Imports System.IO
Imports System.Windows
Imports System.Windows.Forms
Imports System.ComponentModel


Public Class KundenRechnungen
    Dim GlobalDbConnection As OdbcConnection
    Public Rechnungen As New List(Of BenutzerRechnung)
    Public kunde As String = ""
    ''' <summary>
    ''' The connection is kept and handed to every opened invoice viewer.
    ''' </summary>
    Public Sub New(ByVal DbConnection As OdbcConnection)
        ' This call is required by the designer.
        InitializeComponent()
        GlobalDbConnection = DbConnection
    End Sub
    Private Sub ListView_Rechnungen_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ListView_Rechnungen.MouseDoubleClick
        If ListView_Rechnungen.SelectedItems.Count = 1 Then
            ' "Rechnungen" is the ItemsSource, so SelectedIndex addresses it directly. A missing file
            ' makes the double-click do nothing.
            If My.Computer.FileSystem.FileExists(Rechnungen(ListView_Rechnungen.SelectedIndex).Path) Then
                Dim tempRe As Rechnung = LoadAndSaveDatabases.LoadSpecialRechnung2(Rechnungen(ListView_Rechnungen.SelectedIndex).Path)
                ' The old bills of all customers (kunde "") keep the customer stored with each bill.
                If kunde <> "" Then tempRe.Kunde = kunde
                ' Underscores in the file name become colons. The first and third space-separated
                ' parts form the viewer's date, so a name with fewer parts throws.
                Dim tempWin As New RechnungViewer(tempRe, GlobalDbConnection, CDate(Path.GetFileName(Rechnungen(ListView_Rechnungen.SelectedIndex).Path).Replace("_", ":").Split(" ")(0) & " " & Path.GetFileName(Rechnungen(ListView_Rechnungen.SelectedIndex).Path).Replace("_", ":").Split(" ")(2)))
                tempWin.Owner = Me
                tempWin.ShowDialog()
            End If
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A List raises no change notifications, so later edits to "Rechnungen" do not show.
        ListView_Rechnungen.ItemsSource = Rechnungen
    End Sub
End Class
