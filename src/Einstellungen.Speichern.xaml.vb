' Copies the state of the settings window's controls into My.Settings and then persists it.
' Checkbox and text values are assigned directly, and radio-button groups become small integer
' mode codes. List boxes are turned into strings by
' LoadAndSaveDatabases.ExtractStringsFromListBoxItems and then packed by SaveList. Besides
' My.Settings, the method writes the user account list through LoadAndSaveDatabases, a per-user
' autostart entry in the registry and, when it changed, the file-type registration. The
' My.Settings assignments only change values in memory until the final My.Settings.Save call, so
' that call must stay last.
Imports System.Windows
Imports CheckoutDesk.My
Imports System.Windows.Media

Partial Public Class Einstellungen
    Inherits System.Windows.Window

#Region "Laden und Speichern"

    ''' <summary>
    ''' Saves the current settings
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.Waehrung = cb_Waehrung.Text
        My.Settings.AutoUpdate = CheckBox_AutoUpdate.IsChecked
        ' The invoice counter is not assigned to a setting here. setNextNumber receives the number
        ' last shown and the number now in UD_RNr, and its return value becomes the new
        ' RNrGezeigt, so the next save passes in what this save produced.
        RNrGezeigt = InvoiceCounterControl.setNextNumber(RNrGezeigt, UD_RNr.Value)
        My.Settings.KritischerProduktbestand = Convert.ToInt32(UD_KritPBest.Value)
        My.Settings.Clipboardwatcher = CheckBox_ClipboardWatching.IsChecked
        My.Settings.BillPrefix = TextBox_Prefix.Text
        My.Settings.IntelliSense = CheckBox_IntelliSense.IsChecked
        My.Settings.ProzRabBez = TextBox_ProzRabBez.Text
        ' A tax rate field that holds no number keeps the stored rate.
        If IsNumeric(txt_MwSt_A.Text) Then My.Settings.MwSt_A = Convert.ToDouble(txt_MwSt_A.Text)
        If IsNumeric(txt_MwSt_B.Text) Then My.Settings.MwSt_B = Convert.ToDouble(txt_MwSt_B.Text)
        If IsNumeric(txt_MwSt_C.Text) Then My.Settings.MwSt_C = Convert.ToDouble(txt_MwSt_C.Text)
        If IsNumeric(txt_MwSt_D.Text) Then My.Settings.MwSt_D = Convert.ToDouble(txt_MwSt_D.Text)
        ' Each radio group maps to a code, here 0 inactive, 1 standard signal, 2 receipt printer
        ' and 3 program. Comparing IsChecked = True treats an unset (Nothing) state as unchecked.
        ' If no button in the group is checked, no branch runs and the stored Kassenlade code
        ' stays unchanged. The same holds for every later radio group in this method.
        If rb_KassenladeInaktiv.IsChecked = True Then
            My.Settings.Kassenlade = 0
        ElseIf rb_KassenladeStandardsignal.IsChecked = True Then
            My.Settings.Kassenlade = 1
        ElseIf rb_KassenladeBondrucker.IsChecked = True Then
            My.Settings.Kassenlade = 2
        ElseIf rb_KassenladeProgramm.IsChecked = True Then
            My.Settings.Kassenlade = 3
        End If
        My.Settings.Kassenlade_Port = cb_KassenladePort.Text
        My.Settings.Kassenlade_Userstring = txt_KassenladeString.Text
        My.Settings.Kassenlade_Userstring_Active = cb_KassenladeUserstring.IsChecked
        My.Settings.KassenladeParaActive = cb_KassenladePara.IsChecked
        My.Settings.KassenladePara = txt_KassenladePara.Text
        ' Kassenlade_Bondrucker_Treiber is True for driver mode and False for direct-port mode;
        ' with neither button checked, the stored flag is kept.
        If rb_KassenladeBondruckerDriver.IsChecked = True Then
            My.Settings.Kassenlade_Bondrucker_Treiber = True
        ElseIf rb_KassenladeBondruckerDirect.IsChecked = True Then
            My.Settings.Kassenlade_Bondrucker_Treiber = False
        End If
        My.Settings.Kassenlade_Bondrucker_DirectPort = ComboBox_KassenladeBondrucker_DirectPort.Text
        My.Settings.Bon_Before = txtTextBefore.Text
        My.Settings.Bon_After = txtTextBehind.Text
        My.Settings.Bon_Angestellter = CheckBox_Angestellter.IsChecked
        My.Settings.Bon_Logo_Active = CheckBox_Logo.IsChecked
        My.Settings.Bon_NormSeparator = txtNormLine.Text
        My.Settings.Bon_BoldSeparator = txtBoldLine.Text
        My.Settings.PrintDirectLogo = CheckBox_SendPrintLogoCmd.IsChecked
        My.Settings.PrintDirectHeader = CheckBox_PrintHeaderTxt.IsChecked
        My.Settings.PrintVoucherTextBefore = TextBox_VoucherBefore.Text
        My.Settings.PrintVoucherTextAfter = TextBox_VoucherAfter.Text
        My.Settings.PrintPricetagTextBefore = TextBox_PricetagBefore.Text
        My.Settings.PrintPricetagTextAfter = TextBox_PricetagAfter.Text
        My.Settings.PrintTicketTextBefore = TextBox_TicketBefore.Text
        My.Settings.PrintTicketTextAfter = TextBox_TicketAfter.Text
        My.Settings.Bill_Headline = txtBonHeadline.Text
        My.Settings.Bon_PrintBarcode = CheckBox_Bon_Barcode.IsChecked
        My.Settings.Bill_Headline_Direct = txtBonHeadlineDirect.Text

        ' The receipt font is stored as two plain values, the family name and the size taken from
        ' Printerfont, rather than as one font setting.
        My.Settings.Bon_FontFamily = Printerfont.FontFamily.Name
        My.Settings.Bon_FontSize = Printerfont.Size

        My.Settings.AutoBon = CheckBox_AutoBon.IsChecked

        ' Printer modes use 0 for a Windows printer and 1 for a direct port. The port name, baud
        ' rate and printer name below are saved whichever mode is chosen, so switching modes later
        ' finds them already filled in.
        If RadioButton_WindowsPrinter_Bon.IsChecked = True Then
            My.Settings.Printer_Bon_Mode = 0
        ElseIf RadioButton_DirectPrinter_Bon.IsChecked = True Then
            My.Settings.Printer_Bon_Mode = 1
        End If
        My.Settings.Printer_Bon_PortName = ComboBox_DirectPort.Text
        My.Settings.CutBon = CheckBox_CutBon.IsChecked
        My.Settings.Printer_Bon_Baud = IntegerUpDown_DirectBaud.Value
        My.Settings.Printer_Bon_DirectHeader = txtDirectTitle.Text
        My.Settings.Printer_Bon_DirectSubtitle = txtDirectSubtitle.Text
        My.Settings.Printer_Bon_Name = ComboBoxBonPrinter.Text

        My.Settings.PrintEntryLimitPerPage = IUD_MaxEntriesPerPage.Value
        My.Settings.PrintOwnAddress1 = txtPrintAddress1.Text
        My.Settings.PrintOwnAddress2 = txtPrintAddress2.Text
        ' The format is stored as SelectedIndex rather than text, so it is -1 when nothing is
        ' selected. The same applies to the screen indices saved below for the KM, KB and RU
        ' displays.
        My.Settings.PrintBonFormat = ComboBox_BonFormat.SelectedIndex


        If RadioButton_WindowsPrinter_Voucher.IsChecked = True Then
            My.Settings.Printer_Voucher_Mode = 0
        ElseIf RadioButton_DirectPrinter_Voucher.IsChecked = True Then
            My.Settings.Printer_Voucher_Mode = 1

        End If
        My.Settings.Printer_Voucher_PortName = ComboBox_DirectPort_Voucher.Text
        My.Settings.Printer_Voucher_Cut = CheckBox_CutBon_Voucher.IsChecked
        My.Settings.Printer_Voucher_Baud = IntegerUpDown_DirectBaud_Voucher.Value
        My.Settings.Printer_Voucher_Name = ComboBoxVoucherPrinter.Text

        'Kitchen

        If RadioButton_WindowsPrinter_Kitchen.IsChecked = True Then
            My.Settings.Printer_Kitchen_Mode = 0
        ElseIf RadioButton_DirectPrinter_Kitchen.IsChecked = True Then
            My.Settings.Printer_Kitchen_Mode = 1
        End If
        My.Settings.Printer_Kitchen_CutBon = CheckBox_CutBon_Kitchen.IsChecked
        My.Settings.Printer_Kitchen_PortName = ComboBox_DirectPort_Kitchen.Text
        My.Settings.Printer_Kitchen_Baud = IntegerUpDown_DirectBaud_Kitchen.Value
        My.Settings.Printer_Kitchen_Name = ComboBoxKitchenPrinter.Text

        'Lists
        My.Settings.Printer_Lists_Name = ComboBoxListsPrinter.Text

        My.Settings.User_Storno = CheckBox_Storno.IsChecked
        My.Settings.User_Stat = CheckBox_Stat.IsChecked
        My.Settings.User_PDB = CheckBox_DBS.IsChecked
        My.Settings.User_Chat = CheckBox_Chat.IsChecked
        If RadioButton_MainDefault.IsChecked = True Then
            My.Settings.Main_Background = 0
        ElseIf RadioButton_MainColor.IsChecked = True Then
            My.Settings.Main_Background = 1
        ElseIf RadioButton_MainImage.IsChecked = True Then
            My.Settings.Main_Background = 2
        End If
        If RadioButton_MainSilver.IsChecked = True Then
            ' Ribbon colour codes start at 1, unlike the background codes 0 to 2 just above; with
            ' none of the three buttons checked, the stored code stays.
            My.Settings.Main_RibbonColor = 1
        ElseIf RadioButton_MainBlue.IsChecked = True Then
            My.Settings.Main_RibbonColor = 2
        ElseIf RadioButton_MainNight.IsChecked = True Then
            My.Settings.Main_RibbonColor = 3
        End If
        ' Only red, green and blue of the foreground colour are saved, so its alpha channel is not
        ' kept. The main, KM and KB colours, by contrast, store all four channels as separate byte
        ' settings.
        My.Settings.Main_Foreground_R = ColorPicker_MainForeground.SelectedColor.R
        My.Settings.Main_Foreground_G = ColorPicker_MainForeground.SelectedColor.G
        My.Settings.Main_Foreground_B = ColorPicker_MainForeground.SelectedColor.B
        My.Settings.Main_Color_A = ColorPicker_Main.SelectedColor.A
        My.Settings.Main_Color_R = ColorPicker_Main.SelectedColor.R
        My.Settings.Main_Color_G = ColorPicker_Main.SelectedColor.G
        My.Settings.Main_Color_B = ColorPicker_Main.SelectedColor.B
        My.Settings.Km_Graphic_Active = CheckBox_KM_Graphic.IsChecked
        My.Settings.KM_Color_A = ColorPicker_KM.SelectedColor.A
        My.Settings.KM_Color_R = ColorPicker_KM.SelectedColor.R
        My.Settings.KM_Color_G = ColorPicker_KM.SelectedColor.G
        My.Settings.KM_Color_B = ColorPicker_KM.SelectedColor.B
        My.Settings.Km_Color_Active = CheckBox_KM_BGColor.IsChecked
        My.Settings.Km_Info = TextBox_KM_InfoText.Text
        My.Settings.Km_LockText = TextBox_KM_Sperrtext.Text
        My.Settings.Km_AutoLock = CheckBox_KM_AutoLock.IsChecked
        My.Settings.Km_AutoStart = CheckBox_KM_Auto_Screen.IsChecked
        My.Settings.Km_BS_Active = CheckBox_KM_BS.IsChecked
        My.Settings.Km_BS_Time = IntegerUpDown_KM_BS.Value
        My.Settings.KM_BS_Volume = Slider_KM_BS_Volume.Value

        My.Settings.Kb_Lock = TextBox_KB_Lock.Text
        My.Settings.Kb_Info = TextBox_KB_Info.Text
        My.Settings.Km_Auto_Screen = ComboBox_KM_Monitor.SelectedIndex
        My.Settings.KB_Auto_Screen = ComboBox_KB_Screen.SelectedIndex
        My.Settings.KB_AutoStart = CheckBox_KB_AutoScreen.IsChecked
        My.Settings.KB_Color_Active = CheckBox_KB_BG.IsChecked
        My.Settings.KB_Color_A = ColorPicker_KB.SelectedColor.A
        My.Settings.KB_Color_R = ColorPicker_KB.SelectedColor.R
        My.Settings.KB_Color_G = ColorPicker_KB.SelectedColor.G
        My.Settings.KB_Color_B = ColorPicker_KB.SelectedColor.B
        ' Codes follow the button order: 0 for all bills, 1 for excluding and 2 for selected
        ' bills. ListBox_SelectedBills is still saved just below in every mode.
        If RadioButton_KB_AllBills.IsChecked = True Then
            My.Settings.KB_ShowBillMode = 0
        ElseIf RadioButton_KB_ExcludeBills.IsChecked = True Then
            My.Settings.KB_ShowBillMode = 1
        ElseIf RadioButton_KB_SelectedBills.IsChecked = True Then
            My.Settings.KB_ShowBillMode = 2
        End If

        ' The entries of ListBox_SelectedBills are extracted as strings and packed into one
        ' setting value by SaveList. The locked products and the surcharge and discount default
        ' texts below use the same pattern.
        My.Settings.KB_SelectedBills = LoadAndSaveDatabases.SaveList(LoadAndSaveDatabases.ExtractStringsFromListBoxItems(ListBox_SelectedBills))

        My.Settings.RU_Autostart = CheckBox_RU_Auto_Screen.IsChecked
        My.Settings.RU_Auto_Screen = ComboBox_RU_Screen.SelectedIndex
        My.Settings.RU_Info = TextBox_RU_Info.Text

        If RadioButton_RU_AllProducts.IsChecked = True Then
            My.Settings.RU_LockProductsMode = 0
        ElseIf RadioButton_RU_ExcludeProducts.IsChecked = True Then
            My.Settings.RU_LockProductsMode = 1
        ElseIf RadioButton_RU_SelectedProducts.IsChecked = True Then
            My.Settings.RU_LockProductsMode = 2
        End If

        My.Settings.RU_LockedProducts = LoadAndSaveDatabases.SaveList(LoadAndSaveDatabases.ExtractStringsFromListBoxItems(ListBox_RU_LockedProducts))

        My.Settings.Network_DSN = TextBox_Network_DSN.Text
        My.Settings.storage_method_db = RadioButton_Network_Enable.IsChecked
        My.Settings.DatabaseLimit = TextBox_Network_Limit.Text
        My.Settings.Use_ProductShortcuts_From_DB = CheckBox_UseProductShortcutsFromDB.IsChecked
        My.Settings.Use_TableShortcuts_From_DB = CheckBox_UseTableShortcutsFromDB.IsChecked
        My.Settings.AutoRefresh_Db = CheckBox_AutoRefresh_DB.IsChecked

        My.Settings.Voucher_LogoActive = CheckBox_VoucherLogo.IsChecked
        My.Settings.Voucher_Barcode = CheckBox_VoucherBarcode.IsChecked

        My.Settings.MAPStndText = LoadAndSaveDatabases.SaveList(LoadAndSaveDatabases.ExtractStringsFromListBoxItems(ListBox_Text_ManuellerAufpreis))
        My.Settings.MPNStndText = LoadAndSaveDatabases.SaveList(LoadAndSaveDatabases.ExtractStringsFromListBoxItems(ListBox_Text_ManuellerPreisnachlass))

        My.Settings.AutoRab = CheckBox_AutoRab.IsChecked
        My.Settings.AutoRabProzent = DecimalUpDown_AutoRabProzent.Value

        My.Settings.ViewClock = CheckBox_MainClock.IsChecked
        My.Settings.PasswordOnExit = CheckBox_ExitWithPassword.IsChecked
        My.Settings.BarcodeProduct = CheckBox_PriceTagBarcode.IsChecked
        My.Settings.BarcodeTicket = CheckBox_TicketBarcode.IsChecked

        ' A non-empty user list is written only when ExistsAdmin returns True. Otherwise the
        ' message box explains the reason and the account list is left unsaved, while every other
        ' setting in this method is still saved. An empty list is always written, so deleting all
        ' accounts takes effect.
        If LoadAndSaveDatabases.BenutzerList.Count <> 0 Then
            If ExistsAdmin() = True Then
                LoadAndSaveDatabases.SaveBenutzerList(LoadAndSaveDatabases.BenutzerList)
            Else
                MessageBox.Show("Es muss mindestens 1 Chefkonto existieren, wenn Sie Benutzerkonten verwenden." & System.Environment.NewLine & System.Environment.NewLine & "Legen Sie 1 Chefkonto an, oder löschen Sie alle Benutzerkonten.", "Benutzerkonten werden nicht gespeichert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            LoadAndSaveDatabases.SaveBenutzerList(LoadAndSaveDatabases.BenutzerList)
        End If

        My.Settings.KeyPass = CheckBox_KeyPass.IsChecked
        My.Settings.KeyPassLogOut = CheckBox_KeyPassLogOut.IsChecked

        'AutoStart über die Registry, wie LoadSettings ihn liest
        Dim rk As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        If CheckBox_Autostart.IsChecked Then
            ' The executable path is wrapped in double quotes, so a path containing spaces, for
            ' example under Program Files, is read as one command when Windows runs the entry at
            ' logon. The value name is the product name, which the removal branch uses as well.
            rk.SetValue(My.Application.Info.ProductName, """" & System.Windows.Forms.Application.ExecutablePath & """")
        Else
            ' Passing False to DeleteValue keeps it from throwing when no autostart entry exists,
            ' so unchecking the box works even if the entry was never written.
            rk.DeleteValue(My.Application.Info.ProductName, False)
        End If
        ' HKEY_CLASSES_ROOT braucht Administratorrechte; ohne sie ist das Feld gesperrt und bleibt, wie es ist.
        If CheckBox_Filetypes.IsChecked <> IsFileRegisted(".cdp") Then RegisterFiletypes(CheckBox_Filetypes.IsChecked)

        ' Persists every value assigned above in one step. The user list and the registry entries
        ' were already written earlier, so they do not depend on this call.
        My.Settings.Save()
    End Sub

#End Region


End Class
