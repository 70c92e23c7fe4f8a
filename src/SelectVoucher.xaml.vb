' Lets the user pick a voucher and redeem it against the bill currently open in MainInstance. The
' constructor loads all vouchers once into db, Window_Loaded binds SearchResult, and typing
' refilters SearchResult in place. Double click, OK, or Enter with text the voucher lookup
' resolves all lead to Execute. Execute compares the voucher balance with MainInstance.ZuZahlen
' and chooses Einloesen for the whole balance or EinloesenPassend for just the amount due. Both
' write a negative product line to the bill and the new balance to the voucher, reload the bill
' into the main window, refresh vdbs when it is set, and close with DialogResult True.
Imports System.Data.Odbc
Imports System
Imports updateSystemDotNet
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls


Class SelectVoucher
    ' Erstelle eine Liste für die Suchergebnisse
    Private SearchResult As New List(Of Gutschein)

    ' Erstelle einen Datenbankclient
    Dim db As List(Of Gutschein)
    Dim GlobalDbConnection As OdbcConnection
    Dim vc As VoucherControl
    Dim bc As BillControl

#Region "VoucherDatabase"


    Public Sub New(DbConnection As OdbcConnection)
        'Das Datenbankfenster
        InitializeComponent()
        GlobalDbConnection = DbConnection
        vc = New VoucherControl(GlobalDbConnection)
        bc = New BillControl(GlobalDbConnection)
        ' Snapshot for the window's life; searching filters this list and never queries the
        ' database again.
        db = vc.getVouchers("")
    End Sub

    ''' <summary>
    ''' Same in-place filter as for customers, over five voucher fields; an empty term matches every
    ''' voucher.
    ''' </summary>
    Private Sub Suche(Suchbegriff As String)
        SearchResult.Clear()
        For Each b As Gutschein In db
            If b.VID.ToUpper.Contains(Suchbegriff.ToUpper) Or
                 b.vonKunde.ToUpper.Contains(Suchbegriff.ToUpper) Or
                 b.fuerKunde.ToUpper.Contains(Suchbegriff.ToUpper) Or
                 b.ausgestellt.ToUpper.Contains(Suchbegriff.ToUpper) Or
                 b.eingeloest.ToUpper.Contains(Suchbegriff.ToUpper) Then
                SearchResult.Add(b)
            End If
        Next
        ' The bound List(Of T) gives no change notification, so the ListView is redrawn by hand.
        ListViewVoucherDatabase.Items.Refresh()
    End Sub

    Private Sub TextBox_SearchKeyword_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_SearchKeyword.KeyDown
        If e.Key = Key.Enter Then
            ' Enter skips the list and hands the voucher found for the typed text straight to
            ' Execute; on a miss the text is selected for retyping.
            Dim g As Gutschein = vc.getVoucher(TextBox_SearchKeyword.Text)
            If Not g Is Nothing Then
                Execute(g)
            Else
                TextBox_SearchKeyword.SelectAll()
            End If
        End If
    End Sub

    Private Sub TextBox_SearchKeyword_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TextBox_SearchKeyword.TextChanged
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    ''' <summary>
    ''' A balance of exactly 0 is taken to mean the voucher was already redeemed, and only the
    ''' message is shown. Otherwise the balance is compared with MainInstance.ZuZahlen: when it does
    ''' not exceed what is due, the whole balance is booked. Example: balance 20 with 30 due goes to
    ''' Einloesen and books -20.
    ''' </summary>
    Private Sub Execute(v As Gutschein)
        ' Prüfen ob Guthaben vorhanden ist
        If v.Betrag <> 0 Then
            ' Prüfen ob Bestellung bezahlt werden kann
            Dim Betrag As Double = 0
            ' A balance above what is due lets the user pay out the surplus. Example: balance 50
            ' with 30 due gives Betrag 20 in the question; Yes books all 50 through Einloesen, and
            ' No books only 30 through EinloesenPassend and leaves 20 on the voucher.
            If v.Betrag > MainInstance.ZuZahlen Then
                ' Unter Umständen möchte der Kunde den Restbetrag auszahlen
                ' Prüfen ob der ZuZahlen-Betrag überhaupt schon mit Gutschein gezahlt werden kann
                If MainInstance.ZuZahlen < 0 Then
                    ' A negative amount due is treated as nothing left to pay, so the whole
                    ' balance is offered as the payout.
                    Betrag = v.Betrag
                Else
                    ' Der Gutschein ist höher als der Betrag den es zu zahlen gibt
                    Betrag = v.Betrag - MainInstance.ZuZahlen
                End If
                ' No is the default result, so confirming without choosing keeps the voucher
                ' balance.
                If MessageBox.Show("Möchten Sie den Restbetrag in Höhe von " + FormatBetrag(Betrag) + My.Settings.Waehrung + " auszahlen?", "Restbetrag auszahlen?", MessageBoxButton.YesNo,
                    MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
                    Einloesen(v)
                Else
                    ' With a negative amount due, declining the payout books nothing, yet the
                    ' window still closes with DialogResult True.
                    If MainInstance.ZuZahlen < 0 Then
                        DialogResult = True
                        Me.Close()
                    Else
                        EinloesenPassend(v)
                    End If
                End If
            Else
                ' Der Betrag des Gutscheins reicht zum Bezahlen aus
                Einloesen(v)
            End If
        Else
            MessageBox.Show("Der ausgewählte Gutschein wurde bereits am '" + v.eingeloest + "' eingelöst.", "Der Gutschein wurde bereits eingelöst", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    Private Sub ListViewVoucherDatabase_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListViewVoucherDatabase.MouseDoubleClick
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            ' SelectedIndex indexes SearchResult directly; this holds because SearchResult is the
            ' ListView's ItemsSource, so row order matches list order.
            Execute(SearchResult(ListViewVoucherDatabase.SelectedIndex))
        End If
    End Sub

    Private Sub ListViewVoucherDatabase_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListViewVoucherDatabase.SelectionChanged
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            Button_OK.IsEnabled = True
        Else
            Button_OK.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Makes the given bill the current one in the main window, rebinds its product list, shows its
    ''' number and lets the main window recompute its totals. Callers pass the bill freshly read
    ''' back from the database.
    ''' </summary>
    Private Sub RefreshBill(Rechnung As Rechnung)
        'Rechnung aktualisieren
        MainInstance.currentRechnung = Rechnung
        'Produktliste aktualisieren und Verkaufsmenge anzeigen
        MainInstance.ListViewRechnung.ItemsSource = MainInstance.currentRechnung.Products
        MainInstance.ListViewRechnung.Items.Refresh()

        'Rechnungsnummer anzeigen
        MainInstance.TextBlock_Rechnungsnummer.Text = MainInstance.currentRechnung.RNr

        'Summe aktualisieren
        MainInstance.AktualisiereRechnung()
        MainInstance.refreshSum()
    End Sub

    ''' <summary>
    ''' Books the whole balance as a negative line. The rest shown on it is 0, or the whole balance
    ''' for a voucher marked infinitely, which keeps it.
    ''' </summary>
    Private Sub Einloesen(gutschein As Gutschein)
        Dim Guthaben As Double
        ' Produkt hinzufügen
        Dim l As List(Of Produkt) = MainInstance.currentRechnung.Products
        ' l is the same list object as currentRechnung.Products, so the line is also added to the
        ' in-memory bill. Example: a 50 voucher books -50.
        l.Add(New Produkt("GUTSCHEIN", "Eingelöster Gutschein", -gutschein.Betrag, "ID: " + gutschein.VID + " | Rest: " + FormatBetrag(If(gutschein.infinitely, gutschein.Betrag, 0)) + My.Settings.Waehrung, "0", "/", "Images\Daten\voucher.png", False, 0))
        ' The bill is stored under its RID with the extended product list and its other fields
        ' taken unchanged from the current bill.
        bc.updateBill(MainInstance.currentRechnung.RID, New Rechnung(MainInstance.currentRechnung.RID, l, MainInstance.currentRechnung.ClearAfterPay, MainInstance.currentRechnung.RNr, MainInstance.currentRechnung.Kunde))

        If Not gutschein.infinitely Then
            Guthaben = 0
        Else
            Guthaben = gutschein.Betrag
        End If
        ' Saves the new balance stamped with the current time; the bill was written first, so both
        ' records have changed before the main window reloads the bill.
        vc.updateVoucher(gutschein.VID, New Gutschein(gutschein.VID, Guthaben, gutschein.vonKunde, gutschein.fuerKunde, gutschein.ausgestellt, Date.Now.ToString, gutschein.infinitely))
        'update Bill
        RefreshBill(bc.getBill(MainInstance.currentRechnung.RID))
        ' Reloads the voucher list of vdbs and redraws its search list when it is set.
        If Not vdbs Is Nothing Then
            vdbs.RefreshData()
            vdbs.ListViewVoucherDatabaseSearch.Items.Refresh()
        End If
        ' Signals to the caller that the redemption went through.
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub EinloesenPassend(gutschein As Gutschein)
        ' Restbetrag berechnen
        Dim Guthaben As Double
        ' Example: balance 50 with 30 due leaves 20 on an ordinary voucher, while a voucher marked
        ' infinitely keeps all 50.
        If Not gutschein.infinitely Then
            Guthaben = gutschein.Betrag - MainInstance.ZuZahlen
        Else
            Guthaben = gutschein.Betrag
        End If

        ' Here the voucher is written before the bill, the reverse of the order in Einloesen.
        vc.updateVoucher(gutschein.VID, New Gutschein(gutschein.VID, Guthaben, gutschein.vonKunde, gutschein.fuerKunde, gutschein.ausgestellt, Date.Now.ToString, gutschein.infinitely))

        ' Produkt hinzufügen
        Dim l As List(Of Produkt) = MainInstance.currentRechnung.Products
        ' The booked line equals the amount due, -30 in the example, and its text shows the
        ' remaining balance. ZuZahlen is read here, before RefreshBill replaces the current bill.
        l.Add(New Produkt("GUTSCHEIN", "Eingelöster Gutschein", -MainInstance.ZuZahlen, "ID: " + gutschein.VID + " | Rest: " + FormatBetrag(Guthaben) + My.Settings.Waehrung, "0", "/", "Images\Daten\voucher.png", False, 0))
        bc.updateBill(MainInstance.currentRechnung.RID, New Rechnung(MainInstance.currentRechnung.RID, l, MainInstance.currentRechnung.ClearAfterPay, MainInstance.currentRechnung.RNr, MainInstance.currentRechnung.Kunde))

        'update Bill
        RefreshBill(bc.getBill(MainInstance.currentRechnung.RID))
        ' Same optional refresh of vdbs as after a full redemption.
        If Not vdbs Is Nothing Then
            vdbs.RefreshData()
            vdbs.ListViewVoucherDatabaseSearch.Items.Refresh()
        End If
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_OK.Click
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            ' Uses the same index mapping into SearchResult as the double click.
            Execute(SearchResult(ListViewVoucherDatabase.SelectedIndex))
        End If
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Cancel.Click
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub SelectVoucher_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.Escape Then
            DialogResult = False
            Me.Close()
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Das Datenbankfenster mit allen Einträgen füllen
        For Each b As Gutschein In db
            SearchResult.Add(b)
        Next
        ListViewVoucherDatabase.ItemsSource = SearchResult
        ' Appends the configured currency to the balance column header.
        Me.Column_Price.Text = "Guthaben " + My.Settings.Waehrung
    End Sub

#End Region


End Class
