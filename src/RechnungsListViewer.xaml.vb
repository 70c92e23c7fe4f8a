''' <summary>
''' Lists a given set of old bills and opens one in a bill viewer on double click. The constructor
''' keeps the connection and the list and builds an OldBillControl on that connection. Loaded binds
''' the list and shows its count.
''' </summary>
Public Class RechnungsListViewer
    Dim GlobalDbConnection As System.Data.Odbc.OdbcConnection
    Dim obc As OldBillControl
    Dim BillList As New List(Of AlteRechnung)
    Public Sub New(ByVal DbConnection As System.Data.Odbc.OdbcConnection, ByVal r As List(Of AlteRechnung), Optional ByVal title As String = "Rechnungen")
        ' This call is required by the designer.
        InitializeComponent()
        Me.Title = title
        GlobalDbConnection = DbConnection
        obc = New OldBillControl(GlobalDbConnection)
        BillList = r

    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ListView_Rechnungen.ItemsSource = BillList
        TextBlock_Rechnungen.Text = "Rechnungen: " & BillList.Count.ToString()
    End Sub

    Private Sub ListView_Rechnungen_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ListView_Rechnungen.MouseDoubleClick
        ' Only a single selection opens a viewer; the bill is fetched again by its RNr and shown
        ' modally over this window together with its date.
        If ListView_Rechnungen.SelectedItems.Count = 1 Then
            Dim viewer As New RechnungViewer(obc.getBill(DirectCast(ListView_Rechnungen.SelectedItem, AlteRechnung).RNr), GlobalDbConnection, CDate(DirectCast(ListView_Rechnungen.SelectedItem, AlteRechnung).Datum))
            viewer.Owner = Me
            viewer.ShowDialog()
        End If
    End Sub
End Class
