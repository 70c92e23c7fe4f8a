Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "Rechnungen"
    Private Sub buttonNeueRechnung_Click(sender As Object, e As RoutedEventArgs) Handles buttonNeueRechnung.Click, buttonNeuerechnung2.Click
        Dim name As String = Show_AdvancedInputBox("Bitte geben Sie einen Namen für die neue Rechnung ein.", "")
        If name <> "" AndAlso RechnungsnameFrei(name) Then
            RechnungWechseln(New Rechnung(name, New List(Of Produkt), True, GetNextRechnungsNummer(), ""))
        End If
    End Sub

    Private Sub buttonRechnungWechseln_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungWechseln.Click
        ZeigeRechnungsAuswahl()
    End Sub

    ''' <summary>
    ''' Ein Doppelklick oder Enter in der Rechnungsliste wechselt zur markierten Rechnung, wie OK
    ''' auf dem Ziffernblock.
    ''' </summary>
    Private Sub ListViewRechnungen_Waehlen(sender As Object, e As InputEventArgs) Handles ListViewRechnungen.MouseDoubleClick, ListViewRechnungen.KeyDown
        If TypeOf e Is KeyEventArgs AndAlso CType(e, KeyEventArgs).Key <> Key.Enter Then Exit Sub
        If ListViewRechnungen.SelectedItems.Count = 1 Then
            RechnungWechseln(bc.getBill(CType(ListViewRechnungen.SelectedItem, Rechnung).RID))
        End If
    End Sub

    Private Sub buttonMarkierteRechnungNamenAendern_Click(sender As Object, e As RoutedEventArgs) Handles buttonMarkierteRechnungNamenAendern.Click
        Dim r As Rechnung = MarkierteRechnung()
        If r Is Nothing Then Exit Sub
        Dim name As String = Show_AdvancedInputBox("Bitte geben Sie einen neuen Namen für die Rechnung ein.", r.RID)
        If name = "" OrElse Not RechnungsnameFrei(name) Then Exit Sub
        Dim old_id As String = r.RID
        r.RID = name
        bc.updateBill(old_id, r)
        If r Is currentRechnung Then GroupBox_Rechnung.Header = name
        ZeigeRechnungsAuswahl()
    End Sub

    Private Sub buttonMarkierteRechnungenLoeschen_Click(sender As Object, e As RoutedEventArgs) Handles buttonMarkierteRechnungenLoeschen.Click
        Dim r As Rechnung = MarkierteRechnung()
        If r Is Nothing Then Exit Sub
        If bc.getBills("").Count = 1 Then
            MessageBox.Show("Es ist nur eine Rechnung vorhanden. Diese kann nicht gelöscht werden, da es immer mindestens eine aktive Rechnung geben muss.", "Rechnung kann nicht entfernt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        EntferneRechnung(r)
        ZeigeRechnungsAuswahl()
    End Sub

    ''' <summary>
    ''' Entfernt alle offenen Rechnungen; danach wird, wie bei einem Start ohne Rechnungen, die
    ''' Rechnungsauswahl gezeigt, in der "Neue Rechnung" die nächste anlegt.
    ''' </summary>
    Private Sub buttonAlleRechnungEntfernen_Click(sender As Object, e As RoutedEventArgs) Handles buttonAlleRechnungEntfernen.Click
        If MessageBox.Show("Möchten Sie alle offenen Rechnungen entfernen?" & Environment.NewLine & "(Sie lassen sich mit ""Rechnung wiederherstellen"" zurückholen.)", "Alle Rechnungen entfernen", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
            ' A copy, because in file mode getBills is the list Rechnungen itself.
            For Each r As Rechnung In New List(Of Rechnung)(bc.getBills(""))
                EntferneRechnung(r)
            Next
            ZeigeRechnungsAuswahl()
        End If
    End Sub

    Private Sub buttonRechnungWiederherstellen_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungWiederherstellen.Click
        Dim rr As New Restore_Rechnung
        rr.Owner = Me
        If rr.ShowDialog() = True Then
            SpeichereHinzugefuegteRechnung()
            ListViewRechnungen.Items.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' LoadRechnung and Restore_Rechnung add a bill to Rechnungen, the open bills of the file mode;
    ''' this stores it through BillControl, so the database has it too, and shows the bill list anew.
    ''' If an open bill has its name, another name is asked for as "Neue Rechnung" does; without one
    ''' the bill goes to the removed bills (Old_Rechnungen) instead.
    ''' </summary>
    Private Sub SpeichereHinzugefuegteRechnung()
        Dim r As Rechnung = Rechnungen(Rechnungen.Count - 1)
        Rechnungen.RemoveAt(Rechnungen.Count - 1)
        Dim name As String = r.RID
        Do Until RechnungsnameFrei(name)
            name = Show_AdvancedInputBox("Bitte geben Sie einen anderen Namen für die Rechnung ein.", name)
            If name = "" Then
                Old_Rechnungen.Add(r)
                Exit Sub
            End If
        Loop
        r.RID = name
        bc.insertBill(r)
        ListViewRechnungen.ItemsSource = bc.getBills("")
    End Sub

    ''' <summary>
    ''' Die bezahlten Rechnungen aller Kunden: aus der Datenbank (OldBillControl), sonst die Dateien
    ''' in WorkingDirectory\OldBills.
    ''' </summary>
    Private Sub buttonAlteRechnungen_Click(sender As Object, e As RoutedEventArgs) Handles buttonAlteRechnungen.Click
        If My.Settings.storage_method_db AndAlso GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            Dim rv As New RechnungsListViewer(GlobalDbConnection, New OldBillControl(GlobalDbConnection).getBills("", ""), "Alte Rechnungen")
            rv.Owner = Me
            rv.ShowDialog()
        Else
            Dim kr As New KundenRechnungen(GlobalDbConnection)
            kr.Owner = Me
            kr.Title = "Alte Rechnungen"
            For Each datei As String In IO.Directory.GetFiles(My.Settings.WorkingDirectory & "\OldBills")
                kr.Rechnungen.Add(New BenutzerRechnung(IO.Path.GetFileName(datei).Replace("_", ":"), datei))
            Next
            kr.TextBlock_Rechnungen.Text = "Rechnungen: " & kr.Rechnungen.Count.ToString
            kr.ShowDialog()
        End If
    End Sub

    ''' <returns>True, wenn noch keine Rechnung so heißt; sonst sagt es eine Meldung.</returns>
    Private Function RechnungsnameFrei(ByVal name As String) As Boolean
        If bc.getBill(name) Is Nothing Then Return True
        MessageBox.Show("Eine Rechnung mit dem Namen '" & name & "' existiert bereits.", "Rechnungsname bereits vergeben", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Return False
    End Function

    ''' <returns>
    ''' Die in der Rechnungsliste markierte Rechnung, oder Nothing. Ist es die aktuelle, dann deren
    ''' eigenes Objekt: im Datenbankmodus hält die Liste eigene Kopien.
    ''' </returns>
    Private Function MarkierteRechnung() As Rechnung
        Dim r As Rechnung = ListViewRechnungen.SelectedItem
        If r IsNot Nothing AndAlso currentRechnung IsNot Nothing AndAlso r.RID = currentRechnung.RID Then Return currentRechnung
        Return r
    End Function

    ''' <summary>
    ''' Legt die Rechnung zu den entfernten (Old_Rechnungen), aus denen "Rechnung wiederherstellen"
    ''' sie zurückholt.
    ''' </summary>
    Private Sub EntferneRechnung(ByVal r As Rechnung)
        Old_Rechnungen.Add(r)
        Rechnungen.Remove(r)
        bc.dropBill(r.RID)
    End Sub
#End Region

#Region "Teilbon"
    Private Sub buttonSubBon_Click(sender As Object, e As RoutedEventArgs) Handles buttonSubBon.Click, buttonSubBon2.Click
        TeilbonDrucken(currentRechnung.Products.FindAll(Function(p) ListViewRechnung.SelectedItems.Contains(p)), PrintBill.BillType.Rechnung)
    End Sub

    Private Sub buttonSubBonUnerledigt_Click(sender As Object, e As RoutedEventArgs) Handles buttonSubBonUnerledigt.Click
        TeilbonDrucken(currentRechnung.Products.FindAll(Function(p) Not p.Erledigt), PrintBill.BillType.Rechnung)
    End Sub

    ''' <summary>
    ''' Die seit dem letzten Teilbon hinzugefügten Produkte (newAddedProducts) gehen als Küchenbon an
    ''' den Küchendrucker.
    ''' </summary>
    Private Sub buttonSubBonNew_Click(sender As Object, e As RoutedEventArgs) Handles buttonSubBonNew.Click
        TeilbonDrucken(New List(Of Produkt)(newAddedProducts), PrintBill.BillType.Kuechenbon)
        newAddedProducts.Clear()
    End Sub

    ''' <summary>
    ''' Druckt einen Beleg über einen Teil der aktuellen Rechnung, mit dessen Summe und ohne
    ''' Zahlungsart, denn bezahlt ist er noch nicht.
    ''' </summary>
    Private Sub TeilbonDrucken(ByVal Produkte As List(Of Produkt), ByVal Typ As PrintBill.BillType)
        If Produkte.Count = 0 Then
            MessageBox.Show("Für den Teilbon gibt es keine Produkte.", "Kein Teilbon", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        Dim teil As New Rechnung(currentRechnung.RID, Produkte, False, currentRechnung.RNr, currentRechnung.Kunde)
        Dim bon As New PrintBill(teil, currentCustomer, Produkte.Sum(Function(p) p.OverAllPrice), additionalText, Typ, Bezahlmethode.Uknown, Date.Now, PrintBill.ForcePrintType.UseDefaults)
        bon.PrintBon()
    End Sub
#End Region

#Region "Tischübersicht und Schnellzugriff bearbeiten"
    ' tischuebersicht_mode and schnellzugriff_mode: 0 Normal, 1 Bearbeiten, 2 Löschen, 3 Verschieben.

    Private Sub buttonTischuebersicht_Click(sender As Object, e As RoutedEventArgs) Handles buttonTischuebersicht.Click, Button_Tischuebersicht.Click
        AktualisiereTischuebersicht()
        TischuebersichtContextGroup.Visibility = Visibility.Visible
        TischuebersichtGroup.IsSelected = True
        TabItem_Tisch.IsSelected = True
    End Sub

    Private Sub TischuebersichtBeenden() Handles buttonTischBeenden.Click
        tischuebersicht_mode = 0
        TischuebersichtContextGroup.Visibility = Visibility.Collapsed
        TabItem_Main.IsSelected = True
    End Sub

    Private Sub buttonTischModus_Click(sender As Object, e As RoutedEventArgs) Handles buttonTischNormal.Click, buttonTischBearbeiten.Click, buttonTischLöschen.Click, buttonTischVerschieben.Click
        tischuebersicht_mode = Array.IndexOf(New Object() {buttonTischNormal, buttonTischBearbeiten, buttonTischLöschen, buttonTischVerschieben}, sender)
    End Sub

    Private Sub buttonSchnellModus_Click(sender As Object, e As RoutedEventArgs) Handles buttonSchnellNormal.Click, buttonSchnellBearbeiten.Click, buttonSchnellLöschen.Click, buttonSchnellVerschieben.Click
        schnellzugriff_mode = Array.IndexOf(New Object() {buttonSchnellNormal, buttonSchnellBearbeiten, buttonSchnellLöschen, buttonSchnellVerschieben}, sender)
    End Sub

    Private Sub buttonTischHinzufügen_Click(sender As Object, e As RoutedEventArgs) Handles buttonTischHinzufügen.Click
        Dim tc As New TableviewControl(GlobalDbConnection)
        Dim name As String = Show_AdvancedInputBox("Bitte geben Sie einen Namen für den neuen Tisch ein.", "Tisch " & (tc.getTables.Count + 1))
        If name <> "" Then
            tc.insertTable(New TischuebersichtItem(name, 100, 100, 0, 0))
            AktualisiereTischuebersicht()
        End If
    End Sub

    Private Sub buttonSchnellHinzufügen_Click(sender As Object, e As RoutedEventArgs) Handles buttonSchnellHinzufügen.Click
        Dim sh As New Schnellzugriff_hinzufuegen(GlobalDbConnection)
        sh.Owner = Me
        If sh.ShowDialog() = True Then
            AktualisiereSchnellzugriffe()
        End If
    End Sub

    Private Sub buttonTischAlleEntfernen_Click(sender As Object, e As RoutedEventArgs) Handles buttonTischAlleEntfernen.Click
        If MessageBox.Show("Möchten Sie alle Tische aus der Tischübersicht entfernen?", "Alle Tische entfernen", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
            Call New TableviewControl(GlobalDbConnection).dropAll()
            AktualisiereTischuebersicht()
        End If
    End Sub

    Private Sub buttonSchnellAlleEntfernen_Click(sender As Object, e As RoutedEventArgs) Handles buttonSchnellAlleEntfernen.Click
        If MessageBox.Show("Möchten Sie alle Produkte vom Schnellzugriff entfernen?", "Schnellzugriff leeren", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
            Call New ProductShortcutControl(GlobalDbConnection).dropAll()
            AktualisiereSchnellzugriffe()
        End If
    End Sub

    ''' <summary>
    ''' Ein Tisch im Modus Bearbeiten bekommt einen neuen Namen, im Modus Löschen wird er entfernt.
    ''' Die Tische stehen im Grid in der Reihenfolge von getTables.
    ''' </summary>
    Private Sub TischBearbeiten(ByVal b As TUButton)
        Dim tische As List(Of TischuebersichtItem) = New TableviewControl(GlobalDbConnection).getTables
        Dim i As Integer = TischuebersichtGrid.Children.IndexOf(b)
        If tischuebersicht_mode = 2 Then
            tische.RemoveAt(i)
        Else
            Dim name As String = Show_AdvancedInputBox("Bitte geben Sie einen neuen Namen für den Tisch ein.", b._Name)
            If name = "" Then Exit Sub
            tische(i).TID = name
        End If
        SpeichereTische(tische)
        AktualisiereTischuebersicht()
    End Sub

    ''' <summary>
    ''' Eine Kachel im Modus Bearbeiten bekommt eine andere Produkt-ID oder einen anderen Befehl, im
    ''' Modus Löschen wird sie entfernt. Die Kacheln stehen im Grid in der Reihenfolge von
    ''' getProductShortcuts.
    ''' </summary>
    Private Sub SchnellzugriffBearbeiten(ByVal b As SGButton)
        Dim psc As New ProductShortcutControl(GlobalDbConnection)
        Dim s As SchnellzugriffItem = psc.getProductShortcuts()(SchnellzugriffGrid.Children.IndexOf(b))
        If schnellzugriff_mode = 2 Then
            psc.dropProductShortcut(s)
        Else
            Dim id As String = Show_AdvancedInputBox(DefaultFastAccesDialogCaption, s.PID)
            If id = "" OrElse id = s.PID Then Exit Sub
            If psc.ExistsProductShortcut(id) Then
                MessageBox.Show("'" & id & "' liegt bereits auf dem Schnellzugriff.", "Schnellzugriff nicht geändert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            ' A new item, because in file mode s is the stored one, which updateProductShortcut
            ' finds by its old ID.
            psc.updateProductShortcut(s.PID, New SchnellzugriffItem(id, s.Height, s.Width, s.X, s.Y))
        End If
        AktualisiereSchnellzugriffe()
    End Sub

    Private Sub SpeichereTische(ByVal tische As List(Of TischuebersichtItem))
        Dim tc As New TableviewControl(GlobalDbConnection)
        tc.dropAll()
        For Each t As TischuebersichtItem In tische
            tc.insertTable(t)
        Next
    End Sub

    ''' <summary>
    ''' Im Modus Verschieben zieht die linke Maustaste einen Tisch oder eine Kachel; beim Loslassen
    ''' wird der neue Platz gespeichert. Die Vorschau-Ereignisse erreichen den TUButton oder SGButton
    ''' vor seinem inneren Button, der die linke Maustaste sonst für seinen Klick behält.
    ''' </summary>
    Private Sub Verschiebbar(ByVal k As FrameworkElement)
        AddHandler k.PreviewMouseLeftButtonDown, AddressOf Kachel_Down
        AddHandler k.PreviewMouseMove, AddressOf Kachel_Move
        AddHandler k.PreviewMouseLeftButtonUp, AddressOf Kachel_Up
    End Sub

    Private Sub Kachel_Down(sender As Object, e As MouseButtonEventArgs)
        Dim k As FrameworkElement = sender
        Dim grid As Grid = k.Parent
        If If(grid Is SchnellzugriffGrid, schnellzugriff_mode, tischuebersicht_mode) <> 3 Then Exit Sub
        nStartPos = e.GetPosition(grid)
        nDragPos = New Point(k.Margin.Left, k.Margin.Top)
        ' The dragged one is drawn above the others.
        If grid Is SchnellzugriffGrid Then
            layer += 1
            Panel.SetZIndex(k, layer)
        Else
            tlayer += 1
            Panel.SetZIndex(k, tlayer)
        End If
        move = k.CaptureMouse()
        e.Handled = True
    End Sub

    Private Sub Kachel_Move(sender As Object, e As MouseEventArgs)
        Dim k As FrameworkElement = sender
        If Not (move AndAlso k.IsMouseCaptured) Then Exit Sub
        Dim pos As Point = e.GetPosition(CType(k.Parent, IInputElement))
        k.Margin = New Thickness(Math.Max(0, nDragPos.X + pos.X - nStartPos.X), Math.Max(0, nDragPos.Y + pos.Y - nStartPos.Y), 0, 0)
    End Sub

    Private Sub Kachel_Up(sender As Object, e As MouseButtonEventArgs)
        Dim k As FrameworkElement = sender
        If Not (move AndAlso k.IsMouseCaptured) Then Exit Sub
        move = False
        k.ReleaseMouseCapture()
        Dim grid As Grid = k.Parent
        Dim i As Integer = grid.Children.IndexOf(k)
        If grid Is SchnellzugriffGrid Then
            Dim psc As New ProductShortcutControl(GlobalDbConnection)
            Dim s As SchnellzugriffItem = psc.getProductShortcuts()(i)
            s.X = CInt(k.Margin.Left)
            s.Y = CInt(k.Margin.Top)
            psc.updateProductShortcut(s.PID, s)
        Else
            Dim tische As List(Of TischuebersichtItem) = New TableviewControl(GlobalDbConnection).getTables
            tische(i).X = CInt(k.Margin.Left)
            tische(i).Y = CInt(k.Margin.Top)
            SpeichereTische(tische)
        End If
        e.Handled = True
    End Sub
#End Region

#Region "Kundenbildschirme"
    Private Sub buttonKMShow_Click(sender As Object, e As RoutedEventArgs) Handles buttonKundenmonitor.Click, buttonKMShow.Click
        ' A closed window can't be shown again; the new one keeps the lock and gets its colour.
        If km.window_closed Then
            Dim gesperrt As Boolean = km.islocked
            km = New Kundenmonitor
            LoadSettings()
            km.Lock(gesperrt)
        End If
        km.Show()
    End Sub

    Private Sub buttonKMHide_Click(sender As Object, e As RoutedEventArgs) Handles buttonKMHide.Click
        If Not km.window_closed Then km.Hide()
    End Sub

    ''' <summary>Die Beschriftung nennt, was der nächste Klick tut (Kundenmonitor.Lock).</summary>
    Private Sub buttonKMLock_Click(sender As Object, e As RoutedEventArgs) Handles buttonKMLock.Click
        km.Lock(Not km.islocked)
    End Sub

    Private Sub buttonKBShow_Click(sender As Object, e As RoutedEventArgs) Handles buttonKundenbestellung.Click, buttonKBShow.Click
        If kb.window_closed Then
            kb = New Kundenbestellung(GlobalDbConnection)
        End If
        kb.Show()
    End Sub

    Private Sub buttonKBHide_Click(sender As Object, e As RoutedEventArgs) Handles buttonKBHide.Click
        If Not kb.window_closed Then kb.Hide()
    End Sub

    Private Sub buttonKBLock_Click(sender As Object, e As RoutedEventArgs) Handles buttonKBLock.Click
        kb.Lock(Not kb.islocked)
    End Sub

    ''' <summary>Die Rechnungsübersicht versteckt sich beim Schließen nur, sie lässt sich immer wieder zeigen.</summary>
    Private Sub buttonRUShow_Click(sender As Object, e As RoutedEventArgs) Handles buttonRechnungsübersicht.Click, buttonRUShow.Click
        ru.Show()
    End Sub

    Private Sub buttonRUHide_Click(sender As Object, e As RoutedEventArgs) Handles buttonRUHide.Click
        ru.Hide()
    End Sub
#End Region

#Region "Netzwerk"
    ''' <summary>Gelingt es, blendet DbConnStateChanged (über StateChange) diesen Knopf aus.</summary>
    Private Sub buttonDbReconnect_Click(sender As Object, e As RoutedEventArgs) Handles buttonDbReconnect.Click
        NeuVerbinden(Me, GlobalDbConnection)
    End Sub

    Private WithEvents timer_reconnect As New Windows.Forms.Timer With {.Interval = 600000}

    ''' <summary>
    ''' "Alle 10 Minuten neu verbinden" (AutoRefresh_Db): die Verbindung wird geschlossen und wieder
    ''' geöffnet. Gelingt das nicht, bleibt "Neu verbinden" im Menüband (DbConnStateChanged).
    ''' </summary>
    Private Sub timer_reconnect_Tick(sender As Object, e As EventArgs) Handles timer_reconnect.Tick
        If Not My.Settings.AutoRefresh_Db Then Exit Sub
        GlobalDbConnection.Close()
        Try
            GlobalDbConnection.Open()
        Catch ex As Odbc.OdbcException
        End Try
    End Sub

    ''' <summary>Der Stand der offenen Rechnungen auf dem Server beim letzten Tick.</summary>
    Private RechnungenStand As String = ""

    ''' <summary>
    ''' Jeden Tick werden die offenen Rechnungen vom Server gelesen. Haben andere Kassen etwas
    ''' geändert, zeigen die Rechnungsliste und die Rechnungsübersicht den neuen Stand. Die aktuelle
    ''' Rechnung wird neu gelesen, wenn sie auf dem Server anders ist, während Produkte eingegeben
    ''' werden und kein Dialog offen ist (das Fenster ist aktiv).
    ''' </summary>
    Private Sub RefreshBills_Tick(sender As Object, e As EventArgs) Handles timer_refreshbills_from_server.Tick
        If GlobalDbConnection.State <> ConnectionState.Open Then Exit Sub
        Dim bills As List(Of Rechnung) = bc.getBills("")
        Dim stand As String = String.Join("|", bills.ConvertAll(AddressOf RechnungsStand))
        If stand <> RechnungenStand Then
            RechnungenStand = stand
            ListViewRechnungen.ItemsSource = bills
            AktualisiereRechnungsuebersicht()
        End If
        If ziffernblock_mode = Ziffernblock_Modus.Einkaufen AndAlso IsActive Then
            Dim r As Rechnung = bills.Find(Function(b) b.RID = currentRechnung.RID)
            If r IsNot Nothing AndAlso RechnungsStand(r) <> RechnungsStand(currentRechnung) Then RechnungWechseln(r)
        End If
    End Sub

    ''' <summary>Was eine Rechnung ausmacht, als Text: Kopf und Zeilen (ohne den berechneten Gesamtpreis).</summary>
    Private Shared Function RechnungsStand(ByVal r As Rechnung) As String
        Return r.RID & ";" & r.RNr & ";" & r.Kunde & ";" & r.ClearAfterPay & String.Concat(r.Products.Select(Function(p) ";" & p.ID & "," & p.Name & "," & p.Preis & "," & p.Amount & "," & p.MwSt & "," & p.Erledigt))
    End Function
#End Region

#Region "Extras"
    Private Sub buttonBildschirmtastatur_Click(sender As Object, e As RoutedEventArgs) Handles buttonBildschirmtastatur.Click
        Process.Start("osk.exe")
    End Sub

    Private Sub buttonOSWarn_Click(sender As Object, e As RoutedEventArgs) Handles buttonOSWarn.Click
        MessageBox.Show("Sie verwenden " & Environment.OSVersion.VersionString & "." & Environment.NewLine & "Ihr Betriebssystem wird von CheckoutDesk nicht vollständig unterstützt. Bitte verwenden Sie Windows 7 oder neuer.", "Veraltetes Betriebssystem", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub buttonGameBallBreaker_Click(sender As Object, e As RoutedEventArgs) Handles buttonGameBallBreaker.Click
        Dim g As New Game_BallBreaker
        g.Show()
    End Sub

    Private Sub buttonGameMrWorm_Click(sender As Object, e As RoutedEventArgs) Handles buttonGameMrWorm.Click
        Dim g As New Game_MrWormLite
        g.Show()
    End Sub

    Private Sub buttonGamePong_Click(sender As Object, e As RoutedEventArgs) Handles buttonGamePong.Click
        Dim g As New Game_Pong
        g.Show()
    End Sub
#End Region

End Class
