Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "Bezahlen"
    ''' <summary>
    ''' One handler serves the three payment buttons. It stores the choice in payed_method, and
    ''' BezahlBeleg passes that value into every receipt it builds. A receipt built before any
    ''' button is pressed carries whatever payed_method already held.
    ''' </summary>
    Private Sub buttonZahlungsart_Click(sender As Object, e As RoutedEventArgs) Handles buttonBar.Click, buttonUnbar.Click, buttonOnline.Click
        If sender Is buttonBar Then
            payed_method = Bezahlmethode.Bar
        ElseIf sender Is buttonUnbar Then
            payed_method = Bezahlmethode.Unbar
        Else
            ' Any sender that is neither buttonBar nor buttonUnbar lands here. A further button
            ' wired to this handler would therefore record Online.
            payed_method = Bezahlmethode.Online
        End If
    End Sub

    Private Sub txt_Gegeben_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_Gegeben.KeyDown
        ' Only Enter completes the payment. Every other key reaches the text box as normal input.
        If e.Key = Key.Enter Then
            BezahlenFertig()
        End If
    End Sub

    ''' <summary>
    ''' The XAML's text "0" arrives while the window is still being built, so only the payment
    ''' (mode 3) works the change out.
    ''' </summary>
    Private Sub txt_Gegeben_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txt_Gegeben.TextChanged
        If ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
            BerechneRueckgeld()
        End If
    End Sub

    ''' <summary>
    ''' BezahlDetails writes the amount given back into txt_Gegeben when it closes.
    ''' </summary>
    Private Sub buttonBezahlenDetails_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenDetails.Click
        Dim bd As New BezahlDetails
        bd.Owner = Me
        bd.ZuZahlen = ZuZahlen
        ' If the box is empty or holds no number, TryParse writes 0 back into bd.Gegeben. The
        ' dialog then opens with nothing given against ZuZahlen.
        Double.TryParse(txt_Gegeben.Text, bd.Gegeben)
        bd.ShowDialog()
    End Sub

    ''' <summary>
    ''' Der Geldumrechner mit dem zu zahlenden Betrag.
    ''' </summary>
    Private Sub buttonBezahlenUmrechnen_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenUmrechnen.Click
        ' The converter's own handler runs first, so gu holds an open Geldumrechner, newly created
        ' or reused, before the next line writes into it.
        buttonUmrechner_Click(sender, e)
        ' The amount due overwrites whatever the converter already held. FormatBetrag gives it the
        ' same format as the other amount displays.
        gu.TextBox_Betrag.Text = FormatBetrag(ZuZahlen)
    End Sub

    Private Sub buttonGutschein_Click(sender As Object, e As RoutedEventArgs) Handles buttonGutschein.Click
        Dim u As New SelectVoucher(GlobalDbConnection)
        u.Owner = Me
        u.ShowDialog()
    End Sub

    ''' <summary>
    ''' Bucht den Verkauf auf eine Sammelrechnung, statt ihn zu bezahlen.
    ''' </summary>
    Private Sub buttonBezahlenSammelrechnung_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenSammelrechnung.Click
        ' The dialog gets the current bill's product list and the shared connection. It books the
        ' sale onto a collective bill instead of taking payment.
        Dim sr As New Sammelrechnungen(currentRechnung.Products, GlobalDbConnection)
        sr.Owner = Me
        ' The window may have emptied the bill (ClearAfterPay).
        If sr.ShowDialog() = True Then
            ' Only a True result reloads the bill. After a cancel the view stays unchanged.
            AktualisiereRechnung()
        End If
    End Sub

    Private Sub buttonBezahlenechnungZuKunde_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenechnungZuKunde.Click
        ' The only difference between this button and buttonRechnungZuKunde is the argument: True
        ' here, False there.
        SetCustomer(True)
    End Sub
#End Region

#Region "Bon"
    ''' <summary>
    ''' Der Beleg der aktuellen Rechnung im Bezahlvorgang. Der Lieferschein geht an den Kunden des
    ''' Lieferscheines, wenn einer gewählt ist, sonst an den des Warenkorbes.
    ''' </summary>
    Private Function BezahlBeleg(ByVal typ As PrintBill.BillType, Optional ByVal force As PrintBill.ForcePrintType = PrintBill.ForcePrintType.UseDefaults) As PrintBill
        ' For an invoice, currentLieferscheinCustomer is ignored even when it is set. For a
        ' delivery note with none chosen, currentCustomer is used, as for an invoice.
        Dim k As Kunde = If(typ = PrintBill.BillType.Lieferschein AndAlso currentLieferscheinCustomer IsNot Nothing, currentLieferscheinCustomer, currentCustomer)
        ' Date.Now, ZuZahlen, additionalText and payed_method are all read at the moment of the
        ' click. Each print or preview therefore reflects the state at that instant.
        Return New PrintBill(currentRechnung, k, ZuZahlen, additionalText, typ, payed_method, Date.Now, force)
    End Function

    Private Sub buttonBezahlenBonDrucken_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenBonDrucken.Click
        ' UseDefaults leaves the choice of printer to PrintBill. The next two handlers force the
        ' Windows printer or the direct printer instead.
        BezahlBeleg(PrintBill.BillType.Rechnung).PrintBon()
    End Sub

    Private Sub buttonBezahlenBonDruckenWindowsDrucker_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenBonDruckenWindowsDrucker.Click
        BezahlBeleg(PrintBill.BillType.Rechnung, PrintBill.ForcePrintType.WindowsPrinter).PrintBon()
    End Sub

    Private Sub buttonBezahlenBonDruckenDirektdruck_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenBonDruckenDirektdruck.Click
        BezahlBeleg(PrintBill.BillType.Rechnung, PrintBill.ForcePrintType.DirectPrinter).PrintBon()
    End Sub

    Private Sub buttonBezahlenBonVorschau_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenBonVorschau.Click, buttonBezahlenBonVorschauKundenbeleg.Click
        ' Both preview buttons show the same invoice preview. The customer-copy button builds no
        ' separate document.
        BezahlBeleg(PrintBill.BillType.Rechnung).ShowPreview()
    End Sub

    Private Sub buttonBezahlenBonVorschauLieferschein_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenBonVorschauLieferschein.Click
        BezahlBeleg(PrintBill.BillType.Lieferschein).ShowPreview()
    End Sub

    Private Sub buttonLieferschein_Click(sender As Object, e As RoutedEventArgs) Handles buttonLieferschein.Click, buttonLieferschein2.Click
        ' Without a chosen delivery customer, the note goes to the customer of the shopping cart.
        BezahlBeleg(PrintBill.BillType.Lieferschein).PrintBon()
    End Sub

    ''' <summary>
    ''' Wählt den Kunden des Lieferscheines und druckt den Lieferschein.
    ''' </summary>
    Private Sub buttonLieferscheinZuKunde_Click(sender As Object, e As RoutedEventArgs) Handles buttonLieferscheinZuKunde.Click
        Dim sc As New SelectCustomer(GlobalDbConnection)
        sc.Owner = Me
        If sc.ShowDialog() = True Then
            ' The chosen customer stays set after printing. Later delivery notes and their
            ' previews from other buttons also use this customer until another one is picked.
            currentLieferscheinCustomer = KundeWaehlenResult
            ' Printing follows only a confirmed selection. Cancelling the dialog prints nothing
            ' and keeps the earlier delivery customer.
            BezahlBeleg(PrintBill.BillType.Lieferschein).PrintBon()
        End If
    End Sub

    ''' <summary>
    ''' AdditionalBonText sets additionalText and additionalText_original itself.
    ''' </summary>
    Private Sub buttonBezahlenBonConfigText_Click(sender As Object, e As RoutedEventArgs) Handles buttonBezahlenBonConfigText.Click
        ' The dialog starts from additionalText_original rather than additionalText, so it edits
        ' the stored base text and not the text currently in use.
        Dim abt As New AdditionalBonText(additionalText_original)
        abt.Owner = Me
        abt.ShowDialog()
    End Sub
#End Region

#Region "Rechnungen"
    Private Sub buttonRechnungZuKunde_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungZuKunde.Click
        SetCustomer(False)
    End Sub

    Private Sub buttonRetoure_Click(sender As Object, e As RoutedEventArgs) Handles buttonRetoure.Click
        Dim ret As New Retoure(GlobalDbConnection)
        ret.Owner = Me
        ret.ShowDialog()
    End Sub

    ''' <summary>
    ''' Öffnet eine Sammelrechnung als aktuelle Rechnung.
    ''' </summary>
    Private Sub buttonSammelRechnung_Click(sender As Object, e As RoutedEventArgs) Handles buttonSammelRechnung.Click
        Dim srv As New SammelrechnungenView(GlobalDbConnection)
        srv.Owner = Me
        srv.ShowDialog()
    End Sub
#End Region

End Class
