' Shows one invoice in a window and lets the user print or preview it. The constructor keeps the
' invoice, the ODBC connection and the sale date, and fills the header with the invoice number and
' a computed total. On load, the invoice's products are bound to the list view. Both context-menu
' handlers build a PrintBill from the same inputs: the customer fetched through CustomerControl on
' the stored connection, a freshly computed sum, Bezahlmethode.Bar and the stored date. The user
' button opens and closes that menu.
Imports System.Data.Odbc
Imports System.Collections.Generic

Partial Public Class RechnungViewer
    Dim GlobalDbConnection As OdbcConnection

    Dim _r As Rechnung
    Dim _date As Date

    ''' <summary>
    ''' When no date is given, selledDate is Nothing, which for Date in VB is Date.MinValue; that
    ''' value reaches PrintBill unchanged.
    ''' </summary>
    Public Sub New(ByVal r As Rechnung, ByVal DbConnection As OdbcConnection, Optional ByVal selledDate As Date = Nothing)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        GlobalDbConnection = DbConnection
        _r = r

        TextBlock_RNr.Text = "Rechnungsnummer: " + _r.RNr

        ' The header total is computed only once here, but both print paths compute the sum again.
        TextBlock_Summe.Text = "Summe: " + GlobalModule.FormatBetrag(BerechneSumme(_r.Products)) + My.Settings.Waehrung

        _date = selledDate

    End Sub

    ''' <summary>
    ''' Adds Preis times Amount for each product. For example, one item at 2.50 with amount 3 and
    ''' one at 1.00 with amount 1 give 7.50 + 1.00 = 8.50. An empty list gives 0.
    ''' </summary>
    Private Function BerechneSumme(ByVal p_list As List(Of Produkt)) As Double
        Dim temp As Double = 0

        For Each p As Produkt In p_list
            temp += p.Preis * p.Amount
        Next

        Return temp
    End Function


    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Binding is skipped when no invoice is set, but Refresh runs either way.
        If Not _r Is Nothing Then
            ListViewRechnung.ItemsSource = _r.Products
        End If

        ListViewRechnung.Items.Refresh()
        TextBlock_PreisHeader.Text = "Preis " + My.Settings.Waehrung
    End Sub

    Private Sub CM_Drucken_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CM_Drucken.Click
        Dim c As New CustomerControl(GlobalDbConnection)
        ' The customer is looked up from the invoice's Kunde at click time, so it is read from the
        ' database on each print.
        Dim p As New PrintBill(_r, _
                               c.getCustomer(_r.Kunde), _
                               BerechneSumme(_r.Products), _
                               "", _
                               PrintBill.BillType.Rechnung, _
                               MainWindow.Bezahlmethode.Bar, _
                               _date, _
                               PrintBill.ForcePrintType.UseDefaults)
        p.PrintBon()

    End Sub

    Private Sub CM_PrintPreview_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CM_PrintPreview.Click
        Dim c As New CustomerControl(GlobalDbConnection)
        ' Uses exactly the same arguments as printing so the preview matches the printout, and any
        ' change to one call should be made in the other too.
        Dim p As New PrintBill(_r, _
                               c.getCustomer(_r.Kunde), _
                               BerechneSumme(_r.Products), _
                               "", _
                               PrintBill.BillType.Rechnung, _
                               MainWindow.Bezahlmethode.Bar, _
                               _date, _
                               PrintBill.ForcePrintType.UseDefaults)
        p.ShowPreview()
    End Sub

    Private Sub Button_BenutzerOptions_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_BenutzerOptions.Click
        CM_Main.IsOpen = Not CM_Main.IsOpen
    End Sub

End Class
