' Reads the stored application settings into the controls of the settings window, and handles the
' window's buttons: saving, hiding or closing, user accounts, a beta update check, user barcodes,
' and picking files and the receipt font. When the window is loaded, the printer and port lists
' are refreshed first, then LoadSettings fills every control from My.Settings, and only then is
' geladen set. OK and Apply both go through SaveSettings. The code shares state with the rest of
' the program through My.Settings, the shared update controller, window_closed, apply_update and
' Printerfont. Picking the cash drawer program or the logo writes straight into My.Settings rather
' than waiting for SaveSettings.
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports updateSystemDotNet.Controller
Imports System
Imports System.Windows
Imports System.ComponentModel
Imports System.Net.Sockets
'PresentationCore muss referenziert werden! (Erweiterungen/Eigenschaften->Verweise)
Imports System.Windows.Media
Imports System.Windows.Controls
Imports Microsoft.VisualBasic.Strings
Imports System.Data

Partial Public Class Einstellungen
    Inherits Window

    ''' <summary>
    ''' Copies each persisted value into its control, and seeds the two empty text lists with
    ''' defaults. It also fills the monitor lists from the screens attached now, and reads the
    ''' autostart and file-type state from the system rather than from My.Settings. The Loaded
    ''' handler calls it after the port and printer lists are refreshed and before geladen is set.
    ''' </summary>
    Private Sub LoadSettings()
        'Load everything that is saved "normally" by the Settings (My.Settings).
        'Collect all needed informations from the Controls (CheckBoxes, TextBox, RadionButtons, Comboboxen etc.)

        'General
        cb_Waehrung.Text = My.Settings.Waehrung
        CheckBox_AutoUpdate.IsChecked = My.Settings.AutoUpdate
        UD_RNr.Value = My.Settings.RechnungsNr
        ' RNrGezeigt is read back from the up-down control rather than from the setting, so it
        ' holds the invoice number as the control shows it at load time.
        RNrGezeigt = UD_RNr.Value
        UD_KritPBest.Value = My.Settings.KritischerProduktbestand
        CheckBox_ClipboardWatching.IsChecked = My.Settings.Clipboardwatcher
        CheckBox_IntelliSense.IsChecked = My.Settings.IntelliSense

        TextBox_ProzRabBez.Text = My.Settings.ProzRabBez

        'MwSt A - D
        txt_MwSt_A.Text = My.Settings.MwSt_A.ToString()
        txt_MwSt_B.Text = My.Settings.MwSt_B.ToString()
        txt_MwSt_C.Text = My.Settings.MwSt_C.ToString()
        txt_MwSt_D.Text = My.Settings.MwSt_D.ToString()

        'RadioButtons - Kassenlade
        If My.Settings.Kassenlade = 0 Then
            rb_KassenladeInaktiv.IsChecked = True
        ElseIf My.Settings.Kassenlade = 1 Then
            rb_KassenladeStandardsignal.IsChecked = True
        ElseIf My.Settings.Kassenlade = 2 Then
            rb_KassenladeBondrucker.IsChecked = True
        ElseIf My.Settings.Kassenlade = 3 Then
            rb_KassenladeProgramm.IsChecked = True
        End If
        cb_KassenladePort.Text = My.Settings.Kassenlade_Port
        txt_KassenladeString.Text = My.Settings.Kassenlade_Userstring
        cb_KassenladeUserstring.IsChecked = My.Settings.Kassenlade_Userstring_Active
        cb_KassenladePara.IsChecked = My.Settings.KassenladeParaActive
        txt_KassenladePara.Text = My.Settings.KassenladePara
        ' The setting is a Boolean, so the ElseIf branch is taken for every False; exactly one of
        ' the two modes gets checked.
        If My.Settings.Kassenlade_Bondrucker_Treiber = True Then
            rb_KassenladeBondruckerDriver.IsChecked = True
        ElseIf My.Settings.Kassenlade_Bondrucker_Treiber = False Then
            rb_KassenladeBondruckerDirect.IsChecked = True
        End If
        ComboBox_KassenladeBondrucker_DirectPort.Text = My.Settings.Kassenlade_Bondrucker_DirectPort

        'Bondruckerkonfiguration
        If My.Settings.Printer_Bon_Mode = 0 Then
            RadioButton_WindowsPrinter_Bon.IsChecked = True
        ElseIf My.Settings.Printer_Bon_Mode = 1 Then
            RadioButton_DirectPrinter_Bon.IsChecked = True
        End If

        CheckBox_AutoBon.IsChecked = My.Settings.AutoBon
        txtTextBefore.Text = My.Settings.Bon_Before
        txtTextBehind.Text = My.Settings.Bon_After

        CheckBox_Angestellter.IsChecked = My.Settings.Bon_Angestellter
        CheckBox_Logo.IsChecked = My.Settings.Bon_Logo_Active
        CheckBox_CutBon.IsChecked = My.Settings.CutBon
        ComboBox_DirectPort.Text = My.Settings.Printer_Bon_PortName
        IntegerUpDown_DirectBaud.Value = My.Settings.Printer_Bon_Baud
        txtDirectTitle.Text = My.Settings.Printer_Bon_DirectHeader
        txtDirectSubtitle.Text = My.Settings.Printer_Bon_DirectSubtitle

        ComboBoxBonPrinter.Text = My.Settings.Printer_Bon_Name

        CheckBox_SendPrintLogoCmd.IsChecked = My.Settings.PrintDirectLogo
        CheckBox_PrintHeaderTxt.IsChecked = My.Settings.PrintDirectHeader

        IUD_MaxEntriesPerPage.Value = My.Settings.PrintEntryLimitPerPage
        txtPrintAddress1.Text = My.Settings.PrintOwnAddress1
        txtPrintAddress2.Text = My.Settings.PrintOwnAddress2
        ComboBox_BonFormat.SelectedIndex = My.Settings.PrintBonFormat
        TextBox_VoucherBefore.Text = My.Settings.PrintVoucherTextBefore
        TextBox_VoucherAfter.Text = My.Settings.PrintVoucherTextAfter
        TextBox_PricetagBefore.Text = My.Settings.PrintPricetagTextBefore
        TextBox_PricetagAfter.Text = My.Settings.PrintPricetagTextAfter
        TextBox_TicketBefore.Text = My.Settings.PrintTicketTextBefore
        TextBox_TicketAfter.Text = My.Settings.PrintTicketTextAfter

        txtBonHeadline.Text = My.Settings.Bill_Headline
        CheckBox_Bon_Barcode.IsChecked = My.Settings.Bon_PrintBarcode
        txtBonHeadlineDirect.Text = My.Settings.Bill_Headline_Direct

        'Voucher
        If My.Settings.Printer_Voucher_Mode = 0 Then
            RadioButton_WindowsPrinter_Voucher.IsChecked = True
        ElseIf My.Settings.Printer_Voucher_Mode = 1 Then
            RadioButton_DirectPrinter_Voucher.IsChecked = True
        End If
        IntegerUpDown_DirectBaud_Voucher.Value = My.Settings.Printer_Voucher_Baud
        CheckBox_CutBon_Voucher.IsChecked = My.Settings.Printer_Voucher_Cut
        ComboBox_DirectPort_Voucher.Text = My.Settings.Printer_Voucher_PortName
        ComboBoxVoucherPrinter.Text = My.Settings.Printer_Voucher_Name

        'Kitchen
        If My.Settings.Printer_Kitchen_Mode = 0 Then
            RadioButton_WindowsPrinter_Kitchen.IsChecked = True
        ElseIf My.Settings.Printer_Kitchen_Mode = 1 Then
            RadioButton_DirectPrinter_Kitchen.IsChecked = True
        End If
        CheckBox_CutBon_Kitchen.IsChecked = My.Settings.Printer_Kitchen_CutBon
        ComboBox_DirectPort_Kitchen.Text = My.Settings.Printer_Kitchen_PortName
        IntegerUpDown_DirectBaud_Kitchen.Value = My.Settings.Printer_Kitchen_Baud
        ComboBoxKitchenPrinter.Text = My.Settings.Printer_Kitchen_Name

        'Listen
        ComboBoxListsPrinter.Text = My.Settings.Printer_Lists_Name


        'Benutzerverwaltung
        ListView_Benutzer.ItemsSource = uc.getUsers()

        'Modify tab to server dependend view
        If (GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open) Then
            GroupBox_UserAccounts.Header = "Benutzerkonten auf dem Datenbankserver"
        End If

        'Benutzereinstellungen
        'Standard
        'Handling Button is for every User available
        CheckBox_Storno.IsChecked = My.Settings.User_Storno
        CheckBox_Stat.IsChecked = My.Settings.User_Stat
        CheckBox_DBS.IsChecked = My.Settings.User_PDB
        CheckBox_Chat.IsChecked = My.Settings.User_Chat

        'Backgroundsettings
        CheckBox_KM_Graphic.IsChecked = My.Settings.Km_Graphic_Active
        'Buttoncolors
        ColorPicker_Main.SelectedColor = Color.FromArgb(My.Settings.Main_Color_A, My.Settings.Main_Color_R, My.Settings.Main_Color_G, My.Settings.Main_Color_B)
        ColorPicker_KM.SelectedColor = Color.FromArgb(My.Settings.KM_Color_A, My.Settings.KM_Color_R, My.Settings.KM_Color_G, My.Settings.KM_Color_B)
        ColorPicker_KB.SelectedColor = Color.FromArgb(My.Settings.KB_Color_A, My.Settings.KB_Color_R, My.Settings.KB_Color_G, My.Settings.KB_Color_B)
        'Backgrounds
        If My.Settings.Main_Background = 0 Then
            RadioButton_MainDefault.IsChecked = True
        ElseIf My.Settings.Main_Background = 1 Then
            RadioButton_MainColor.IsChecked = True
        ElseIf My.Settings.Main_Background = 2 Then
            RadioButton_MainImage.IsChecked = True
        End If
        'RibbonColor
        If My.Settings.Main_RibbonColor = 1 Then
            RadioButton_MainSilver.IsChecked = True
        ElseIf My.Settings.Main_RibbonColor = 2 Then
            RadioButton_MainBlue.IsChecked = True
        ElseIf My.Settings.Main_RibbonColor = 3 Then
            RadioButton_MainNight.IsChecked = True
        End If

        'Fontcolor
        ColorPicker_MainForeground.SelectedColor = Color.FromArgb(255, My.Settings.Main_Foreground_R, My.Settings.Main_Foreground_G, My.Settings.Main_Foreground_B)

        'Serververwaltung
        CheckBox_KM_BGColor.IsChecked = My.Settings.Km_Color_Active
        TextBox_KM_InfoText.Text = My.Settings.Km_Info
        TextBox_KM_Sperrtext.Text = My.Settings.Km_LockText
        CheckBox_KM_AutoLock.IsChecked = My.Settings.Km_AutoLock
        CheckBox_KM_Auto_Screen.IsChecked = My.Settings.Km_AutoStart
        CheckBox_KM_BS.IsChecked = My.Settings.Km_BS_Active
        Slider_KM_BS_Volume.Value = My.Settings.KM_BS_Volume
        TextBox_KB_Lock.Text = My.Settings.Kb_Lock
        TextBox_KB_Info.Text = My.Settings.Kb_Info
        CheckBox_KB_AutoScreen.IsChecked = My.Settings.KB_Autostart
        CheckBox_KB_BG.IsChecked = My.Settings.KB_Color_Active

        CheckBox_RU_Auto_Screen.IsChecked = My.Settings.RU_Autostart

        TextBox_RU_Info.Text = My.Settings.RU_Info

        'Monitore in Kundenmenü & Kundenbildschirm und Register mit Monitorinformationen auffüllen
        Dim i As Integer 'Nötig weil foreach einen Bug aufweist der nicht gefixt wurde
        Dim screens As System.Windows.Forms.Screen()
        ' Clearing first keeps a repeated load from adding each monitor twice.
        ComboBox_KB_Screen.Items.Clear()
        ComboBox_KM_Monitor.Items.Clear()
        ComboBox_RU_Screen.Items.Clear()
        ' AllScreens is read once and its order decides the list positions. Every list gets the
        ' same text per screen, for example "\\.\DISPLAY1 | {X=0,Y=0,Width=1920,Height=1080} |
        ' Primary: True".
        screens = System.Windows.Forms.Screen.AllScreens
        For i = 0 To screens.Length - 1
            Dim currentScreen As System.Windows.Forms.Screen = screens(i)
            'Register
            ComboBox_KM_Monitor.Items.Add(currentScreen.DeviceName + " | " + currentScreen.Bounds.ToString + " | Primary: " + currentScreen.Primary.ToString)
            'Kundenmenü
            ComboBox_KB_Screen.Items.Add(currentScreen.DeviceName + " | " + currentScreen.Bounds.ToString + " | Primary: " + currentScreen.Primary.ToString)
            'Kundenblldschirm
            ComboBox_RU_Screen.Items.Add(currentScreen.DeviceName + " | " + currentScreen.Bounds.ToString + " | Primary: " + currentScreen.Primary.ToString)
        Next
        ' The saved values are positions in that list. They select whichever screen sits at that
        ' position now, not a screen found by name.
        ComboBox_KM_Monitor.SelectedIndex = My.Settings.Km_Auto_Screen
        ComboBox_KB_Screen.SelectedIndex = My.Settings.KB_Auto_Screen
        ComboBox_RU_Screen.SelectedIndex = My.Settings.RU_Auto_Screen

        'Netzwerk
        'Server
        TextBox_Network_DSN.Text = My.Settings.Network_DSN
        RadioButton_Network_Enable.IsChecked = My.Settings.storage_method_db
        ' CStr turns the numeric limit into text for the text box.
        TextBox_Network_Limit.Text = CStr(My.Settings.DatabaseLimit)

        CheckBox_UseProductShortcutsFromDB.IsChecked = My.Settings.Use_ProductShortcuts_From_DB
        CheckBox_UseTableShortcutsFromDB.IsChecked = My.Settings.Use_TableShortcuts_From_DB
        CheckBox_AutoRefresh_DB.IsChecked = My.Settings.AutoRefresh_Db

        'Netzwerkeinstellungen
        IntegerUpDown_KM_BS.Value = My.Settings.Km_BS_Time

        'Kundenbon
        txtNormLine.Text = My.Settings.Bon_NormSeparator
        txtBoldLine.Text = My.Settings.Bon_BoldSeparator

        'Kundenbon
        If My.Settings.KB_ShowBillMode = 0 Then
            RadioButton_KB_AllBills.IsChecked = True
        ElseIf My.Settings.KB_ShowBillMode = 1 Then
            RadioButton_KB_ExcludeBills.IsChecked = True
        ElseIf My.Settings.KB_ShowBillMode = 2 Then
            RadioButton_KB_SelectedBills.IsChecked = True
        End If
        'Ausgewählte Rechnungen für den Kundenbon
        MergeStringsToListBoxItems(LoadList(My.Settings.KB_SelectedBills), ListBox_SelectedBills)

        'Prefix
        TextBox_Prefix.Text = My.Settings.BillPrefix
        'Kundenbildschirm
        'Ausgewählte Produkte für den Kundenbildschirm
        If My.Settings.RU_LockProductsMode = 0 Then
            RadioButton_RU_AllProducts.IsChecked = True
        ElseIf My.Settings.RU_LockProductsMode = 1 Then
            RadioButton_RU_ExcludeProducts.IsChecked = True
        ElseIf My.Settings.RU_LockProductsMode = 2 Then
            RadioButton_RU_SelectedProducts.IsChecked = True
        End If
        MergeStringsToListBoxItems(LoadList(My.Settings.RU_LockedProducts), ListBox_RU_LockedProducts)

        'Gutscheine
        CheckBox_VoucherLogo.IsChecked = My.Settings.Voucher_LogoActive
        CheckBox_VoucherBarcode.IsChecked = My.Settings.Voucher_Barcode

        'Manueller Preisnachlass und Manueller Aufpreis
        Dim MAPstndLst As List(Of String) = LoadList(My.Settings.MAPStndText)
        Dim MPNstndLst As List(Of String) = LoadList(My.Settings.MPNStndText)

        'Fallunterscheidung, falls die Listen nicht über die Settings geladen werden konnten
        If MAPstndLst.Count = 0 Then
            MAPstndLst.Add("Manueller Aufpreis")
            My.Settings.MAPStndText = SaveList(MAPstndLst)
        End If
        If MPNstndLst.Count = 0 Then
            MPNstndLst.Add("Manueller Preisnachlass")
            My.Settings.MPNStndText = SaveList(MPNstndLst)
        End If

        MergeStringsToListBoxItems(MAPstndLst, ListBox_Text_ManuellerAufpreis)
        MergeStringsToListBoxItems(MPNstndLst, ListBox_Text_ManuellerPreisnachlass)

        'AutoStart via Registry prüfen
        Dim rk As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        If rk.GetValue(My.Application.Info.ProductName) Is Nothing Then
            CheckBox_Autostart.IsChecked = False
        Else
            CheckBox_Autostart.IsChecked = True
        End If
        rk.Close()

        'Filetypes
        If IsFileRegisted(".cdp") = False Then
            CheckBox_Filetypes.IsChecked = False
        Else
            CheckBox_Filetypes.IsChecked = True
        End If
        If Not IsAdmin() Then
            CheckBox_Filetypes.IsEnabled = False
        End If

        'AutoRab
        CheckBox_AutoRab.IsChecked = My.Settings.AutoRab
        ' The stored percentage is converted to Decimal because the up-down control takes a
        ' Decimal value.
        DecimalUpDown_AutoRabProzent.Value = New Decimal(My.Settings.AutoRabProzent)
        CheckBox_MainClock.IsChecked = My.Settings.ViewClock

        CheckBox_ExitWithPassword.IsChecked = My.Settings.PasswordOnExit
        CheckBox_PriceTagBarcode.IsChecked = My.Settings.BarcodeProduct
        CheckBox_TicketBarcode.IsChecked = My.Settings.BarcodeTicket
        CheckBox_KeyPass.IsChecked = My.Settings.KeyPass
        CheckBox_KeyPassLogOut.IsChecked = My.Settings.KeyPassLogOut
    End Sub

    ''' <summary>
    ''' Hide keeps the window instance alive and does not raise Closing, so window_closed stays
    ''' unchanged, unlike with Abort.
    ''' </summary>
    Private Sub button_OK_Click(sender As Object, e As RoutedEventArgs) Handles button_OK.Click
        SaveSettings()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Übernehmen speichert die Einstellungen und lässt das Fenster offen.
    ''' </summary>
    Private Sub button_Set_Click(sender As Object, e As RoutedEventArgs) Handles button_Set.Click, MenuItem_Save.Click
        ' Apply is also wired to the Save menu item. It saves without hiding, so the window stays
        ' open.
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Abbrechen schließt das Fenster ohne zu speichern; das nächste Öffnen lädt die Einstellungen neu.
    ''' </summary>
    Private Sub button_Abort_Click(sender As Object, e As RoutedEventArgs) Handles button_Abort.Click, MenuItem_Beenden.Click
        ' Close raises Closing, which sets window_closed; this path skips SaveSettings entirely.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True as soon as any user has the rank text "Chef", and returns False for an empty
    ''' list. The comparison uses =, so case follows the project's Option Compare setting.
    ''' </summary>
    Private Function ExistsAdmin() As Boolean
        For Each u As Benutzer In uc.getUsers()
            If u.BenutzerRang = "Chef" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Marks that the window has really been closed, as opposed to only hidden by OK.
    ''' </summary>
    Private Sub Einstellungen_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>
    ''' The rank box starts at its first entry. Ports and printers are listed before LoadSettings
    ''' applies the saved names, and geladen becomes True only after every control has been filled.
    ''' </summary>
    Private Sub Einstellungen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ComboBox_Rang.SelectedIndex = 0
        RefreshPorts()
        RefreshPrinter()
        LoadSettings()
        geladen = True
    End Sub

    ''' <summary>
    ''' Only exactly empty text is rejected; a name made only of spaces gets through. A name is
    ''' taken as existing when getUser returns anything other than Nothing. The rank comes from the
    ''' rank box's text. After a successful insert only the password box is cleared, so the name
    ''' stays for the next entry.
    ''' </summary>
    Private Sub Button_Add_Click(sender As Object, e As RoutedEventArgs) Handles Button_Add.Click
        If Not TextBox_Benutzername.Text = "" Then
            If Not uc.getUser(TextBox_Benutzername.Text) Is Nothing Then
                MessageBox.Show("Der eingegebene Benutzername existiert bereits.", "Benutzer konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                uc.insertUser(New Benutzer(TextBox_Benutzername.Text, TextBox_Password.Text, ComboBox_Rang.Text))
                TextBox_Password.Clear()
                ListView_Benutzer.ItemsSource = uc.getUsers()
                ListView_Benutzer.Items.Refresh()
            End If
        Else
            MessageBox.Show("Bitte geben Sie einen Benutzernamen ein!", "Benutzer konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Compares both names upper-cased, so "anna" and "ANNA" count as the same user. A username of
    ''' Nothing makes ToUpper throw.
    ''' </summary>
    Private Function ExistsUser(ByVal username As String) As Boolean
        For Each user As Benutzer In uc.getUsers()
            If user.BenutzerName.ToUpper = username.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Asks once for each selected user. Yes deletes that user, No skips to the next, and Cancel
    ''' ends the loop and keeps the remaining selections. The list is rebound only after the loop,
    ''' whichever way it ended.
    ''' </summary>
    Private Sub BenutzerLöschen_Click(sender As Object, e As RoutedEventArgs) Handles BenutzerLöschen.Click
        For Each u As CheckoutDesk.Benutzer In ListView_Benutzer.SelectedItems
            Dim result As MessageBoxResult = MessageBox.Show("Möchten Sie das Benutzerkonto '" + u.BenutzerName + "' wirklich löschen?", "Benutzer löschen", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation)
            If result = MessageBoxResult.Yes Then
                uc.dropUser(u.BenutzerName)
            ElseIf result = MessageBoxResult.Cancel Then
                Exit For
            End If
        Next
        ListView_Benutzer.ItemsSource = uc.getUsers()
        ListView_Benutzer.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Stores the time of the search, saves at once and hides the main window's last-update notice.
    ''' The release filter is widened to final and beta, then the check, show and download dialogs
    ''' run in turn, and each one must return OK before the next runs. A finished download sets
    ''' apply_update and may close the main window. Afterwards the filter goes back to final-only
    ''' releases, so other update checks do not offer betas.
    ''' </summary>
    Private Sub buttonBeta_Click(sender As Object, e As RoutedEventArgs) Handles buttonBeta.Click
        'Beta
        My.Settings.LastUpdateSearch = DateTime.Now
        My.Settings.Save()
        MainInstance.LastUpdateInfoBorder.Visibility = Visibility.Collapsed

        updController.releaseFilter.checkForFinal = True
        updController.releaseFilter.checkForBeta = True
        updController.releaseFilter.checkForAlpha = False

        If (GlobalModule.updController.checkForUpdatesDialog() = System.Windows.Forms.DialogResult.OK) Then
            If (GlobalModule.updController.showUpdateDialog() = System.Windows.Forms.DialogResult.OK) Then
                If (GlobalModule.updController.downloadUpdatesDialog() = System.Windows.Forms.DialogResult.OK) Then
                    apply_update = True
                    If AskForExitAfterUpdate() Then
                        MainInstance.Close()
                    End If
                End If
            End If
        End If

        updController.releaseFilter.checkForFinal = True
        updController.releaseFilter.checkForBeta = False
        updController.releaseFilter.checkForAlpha = False
    End Sub

    ''' <summary>
    ''' Zeigt den Barcode des markierten Benutzers; inhalt macht aus dem Benutzer den Text des Barcodes.
    ''' </summary>
    Private Sub BenutzerBarcode(ByVal inhalt As Func(Of Benutzer, String))
        ' With no user marked, nothing opens. The form is shown and its text set before Button2 is
        ' clicked, so the click works on the text built for this user.
        Dim b As Benutzer = MarkierterBenutzer()
        If b Is Nothing Then Exit Sub
        Dim bcde As New Barcode_erstellen
        bcde.Show()
        bcde.txtstring.Text = inhalt(b)
        bcde.Button2.PerformClick()
    End Sub

    Private Sub BarcodeErstellenHinweis_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellenHinweis.Click
        ' The barcode text is the user name alone.
        BenutzerBarcode(Function(b) b.BenutzerName)
    End Sub

    Private Sub BarcodeErstellenName_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellenName.Click
        ' Despite the handler's name, the text is the name and password joined by a colon; for
        ' example, user "anna" with password "1234" gives "anna:1234".
        BenutzerBarcode(Function(b) b.BenutzerName & ":" & b.BenutzerPasswort)
    End Sub

    Private Sub BarcodeErstellenPasswort_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellenPasswort.Click
        BenutzerBarcode(Function(b) b.BenutzerPasswort)
    End Sub

    ''' <summary>
    ''' Wählt das Programm, das die Kassenlade im Modus 3 öffnet.
    ''' </summary>
    Private Sub buttonKassenladeProgramm_Click(sender As Object, e As RoutedEventArgs) Handles buttonKassenladeProgramm.Click
        ' The result goes straight into My.Settings. It stays in effect even if the window is
        ' later closed with Abort, and a cancelled dialog keeps the previous path.
        My.Settings.KassenladeProgramm = WaehleDatei("Programme (*.exe)|*.exe|Alle Dateien (*.*)|*.*", My.Settings.KassenladeProgramm)
    End Sub

    ''' <summary>
    ''' Wählt das Logo, das Belege oben drucken (Bon_Logo_Active, Voucher_LogoActive).
    ''' </summary>
    Private Sub buttonLogo_Click(sender As Object, e As RoutedEventArgs) Handles buttonLogo.Click
        My.Settings.Bon_Logo = WaehleDatei(Bilder, My.Settings.Bon_Logo)
    End Sub

    ''' <summary>
    ''' The filter gives a description and its patterns separated by "|", with the extensions within
    ''' the patterns separated by ";".
    ''' </summary>
    Private Const Bilder As String = "Bilder (*.png;*.jpg;*.bmp;*.gif)|*.png;*.jpg;*.bmp;*.gif"

    ''' <summary>
    ''' Lässt eine Datei wählen, die bisher gewählte vorgegeben.
    ''' </summary>
    ''' <returns>Den Pfad der gewählten Datei, oder bisher, wenn der Benutzer abbricht.</returns>
    Private Shared Function WaehleDatei(ByVal filter As String, ByVal bisher As String) As String
        ' This is the Microsoft.Win32 dialog, whose ShowDialog returns a Nullable Boolean.
        ' Comparing it with True treats both False and Nothing as a cancel, which returns bisher
        ' unchanged.
        Dim ofd As New OpenFileDialog
        ofd.Filter = filter
        ofd.FileName = bisher
        Return If(ofd.ShowDialog() = True, ofd.FileName, bisher)
    End Function

    ''' <summary>
    ''' Wählt die Schrift der Belege; SaveSettings speichert sie in Bon_FontFamily und Bon_FontSize.
    ''' Bon, Küchenbon und Gutschein drucken in derselben Schrift.
    ''' </summary>
    Private Sub buttonSchriftart_Click(sender As Object, e As RoutedEventArgs) Handles buttonSchriftart.Click, buttonSchriftart_Kitchen.Click, buttonSchriftart_Voucher.Click
        ' All three font buttons share Printerfont. The dialog opens with the current font, and
        ' Printerfont is replaced only when the user confirms with OK.
        Dim fd As New System.Windows.Forms.FontDialog
        fd.Font = Printerfont
        If fd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Printerfont = fd.Font
    End Sub

End Class
