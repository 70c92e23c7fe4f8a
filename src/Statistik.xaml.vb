Imports System.Data.Odbc
''' <summary>
''' The sales per date, product, user and payment method with their sums, the totals per product and
''' their chart. In database mode the sales of all stations are read from the server when the
''' window opens; otherwise it shows the program's lists, which AddToStatistics keeps filling.
''' </summary>
Public Class Statistik
    Public window_closed As Boolean = False
    Private GlobalDbConnection As OdbcConnection
    Private verkauf As List(Of VerkauftesProdukt)
    Private gesamt As List(Of Produkt)

    Public Sub New(ByVal DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
    End Sub

    ''' <summary>The sales are read and shown only once the rights check has passed.</summary>
    Private Sub Statistik_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' "Statistik einsehen" in the settings lets users other than the boss in without a password.
        If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_Stat = False Then
            If Not GetAdminRights(Me, GlobalDbConnection, True) Then
                Close()
                Return
            End If
        End If
        If My.Settings.storage_method_db AndAlso GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            verkauf = New OldBillControl(GlobalDbConnection).getSelledProducts(Nothing, "", MainWindow.Bezahlmethode.Uknown, "")
            gesamt = Produktsummen(verkauf)
        Else
            verkauf = Verkaufslist
            gesamt = GesamtVerkauf
        End If
        ListView_Stat.ItemsSource = verkauf
        ' Items.Refresh applies the filter again, so the refresh in AddToStatistics keeps it.
        ListView_Stat.Items.Filter = AddressOf IstSichtbar
        ListView_Gesamt.ItemsSource = gesamt
        RefreshComboBoxes()
        RefreshOverAllStatChart()
    End Sub

    Private Sub Statistik_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>The first entry "Alle" chooses nothing.</summary>
    Private Shared Function Auswahl(cb As ComboBox) As String
        Return If(cb.SelectedIndex > 0, cb.SelectedItem.ToString, "")
    End Function

    Private Function IstSichtbar(item As Object) As Boolean
        Return PasstZumFilter(CType(item, VerkauftesProdukt), ListBox_Date.Items, Auswahl(ComboBox_Benutzer), Auswahl(ComboBox_Produkt), Auswahl(ComboBox_Zahlungsart))
    End Function

    Private Sub Aktualisiere()
        ListView_Stat.Items.Refresh()
        Dim sichtbar As List(Of VerkauftesProdukt) = verkauf.Where(AddressOf IstSichtbar).ToList
        TextBlock_Summe.Text = "Verkäufe: " & sichtbar.Count & "   |   Umsatz: " & FormatBetrag(Umsatz(sichtbar)) & " " & My.Settings.Waehrung &
            "   |   Reingewinn: " & FormatBetrag(Reingewinn(sichtbar)) & " " & My.Settings.Waehrung
    End Sub

    ''' <summary>Fills the filters with the users, products and payment methods sold; a choice still there stays.</summary>
    Public Sub RefreshComboBoxes()
        Fuelle(ComboBox_Benutzer, verkauf.Select(Function(v) v.Benutzer))
        Fuelle(ComboBox_Produkt, verkauf.Select(Function(v) v.Name))
        Fuelle(ComboBox_Zahlungsart, verkauf.Select(Function(v) v.method))
        Aktualisiere()
    End Sub

    Private Shared Sub Fuelle(cb As ComboBox, werte As IEnumerable(Of String))
        Dim gewaehlt As Object = cb.SelectedItem
        cb.Items.Clear()
        cb.Items.Add("Alle")
        For Each wert As String In werte.Distinct.OrderBy(Function(w) w)
            cb.Items.Add(wert)
        Next
        cb.SelectedItem = If(cb.Items.Contains(gewaehlt), gewaehlt, "Alle")
    End Sub

    ''' <summary>Draws the amount sold per product.</summary>
    Public Sub RefreshOverAllStatChart()
        ListView_Gesamt.Items.Refresh()
        Chart_Gesamt.values = gesamt.Select(Function(p) New DiagramValue With {.key = p.Name, .value = p.Amount}).ToList
    End Sub

    Private Sub Filter_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Benutzer.SelectionChanged, ComboBox_Produkt.SelectionChanged, ComboBox_Zahlungsart.SelectionChanged
        Aktualisiere()
    End Sub

    Private Sub Button_AddDate_Click(sender As Object, e As RoutedEventArgs) Handles Button_AddDate.Click
        Dim df As New AddDateFilter(GlobalDbConnection)
        df.Owner = Me
        If df.ShowDialog = True Then
            Aktualisiere()
        End If
    End Sub

    Private Sub Button_RemoveDate_Click(sender As Object, e As RoutedEventArgs) Handles Button_RemoveDate.Click
        For Each datum As Object In ListBox_Date.SelectedItems.Cast(Of Object).ToList
            ListBox_Date.Items.Remove(datum)
        Next
        Aktualisiere()
    End Sub
End Class
