' Two WPF windows manage collective invoices through CollectBillControl over the caller's ODBC
' connection. Sammelrechnungen takes the caller's products and books them onto one selected
' collective invoice. It can lower stock, ends payment mode in MainInstance and closes with
' DialogResult True. SammelrechnungenView instead opens a selected collective invoice as the
' current bill. Both windows fill collectBills on Loaded and, after every insert or delete, reload
' it from the database and reassign it as the ListView's ItemsSource.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data.Odbc

Public Class Sammelrechnungen

    ''' <summary>
    ''' Caller's products, both written to the chosen collective invoice and used for the stock
    ''' deduction.
    ''' </summary>
    Dim products As List(Of Produkt)
    Dim GlobalDbConnection As OdbcConnection
    Dim cbc As CollectBillControl
    ''' <summary>
    ''' Starts empty, so ExistsSammelRechnung returns False until Loaded has filled it.
    ''' </summary>
    Dim collectBills As New List(Of Rechnung)

    Public Sub New(addproducts As List(Of Produkt), DbConnection As OdbcConnection)
        InitializeComponent()
        products = addproducts
        GlobalDbConnection = DbConnection
        Me.cbc = New CollectBillControl(Me.GlobalDbConnection)


    End Sub

    ''' <summary>
    ''' Linear search over the last loaded list comparing RIDs, so it sees the database only as of
    ''' the latest reload; an empty list gives False.
    ''' </summary>
    Function ExistsSammelRechnung(RID As String) As Boolean
        For Each sammel In collectBills
            If (sammel.RID = RID) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.collectBills = cbc.getCollectBills()
        Me.ListView_CollectBills.ItemsSource = collectBills
    End Sub

    Private Sub buttonNeuSammelrech_Click(sender As Object, e As RoutedEventArgs) Handles Button_New.Click, buttonNeuSammelrech.Click
        ' An empty answer skips everything; the entered name becomes the new invoice's RID, which
        ' is why it is checked against existing RIDs.
        Dim RName As String = Show_AdvancedInputBox("Name für neue Sammelrechnung", "Sammelrechnung 1")
        If RName <> "" Then
            If Not ExistsSammelRechnung(RName) Then
                ' The new collective invoice starts with no products and takes its number from
                ' MainInstance.GetNextRechnungsNummer.
                Dim insertBill As New Rechnung(RName, New List(Of Produkt), True, MainInstance.GetNextRechnungsNummer(), "")
                cbc.insertNewCollectBill(insertBill)
                ' Reloading from the database keeps collectBills and the list in step after the insert.
                Me.collectBills = cbc.getCollectBills()
                Me.ListView_CollectBills.ItemsSource = collectBills
                ListView_CollectBills.Items.Refresh()
            Else
                Dim failureMsg As String = "Es existiert bereits eine Sammelrechnung mit dem Namen '" + RName + "'."
                MessageBox.Show(failureMsg, "'" + RName + "' existiert bereits", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        If Me.ListView_CollectBills.SelectedItems.Count = 1 Then
            ' SelectedIndex maps into collectBills only because collectBills is the ItemsSource, so
            ' every reload must reassign both together.
            If Me.ExistsSammelRechnung(collectBills(Me.ListView_CollectBills.SelectedIndex).RID) Then
                ' Booking takes its invoice number from InvoiceCounterControl, not from
                ' MainInstance as creation does.
                Dim NextNumberProvider As New InvoiceCounterControl(Me.GlobalDbConnection)
                ' Adds the window's products to the collective invoice with the selected RID.
                cbc.insertCollectBill(New Rechnung(collectBills(Me.ListView_CollectBills.SelectedIndex).RID, products, True, NextNumberProvider.getNextNumber, ""))
                ' IsChecked is a nullable Boolean, so both unchecked and indeterminate leave stock
                ' untouched.
                If Me.CheckBox_Lager.IsChecked = True Then
                    For Each product In products
                        Dim pc As New ProductControl(Me.GlobalDbConnection)
                        ' Each product is re-read from the database; missing products and those
                        ' with stock "∞" are skipped, others drop by their amount, e.g. Amount 3
                        ' passes -3.
                        Dim p As Produkt = pc.getProduct(product.ID)
                        If (p IsNot Nothing) Then
                            If p.Lager <> "∞" Then
                                pc.updateProductStock(product.ID, -product.Amount)
                            End If
                        End If
                    Next
                End If
                If pdbs IsNot Nothing Then
                    pdbs.RefreshData()
                End If
                ' Ends payment mode first; the current bill is then emptied and saved only when
                ' its ClearAfterPay flag is set, otherwise its products stay.
                MainInstance.BezahlenAbbruch()
                If MainInstance.currentRechnung.ClearAfterPay Then
                    MainInstance.currentRechnung.Products.Clear()
                    Dim bc As New BillControl(Me.GlobalDbConnection)
                    bc.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung)
                End If
                ' True tells the caller the products were booked.
                Me.DialogResult = True
                Me.Close()
            End If
        End If
    End Sub

    Private Sub ListView_CollectBills_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListView_CollectBills.SelectionChanged
        If Me.ListView_CollectBills.SelectedItems.Count = 1 Then
            Button1.IsEnabled = True
        Else
            Button1.IsEnabled = False
        End If
    End Sub

    Private Sub buttonMarkierteRechnungenLoeschen_Click(sender As Object, e As RoutedEventArgs) Handles buttonMarkierteRechnungenLoeschen.Click
        ' Each selected invoice is dropped by RID; the list is reloaded only once, after the loop,
        ' so SelectedItems is not changed while it is being iterated.
        For Each selected As Rechnung In ListView_CollectBills.SelectedItems
            cbc.dropCollectBill(selected.RID)
        Next
        Me.collectBills = cbc.getCollectBills()
        Me.ListView_CollectBills.ItemsSource = collectBills
        ListView_CollectBills.Items.Refresh()

    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        ' Cancel path: False reports that nothing was booked.
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
''' <summary>
''' Lists collective invoices so one can be opened as the current bill, with create and delete
''' working as in Sammelrechnungen but without products or stock changes.
''' </summary>
Public Class SammelrechnungenView

    Dim GlobalDbConnection As OdbcConnection
    Dim cbc As CollectBillControl
    Dim collectBills As New List(Of Rechnung)

    Public Sub New(DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
        Me.cbc = New CollectBillControl(Me.GlobalDbConnection)
    End Sub

    ''' <summary>
    ''' Same RID lookup over the last loaded list as in Sammelrechnungen.
    ''' </summary>
    Function ExistsSammelRechnung(RID As String) As Boolean
        For Each sammel In collectBills
            If (sammel.RID = RID) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.collectBills = cbc.getCollectBills()
        Me.ListView_CollectBills.ItemsSource = collectBills
    End Sub

    Private Sub buttonMarkierteRechnungenLoeschen_Click(sender As Object, e As RoutedEventArgs) Handles buttonMarkierteRechnungenLoeschen.Click
        ' Drops every selected invoice by RID and then reloads the list once.
        For Each selected As Rechnung In ListView_CollectBills.SelectedItems
            cbc.dropCollectBill(selected.RID)
        Next
        Me.collectBills = cbc.getCollectBills()
        Me.ListView_CollectBills.ItemsSource = collectBills
        ListView_CollectBills.Items.Refresh()

    End Sub

    Private Sub buttonNeuSammelrech_Click(sender As Object, e As RoutedEventArgs) Handles buttonNeuSammelrech.Click
        ' A blank answer does nothing; a name already used as an RID only shows a warning.
        Dim RName As String = Show_AdvancedInputBox("Name für neue Sammelrechnung", "Sammelrechnung 1")
        If RName <> "" Then
            If Not ExistsSammelRechnung(RName) Then
                Dim insertBill As New Rechnung(RName, New List(Of Produkt), True, MainInstance.GetNextRechnungsNummer(), "")
                cbc.insertNewCollectBill(insertBill)
                Me.collectBills = cbc.getCollectBills()
                Me.ListView_CollectBills.ItemsSource = collectBills
                ListView_CollectBills.Items.Refresh()
            Else
                Dim failureMsg As String = "Es existiert bereits eine Sammelrechnung mit dem Namen '" + RName + "'."
                MessageBox.Show(failureMsg, "'" + RName + "' existiert bereits", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the list runs this too; the Count = 1 check keeps a double-click with no
    ''' selection or several selected from doing anything.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click, ListView_CollectBills.MouseDoubleClick
        If Me.ListView_CollectBills.SelectedItems.Count = 1 Then
            ' The invoice is loaded fresh from the database by RID, not taken from the list item,
            ' and stored as the open bill of that name, which RechnungWechseln would otherwise keep.
            Dim r As Rechnung = cbc.getCollectBill(collectBills(Me.ListView_CollectBills.SelectedIndex).RID)
            Call New BillControl(GlobalDbConnection).insertBill(r)
            MainInstance.RechnungWechseln(r)
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Opening needs exactly one selected invoice, so the button is enabled only then.
    ''' </summary>
    Private Sub ListView_CollectBills_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListView_CollectBills.SelectionChanged
        If Me.ListView_CollectBills.SelectedItems.Count = 1 Then
            Button1.IsEnabled = True
        Else
            Button1.IsEnabled = False
        End If
    End Sub
End Class
