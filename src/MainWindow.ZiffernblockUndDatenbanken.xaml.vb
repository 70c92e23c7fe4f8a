' Event handlers for the main window's bill management, on-screen keypad, database windows and
' file import/export, all working on the shared current bill and the open database connection.
' Bill changes are made on currentRechnung in memory and then written back through bc.updateBill
' keyed by the bill ID. The keypad handlers branch on ziffernblock_mode, so one set of buttons
' edits the product input, confirms a bill switch or enters the amount paid. Import and export
' pick between the live database and the in-memory lists depending on the storage setting and the
' connection state.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

    'Ziffernblock Modus
    'MODE = 0 -> Disabled
    'MODE = 1 -> Product ID Input
    'MODE = 2 -> Change Bill
    'MODE = 3 -> Paying Process

    Private Sub buttonRechnungEntfernen_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungEntfernen.Click
        ' The count comes from the database through bc rather than from the Rechnungen list, so
        ' the last stored bill can never be dropped this way.
        If bc.getBills("").Count = 1 Then
            MessageBox.Show("Es ist nur eine Rechnung vorhanden. Diese kann nicht gelöscht werden, da es immer mindestens eine aktive Rechnung geben muss.", "Rechnung kann nicht entfernt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If
        'Rechnungs-ID Löschkonflikte auflösen
        Old_Rechnungen.Add(currentRechnung)
        Rechnungen.Remove(currentRechnung)
        bc.dropBill(currentRechnung.RID)
        ZeigeRechnungsAuswahl()
    End Sub

    ''' <summary>
    ''' The ribbon header doubles as the state: it names the action the next click will take, so
    ''' while the header reads "nicht leeren" the bill currently clears after paying.
    ''' </summary>
    Private Sub buttonWarenkorbBeimBezahlenLeeren_Click(sender As Object, e As RoutedEventArgs) Handles buttonWarenkorbBeimBezahlenLeeren.Click
        ' The comparison is an exact string match with the literals assigned below, so changing
        ' either caption text without changing the other breaks the toggle.
        If buttonWarenkorbBeimBezahlenLeeren.Header.ToString.Equals("Warenkorb beim Bezahlen nicht leeren") Then
            'clear false
            currentRechnung.ClearAfterPay = False
            buttonWarenkorbBeimBezahlenLeeren.Header = "Warenkorb beim Bezahlen leeren"
        Else
            'clear true
            currentRechnung.ClearAfterPay = True
            buttonWarenkorbBeimBezahlenLeeren.Header = "Warenkorb beim Bezahlen nicht leeren"
        End If
        ' The flag is only kept in memory until this call writes the bill back under its unchanged
        ' ID.
        bc.updateBill(currentRechnung.RID, currentRechnung)
    End Sub

    ''' <summary>
    ''' Renames the current bill after checking that no other stored bill already uses the new name.
    ''' </summary>
    Private Sub buttonRechnungsnameAendern_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungsnameAendern.Click
        Dim old_id As String

        Dim AIB As New AdvancedInputBox
        ' The dialog starts prefilled with the current ID, but the answer is read afterwards from
        ' the shared AdvancedInputBox_Result field, not from this text box.
        AIB.TextBox_Eingabe.Text = currentRechnung.RID
        AIB.Label_Caption.Text = "Bitte geben Sie einen neuen Namen für die Rechnung ein."
        AIB.Owner = Me
        If AIB.ShowDialog = True Then
            If AdvancedInputBox_Result <> "" Then
                'Namenkonflikte auflösen
                If Not bc.getBill(AdvancedInputBox_Result) Is Nothing Then 'existiert namentlich schon eine rechnung?
                    MessageBox.Show("Eine Rechnung mit dem Namen '" & AdvancedInputBox_Result & "' existiert bereits.", "Rechnung konnte nicht umbenannt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                ' The old ID must be captured before RID is overwritten, because updateBill
                ' locates the stored record by the ID passed in and then saves the renamed object.
                old_id = currentRechnung.RID
                currentRechnung.RID = AdvancedInputBox_Result
                bc.updateBill(old_id, currentRechnung)

                ' The group box header and the bill list are not bound to RID, so both are updated
                ' by hand after the rename.
                GroupBox_Rechnung.Header = AdvancedInputBox_Result
                ListViewRechnungen.Items.Refresh()
                Exit Sub
            Else
                MessageBox.Show("Bitte geben Sie einen Namen für die neue Rechnung ein.", "Kein Rechnungsname eingegeben", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies a whole-number percentage discount directly to the price and name of the single
    ''' selected product line.
    ''' </summary>
    Private Sub buttonRabattArtikel_Click(sender As Object, e As RoutedEventArgs) Handles buttonRabattArtikel.Click, buttonRabattArtikel2.Click
        Dim Result As String

        If ListViewRechnung.SelectedItems.Count = 1 Then
            ' SelectedIndex is used as an index into Products, which relies on the list view
            ' showing the products in the same order as the collection.
            Dim P As Produkt = currentRechnung.Products(ListViewRechnung.SelectedIndex)
            Result = Show_AdvancedInputBox("Bitte geben Sie einen prozentualen Preisnachlass auf das Produkt '" & P.Name & "' (" & P.ID & ") ein.", "10")
            Dim PercentVal As Integer = 0

            ' Integer.TryParse accepts only whole numbers, so input such as "12.5" or an empty box
            ' leaves the product unchanged without any message.
            If Integer.TryParse(Result, PercentVal) = True Then
                ' Example: Preis 19.99 at 10 % gives 1.999, rounded to 2.00, so the new price is
                ' 17.99; Math.Round to two digits uses to-even rounding on exact midpoints.
                Dim RabattVal As Double = (P.Preis * PercentVal / 100)
                P.Preis = P.Preis - Math.Round(RabattVal, 2)
                ' The discount is written into the name, so discounting the same line twice
                ' appends a second suffix and compounds the price (17.99 at 10 % again becomes
                ' 16.19).
                P.Name = P.Name & " (" & Result & " % Rabatt)"

                RefreshOverAllPrice()
                AktualisiereRechnung()
                ' A local BillControl shadows the bc field here and writes the updated bill
                ' through MainInstance.
                Dim bc As New BillControl(GlobalDbConnection)
                bc.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If
    End Sub

    Private Sub buttonEditArtikel_Click(sender As Object, e As RoutedEventArgs) Handles buttonEditArtikel.Click, buttonEditArtikel2.Click
        If ListViewRechnung.SelectedItems.Count = 1 Then
            ' The MwStEdit dialog receives the product object itself, so any edits it makes are
            ' already on the bill when it returns True; only the totals, display and database
            ' still need updating.
            Dim p As Produkt = currentRechnung.Products(ListViewRechnung.SelectedIndex)
            Dim editDialog As New MwStEdit(p)
            editDialog.Owner = Me
            If editDialog.ShowDialog = True Then
                RefreshOverAllPrice()
                AktualisiereRechnung()
                Dim bc As New BillControl(GlobalDbConnection)
                bc.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung)
                MainInstance.ListViewRechnung.Items.Refresh()
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Detaches the customer from the current bill in the UI, in memory and in the database, then
    ''' undoes any automatic customer discounts.
    ''' </summary>
    Private Sub DeleteKundenzuordnung()
        Me.KundenzuordnungsGrid.Visibility = Visibility.Collapsed
        KundenzuordnungsGridTextBlock.Text = "[Kein Kunde zugeordnet]"
        currentCustomer = Nothing
        ' The customer reference is stored on the bill as an empty string rather than Nothing.
        currentRechnung.Kunde = ""
        bc.updateBill(currentRechnung.RID, currentRechnung)

        ' AutoRabDone marks that customer discounts were applied automatically; it is reset here
        ' so those discounts are not removed twice.
        If AutoRabDone Then
            'da durch das Wegnehmen der Kundenzuordnung die Auto-Rabatte verfallen,
            'müssen sie wieder in die normalen Rabatte geschoben werden
            DelAllKundenrabatt()
            AutoRabDone = False

            ' While the keypad is in its paying mode, the payment step is rerun with False so the
            ' payment view reflects the removed discounts before the amount due is recomputed.
            If ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
                Bezahlen(False)
            End If
            ' The amount due, its label and the change are refreshed in this order, because
            ' BerechneRueckgeld works from the new ZuZahlen.
            ZuZahlen = GetCurrentPrice()
            lbl_ZuZahlen.Text = FormatBetrag(ZuZahlen) & " " & My.Settings.Waehrung
            BerechneRueckgeld()
        End If
    End Sub

    Private Sub KundenzuordnungsgridButtonDelete_Click(sender As Object, e As RoutedEventArgs) Handles KundenzuordnungsgridButtonDelete.Click
        DeleteKundenzuordnung()
    End Sub


    Private Sub CreateGutschein()
        ' The voucher dialog is modal and its result is ignored; it gets the shared connection and
        ' 0 as its second argument.
        Dim ngs As New NewGutschein(GlobalDbConnection, 0)
        ngs.Owner = Me

        ngs.ShowDialog()
    End Sub
    Private Sub buttonNewGutschein_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewGutschein.Click
        CreateGutschein()
    End Sub


    Private Sub RechnungsnummerButtonRefresh_Click(sender As Object, e As RoutedEventArgs) Handles RechnungsnummerButtonRefresh.Click
        ' Assigning RNr is expected to raise RechnungsnummerChanged, which updates the label
        ' below; the bill is then saved under its current ID.
        currentRechnung.RNr = GetNextRechnungsNummer()
        bc.updateBill(currentRechnung.RID, currentRechnung)
    End Sub

    ''' <summary>
    ''' Because the handler is attached with Handles on currentRechnung, VB rewires it whenever
    ''' currentRechnung is assigned a different bill, so the label always follows the bill being
    ''' shown.
    ''' </summary>
    Private Sub currentRechnung_RechnungsnummerChanged() Handles currentRechnung.RechnungsnummerChanged
        TextBlock_Rechnungsnummer.Text = currentRechnung.RNr
    End Sub


    ''' <summary>
    ''' One handler serves all digit keys and the comma key; the caption of the pressed button is
    ''' the text that gets inserted.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click, ButtonKomma.Click, Button9.Click, Button8.Click, Button7.Click, Button6.Click, Button4.Click, Button5.Click, Button3.Click, Button2.Click, Button0.Click
        'definiert
        If ziffernblock_mode = Ziffernblock_Modus.Einkaufen Then
            Dim btn As Button = sender
            ' Setting SelectedText replaces any selected text at the caret, so a highlighted
            ' amount is overwritten instead of appended to.
            Me.TextBox_Eingabe.SelectedText = btn.Content.ToString
            TextBox_Eingabe.Focus()
            ' Focus must come before Select; the caret is then placed one position past the
            ' insertion start, which is just after the inserted character when the caption is a
            ' single character.
            TextBox_Eingabe.Select(TextBox_Eingabe.SelectionStart + 1, 0)
        ElseIf ziffernblock_mode = Ziffernblock_Modus.RechnungWechseln Then
            'nix
        ElseIf ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
            ' In paying mode the keys type into the amount-given box instead of the product input.
            Dim btn As Button = sender
            Me.txt_Gegeben.SelectedText = btn.Content.ToString
            txt_Gegeben.Focus()
            txt_Gegeben.Select(txt_Gegeben.SelectionStart + 1, 0)
        End If
    End Sub

    Private Sub ButtonMore_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMore.Click
        ButtonMore.ContextMenu.IsOpen = True
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        If ziffernblock_mode = Ziffernblock_Modus.Einkaufen Then
            Me.TextBox_Eingabe.Text = ""
        ElseIf ziffernblock_mode = Ziffernblock_Modus.RechnungWechseln Then
            'nix
        ElseIf ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
            ' The given amount resets to "0" and is fully selected, so the next keypad press
            ' replaces the zero rather than appending to it.
            Me.txt_Gegeben.Text = "0"
            Me.txt_Gegeben.SelectAll()
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As RoutedEventArgs) Handles ButtonOK.Click
        If ziffernblock_mode = Ziffernblock_Modus.Einkaufen Then
            ' The raw input text is processed first; Reset(False) then clears the input for the
            ' next entry.
            Einkaufen(TextBox_Eingabe.Text)
            Reset(False)
        ElseIf ziffernblock_mode = Ziffernblock_Modus.RechnungWechseln Then
            If ListViewRechnungen.SelectedItems.Count = 1 Then
                ' The selected list item is used only for its RID; the bill passed on is fetched
                ' again from the database, so the switch works on the stored state. Nothing
                ' happens unless exactly one bill is selected.
                RechnungWechseln(bc.getBill(CType(ListViewRechnungen.SelectedItem, Rechnung).RID))
            End If
        ElseIf ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
            BezahlenFertig()
        End If
    End Sub

    Private Sub ManualAdd_Click(sender As Object, e As RoutedEventArgs) Handles ManualAdd.Click
        ' Each of these shortcut buttons replaces the whole input with a one-character prefix and
        ' puts the caret after it, so anything already typed is discarded.
        TextBox_Eingabe.Text = "+"
        TextBox_Eingabe.Focus()
        TextBox_Eingabe.Select(1, 0)
    End Sub

    Private Sub ManualSub_Click(sender As Object, e As RoutedEventArgs) Handles ManualSub.Click
        TextBox_Eingabe.Text = "-"
        TextBox_Eingabe.Focus()
        TextBox_Eingabe.Select(1, 0)
    End Sub

    Private Sub MultiAdd_Click(sender As Object, e As RoutedEventArgs) Handles MultiAdd.Click
        Dim pc As New ProductControl(GlobalDbConnection)

        ' The multiplier is only appended when the whole current input is an existing product ID,
        ' which keeps the input in the form ID*count.
        If Not pc.getProduct(TextBox_Eingabe.Text) Is Nothing Then
            TextBox_Eingabe.Text &= "*"
            TextBox_Eingabe.Focus()
            ' The caret goes to the very end so the count is typed after the asterisk.
            TextBox_Eingabe.Select(TextBox_Eingabe.Text.Length, 0)
        Else
            MessageBox.Show("Bitte geben Sie zuerst eine gültige Produkt-ID, und dann den Multiplikationsbefehl ein." & Environment.NewLine & Environment.NewLine & "[Produkt-ID] * [Anzahl]", "Syntaxfehler", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
    End Sub

    Private Sub ManualRab_Click(sender As Object, e As RoutedEventArgs) Handles ManualRab.Click
        TextBox_Eingabe.Text = "/"
        TextBox_Eingabe.Focus()
        TextBox_Eingabe.Select(1, 0)
    End Sub

    Private Sub buttonDatabaseProduct_Click(sender As Object, e As RoutedEventArgs) Handles buttonDatabaseProduct.Click, buttonDatabaseProduct2.Click
        ' One window instance per database is kept in a field and reused; a new one is created
        ' only if none exists yet or the previous one reports it was closed.
        If pdbs Is Nothing OrElse pdbs.window_closed Then
            pdbs = New Database_Product(GlobalDbConnection)
            pdbs.Owner = Me
        End If
        ' Resetting WindowState restores the window if it was minimized, and Show brings it up
        ' when it is hidden; the tab is chosen after Show.
        pdbs.WindowState = WindowState.Normal
        pdbs.Show()
        pdbs.TabControl1.SelectedIndex = 0
        pdbs.ListViewProductDatabase.Focus()
    End Sub
    Private Sub buttonNewProduct_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewProduct.Click
        If pdbs Is Nothing OrElse pdbs.window_closed Then
            pdbs = New Database_Product(GlobalDbConnection)
            pdbs.Owner = Me
        End If
        pdbs.WindowState = WindowState.Normal
        pdbs.Show()
        ' Same reuse pattern as above, but opening on tab index 2 with focus on the ID text box.
        pdbs.TabControl1.SelectedIndex = 2
        pdbs.txt_id.Focus()
    End Sub

    Private Sub buttonDatabaseCustomer_Click(sender As Object, e As RoutedEventArgs) Handles buttonDatabaseCustomer.Click, buttonDatabaseCustomer2.Click
        ' Customer, ticket and voucher windows follow the same reuse-or-create pattern, opening on
        ' tab 0 for browsing and on tab 2 from the "new" buttons.
        If cdbs Is Nothing OrElse cdbs.window_closed Then
            cdbs = New Database_Customer(GlobalDbConnection)
            cdbs.Owner = Me
        End If
        cdbs.WindowState = WindowState.Normal
        cdbs.Show()
        cdbs.TabControl1.SelectedIndex = 0
        cdbs.ListViewCustomerDatabase.Focus()
    End Sub
    Private Sub buttonNewCustomer_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewCustomer.Click
        If cdbs Is Nothing OrElse cdbs.window_closed Then
            cdbs = New Database_Customer(GlobalDbConnection)
            cdbs.Owner = Me
        End If
        cdbs.WindowState = WindowState.Normal
        cdbs.Show()
        cdbs.TabControl1.SelectedIndex = 2
        cdbs.ListViewCustomerDatabase.Focus()
    End Sub

    Private Sub buttonDatabaseTicket_Click(sender As Object, e As RoutedEventArgs) Handles buttonDatabaseTicket.Click, buttonDatabaseTicket2.Click
        If tdbs Is Nothing OrElse tdbs.window_closed Then
            tdbs = New Database_Ticket(GlobalDbConnection)
            tdbs.Owner = Me
        End If
        tdbs.WindowState = WindowState.Normal
        tdbs.Show()
        tdbs.TabControl1.SelectedIndex = 0
        tdbs.ListViewTicketDatabase.Focus()
    End Sub
    Private Sub buttonNewTicket_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewTicket.Click
        If tdbs Is Nothing OrElse tdbs.window_closed Then
            tdbs = New Database_Ticket(GlobalDbConnection)
            tdbs.Owner = Me
        End If
        tdbs.WindowState = WindowState.Normal
        tdbs.Show()
        tdbs.TabControl1.SelectedIndex = 2
        tdbs.ListViewTicketDatabase.Focus()
    End Sub

    Private Sub buttonDatabaseVoucher_Click(sender As Object, e As RoutedEventArgs) Handles buttonDatabaseVoucher.Click, buttonDatabaseVoucher2.Click
        If vdbs Is Nothing OrElse vdbs.window_closed Then
            vdbs = New Database_Voucher(GlobalDbConnection)
            vdbs.Owner = Me
        End If
        vdbs.WindowState = WindowState.Normal
        vdbs.Show()
        vdbs.TabControl1.SelectedIndex = 0
        vdbs.ListViewVoucherDatabase.Focus()
    End Sub
    Private Sub buttonNewVoucher_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewVoucher.Click
        If vdbs Is Nothing OrElse vdbs.window_closed Then
            vdbs = New Database_Voucher(GlobalDbConnection)
            vdbs.Owner = Me
        End If
        vdbs.WindowState = WindowState.Normal
        vdbs.Show()
        vdbs.TabControl1.SelectedIndex = 2
        vdbs.ListViewVoucherDatabase.Focus()
    End Sub

    Private Sub buttonSaveAllDatabases_Click(sender As Object, e As RoutedEventArgs) Handles buttonSaveAllDatabases.Click
        ' All databases are written to the working directory from the user settings.
        AutoSaveDatabases(My.Settings.WorkingDirectory)
    End Sub

    Private Sub buttonExportProduct_Click(sender As Object, e As RoutedEventArgs) Handles buttonExportProduct.Click
        Dim dialog As New Forms.SaveFileDialog
        dialog.Filter = "Produktdatenbank|" & "*.cdp2" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' Data comes from the live database only when database storage is enabled and the
            ' connection exists and is open; otherwise the in-memory list is exported.
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim pc As New ProductControl(GlobalDbConnection)
                SaveProductDatabase(dialog.FileName, pc.getProducts(""))
            Else
                SaveProductDatabase(dialog.FileName, ProductDatabase)
            End If
        End If
    End Sub
    Private Sub buttonImportProduct_Click(sender As Object, e As RoutedEventArgs) Handles buttonImportProduct.Click
        Dim dialog As New Forms.OpenFileDialog
        dialog.Filter = "CheckoutDesk-Produktdatenbank|" & "*.cdp2;*.cdp;*.cddb" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' In database mode the file is loaded with True into a fresh empty list and each entry
            ' is inserted one by one, so there is no keep-or-merge prompt in this mode.
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim pr As New List(Of Produkt)
                LoadProductDatabase(dialog.FileName, True, pr)
                Dim pc As New ProductControl(GlobalDbConnection)
                For Each p In pr
                    pc.insertProduct(p)
                Next
            Else
                ' From the prompt, Yes means keep and merge and passes False to the loader, while
                ' No passes True, which loads without keeping the current list.
                If MessageBox.Show("Möchten Sie die aktuellen Daten behalten?" & Environment.NewLine & "(Wenn Sie auf JA klicken, werden die Datenbanken zusammengeführt.)", "Aktuelle Daten behalten und zusammenführen?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    LoadProductDatabase(dialog.FileName, False, ProductDatabase)
                Else
                    LoadProductDatabase(dialog.FileName, True, ProductDatabase)
                End If
            End If
            ' The product window is refreshed only if one has been created; otherwise it loads
            ' fresh data when first opened.
            If Not pdbs Is Nothing Then 'aktualisiere Listanzeigen
                pdbs.RefreshData()
                pdbs.AktualisiereEditCombobox()
                pdbs.AktualisiereAnzahl()
            End If
        End If
    End Sub

    Private Sub buttonExportKunde_Click(sender As Object, e As RoutedEventArgs) Handles buttonExportKunde.Click
        Dim dialog As New Forms.SaveFileDialog
        dialog.Filter = "Kundendatenbank|" & "*.cdc2" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim cc As New CustomerControl(GlobalDbConnection)
                SaveCustomerDatabase(dialog.FileName, cc.getCustomers(""))
            Else
                SaveCustomerDatabase(dialog.FileName, CustomerDatabase)
            End If
        End If
    End Sub
    Private Sub buttonImportKunde_Click(sender As Object, e As RoutedEventArgs) Handles buttonImportKunde.Click
        Dim dialog As New Forms.OpenFileDialog
        dialog.Filter = "Kundendatenbank|" & "*.cdc2;*.cdc" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' Same two storage paths as the product import, using customer lists and
            ' CustomerControl.
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim cr As New List(Of Kunde)
                LoadCustomerDatabase(dialog.FileName, True, cr)
                Dim cc As New CustomerControl(GlobalDbConnection)
                For Each c In cr
                    cc.insertCustomer(c)
                Next
            Else
                If MessageBox.Show("Möchten Sie die aktuellen Daten behalten?" & Environment.NewLine & "(Wenn Sie auf JA klicken, werden die Datenbanken zusammengeführt.)", "Aktuelle Daten behalten und zusammenführen?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    LoadCustomerDatabase(dialog.FileName, False, CustomerDatabase)
                Else
                    LoadCustomerDatabase(dialog.FileName, True, CustomerDatabase)
                End If
            End If
            If Not cdbs Is Nothing Then 'aktualisiere Listanzeigen
                cdbs.RefreshData()
                cdbs.AktualisiereEditCombobox()
                cdbs.AktualisiereAnzahl()
            End If
        End If
    End Sub

    Private Sub buttonExportTicket_Click(sender As Object, e As RoutedEventArgs) Handles buttonExportTicket.Click
        Dim dialog As New Forms.SaveFileDialog
        dialog.Filter = "Ticketdatenbank|" & "*.cdt" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim tc As New TicketControl(GlobalDbConnection)
                SaveTicketDatabase(dialog.FileName, tc.getTickets(""))
            Else
                SaveTicketDatabase(dialog.FileName, TicketDatabase)
            End If
        End If
    End Sub

    Private Sub buttonImportTicket_Click(sender As Object, e As RoutedEventArgs) Handles buttonImportTicket.Click
        Dim dialog As New Forms.OpenFileDialog
        dialog.Filter = "Ticketdatenbank|" & "*.cdt" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' Same two storage paths as the product import, using tickets and TicketControl.
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim tr As New List(Of Ticket)
                LoadTicketDatabase(dialog.FileName, True, tr)
                Dim tc As New TicketControl(GlobalDbConnection)
                For Each t In tr
                    tc.insertTicket(t)
                Next
            Else
                If MessageBox.Show("Möchten Sie die aktuellen Daten behalten?" & Environment.NewLine & "(Wenn Sie auf JA klicken, werden die Datenbanken zusammengeführt.)", "Aktuelle Daten behalten und zusammenführen?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    LoadTicketDatabase(dialog.FileName, False, TicketDatabase)
                Else
                    LoadTicketDatabase(dialog.FileName, True, TicketDatabase)
                End If
            End If
            ' The ticket window refreshes its customer combo box first, before counts, data and
            ' the edit combo box.
            If Not tdbs Is Nothing Then 'aktualisiere Listanzeigen
                tdbs.AktualisiereCustomerCombobox()
                tdbs.AktualisiereAnzahl()
                tdbs.RefreshData()
                tdbs.AktualisiereEditCombobox()
            End If
        End If
    End Sub

    Private Sub buttonExportVoucher_Click(sender As Object, e As RoutedEventArgs) Handles buttonExportVoucher.Click
        Dim dialog As New Forms.SaveFileDialog
        dialog.Filter = "Gutscheindatenbank|" & "*.cdv" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim vc As New VoucherControl(GlobalDbConnection)
                SaveVoucherDatabase(dialog.FileName, vc.getVouchers(""))
            Else
                SaveVoucherDatabase(dialog.FileName, VoucherDatabase)
            End If
        End If
    End Sub
    Private Sub buttonImportVoucher_Click(sender As Object, e As RoutedEventArgs) Handles buttonImportVoucher.Click
        Dim dialog As New Forms.OpenFileDialog
        dialog.Filter = "Gutscheindatenbank|" & "*.cdv" & "|Comma Separated Values (Excel)|" & "*.csv"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' Same two storage paths as the product import, using vouchers and VoucherControl.
            If My.Settings.storage_method_db AndAlso Not GlobalDbConnection Is Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim vr As New List(Of Gutschein)
                LoadVoucherDatabase(dialog.FileName, True, vr)
                Dim vc As New VoucherControl(GlobalDbConnection)
                For Each v In vr
                    vc.insertVoucher(v)
                Next
            Else
                If MessageBox.Show("Möchten Sie die aktuellen Daten behalten?" & Environment.NewLine & "(Wenn Sie auf JA klicken, werden die Datenbanken zusammengeführt.)", "Aktuelle Daten behalten und zusammenführen?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    LoadVoucherDatabase(dialog.FileName, False, VoucherDatabase)
                Else
                    LoadVoucherDatabase(dialog.FileName, True, VoucherDatabase)
                End If
            End If
            If Not vdbs Is Nothing Then 'aktualisiere Listanzeigen
                vdbs.RefreshData()
                vdbs.AktualisiereEditCombobox()
                vdbs.AktualisiereCustomerCombobox()
                vdbs.AktualisiereAnzahl()
            End If
        End If
    End Sub


    Private Sub buttonRechnungSpeichern_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungSpeichern.Click
        Dim dialog As New Forms.SaveFileDialog
        dialog.Filter = "Rechnung|" & "*.cdr"
        ' The suggested file name is the bill ID; only the products and the bill number are passed
        ' to SaveRechnung.
        dialog.FileName = currentRechnung.RID
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            SaveRechnung(currentRechnung.Products, dialog.FileName, currentRechnung.RNr)
        End If
    End Sub
    Private Sub buttonGespeicherterechnungLaden_Click(sender As Object, e As RoutedEventArgs) Handles buttonGespeicherterechnungLaden.Click
        Dim dialog As New Forms.OpenFileDialog()
        dialog.Filter = "Rechnung|" & "*.cdr"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' After the file is loaded, SpeichereHinzugefuegteRechnung is called before the bill
            ' list view is refreshed.
            LoadRechnung(dialog.FileName)
            SpeichereHinzugefuegteRechnung()
            ListViewRechnungen.Items.Refresh()
        End If
    End Sub


    Private Sub buttonTischExport_Click(sender As Object, e As RoutedEventArgs) Handles buttonTischExport.Click
        Dim dialog As New Forms.SaveFileDialog
        dialog.Filter = "Tischübersicht|" & "*.cdtbl"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            ' Tables are always read through the database connection here, with no check of the
            ' storage setting.
            Dim tc As New TableviewControl(GlobalDbConnection)
            SaveTischuebersicht(dialog.FileName, tc.getTables)
        End If
    End Sub
    Private Sub buttonTischImport_Click(sender As Object, e As RoutedEventArgs) Handles buttonTischImport.Click
        Dim dialog As New Forms.OpenFileDialog
        dialog.Filter = "Tischübersicht|" & "*.cdtbl"
        If dialog.ShowDialog = Forms.DialogResult.OK Then
            Dim tc As New TableviewControl(GlobalDbConnection)
            Dim tr As New List(Of TischuebersichtItem)
            ' The file is read completely into a list before dropAll runs, so stored tables are
            ' deleted only after loading has returned.
            LoadTischuebersicht(dialog.FileName, tr)
            tc.dropAll()
            For Each t In tr
                tc.insertTable(t)
            Next
            ' The table overview is rebuilt once, after all imported tables have been inserted.
            AktualisiereTischuebersicht()
        End If
    End Sub

End Class
