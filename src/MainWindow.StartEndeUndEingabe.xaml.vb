' Runs the main window's life cycle and its keyboard and text input. The Loaded handler sets
' MainInstance, loads settings, logs a user in, opens the last bill, opens database files named on
' the command line, applies the saved look and starts the timers. ExitProgram writes back the
' window geometry, lock states and quick-access height that Loaded restores. On close, Closing may
' first divert into a feedback dialog and cancel. Otherwise it goes through CheckAndExitProgram,
' and once a close goes through, Closed ends the process. The file also handles quick-access
' export and import, the jump list, the tray menu, input hints and one-shot focus timers.
Imports System.Windows
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "Funktionen"

#Region "Menüband"

#Region "Datei"

#Region "Synchronisation"

    ''' <summary>
    ''' Exportiere Schnellzugriffstafel in eine neue Datei
    ''' </summary>
    Private Sub buttonSchnellExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonSchnellExport.Click
        Dim savediag As New Windows.Forms.SaveFileDialog
        savediag.Filter = "Schnellzugriff-Tafel|*.cdfa2"
        If (savediag.ShowDialog = Forms.DialogResult.OK) Then
            Dim c As New ProductShortcutControl(GlobalDbConnection)
            ' The export reads the shortcuts where ProductShortcutControl keeps them and uses
            ' .cdfa2, unlike the .cdfa snapshot written on exit.
            SaveSchnellzugriff(savediag.FileName, c.getProductShortcuts())
        End If
    End Sub

    ''' <summary>
    ''' Importiere Schnellzugriffstafel aus einer Datei
    ''' </summary>
    Private Sub buttonSchnellImport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonSchnellImport.Click
        Dim opendialog As New Windows.Forms.OpenFileDialog
        opendialog.Filter = "Schnellzugriff-Tafel|*.cdfa2"
        If (opendialog.ShowDialog = Forms.DialogResult.OK) Then
            Dim c As New ProductShortcutControl(GlobalDbConnection)
            Dim schnellzugriffe As New List(Of SchnellzugriffItem)
            ' The file is read before dropAll runs. If reading throws, the stored shortcuts stay
            ' untouched; a file that yields no items leaves the store empty.
            LoadSchnellzugriff(opendialog.FileName, schnellzugriffe)
            ' Dropping first makes the import a full replacement, not a merge with the existing
            ' shortcuts.
            c.dropAll()
            For Each S As SchnellzugriffItem In schnellzugriffe
                c.insertProductShortcut(S)
            Next
            ' Rebuilds the visible quick-access panel from the store the import has just
            ' rewritten.
            AktualisiereSchnellzugriffe()
        End If
    End Sub

#End Region

#End Region

#Region "Jumpliste löschen"

    Private Sub createJumpListItems()
        Dim myJumpTask As New Shell.JumpTask()
        ' The jump list is attached to the application before the task is added; nothing shows
        ' until Apply at the end commits it.
        Shell.JumpList.SetJumpList(Application.Current, myJumpList)

        With myJumpTask
            .Title = "Kassenlade auswerfen"
            .Description = "Wift die Kassenlade gemäß den Einstellungen aus."
            .IconResourcePath = "/CheckoutDesk;component/Images/Other/kassenlade_small.png"
            ' The task starts this same executable again and passes the single argument ocd.
            .ApplicationPath = System.Reflection.Assembly.GetEntryAssembly.Location()
            .Arguments = "ocd"
        End With
        myJumpList.JumpItems.Add(myJumpTask)
        myJumpList.Apply()
    End Sub

#End Region

#Region "Info-Icon"

#Region "Kassenlade auswerfen"

    Private Sub createNotifyIconItems()
        ' The menu and item are shared fields; Loaded calls this once, after the tray icon has
        ' been made visible.
        ContextMenuStrip_NotifyIcon.Items.Add(Item_OpenCashDrawer)
        ni.ContextMenuStrip = ContextMenuStrip_NotifyIcon
    End Sub


    Private Sub Item_OpenCashDrawer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Item_OpenCashDrawer.Click
        OpenCashDrawer()
    End Sub

    Private Sub OpenCashDrawer()
        KassenladeAuswerfen()
    End Sub
#End Region

#End Region

#Region "Schließen und Exit Handling"
    ''' <summary>
    ''' End stops the whole process at once, so other open windows and all running timers end with
    ''' the main window.
    ''' </summary>
    Private Sub MainWindow_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        End
    End Sub


    Private Sub ExitProgram()
        ' Saves the GridLength's numeric value; Loaded turns it back into a GridLength for
        ' SchnellzugriffRow.
        My.Settings.SchnellzugriffHeight = Me.SchnellzugriffRow.Height.Value
        If Not (kb Is Nothing) Then
            My.Settings.Kb_Lock_Active = kb.islocked
        End If
        My.Settings.Km_Locked = km.islocked
        ' A window closed at exactly Left=0 and Top=0 is stored as 0,0, which Loaded reads as no
        ' saved position and so does not restore.
        My.Settings.Last_Size = New System.Drawing.Size(MainInstance.Width, MainInstance.Height)
        My.Settings.Last_Point = New System.Drawing.Point(MainInstance.Left, MainInstance.Top)
        ' Only the maximized state is kept; Loaded maximizes again when this flag is True.
        If MainInstance.WindowState = WindowState.Maximized Then
            My.Settings.Fullscreen = True
        Else
            My.Settings.Fullscreen = False
        End If
        ' Settings are saved before the databases and snapshots are written, so they persist even
        ' if one of the later saves throws.
        My.Settings.Save()
        'Datenbanken automatisch speichern
        If DatabasesLoaded Then AutoSaveDatabases(My.Settings.WorkingDirectory)
        ' The file snapshot is skipped only when both Use_TableShortcuts_From_DB and
        ' storage_method_db are True; if either is False, it is written.
        If My.Settings.Use_TableShortcuts_From_DB = False OrElse My.Settings.storage_method_db = False Then
            SaveTischuebersicht(My.Settings.WorkingDirectory & "\Current_Tischuebersicht.cdtbl", TischuebersichtInfo)
        End If
        If My.Settings.Use_ProductShortcuts_From_DB = False OrElse My.Settings.storage_method_db = False Then
            SaveSchnellzugriff(My.Settings.WorkingDirectory & "\Current_FastAccess.cdfa", SchnellzugriffInfo)
        End If

        ' Hides the tray icon so it does not stay in the notification area after the process ends.
        MainInstance.ni.Visible = False
        'Update durchführen
        If apply_update Then
            ' The update runs last, after every setting and file above has been written.
            updController.applyUpdate()
        End If

    End Sub

    ''' <summary>
    ''' Zeige den Passwortdialog, falls aktiviert.
    ''' </summary>
    Private Function CheckAndExitProgram() As Boolean
        ' Returns True only when ExitProgram has actually run. False means the admin check failed,
        ' and Closing then cancels the close.
        If (My.Settings.PasswordOnExit = True) Then
            If GetAdminRights(Me, GlobalDbConnection, True) Then
                ExitProgram()
                Return True
            Else
                Return False
            End If
        Else
            ExitProgram()
            Return True
        End If
    End Function

    Private Sub MainWindow_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' LastBill is persisted by the Save in ExitProgram or in the feedback branch, and Loaded
        ' uses it to reopen this bill.
        If currentRechnung IsNot Nothing Then
            My.Settings.LastBill = currentRechnung.RID
        End If
        ' The counter rises on every close attempt, cancelled ones included. The prompt therefore
        ' appears on the 5th, 10th, 15th attempt and so on while FeedbackSent is False.
        My.Settings.TimesStarted += 1
        If (My.Settings.TimesStarted Mod 5) = 0 AndAlso My.Settings.FeedbackSent = False Then
            Dim x As MessageBoxResult = MessageBox.Show("Anscheinend benutzen Sie CheckoutDesk recht oft. Die Entwickler würden sich sehr über Ihr Feedback freuen. Die Software wird Ihnen kostenlos zur Verfügung gestellt - doch als Bezahlung ist eine kurze Nachricht von Ihnen vorgesehen." & Environment.NewLine & Environment.NewLine & _
            "Möchten Sie jetzt eine Rezension an die Entwickler schreiben?", "Feedback senden?", MessageBoxButton.YesNo, MessageBoxImage.Question)

            ' Yes cancels the close and opens feedback without a modal wait, skipping ExitProgram,
            ' so the user has to close again. No falls through to the normal exit.
            If x = MessageBoxResult.Yes Then
                My.Settings.FeedbackSent = True
                My.Settings.Save()
                e.Cancel = True
                Dim feedbackdialog As New Feedback
                feedbackdialog.Owner = Me
                feedbackdialog.Show()
                Exit Sub
            End If
        End If

        If Not CheckAndExitProgram() Then
            e.Cancel = True
        End If

    End Sub

#End Region

#End Region

#Region "Laden"
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Set first because ExitProgram and later steps here reach the window through
        ' MainInstance.
        MainInstance = Me
        ' focuser is one-shot: its tick handler stops it after setting focus once.
        focuser.Interval = 100
        Me.Title = "CheckoutDesk " & My.Application.Info.Version.Major.ToString
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
        RefreshNewsCenter()
        ' TryFindResource gives Nothing for a missing key, and the CType then leaves the animation
        ' field Nothing.
        MainBlurAnim = CType(Me.TryFindResource("BlurAnimation"), Media.Animation.Storyboard)
        MainDeblurAnim = CType(Me.TryFindResource("DeblurAnimation"), Media.Animation.Storyboard)
        GreenTipAnim = CType(Me.TryFindResource("GreenTip"), Media.Animation.Storyboard)
        RedTipAnim = CType(Me.TryFindResource("RedTip"), Media.Animation.Storyboard)
        WhiteTipAnim = CType(Me.TryFindResource("WhiteTip"), Media.Animation.Storyboard)
        LoadSettings()
        ' Configures the update client to look only for final releases and to restart the
        ' application after an update.
        updController.updateUrl = "http://updates.example/Update_Service/CheckoutDesk/"
        updController.projectId = "00000000-0000-0000-0000-000000000000"
        updController.publicKey = "<RSAKeyValue><Modulus>PUBLIC_KEY_PLACEHOLDER</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
        updController.restartApplication = True
        updController.releaseFilter.checkForFinal = True
        updController.releaseFilter.checkForBeta = False
        updController.releaseFilter.checkForAlpha = False
        LoadBenutzerList(BenutzerList)
        Dim userCtrl As New UserControl(GlobalDbConnection)
        Dim users As List(Of Benutzer) = userCtrl.getUsers()
        Dim currentUser As Benutzer = userCtrl.getUser(Environment.UserName)
        ' With no users at all, the current Windows account is created with an empty password and
        ' role Chef, and logged in.
        If users.Count = 0 Then
            Dim newUser As New Benutzer(Environment.UserName, "", "Chef")
            userCtrl.insertUser(newUser)
            Eingeloggter_Benutzer = newUser
        ElseIf currentUser IsNot Nothing AndAlso currentUser.BenutzerPasswort = "" Then
            Eingeloggter_Benutzer = currentUser
        Else
            ' LockMe(False) runs before the dialog and LockMe(True) only when ShowDialog returns
            ' True, so a cancelled login leaves the state set by LockMe(False).
            LockMe(False)
            Dim login As New LogIn
            login.GlobalDbConnection = GlobalDbConnection
            login.Owner = Me
            If login.ShowDialog() = True Then
                LockMe(True)
            End If
        End If
        AktualisiereBenutzer()
        bc = New BillControl(GlobalDbConnection)
        ' Without a connection, network messages, reconnect and network are hidden or disabled,
        ' and neither server timer is started.
        If GlobalDbConnection Is Nothing Then
            RibbonGroup_NetMessages.Visibility = Visibility.Collapsed
            buttonDbReconnect.Visibility = Visibility.Collapsed
            buttonNetzwerk.IsEnabled = False
        Else
            AddHandler GlobalDbConnection.StateChange, AddressOf DbConnStateChanged
            RibbonGroup_NetMessages.Visibility = Visibility.Visible
            ' Calls the state handler once by hand so the UI matches the current state before any
            ' StateChange event fires.
            DbConnStateChanged(GlobalDbConnection.State)
            timer_refreshbills_from_server.Interval = 1000
            timer_refreshbills_from_server.Start()
            timer_reconnect.Start()
        End If
        ' LastUpdateSearch is stamped only here. With AutoUpdate off it ages, and the banner below
        ' eventually appears.
        If My.Settings.AutoUpdate Then
            updController.checkForUpdatesAsync()
            My.Settings.LastUpdateSearch = DateTime.Now
            My.Settings.Save()
        End If
        Dim d As TimeSpan = DateTime.Now.Subtract(My.Settings.LastUpdateSearch)
        ' Math.Round rounds halves to even: 10.6 days gives 11 and shows the banner, while 10.5
        ' gives 10 and does not.
        If Math.Round(d.TotalDays) > 10 Then
            LastUpdateInfoBorder.Visibility = Visibility.Visible
            TextBlock_LastUpdateInfo.Text = "Es wurde seit " & Math.Round(d.TotalDays).ToString & " Tagen nicht mehr nach Updates gesucht. Bitte suchen Sie demnächst wieder nach Updates."
        End If
        CheckRegistration()
        Dim found As Boolean = False
        Dim bills As List(Of Rechnung) = bc.getBills("")
        ' The loop does not stop at the first match; found only records that LastBill matched a
        ' bill.
        For Each p As Rechnung In bills
            If p.RID = My.Settings.LastBill Then
                RechnungWechseln(bc.getBill(p.RID))
                found = True
            End If
        Next
        ' If the saved bill is gone, the first bill in the list opens; with no bills, the bill
        ' selection is shown.
        If Not found Then
            If bills.Count <> 0 Then
                RechnungWechseln(bc.getBill(bills(0).RID))
            Else
                ZeigeRechnungsAuswahl()
            End If
        End If
        If currentRechnung IsNot Nothing Then
            ListViewRechnung.ItemsSource = currentRechnung.Products
        End If
        ' The bill list view is bound to the same list that was searched above.
        ListViewRechnungen.ItemsSource = bills
        ' Only the pair 0,0 means unset, so a saved point such as 0,200 is still restored; the
        ' size check works the same way.
        If Not (My.Settings.Last_Point.Y = 0 And My.Settings.Last_Point.X = 0) Then
            Me.Left = My.Settings.Last_Point.X
            Me.Top = My.Settings.Last_Point.Y
        End If
        If Not (My.Settings.Last_Size.Height = 0 And My.Settings.Last_Size.Width = 0) Then
            Me.Height = My.Settings.Last_Size.Height
            Me.Width = My.Settings.Last_Size.Width
        End If
        If My.Settings.Fullscreen Then
            Me.WindowState = WindowState.Maximized
        End If
        Printerfont = New System.Drawing.Font(My.Settings.Bon_FontFamily, CSng(My.Settings.Bon_FontSize))
        ' Index 0 is the executable path, so the arguments start at 1.
        For s As Integer = 1 To Environment.GetCommandLineArgs.Count - 1
            Dim r As String = Environment.GetCommandLineArgs(s)
            ' ToUpper makes the extension match case-insensitive. Product and customer windows get
            ' the file path, separat and a visible Save button; ticket and voucher windows only
            ' get the title.
            If r.ToUpper.EndsWith(".CDP") Or r.ToUpper.EndsWith(".CDP2") Then
                Dim products As New List(Of Produkt)
                LoadProductDatabase(r, True, products)
                Dim productDb As New Database_Product(products)
                productDb.Show()
                productDb.Button_Save.Visibility = Visibility.Visible
                productDb.Title = r
                productDb.separat_path = r
                productDb.separat = True
                productDb.ToggleButton1.IsChecked = True
                productDb.AktualisiereAnzahl()
            ElseIf r.ToUpper.EndsWith(".CDC") Or r.ToUpper.EndsWith(".CDC2") Then
                Dim customers As New List(Of Kunde)
                LoadCustomerDatabase(r, True, customers)
                Dim customerDb As New Database_Customer(customers)
                customerDb.Show()
                customerDb.ToggleButton1.IsChecked = True
                customerDb.Button_Save.Visibility = Visibility.Visible
                customerDb.Title = r
                customerDb.separat_path = r
                customerDb.separat = True
            ElseIf r.ToUpper.EndsWith(".CDT") Then
                Dim tickets As New List(Of Ticket)
                LoadTicketDatabase(r, True, tickets)
                Dim ticketDb As New Database_Ticket(tickets)
                ticketDb.Show()
                ticketDb.ToggleButton1.IsChecked = True
                ticketDb.Title = r
            ElseIf r.ToUpper.EndsWith(".CDV") Then
                Dim vouchers As New List(Of Gutschein)
                LoadVoucherDatabase(r, True, vouchers)
                Dim voucherDb As New Database_Voucher(vouchers)
                voucherDb.Show()
                voucherDb.Title = r
                voucherDb.ToggleButton1.IsChecked = True
            End If
        Next
        If My.Settings.Clipboardwatcher Then
            clipboardwatcher.Interval = 1000
            clipboardwatcher.Start()
        End If
        MainInstance.Column_Price.Text = "Preis " & My.Settings.Waehrung
        MainInstance.Foreground = New Media.SolidColorBrush(Media.Color.FromArgb(255, My.Settings.Main_Foreground_R, My.Settings.Main_Foreground_G, My.Settings.Main_Foreground_B))
        ' Mode 1 paints a solid ARGB color and mode 2 paints an image. Any other value, or a
        ' missing image file, keeps the default background.
        If My.Settings.Main_Background = 1 Then
            MainInstance.Background = New Media.SolidColorBrush(Media.Color.FromArgb(My.Settings.Main_Color_A, My.Settings.Main_Color_R, My.Settings.Main_Color_G, My.Settings.Main_Color_B))
        ElseIf My.Settings.Main_Background = 2 AndAlso My.Computer.FileSystem.FileExists(My.Settings.Main_Image) Then
            Dim bmp As New Media.Imaging.BitmapImage
            bmp.BeginInit()
            ' The Uri constructor needs an absolute path here; a relative string throws
            ' UriFormatException.
            bmp.UriSource = New Uri(My.Settings.Main_Image)
            bmp.EndInit()
            MainInstance.Background = New Media.ImageBrush(bmp)
        End If
        ' Value 2 gives the blue ribbon, 3 the black one; any other value leaves the ribbon as it
        ' is.
        If My.Settings.Main_RibbonColor = 2 Then
            MainInstance.BlueRibbon()
        ElseIf My.Settings.Main_RibbonColor = 3 Then
            MainInstance.BlackRibbon()
        End If
        ni.Icon = My.Resources.Aha_Soft_Large_Business_Cash_register
        ni.Visible = True
        ni.Text = "CheckoutDesk " & My.Application.Info.Version.Major.ToString
        createNotifyIconItems()
        createJumpListItems()
        If My.Settings.Km_AutoStart Then
            km.Show()
        End If
        If My.Settings.KB_AutoStart Then
            kb.Show()
        End If
        If My.Settings.RU_Autostart Then
            ru.Show()
        End If
        AktualisiereTischuebersicht()
        AktualisiereSchnellzugriffe()
        ' Applied after the panel is filled, using the height ExitProgram stored.
        SchnellzugriffRow.Height = New GridLength(My.Settings.SchnellzugriffHeight)
        clock.Interval = 1000
        ' With the clock hidden, the analog clock's own timer is also disabled, and the clock
        ' field timer is never started.
        If Not My.Settings.ViewClock Then
            GroupBox_Uhr.Visibility = Visibility.Collapsed
            AnalogClock1.TimerClock.Enabled = False
        Else
            RefreshClock()
            clock.Start()
        End If
        CheckOS()
        KeyPass_LogOutWatcher.Interval = 1000
        KeyPass_LogOutWatcher.Start()
        CorrectMissingRnr()
    End Sub
#End Region

#Region "Tastaturbefehle"
    Private Sub MainWindow_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' F10 and F12 are not handled and fall through to HideEastereggs only.
        If e.Key = Key.F1 Then
            OpenHandbuch()
        ElseIf e.Key = Key.F2 Then
            ' F2 to F4 do nothing in TischVerbinden mode (the payment), so bill items cannot be
            ' deleted while the bill is being paid.
            If Not (ziffernblock_mode = Ziffernblock_Modus.TischVerbinden) Then
                LoescheLetztesProdukt()
            End If
        ElseIf e.Key = Key.F3 Then
            If Not (ziffernblock_mode = Ziffernblock_Modus.TischVerbinden) Then
                LoescheMarkierteProdukte()
            End If
        ElseIf e.Key = Key.F4 Then
            If Not (ziffernblock_mode = Ziffernblock_Modus.TischVerbinden) Then
                LoescheAlleProdukte()
            End If
        ElseIf e.Key = Key.F5 Then
            Bezahlen(True)
        ElseIf e.Key = Key.F6 Then
            ZeigeRechnungsAuswahl()
        ElseIf e.Key = Key.F7 Then
            Sperren()
        ElseIf e.Key = Key.F8 Then
            If ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
                ' The argument is True only in TischVerbinden mode; every other mode passes False.
                SetCustomer(True)
            Else
                SetCustomer(False)
            End If
        ElseIf e.Key = Key.F9 Then
            ' F9 picks a voucher while paying and creates one while shopping; in other modes it
            ' does nothing.
            If ziffernblock_mode = Ziffernblock_Modus.TischVerbinden Then
                Dim u As New SelectVoucher(GlobalDbConnection)
                u.Owner = Me
                u.ShowDialog()
            ElseIf ziffernblock_mode = Ziffernblock_Modus.Einkaufen Then
                CreateGutschein()
            End If
        ElseIf e.Key = Key.F11 Then
            Dim ret As New Retoure(GlobalDbConnection)
            ret.Owner = Me
            ret.ShowDialog()
        End If
        ' Runs after every key that reaches this handler, so the game buttons follow the Caps Lock
        ' state read at that moment.
        HideEastereggs()
    End Sub

    Private Sub HideEastereggs()
        If My.Computer.Keyboard.CapsLock Then
            Headline_Games.Visibility = Visibility.Visible
            buttonGameBallBreaker.Visibility = Visibility.Visible
            buttonGameMrWorm.Visibility = Visibility.Visible
            buttonGamePong.Visibility = Visibility.Visible
        Else
            Headline_Games.Visibility = Visibility.Collapsed
            buttonGameBallBreaker.Visibility = Visibility.Collapsed
            buttonGameMrWorm.Visibility = Visibility.Collapsed
            buttonGamePong.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region

#Region "Eingabe"
    Private Sub TextBox_Eingabe_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox_Eingabe.KeyDown
        If e.Key = Key.Enter Then
            ' Enter hands the whole text to Einkaufen; Reset(False) then runs whatever the
            ' purchase did.
            Einkaufen(TextBox_Eingabe.Text)
            Reset(False)
        End If
    End Sub

    Private Sub TextBox_Eingabe_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextBox_Eingabe.TextChanged
        ' A new ProductControl is created on every text change, including the special codes that
        ' never use it.
        Dim pc As New ProductControl(GlobalDbConnection)
        ' The codes 00 to 03 match only as the whole text. Each sets a fixed color and hint, and
        ' no product lookup is done for them.
        If TextBox_Eingabe.Text = "00" Then
            ColorTxtEingabeBackground(Media.Brushes.GreenYellow)
            lblEingabeInfo.Text = Lang.Eingabe00
        ElseIf TextBox_Eingabe.Text = "01" Then
            ColorTxtEingabeBackground(Media.Brushes.Red)
            lblEingabeInfo.Text = Lang.Eingabe01
        ElseIf TextBox_Eingabe.Text = "02" Then
            ColorTxtEingabeBackground(Media.Brushes.Red)
            lblEingabeInfo.Text = Lang.Eingabe02
        ElseIf TextBox_Eingabe.Text = "03" Then
            ColorTxtEingabeBackground(Media.Brushes.Red)
            lblEingabeInfo.Text = Lang.Eingabe03
        Else
            Dim p As Produkt = Nothing
            ' Without IntelliSense, p stays Nothing and every other text takes the no-match
            ' branch.
            If My.Settings.IntelliSense Then
                p = pc.getProduct(TextBox_Eingabe.Text)
            End If
            If p IsNot Nothing Then
                ColorTxtEingabeBackground(Media.Brushes.LightBlue)
                ' For Name Wasser, Preis 1.5 and Waehrung €, the label reads Wasser  [1.5€]; the
                ' decimal separator follows the current culture.
                lblEingabeInfo.Text = p.Name & "  " & "[" & p.Preis & My.Settings.Waehrung & "]"
            Else
                ' When setTipColorBack is False, the current background survives this one change.
                ' The flag is then set, so the next unmatched text resets the background to white.
                If setTipColorBack Then
                    ColorTxtEingabeBackground(Media.Brushes.White)
                Else
                    setTipColorBack = True
                End If
                lblEingabeInfo.Text = Lang.EingabeInfo
            End If
        End If
    End Sub

    Private Sub ColorTxtEingabeBackground(ByVal brush As Media.Brush)
        Border_TextBox_Eingabe_Container.Background = brush
    End Sub

#End Region

#Region "Ribbon"

    Private Sub MainRibbon_IsMinimizedChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        ' Minimized and expanded differ by the same 90 units in both the tab margin (45 versus
        ' 135) and the minimum height (550 versus 640).
        If MainRibbon.IsMinimized Then
            Dim rmg As Thickness = TabControl3.Margin
            rmg.Top = 45
            TabControl3.Margin = rmg
            Me.MinHeight = 550
            MainRibbon.ShowQuickAccessToolBarAboveRibbon = True
        Else
            Dim rmg As Thickness = TabControl3.Margin
            rmg.Top = 135
            TabControl3.Margin = rmg
            Me.MinHeight = 640
            MainRibbon.ShowQuickAccessToolBarAboveRibbon = True
        End If
    End Sub

#End Region

#Region "Focuser"

    ''' <summary>
    ''' Each focus timer acts once because it stops itself on its first tick; starting it again is
    ''' the way to focus again.
    ''' </summary>
    Private Sub focuser_Tick(sender As Object, e As System.EventArgs) Handles focuser.Tick
        txt_Gegeben.Focus()
        focuser.Stop()
    End Sub

    Private Sub focuser2_Tick(sender As Object, e As System.EventArgs) Handles focuser2.Tick
        focuser2.Stop()
        TextBox_Eingabe.Focus()
    End Sub

#End Region

#Region "Sizechanged"

    Private Sub MainWindow_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' The bill name column fills what is left after 460 units; a window 1024 wide gives a
        ' column 564 wide.
        RechnungsnameGridViewColumn.Width = Me.Width - 460
    End Sub

#End Region

#Region "Cashdesk Komfortmodus"

    Private Sub buttonKioskMode_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonKioskMode.Click
        toggleFullscreen()
    End Sub

#End Region

#End Region

End Class
