Imports System.Data.Odbc
''' <summary>
''' Creates several empty bills at once, named by one text and running numbers: "Tisch 1", "Tisch 2"
''' and so on. Returns True once they are stored.
''' </summary>
Public Class NeueRechnungen
    Private GlobalDbConnection As OdbcConnection

    Public Sub New(ByVal DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
    End Sub

    Private Sub Button_Erstellen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Erstellen.Click
        If TextBox_Name.Text = "" Then
            MessageBox.Show("Bitte geben Sie einen Namen für die neuen Rechnungen ein.", "Kein Rechnungsname eingegeben", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If
        Dim bc As New BillControl(GlobalDbConnection)
        Dim rcc As New InvoiceCounterControl(GlobalDbConnection)
        Dim vorhanden As New List(Of String)
        Dim von As Integer = If(IUD_Von.Value, 1)
        For nummer As Integer = von To von + If(IUD_Anzahl.Value, 1) - 1
            Dim name As String = TextBox_Name.Text & " " & nummer
            ' The name is the bill's key, so a name in use is left alone, as in SelectCopyItems.
            If bc.getBill(name) Is Nothing Then
                bc.insertBill(New Rechnung(name, New List(Of Produkt)(), True, rcc.getNextNumber(), ""))
            Else
                vorhanden.Add(name)
            End If
        Next
        If vorhanden.Count > 0 Then
            MessageBox.Show("Diese Rechnungen existieren bereits und wurden nicht neu angelegt:" & Environment.NewLine & String.Join(", ", vorhanden), "Rechnungen bereits vorhanden", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
        DialogResult = True
    End Sub
End Class
