' Handles the main window's ribbon commands and the timers behind them: locking through a login
' dialog, a watcher that locks when no drive carries a matching key file, the network chat and
' customer-request notices, the clock, and the buttons that open helper windows, documents, web
' pages and system tools. Locking runs Sperren, then LockNow, which disables the window through
' LockMe and enables it again only when the login dialog returns True. Most tool windows are kept
' in fields and reused until their window_closed flag is set, because a closed WPF window cannot
' be shown again. The km labels are filled from the current bill, the entered amount and the
' price, with change in black and a remaining balance in red.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow


    ''' <summary>
    ''' On each tick, when the KeyPassLogOut setting is on and the user logged in by key file, the
    ''' root of every drive is searched for keypass.cdkp. The window locks unless at least one such
    ''' file holds the logged-in user name.
    ''' </summary>
    Private Sub KeyPass_LogOutWatcher_Tick(sender As Object, e As EventArgs) Handles KeyPass_LogOutWatcher.Tick
        If My.Settings.KeyPassLogOut = True Then
            If LoggedInWithKeyPass Then
                ' Starts as True, and any single matching file clears it, so one matching drive is
                ' enough to stay logged in.
                Dim LoggedOut As Boolean = True
                '
                'Check if KeyPass is connected
                '
                Dim d As DriveInfo
                Try
                    ' Drives that are not ready can throw here. Any exception ends the tick
                    ' without locking, and the timer keeps running, so the next tick scans again.
                    For Each d In DriveInfo.GetDrives()
                        If My.Computer.FileSystem.FileExists(d.Name & "keypass.cdkp") Then
                            Dim contents = My.Computer.FileSystem.ReadAllText(d.Name & "keypass.cdkp")
                            ' The whole file text must equal the name apart from letter case, with
                            ' no trimming. For example, "kasse1" in the file matches user
                            ' "KASSE1", but "kasse1" followed by a line break does not.
                            If contents.ToUpper = Eingeloggter_Benutzer.BenutzerName.ToUpper Then
                                LoggedOut = False
                            End If
                        End If
                    Next
                    If LoggedOut Then
                        ' The timer is stopped before locking because the login dialog is modal
                        ' and still pumps messages. A running timer would keep firing and call
                        ' Sperren again while the dialog is open.
                        KeyPass_LogOutWatcher.Stop()
                        Sperren()
                    End If
                Catch ex As Exception
                End Try
            End If
        Else
            ' Turning the setting off stops the watcher. Nothing in this method starts it again.
            KeyPass_LogOutWatcher.Stop()
        End If
    End Sub

#Region "[Delegates]"
    ''' <summary>
    ''' Copies the logged-in user's name and rank into the ribbon labels. LockNow overwrites these
    ''' labels with placeholders while locked and calls this method again after a successful login.
    ''' </summary>
    Private Sub AktualisiereBenutzer()
        '
        'Update user info
        '
        Label_Benutzername.Content = Eingeloggter_Benutzer.BenutzerName
        Label_BenutzerChefrechte.Content = Eingeloggter_Benutzer.BenutzerRang
    End Sub


    ''' <summary>
    ''' Fills the km labels with user, bill number, total, given amount and change, then rebinds and
    ''' scrolls the item list and resets its screensaver. Pass True while a payment is in progress,
    ''' so that ZuZahlen is used as the total instead of GetCurrentPrice.
    ''' </summary>
    Private Sub AktualisiereKundenmonitor(Optional useBezahlvorgangValues As Boolean = False)
        '
        'Update customer monitor
        '
        km.Label_User.Text = Eingeloggter_Benutzer.BenutzerName

        If currentRechnung IsNot Nothing Then
            km.Label_Rechnung.Text = currentRechnung.RID
        End If

        ' The same flag chooses the total both for the price label and for the change calculation
        ' below, so the two always agree.
        If useBezahlvorgangValues Then
            km.Label_Price.Content = FormatBetrag(ZuZahlen) & " " & My.Settings.Waehrung
        Else
            km.Label_Price.Content = FormatBetrag(GetCurrentPrice()) & " " & My.Settings.Waehrung
        End If
        'Wenn ein Bezahlvorgangs-Textfeld geändert wurde, nutze Bezahlvorgangs-Werte
        Dim gegeben As Double = 0
        Dim rueck As Double = 0

        ' If the text does not parse in the current culture, gegeben stays 0 and the whole total
        ' shows as still owed.
        Double.TryParse(txt_Gegeben.Text, gegeben)

        If useBezahlvorgangValues Then
            rueck = ZuZahlen - gegeben
        Else
            rueck = GetCurrentPrice() - gegeben
        End If

        km.Label_Gegeben.Content = FormatBetrag(gegeben) & " " & My.Settings.Waehrung
        ' rueck is the total minus the amount given. With a total of 12.50 and 20 given, rueck is
        ' -7.50, so 7.50 is shown in black as change. With 10 given, rueck is 2.50, shown in red
        ' as still to pay. An exact payment gives 0 and shows as change.
        If rueck <= 0 Then
            km.Label_Rueck.Content = FormatBetrag(Math.Abs(rueck)) & " " & My.Settings.Waehrung
            km.Label_Rueck.Foreground = Brushes.Black
            km.Label_Rueck_Caption.Content = "Rückgeld:"
        Else
            km.Label_Rueck.Content = FormatBetrag(rueck) & " " & My.Settings.Waehrung
            km.Label_Rueck.Foreground = Brushes.Red
            km.Label_Rueck_Caption.Content = "Noch zu zahlen:"
        End If
        '
        'Update items in customer display
        '
        If currentRechnung IsNot Nothing Then
            ' The bill's Products list becomes the item source on every call. Items.Refresh below
            ' then re-reads it, so changed entries show even without change notifications.
            km.ListViewRechnung.ItemsSource = currentRechnung.Products
        End If
        km.ListViewRechnung.Items.Refresh()
        '
        'Scroll to last item
        '
        If currentRechnung IsNot Nothing Then
            If currentRechnung.Products.Count > 0 Then
                ' Guarded by the Count check, because on an empty list the index Count - 1 would
                ' be -1.
                km.ListViewRechnung.ScrollIntoView(currentRechnung.Products(currentRechnung.Products.Count - 1))
            End If
        End If
        '
        'Reset Screensaver
        '
        km.ResetScreensaver()
    End Sub


    ''' <summary>
    ''' Enables or disables the whole window for locking. The taskbar thumb button and the
    ''' cash-drawer menu item carry their own enabled flags, so they are set here as well.
    ''' </summary>
    Private Sub LockMe(ByVal state As Boolean)
        IsEnabled = state
        ThumbBtn_CashDrawer.IsEnabled = state
        Item_OpenCashDrawer.Enabled = state
    End Sub


    ''' <summary>
    ''' While a bill is being chosen, passing False collapses the subtotal and input groups and
    ''' disables the current bill and every keypad button. Passing True restores them all.
    ''' </summary>
    Private Sub SetDisabledForRechnungsAuswahl(ByVal state As Boolean)
        If state = True Then
            GroupBox_Zwischensumme.Visibility = Windows.Visibility.Visible
            GroupBox_Eingabe.Visibility = Windows.Visibility.Visible
        Else
            GroupBox_Zwischensumme.Visibility = Windows.Visibility.Collapsed
            GroupBox_Eingabe.Visibility = Windows.Visibility.Collapsed
        End If
        GroupBox_AktuelleRechnung.IsEnabled = state
        Button1.IsEnabled = state
        Button2.IsEnabled = state
        Button3.IsEnabled = state
        Button4.IsEnabled = state
        Button5.IsEnabled = state
        Button6.IsEnabled = state
        Button7.IsEnabled = state
        Button8.IsEnabled = state
        Button9.IsEnabled = state
        Button0.IsEnabled = state
        ButtonMore.IsEnabled = state
        ButtonKomma.IsEnabled = state
        ButtonCancel.IsEnabled = state
    End Sub


    ''' <summary>
    ''' During payment, passing False collapses the subtotal and input groups and disables the bill
    ''' list, the current bill, ButtonMore and the quick-access grid, but not the digit keys, which
    ''' stay usable for entering the amount given.
    ''' </summary>
    Private Sub SetDisabledForBezahlvorgang(ByVal state As Boolean)
        If state Then
            GroupBox_Zwischensumme.Visibility = Windows.Visibility.Visible
            GroupBox_Eingabe.Visibility = Windows.Visibility.Visible
        Else
            GroupBox_Zwischensumme.Visibility = Windows.Visibility.Collapsed
            GroupBox_Eingabe.Visibility = Windows.Visibility.Collapsed
        End If
        GroupBox_Rechnungen.IsEnabled = state
        GroupBox_AktuelleRechnung.IsEnabled = state
        ButtonMore.IsEnabled = state
        SchnellzugriffGrid.IsEnabled = state
    End Sub
#End Region

#Region "[Events]"
#Region "[Sperre]"
    ''' <summary>
    ''' Locks the window. With an open database connection it locks at once. Otherwise it first
    ''' requires at least one local user account, since the login dialog could accept nobody and the
    ''' window would stay locked.
    ''' </summary>
    Private Sub Sperren()
        Dim userCtrl As New UserControl(GlobalDbConnection)

        If GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            LockNow()
        Else
            If GlobalDbConnection Is Nothing OrElse GlobalDbConnection.State <> ConnectionState.Open Then
                ' With no local accounts, the user is told and the method returns without locking,
                ' so the window stays usable.
                If userCtrl.getUsers.Count = 0 Then
                    MessageBox.Show("Es sind keine lokalen Benutzerkonten vorhanden. Erstellen Sie mindestens 1 Benutzerkonto, um CheckoutDesk sperren zu können, oder verbinden Sie CheckoutDesk mit einem Datenbankserver.", "CheckoutDesk konnte nicht gesperrt werden", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If

            LockNow()

        End If
    End Sub


    ''' <summary>
    ''' Performs the lock. It disables the window, shows placeholder user labels and opens a modal
    ''' login prefilled with the last user name. Only a True dialog result unlocks the window and
    ''' reloads the user labels.
    ''' </summary>
    Private Sub LockNow()
        ' The km window is locked too, but only when Km_AutoLock is set. Nothing in this method
        ' unlocks it after login.
        If My.Settings.Km_AutoLock Then
            km.Lock(True)
        End If

        ' The settings window is a separate top-level window, and disabling its owner does not
        ' disable it. It is therefore closed so that it cannot be used while locked.
        If sett IsNot Nothing AndAlso sett.window_closed = False Then
            sett.Close()
        End If

        Dim l As New LogIn()
        l.GlobalDbConnection = GlobalDbConnection
        Label_Benutzername.Content = "[Abgemeldet]"
        Label_BenutzerChefrechte.Content = "Kein Benutzer angemeldet"
        LockMe(False)
        l.Owner = Me
        ' Prefilling and selecting the name lets the same user type the password straight away,
        ' while any typing in the name box replaces it.
        l.TextBox_Username.Text = Eingeloggter_Benutzer.BenutzerName
        l.TextBox_Username.SelectAll()
        ' Closing or cancelling the dialog leaves the result not True, so LockMe(False) stays in
        ' force and the window remains locked.
        If l.ShowDialog = True Then
            'Benutzer authentifiziert. Lade Benutzerinfo und entsperre das Fenster.
            LockMe(True)
            AktualisiereBenutzer()

            'Fokus zurück auf das Eingabefeld. Fix für 2859695(126) Eingabe in Wechselgeldfeld (Gegebenbetrag)
            TextBox_Eingabe.Focus()
        End If
    End Sub


    Private Sub buttonSperren_Click(sender As Object, e As RoutedEventArgs) Handles buttonSperren.Click
        Sperren()
    End Sub

#End Region

#Region "[Text löschen]"
    ''' <summary>
    ''' Each of the three delete buttons only forwards to its matching removal routine.
    ''' </summary>
    Private Sub buttonLoeschenLast_Click(sender As Object, e As RoutedEventArgs) Handles buttonLoeschenLast.Click
        LoescheLetztesProdukt()
    End Sub


    Private Sub buttonLoeschenAll_Click(sender As Object, e As RoutedEventArgs) Handles buttonLoeschenAll.Click
        LoescheAlleProdukte()
    End Sub


    Private Sub buttonLoeschenSelected_Click(sender As Object, e As RoutedEventArgs) Handles buttonLoeschenSelected.Click
        LoescheMarkierteProdukte()
    End Sub
#End Region

#Region "[Rechnung]"
    ''' <summary>
    ''' Opens a modal dialog for creating bills. Only when it returns True is the bill list reloaded
    ''' from getBills with an empty filter and refreshed.
    ''' </summary>
    Private Sub buttonMehrereNeueRechnungen_Click(sender As Object, e As RoutedEventArgs) Handles buttonMehrereNeueRechnungen.Click
        Dim NR As New NeueRechnungen(GlobalDbConnection)
        NR.Owner = Me
        If NR.ShowDialog = True Then
            ListViewRechnungen.ItemsSource = bc.getBills("")
            ListViewRechnungen.Items.Refresh()
        End If
    End Sub
#End Region

#Region "[Network]"

    ''' <summary>
    ''' Clicking the ribbon notice hides it. The separator is hidden only if the chat notice is
    ''' hidden too, and the whole group only if the reconnect button is also hidden, so a remaining
    ''' notice stays visible.
    ''' </summary>
    Private Sub buttonCustomerHelp_Click(sender As Object, e As RoutedEventArgs) Handles buttonCustomerHelp.Click
        buttonCustomerHelp.Visibility = Windows.Visibility.Collapsed
        If buttonChat.Visibility = Windows.Visibility.Collapsed Then
            Separator_NetworkInfos.Visibility = Windows.Visibility.Collapsed
            If buttonDbReconnect.Visibility = Windows.Visibility.Collapsed Then
                RibbonGroup_NetMessages.Visibility = Windows.Visibility.Collapsed
            End If
        End If
        ' The existing window is reused unless it is missing or flagged as closed, because Show on
        ' a closed WPF window throws.
        If CurrentNetworkCustomerInfo Is Nothing OrElse CurrentNetworkCustomerInfo.window_closed Then
            CurrentNetworkCustomerInfo = New SpecialMessages(GlobalDbConnection)
            CurrentNetworkCustomerInfo.Owner = Me
        End If
        CurrentNetworkCustomerInfo.Show()
        CurrentNetworkCustomerInfo.WindowState = WindowState.Normal
        ' Setting WindowState to Normal restores a minimized window, and the list then scrolls to
        ' the newest request.
        CurrentNetworkCustomerInfo.ScrollToLastItem()
    End Sub

    ''' <summary>
    ''' Mirrors the customer-help handler for the chat notice, and afterwards puts the cursor in the
    ''' message box so a reply can be typed at once.
    ''' </summary>
    Private Sub buttonChat_Click(sender As Object, e As RoutedEventArgs) Handles buttonChat.Click
        buttonChat.Visibility = Windows.Visibility.Collapsed
        If buttonCustomerHelp.Visibility = Windows.Visibility.Collapsed Then
            Separator_NetworkInfos.Visibility = Windows.Visibility.Collapsed
            If buttonDbReconnect.Visibility = Windows.Visibility.Collapsed Then
                RibbonGroup_NetMessages.Visibility = Windows.Visibility.Collapsed
            End If
        End If
        If CurrentChatWindow Is Nothing OrElse CurrentChatWindow.window_closed Then
            CurrentChatWindow = New NetworkChat(GlobalDbConnection)
            CurrentChatWindow.Owner = Me
        End If
        CurrentChatWindow.Show()
        CurrentChatWindow.WindowState = WindowState.Normal
        CurrentChatWindow.ScrollToLastItem()
        CurrentChatWindow.TextBox_Message.Focus()
    End Sub

    ''' <summary>How many chat messages and customer requests the server held at the last tick.</summary>
    Private ChatCount, SpecialMessagesCount As Integer
    ''' <summary>
    ''' False until the first tick with an open connection has counted the existing messages. While
    ''' it is False, no notice is raised.
    ''' </summary>
    Private NetMessagesCounted As Boolean = False

    ''' <summary>
    ''' Each tick of the server timer fetches the chat messages and customer requests that came in
    ''' since the last tick: a message of another till or any request shows its notice in the
    ''' ribbon, and an open chat or request window shows them. The first tick only counts what is
    ''' already there.
    ''' </summary>
    Private Sub NetMessages_Tick(sender As Object, e As EventArgs) Handles timer_refreshbills_from_server.Tick
        ' Without an open connection nothing is fetched or counted, so the first-tick counting
        ' waits until a connection exists.
        If GlobalDbConnection Is Nothing OrElse GlobalDbConnection.State <> ConnectionState.Open Then Exit Sub
        Dim chat = New MessageControl(GlobalDbConnection).getMessagesSince(ChatCount)
        Dim requests = New SpecialMessagesControl(GlobalDbConnection).getMessagesSince(SpecialMessagesCount)
        If NetMessagesCounted Then
            ' Chat messages whose Name equals this machine's name are ignored here, so a till's
            ' own messages never raise its own notice. Every new customer request does raise one.
            If chat.Exists(Function(m) m.Name <> Environment.MachineName) Then ShowNetMessage(buttonChat)
            If requests.Count > 0 Then ShowNetMessage(buttonCustomerHelp)
        End If
        ' Set only after the check above, so messages that already existed when the program
        ' started never raise a notice.
        NetMessagesCounted = True
        ' Each counter grows by the number fetched. For example, 5 messages on the first tick make
        ' ChatCount 5, and the next tick asks getMessagesSince(5).
        ChatCount += chat.Count
        SpecialMessagesCount += requests.Count
        ' An open window is refreshed only when something new arrived, which avoids a reload on
        ' every tick.
        If chat.Count > 0 AndAlso CurrentChatWindow IsNot Nothing AndAlso Not CurrentChatWindow.window_closed Then CurrentChatWindow.RefreshMessages()
        If requests.Count > 0 AndAlso CurrentNetworkCustomerInfo IsNot Nothing AndAlso Not CurrentNetworkCustomerInfo.window_closed Then CurrentNetworkCustomerInfo.RefreshMessages()
    End Sub

    ''' <summary>
    ''' Makes the given notice button and its separator and ribbon group visible. The click handlers
    ''' above hide them again one by one.
    ''' </summary>
    Private Sub ShowNetMessage(button As Fluent.Button)
        button.Visibility = Windows.Visibility.Visible
        Separator_NetworkInfos.Visibility = Windows.Visibility.Visible
        RibbonGroup_NetMessages.Visibility = Windows.Visibility.Visible
    End Sub
#End Region

#Region "[Datum&Uhrzeit]"
    ''' <summary>
    ''' Writes the local time to the clock fields and a German weekday plus date to the date field.
    ''' </summary>
    Private Sub RefreshClock()
        Dim d As DateTime = My.Computer.Clock.LocalTime
        Dim Wochentag As String = "Montag"
        Select Case d.DayOfWeek
            Case DayOfWeek.Monday
                Wochentag = "Montag"
            Case DayOfWeek.Tuesday
                Wochentag = "Dienstag"
            Case DayOfWeek.Wednesday
                Wochentag = "Mittwoch"
            Case DayOfWeek.Thursday
                Wochentag = "Donnerstag"
            Case DayOfWeek.Friday
                Wochentag = "Freitag"
            Case DayOfWeek.Saturday
                Wochentag = "Samstag"
            Case DayOfWeek.Sunday
                Wochentag = "Sonntag"
            Case Else
                Wochentag = "Apocalypse"
        End Select
        ' The "00" format pads to two digits, so 9:05 shows as "09" and "05". Day and month are
        ' padded the same way, but the year is not.
        ClockHour.Text = Format(d.Hour, "00")
        ClockMinutes.Text = Format(d.Minute, "00")
        ClockDate.Text = Wochentag & ", " & Format(d.Day, "00") & "." & Format(d.Month, "00") & "." & d.Year
    End Sub

    Private Sub clock_Tick(sender As Object, e As EventArgs) Handles clock.Tick
        RefreshClock()
    End Sub
#End Region

#Region "[Kalender]"
    ''' <summary>
    ''' Reuses the calendar window unless it is missing or closed. Restoring to Normal and calling
    ''' Focus bring a minimized or hidden-behind window to the front.
    ''' </summary>
    Private Sub buttonKalender_Click(sender As Object, e As RoutedEventArgs) Handles buttonKalender.Click
        If cal Is Nothing OrElse cal.window_closed Then
            cal = New CalendarWindow
            cal.Owner = Me
        End If
        cal.WindowState = System.Windows.WindowState.Normal
        cal.Show()
        cal.Focus()
    End Sub
#End Region

#Region "[Tagesabschluss]"
    Private Sub buttonTagesabschluss_Click(sender As Object, e As RoutedEventArgs) Handles buttonTagesabschluss.Click
        ' MessageBoxResult.No is the default button, so pressing Enter does not start the daily
        ' closing by accident.
        If MessageBox.Show("Durch den Abschluss werden alle Tageseinnahmen zurückgesetzt. Sie sollten dies nur tun, wenn Sie keine Transaktionen mehr durchführen möchten." & Environment.NewLine & Environment.NewLine & "Möchten Sie den Tagesabschluss jetzt durchführen?", "Möchten Sie den Tagesabschluss jetzt durchführen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
            ' Shown without an owner and without waiting, so the main window stays usable while it
            ' is open.
            Dim TA As New Tagesabschluss
            TA.Show()
        End If
    End Sub
#End Region

#Region "[Netzwerk]"
    ''' <summary>
    ''' Unlike the chat notice button, this entry refuses to open the chat without an open
    ''' connection and shows a message instead.
    ''' </summary>
    Private Sub buttonNetzwerkChat_Click(sender As Object, e As RoutedEventArgs) Handles buttonNetzwerkChat.Click
        If GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            If CurrentChatWindow Is Nothing OrElse CurrentChatWindow.window_closed Then
                CurrentChatWindow = New NetworkChat(GlobalDbConnection)
                CurrentChatWindow.Owner = Me
            End If
            CurrentChatWindow.Show()
            CurrentChatWindow.WindowState = WindowState.Normal
        Else
            MessageBox.Show("Es besteht keine Datenbankverbindung. Stellen Sie zuerst eine Verbindung mit dem Datenbankserver her, um Nachrichten versenden und empfangen zu können.", "Keine Datenbankverbindung", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    Private Sub buttonNetzwerkCustomerInfo_Click(sender As Object, e As RoutedEventArgs) Handles buttonNetzwerkCustomerInfo.Click
        If GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            If CurrentNetworkCustomerInfo Is Nothing OrElse CurrentNetworkCustomerInfo.window_closed Then
                CurrentNetworkCustomerInfo = New SpecialMessages(GlobalDbConnection)
                CurrentNetworkCustomerInfo.Owner = Me
            End If
            CurrentNetworkCustomerInfo.Show()
            CurrentNetworkCustomerInfo.WindowState = WindowState.Normal
        Else
            MessageBox.Show("Es besteht keine Datenbankverbindung.", "Keine Datenbankverbindung", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' The import and export assistants are modal, receive the current connection, and are created
    ''' anew on every click.
    ''' </summary>
    Private Sub buttonNetzwerkImport_Click(sender As Object, e As RoutedEventArgs) Handles buttonNetzwerkImport.Click
        Dim WA As New AssistImportDbServer(GlobalDbConnection)
        WA.Owner = Me
        WA.ShowDialog()
    End Sub

    Private Sub buttonNetzwerkExport_Click(sender As Object, e As RoutedEventArgs) Handles buttonNetzwerkExport.Click
        Dim WA As New AssistExportDbServer(GlobalDbConnection)
        WA.Owner = Me
        WA.ShowDialog()
    End Sub
#End Region

#Region "[Statistik]"
    ''' <summary>
    ''' The statistics window is reused unless it is missing or closed, and is restored to Normal
    ''' before Show.
    ''' </summary>
    Private Sub buttonStatistik_Click(sender As Object, e As RoutedEventArgs) Handles buttonStatistik.Click
        If stat Is Nothing OrElse stat.window_closed Then
            stat = New Statistik(GlobalDbConnection)
            stat.Owner = Me
        End If
        stat.WindowState = System.Windows.WindowState.Normal
        stat.Show()
    End Sub
#End Region

#Region "[Ticketer]"
    ''' <summary>
    ''' A new window is created on every click, so several can be open at once.
    ''' </summary>
    Private Sub buttonTicketer_Click(sender As Object, e As RoutedEventArgs) Handles buttonTicketer.Click
        Dim ticketer As New Ticketer(GlobalDbConnection)
        ticketer.Owner = Me
        ticketer.Show()
        ticketer.Focus()
    End Sub
#End Region

#Region "[Extras]"
    ''' <summary>
    ''' These two tools are created anew on every click and shown without an owner.
    ''' </summary>
    Private Sub buttonToucscreenReinigen_Click(sender As Object, e As RoutedEventArgs) Handles buttonToucscreenReinigen.Click
        Dim ts As New Touchscreen_reinigen
        ts.Show()
    End Sub

    Private Sub buttonBarcodeErstellen_Click(sender As Object, e As RoutedEventArgs) Handles buttonBarcodeErstellen.Click
        Dim be As New Barcode_erstellen
        be.Show()
    End Sub

    ''' <summary>
    ''' Reused unless missing or closed, following the same pattern as the other tool windows.
    ''' </summary>
    Private Sub buttonUmrechner_Click(sender As Object, e As RoutedEventArgs) Handles buttonUmrechner.Click
        If gu Is Nothing OrElse gu.window_closed Then
            gu = New Geldumrechner
            gu.Owner = Me
        End If
        gu.WindowState = System.Windows.WindowState.Normal
        gu.Show()
    End Sub

    Private Sub buttonGeldzähler_Click(sender As Object, e As RoutedEventArgs) Handles buttonGeldzähler.Click
        If gz Is Nothing OrElse gz.window_closed Then
            gz = New Geldzaehler
            gz.Owner = Me
        End If
        gz.WindowState = System.Windows.WindowState.Normal
        gz.Show()
    End Sub
#End Region

#Region "[Partner]"
    ''' <summary>
    ''' These handlers and the ones below open a web address through Process.Start, which on .NET
    ''' Framework hands it to the shell's default browser.
    ''' </summary>
    Private Sub buttonWebsite_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("http://softwareblog.example/")
    End Sub

    Private Sub buttonWPFRibbon_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("http://fluent.codeplex.com/")
    End Sub

    Private Sub buttonUpdateSystemdotNET_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("http://www.updatesystem.net/")
    End Sub

    Private Sub buttonWPFToolkit_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("http://wpftoolkit.codeplex.com/")
    End Sub

    ''' <summary>
    ''' One handler serves all three hyperlinks and opens whichever address was clicked.
    ''' </summary>
    Private Sub MainIconHyperlink_RequestNavigate(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs) Handles IconArchiveHyperlink.RequestNavigate, IconFinderHyperlink.RequestNavigate, IFatCowHyperlink.RequestNavigate
        Process.Start(e.Uri.ToString())
    End Sub
#End Region

    Private Sub Image_CheckoutDesk_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' Background mode returns at once, so the sound does not block the UI thread.
        My.Computer.Audio.Play(My.Resources.CASHREG, AudioPlayMode.Background)
    End Sub


#Region "[Dokumente]"

    ''' <summary>
    ''' Looks for the manual in the Documents folder beside the program and opens it with the
    ''' shell's default viewer. If it is missing, a warning suggests reinstalling.
    ''' </summary>
    Private Sub OpenHandbuch()
        Dim pfad As String = My.Application.Info.DirectoryPath & "\Documents\Handbuch.pdf"
        If My.Computer.FileSystem.FileExists(pfad) Then
            Process.Start(pfad)
        Else
            MessageBox.Show("Das Handbuch konnte nicht gefunden werden." & Environment.NewLine & "Neuinstallation könnte das Problem beheben.", "Handbuch nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub


#End Region

#Region "[Info & Support]"

    ''' <summary>
    ''' The backup dialog is modal and owned by this window, so the main window waits until it
    ''' closes.
    ''' </summary>
    Private Sub buttonBackup_Click(sender As Object, e As RoutedEventArgs) Handles buttonBackup.Click
        Dim bu As New Backup()
        bu.Owner = Me
        bu.ShowDialog()
    End Sub

#End Region

#Region "[Programm]"

    ''' <summary>
    ''' Close goes through the window's normal closing path, unlike the End statement used by the
    ''' reset below.
    ''' </summary>
    Private Sub buttonExit_Click(sender As Object, e As RoutedEventArgs) Handles buttonExit.Click
        Close()
    End Sub

#End Region

#Region "[Windows]"

    ''' <summary>
    ''' shutdown.exe with -s powers off and -r restarts. -f forces running programs to close, and -t
    ''' 3 waits three seconds. Log-off below uses -l -f with no delay.
    ''' </summary>
    Private Sub buttonWinShutdown_Click(sender As Object, e As RoutedEventArgs) Handles buttonWinShutdown.Click
        System.Diagnostics.Process.Start("shutdown.exe", "-s -f -t 3")
    End Sub

    Private Sub buttonWinRestart_Click(sender As Object, e As RoutedEventArgs) Handles buttonWinRestart.Click
        System.Diagnostics.Process.Start("shutdown.exe", "-r -f -t 3")
    End Sub

    Private Sub buttonWinLogOff_Click(sender As Object, e As RoutedEventArgs) Handles buttonWinLogOff.Click
        System.Diagnostics.Process.Start("shutdown.exe", "-l -f")
    End Sub

#End Region

#Region "[Devices & Market]"

    Private Sub buttonKassenlade_Click(sender As Object, e As RoutedEventArgs) Handles buttonKassenlade.Click
        KassenladeAuswerfen()
    End Sub

    ''' <summary>
    ''' Both the ribbon button and the HypFeedback link open a new feedback window each time.
    ''' </summary>
    Private Sub buttonFeedback_Click(sender As Object, e As RoutedEventArgs) Handles buttonFeedback.Click, HypFeedback.Click
        Dim f As New Feedback
        f.Owner = Me
        f.Show()
    End Sub

#End Region

#Region "[Einstellungen] "
    ''' <summary>
    ''' Five buttons share this handler, so each opens the same single settings window, reused
    ''' unless missing or closed.
    ''' </summary>
    Private Sub buttonEinstellungen_Click(sender As Object, e As RoutedEventArgs) Handles buttonEinstellungen.Click, buttonBezahlenBonConfigPrinter.Click, buttonKMSett.Click, buttonKBSett.Click, buttonRUSett.Click
        If sett Is Nothing OrElse sett.window_closed Then
            sett = New Einstellungen(GlobalDbConnection)
            sett.Owner = Me
        End If
        sett.WindowState = System.Windows.WindowState.Normal
        sett.Show()
    End Sub
#End Region

#Region "[Updater]"
    Private Sub buttonUpdate_Click(sender As Object, e As RoutedEventArgs) Handles buttonUpdate.Click

        ' The time of the search is saved before checking, so it is recorded even when the user
        ' cancels or nothing is found, and the notice about the last search is hidden.
        My.Settings.LastUpdateSearch = DateTime.Now
        My.Settings.Save()
        LastUpdateInfoBorder.Visibility = Windows.Visibility.Collapsed

        ' Each of the three dialogs must return OK to go on: check, then show the available
        ' updates, then download. Any other result ends the chain silently.
        If (updController.checkForUpdatesDialog() = System.Windows.Forms.DialogResult.OK) Then
            'Update are available
            If (updController.showUpdateDialog() = System.Windows.Forms.DialogResult.OK) Then
                'Do download
                If (updController.downloadUpdatesDialog() = System.Windows.Forms.DialogResult.OK) Then
                    ' apply_update is set before asking about exit. Even if the user stays, the
                    ' flag remains set for whatever code reads it later.
                    apply_update = True
                    If AskForExitAfterUpdate() Then
                        MainInstance.Close()
                    End If
                End If

            End If
        End If
    End Sub
#End Region

#Region "[Einstellungen Registrieren]"

    Private Sub buttonRegistrieren_Click(sender As Object, e As RoutedEventArgs)
        Dim reg As New register
        reg.Owner = Me
        reg.ShowDialog()
    End Sub

    Private Sub buttonClearTemp_Click(sender As Object, e As RoutedEventArgs) Handles buttonClearTemp.Click
        ' Confirms, then clears the registration values, deletes the working directory, resets
        ' chosen settings and ends the process.
        If MessageBox.Show("Durch das Löschen der temporären Daten wird CheckoutDesk auf den Werkszustand zurückgesetzt." & Environment.NewLine & Environment.NewLine & "Dabei werden alle Einstellungen und Datenbanken gelöscht. Exportieren Sie bei Bedarf zuerst Ihre Produkt-, Kunden- und Ticketdatenbanken. Nach dem Vorgang wird CheckoutDesk beendet." & Environment.NewLine & Environment.NewLine & "Möchten Sie CheckoutDesk jetzt zurücksetzen?", "Temporäre Daten und Dateien löschen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            'Registry löschen
            Try
                ' CreateSubKey opens the key if it exists and creates it otherwise. Any exception
                ' from deleting the values is swallowed, so the reset continues.
                Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")
                key.DeleteValue("Registration")
                key.DeleteValue("Line1")
                key.DeleteValue("Line2")
            Catch ex As Exception
            End Try
            ' The path is read before any setting is changed, and the directory is removed with
            ' all its contents only if it exists.
            Dim wkDir As String = My.Settings.WorkingDirectory
            'Settings löschen
            If My.Computer.FileSystem.DirectoryExists(wkDir) Then
                My.Computer.FileSystem.DeleteDirectory(wkDir, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            'Prevent Logo loading in printerservice:
            My.Settings.Bon_Logo = ""
            My.Settings.Bon_Logo_Active = False
            ' Registration state and a few chosen settings are reset by hand. Settings not listed
            ' here keep their values.
            My.Settings.Registed = False
            My.Settings.Send_Regist = False
            My.Settings.Registed_SerialNo = ""
            'Reset CheckoutDesk to initial state
            My.Settings.Benutzer = ""
            My.Settings.Kassenlade = 0
            My.Settings.Km_Graphic_Active = False
            My.Settings.Waehrung = "€"
            ' Settings are saved before the End statement that follows, which stops the process at
            ' once without the window's normal closing path.
            My.Settings.Save()
            'Close CheckoutDesk
            End
        End If
    End Sub

#End Region

#Region "[Ribbon Expander]"
    Private Sub buttonHandbuch_Click(sender As Object, e As RoutedEventArgs) Handles buttonHandbuch.Click
        OpenHandbuch()
    End Sub

    ''' <summary>
    ''' Opens the Documents folder beside the program in the shell, or warns when the folder does
    ''' not exist.
    ''' </summary>
    Private Sub buttonOtherDocuments_Click(sender As Object, e As RoutedEventArgs) Handles buttonOtherDocuments.Click
        Dim dokPfad As String = My.Application.Info.DirectoryPath & "\Documents\"
        If My.Computer.FileSystem.DirectoryExists(dokPfad) Then
            Process.Start(dokPfad)
        Else
            MessageBox.Show("Der Ordner für Dokumente konnte nicht gefunden werden." & Environment.NewLine & "Neuinstallation könnte das Problem beheben.", "Dokumentenordner nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Each expander handler collapses the other two, so expanding one section closes the others.
    ''' </summary>
    Private Sub Exp_Komp_Expanded(sender As Object, e As RoutedEventArgs)
        Exp_Wort.IsExpanded = False
        Exp_Lic.IsExpanded = False
    End Sub

    Private Sub Exp_Lic_Expanded(sender As Object, e As RoutedEventArgs) Handles Exp_Lic.Expanded
        Exp_Wort.IsExpanded = False
        Exp_Komp.IsExpanded = False
    End Sub

    Private Sub Exp_Wort_Expanded(sender As Object, e As RoutedEventArgs)
        Exp_Lic.IsExpanded = False
        Exp_Komp.IsExpanded = False
    End Sub

#End Region

#Region "[NewsCenter]"
    ''' <summary>
    ''' WebBrowser.GoBack and GoForward throw when there is no history entry in that direction. The
    ''' empty Catch turns such clicks into no-ops.
    ''' </summary>
    Private Sub buttonNewsCenterBack_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewsCenterBack.Click
        Try
            NewsCenterWebBrowser.GoBack()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub buttonNewsCenterForeward_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewsCenterForeward.Click
        Try
            NewsCenterWebBrowser.GoForward()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the news page and applies HideScriptErrors. The Navigated handler applies it again
    ''' after each page load.
    ''' </summary>
    Private Sub RefreshNewsCenter()
        NewsCenterWebBrowser.Navigate("http://news.example/Data/CheckoutDesk/News/news.html")
        HideScriptErrors(NewsCenterWebBrowser, True)
    End Sub

    Private Sub buttonNewsCenterHome_Click(sender As Object, e As RoutedEventArgs) Handles buttonNewsCenterHome.Click
        RefreshNewsCenter()
    End Sub

    Private Sub NewsCenterWebBrowser_Navigated(sender As Object, e As System.Windows.Navigation.NavigationEventArgs) Handles NewsCenterWebBrowser.Navigated
        HideScriptErrors(NewsCenterWebBrowser, True)
    End Sub

    ''' <summary>
    ''' The news page is reloaded every time the tab receives a mouse click, not only the first
    ''' time.
    ''' </summary>
    Private Sub TabNewsCenter_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles TabNewsCenter.MouseDown
        RefreshNewsCenter()
    End Sub

#End Region

#Region "[Ribbon Schnellzugriff]"
    Private Sub buttonTipps_Click(sender As Object, e As RoutedEventArgs) Handles buttonTipps.Click
        Dim t As New Tipp
        t.Show()
    End Sub

    Private Sub buttonCalc_Click(sender As Object, e As RoutedEventArgs) Handles buttonCalc.Click
        ' calc.exe and mspaint.exe are started by name, so they are found through the system
        ' search path.
        Process.Start("calc.exe")
    End Sub

    Private Sub buttonPaint_Click(sender As Object, e As RoutedEventArgs) Handles buttonPaint.Click
        Process.Start("mspaint.exe")
    End Sub

    Private Sub buttonWebcamBarcode_Click(sender As Object, e As RoutedEventArgs) Handles buttonWebcamBarcode.Click
        Process.Start("http://www.imediaman.com/freetoys/")
    End Sub

    Private Sub buttonWinBlack_Click(sender As Object, e As RoutedEventArgs) Handles buttonWinBlack.Click
        TurnMonitorOff.MonitorAusschalten()
    End Sub

    Private Sub buttonBonAbschneiden_Click(sender As Object, e As RoutedEventArgs) Handles buttonBonAbschneiden.Click
        BonAbschneiden("")
    End Sub

    ''' <summary>
    ''' Opens a new owned window on each click, without waiting for it to close.
    ''' </summary>
    Private Sub buttonContribute_Click(sender As Object, e As RoutedEventArgs)
        Dim c As New Contribute()
        c.Owner = Me
        c.Show()
    End Sub
#End Region

#End Region


End Class
