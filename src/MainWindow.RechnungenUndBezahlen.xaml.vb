Imports System.Windows
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "Laden"
    ''' <summary>
    ''' Stellt den Kundenmonitor so ein, wie ihn die Einstellungen verlangen: seine Sperre, die
    ''' ExitProgram gespeichert hat, und seinen Hintergrund: die Farbe, oder, wenn gesetzt, das Bild.
    ''' </summary>
    Private Sub LoadSettings()
        If My.Settings.Km_Locked Then
            km.Lock(True)
        End If
        If My.Settings.Km_Color_Active Then
            km.Grid_Main.Background = New SolidColorBrush(Color.FromArgb(My.Settings.KM_Color_A, My.Settings.KM_Color_R, My.Settings.KM_Color_G, My.Settings.KM_Color_B))
        End If
        If My.Settings.Km_Graphic_Active AndAlso IO.File.Exists(My.Settings.Km_Image) Then
            km.Grid_Main.Background = New ImageBrush(New Imaging.BitmapImage(New Uri(My.Settings.Km_Image)))
        End If
    End Sub

    ''' <summary>
    ''' Zeigt den Registrierungsstand aus HKEY_CURRENT_USER\Software\CheckoutDesk (Registration,
    ''' Line1, Line2) im Backstage.
    ''' </summary>
    Public Sub CheckRegistration()
        Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")
        ' register writes True and RegConfigNew the text "True" or "False"; CBool reads both.
        If CBool(key.GetValue("Registration", False)) Then
            lbl_RegistState.Header = "Produkt ist registriert"
            lbl_Regist1.Text = key.GetValue("Line1", "").ToString
            lbl_Regsit2.Text = key.GetValue("Line2", "").ToString
            lbl_Regist1.Visibility = Visibility.Visible
            lbl_Regsit2.Visibility = Visibility.Visible
            buttonRegistrieren.Visibility = Visibility.Hidden
        Else
            lbl_RegistState.Header = "Produkt ist nicht registriert"
            lbl_Regist1.Visibility = Visibility.Collapsed
            lbl_Regsit2.Visibility = Visibility.Collapsed
            buttonRegistrieren.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' "Registrierung zurücksetzen": löscht die Registrierungsdaten, wie es das Zurücksetzen auf den
    ''' Werkszustand tut; danach lässt sich das Produkt neu registrieren.
    ''' </summary>
    Private Sub buttonResetRegistration_Click(sender As Object, e As RoutedEventArgs) Handles buttonResetRegistration.Click
        Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")
        For Each wert As String In {"Registration", "Line1", "Line2"}
            key.DeleteValue(wert, False)
        Next
        My.Settings.Registed = False
        My.Settings.Send_Regist = False
        My.Settings.Registed_SerialNo = ""
        My.Settings.Save()
        CheckRegistration()
    End Sub

    ''' <summary>
    ''' Windows vor Windows 7 (Version 6.1) bekommt den Hinweis auf ein veraltetes Betriebssystem.
    ''' </summary>
    Private Sub CheckOS()
        If Environment.OSVersion.Version < New Version(6, 1) Then
            RibbonGroup_OSWarn.Visibility = Visibility.Visible
            OSInfoBorder.Visibility = Visibility.Visible
        Else
            RibbonGroup_OSWarn.Visibility = Visibility.Collapsed
            OSInfoBorder.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Gibt jeder offenen Rechnung ohne Rechnungsnummer die nächste.
    ''' </summary>
    Private Sub CorrectMissingRnr()
        ' A copy: in file mode getBills is the list Rechnungen itself, which updateBill changes.
        For Each r As Rechnung In New List(Of Rechnung)(bc.getBills(""))
            If r.RNr = "" Then
                ' The current bill is its own object, so its number is set there.
                Dim b As Rechnung = If(currentRechnung IsNot Nothing AndAlso currentRechnung.RID = r.RID, currentRechnung, r)
                b.RNr = GetNextRechnungsNummer()
                bc.updateBill(b.RID, b)
            End If
        Next
    End Sub

    ''' <summary>
    ''' "Neu verbinden" steht im Menüband, solange die Datenbankverbindung nicht offen ist.
    ''' </summary>
    Private Sub DbConnStateChanged(ByVal state As ConnectionState)
        If state = ConnectionState.Open Then
            buttonDbReconnect.Visibility = Visibility.Collapsed
            ' The group stays while a chat or help message is shown.
            If buttonChat.Visibility = Visibility.Collapsed AndAlso buttonCustomerHelp.Visibility = Visibility.Collapsed Then
                RibbonGroup_NetMessages.Visibility = Visibility.Collapsed
            End If
        Else
            buttonDbReconnect.Visibility = Visibility.Visible
            RibbonGroup_NetMessages.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub DbConnStateChanged(ByVal sender As Object, ByVal e As StateChangeEventArgs)
        DbConnStateChanged(e.CurrentState)
    End Sub
#End Region

#Region "Rechnungen"
    ''' <summary>
    ''' Macht eine Rechnung zur aktuellen. Eine noch nicht gespeicherte (z.B. die Retoure) wird
    ''' dabei zu einer offenen Rechnung.
    ''' </summary>
    Public Sub RechnungWechseln(ByVal r As Rechnung)
        If ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
            BezahlenAbbruch()
        End If
        If bc.getBill(r.RID) Is Nothing Then
            bc.insertBill(r)
        End If
        currentRechnung = r
        ListViewRechnung.ItemsSource = r.Products
        TextBlock_Rechnungsnummer.Text = r.RNr
        If r.Kunde <> "" Then
            currentCustomer = New CustomerControl(GlobalDbConnection).getCustomer(r.Kunde)
        Else
            currentCustomer = Nothing
        End If
        ZeigeKundenzuordnung()
        ' The customer discount belongs to the bill, so the flag follows its lines.
        AutoRabDone = r.Products.Exists(Function(p) p.ID = "KUNDENRABATT")

        ziffernblock_mode = Ziffernblock_Modus.Einkaufen
        SetDisabledForRechnungsAuswahl(True)
        TabItemRechnung.IsSelected = True
        ListViewRechnungen.ItemsSource = bc.getBills("")
        AktualisiereRechnung()
        focuser2.Start()
    End Sub

    ''' <summary>
    ''' Zeigt die Liste der offenen Rechnungen; der Ziffernblock ist aus, bis eine gewählt ist.
    ''' </summary>
    Private Sub ZeigeRechnungsAuswahl()
        ziffernblock_mode = Ziffernblock_Modus.RechnungWechseln
        SetDisabledForRechnungsAuswahl(False)
        ListViewRechnungen.ItemsSource = bc.getBills("")
        ListViewRechnungen.Items.Refresh()
        TabItemRechnungWechseln.IsSelected = True
    End Sub

    Private Sub ZeigeKundenzuordnung()
        If currentCustomer IsNot Nothing Then
            KundenzuordnungsGridTextBlock.Text = currentCustomer.Vorname & " " & currentCustomer.Name & " (" & currentCustomer.ID & ")"
            KundenzuordnungsGrid.Visibility = Visibility.Visible
        Else
            KundenzuordnungsGridTextBlock.Text = "[Kein Kunde zugeordnet]"
            KundenzuordnungsGrid.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Ordnet der Rechnung einen Kunden aus SelectCustomer zu.
    ''' </summary>
    ''' <param name="Bezahlvorgang">True während des Bezahlvorgangs: die Summe wird dann mit dem
    ''' Kundenrabatt neu berechnet.</param>
    Private Sub SetCustomer(ByVal Bezahlvorgang As Boolean)
        Dim sc As New SelectCustomer(GlobalDbConnection)
        sc.Owner = Me
        If sc.ShowDialog() = True Then
            currentCustomer = KundeWaehlenResult
            currentRechnung.Kunde = currentCustomer.ID
            ZeigeKundenzuordnung()
            bc.updateBill(currentRechnung.RID, currentRechnung)
            If Bezahlvorgang Then
                Bezahlen(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entfernt die Kundenrabatte (AutoRab) von der aktuellen Rechnung.
    ''' </summary>
    Private Sub DelAllKundenrabatt()
        currentRechnung.Products.RemoveAll(Function(p) p.ID = "KUNDENRABATT")
        AktualisiereRechnung()
        bc.updateBill(currentRechnung.RID, currentRechnung)
    End Sub
#End Region

#Region "Tischübersicht und Schnellzugriff"
    ''' <summary>
    ''' Baut die Tischübersicht neu auf; ein Tisch öffnet die Rechnung seines Namens.
    ''' </summary>
    Private Sub AktualisiereTischuebersicht()
        TischuebersichtGrid.Children.Clear()
        For Each t As TischuebersichtItem In New TableviewControl(GlobalDbConnection).getTables
            Dim b As New TUButton(t.TID)
            Platziere(b, t.X, t.Y, t.Width, t.Height)
            AddHandler b.MainBtnClick, AddressOf Tisch_Click
            Verschiebbar(b)
            TischuebersichtGrid.Children.Add(b)
        Next
    End Sub

    ''' <summary>
    ''' Baut die Schnellzugriffstafel neu auf; eine Kachel gibt ihre Produkt-ID ein.
    ''' </summary>
    Public Sub AktualisiereSchnellzugriffe()
        Dim pc As New ProductControl(GlobalDbConnection)
        SchnellzugriffGrid.Children.Clear()
        For Each s As SchnellzugriffItem In New ProductShortcutControl(GlobalDbConnection).getProductShortcuts()
            Dim p As Produkt = pc.getProduct(s.PID)
            ' A tile whose product is gone, or that holds another command, shows its text.
            Dim b As SGButton = If(p Is Nothing, New SGButton(s.PID, s.PID, "", ""), New SGButton(p.ID, p.Name, p.Bild, FormatBetrag(p.Preis) & " " & My.Settings.Waehrung))
            Platziere(b, s.X, s.Y, s.Width, s.Height)
            AddHandler b.MainBtnClick, AddressOf Schnellzugriff_Click
            Verschiebbar(b)
            SchnellzugriffGrid.Children.Add(b)
        Next
    End Sub

    Private Sub Platziere(ByVal element As FrameworkElement, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
        element.HorizontalAlignment = HorizontalAlignment.Left
        element.VerticalAlignment = VerticalAlignment.Top
        element.Margin = New Thickness(X, Y, 0, 0)
        element.Width = Width
        element.Height = Height
    End Sub

    Private Sub Tisch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If tischuebersicht_mode <> 0 Then
            TischBearbeiten(sender)
            Exit Sub
        End If
        Dim tisch As String = CType(sender, TUButton)._Name
        Dim r As Rechnung = bc.getBill(tisch)
        If r Is Nothing Then
            r = New Rechnung(tisch, New List(Of Produkt), True, GetNextRechnungsNummer(), "")
        End If
        RechnungWechseln(r)
        TischuebersichtBeenden()
    End Sub

    Private Sub Schnellzugriff_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If schnellzugriff_mode <> 0 Then
            SchnellzugriffBearbeiten(sender)
            Exit Sub
        End If
        Einkaufen(CType(sender, SGButton)._ID)
    End Sub
#End Region

#Region "Cashdesk Komfortmodus"
    ''' <summary>
    ''' Das Fenster füllt ohne Rahmen seinen Bildschirm; der zweite Aufruf stellt Rahmen, Position
    ''' und Größe wieder her.
    ''' </summary>
    Private Sub toggleFullscreen()
        If Not locked Then
            last_Point = New Point(Left, Top)
            last_Size = New Size(Width, Height)
        End If
        GlobalModule.toggleFullscreen(Me, locked)
        If Not locked Then
            Left = last_Point.X
            Top = last_Point.Y
            Width = last_Size.Width
            Height = last_Size.Height
        End If
    End Sub
#End Region

#Region "Bezahlen"
    ''' <summary>
    ''' Beginnt den Bezahlvorgang (Ziffernblock-Modus 3) für die aktuelle Rechnung.
    ''' </summary>
    ''' <param name="Kundenrabatt">True gibt einem zugeordneten Kunden einmal den automatischen
    ''' Kundenrabatt (AutoRab, AutoRabProzent) als eigene Position.</param>
    Private Sub Bezahlen(ByVal Kundenrabatt As Boolean)
        If currentRechnung Is Nothing OrElse currentRechnung.Products.Count = 0 Then
            MessageBox.Show("Die Rechnung enthält keine Produkte.", "Bezahlen nicht möglich", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        If Kundenrabatt AndAlso My.Settings.AutoRab AndAlso currentCustomer IsNot Nothing AndAlso Not AutoRabDone Then
            ' Rounded to cents like the "/" discount; Erledigt keeps it out of the overview.
            Dim rabatt As Double = -Math.Round(GetCurrentPrice() * My.Settings.AutoRabProzent / 100, 2)
            currentRechnung.Products.Add(New Produkt("KUNDENRABATT", "Kundenrabatt (" & My.Settings.AutoRabProzent & " %)", rabatt, currentCustomer.ID, "0", " ", "Images\Other\rab.png", True, rabatt))
            AutoRabDone = True
            AktualisiereRechnung()
            bc.updateBill(currentRechnung.RID, currentRechnung)
        End If

        ziffernblock_mode = Ziffernblock_Modus.TischVerbinden
        ' The keypad types the amount given, so it is enabled even when the bill list was open.
        SetDisabledForRechnungsAuswahl(True)
        SetDisabledForBezahlvorgang(False)
        TabItemRechnung.IsSelected = True
        TabItem_Bezahlen_Left.IsSelected = True
        BezahlenContextGroup.Visibility = Visibility.Visible
        BezahlenGroup.IsSelected = True

        payed_method = Bezahlmethode.Bar
        lbl_Gegeben_Waehrung.Text = My.Settings.Waehrung
        txt_Gegeben.Text = "0"
        txt_Gegeben.SelectAll()
        refreshSum()
        focuser.Start()
    End Sub

    ''' <summary>
    ''' Der zu zahlende Betrag ist wieder die Summe der Rechnung.
    ''' </summary>
    Public Sub refreshSum()
        ZuZahlen = GetCurrentPrice()
        lbl_ZuZahlen.Text = FormatBetrag(ZuZahlen) & " " & My.Settings.Waehrung
        BerechneRueckgeld()
    End Sub

    ''' <summary>
    ''' Zeigt das Rückgeld aus dem gegebenen Betrag, oder was noch zu zahlen ist, auch auf dem
    ''' Kundenmonitor.
    ''' </summary>
    Private Sub BerechneRueckgeld()
        Dim gegeben As Double = 0
        Double.TryParse(txt_Gegeben.Text, gegeben)
        Dim rueck As Double = gegeben - ZuZahlen
        If rueck >= 0 Then
            TextBlock_Rueckgeld.Text = "Rückgeld:"
            lbl_Rueckgeld.Foreground = Brushes.Black
        Else
            TextBlock_Rueckgeld.Text = "Noch zu zahlen:"
            lbl_Rueckgeld.Foreground = Brushes.Red
        End If
        lbl_Rueckgeld.Text = FormatBetrag(Math.Abs(rueck)) & " " & My.Settings.Waehrung
        AktualisiereKundenmonitor(True)
    End Sub

    ''' <summary>
    ''' Schließt den Bezahlvorgang ab: die Rechnung kommt ins Archiv und in die Statistik, das Lager
    ''' wird abgebucht (CheckBox_BezahlenLager), Bon (AutoBon) und Kassenlade (bei Barzahlung)
    ''' folgen den Einstellungen. Danach bekommt die Rechnung eine neue Nummer und wird, wenn
    ''' ClearAfterPay gesetzt ist, geleert.
    ''' </summary>
    Private Sub BezahlenFertig() Handles buttonRFertig.Click
        ArchiviereRechnung(GlobalDbConnection, currentRechnung, Eingeloggter_Benutzer.BenutzerName, payed_method)
        For Each p As Produkt In currentRechnung.Products
            AddToStatistics(p, p.Amount, Eingeloggter_Benutzer.BenutzerName, payed_method)
        Next
        If CheckBox_BezahlenLager.IsChecked = True Then
            ' ProductControl leaves a stock of "∞" and unknown products alone.
            Dim pc As New ProductControl(GlobalDbConnection)
            For Each p As Produkt In currentRechnung.Products
                pc.updateProductStock(p.ID, -p.Amount)
            Next
        End If
        If My.Settings.AutoBon Then
            BezahlBeleg(PrintBill.BillType.Rechnung).PrintBon()
        End If
        If payed_method = Bezahlmethode.Bar Then
            KassenladeAuswerfen()
        End If

        BezahlenAbbruch()
        currentRechnung.RNr = GetNextRechnungsNummer()
        If currentRechnung.ClearAfterPay Then
            currentRechnung.Products.Clear()
            ' The next sale starts without the customer; this also stores the bill.
            DeleteKundenzuordnung()
        Else
            bc.updateBill(currentRechnung.RID, currentRechnung)
        End If
        AktualisiereRechnung()
    End Sub

    ''' <summary>
    ''' Verlässt den Bezahlvorgang ohne zu buchen. Der Kunde des Lieferscheines gilt nur für diesen.
    ''' </summary>
    Public Sub BezahlenAbbruch() Handles buttonRAbbruch.Click
        ziffernblock_mode = Ziffernblock_Modus.Einkaufen
        currentLieferscheinCustomer = Nothing
        SetDisabledForBezahlvorgang(True)
        BezahlenContextGroup.Visibility = Visibility.Collapsed
        TabItem_Rechnung_Left.IsSelected = True
        txt_Gegeben.Text = "0"
        AktualisiereKundenmonitor(False)
        focuser2.Start()
    End Sub
#End Region

End Class
