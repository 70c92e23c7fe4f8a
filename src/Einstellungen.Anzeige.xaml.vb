Imports System.Windows
Imports System.Windows.Controls


Partial Public Class Einstellungen
    Inherits Window

#Region "Kopfzeile"
    ''' <summary>
    ''' Das Fenster hat keinen Rahmen: Logo und Überschrift ziehen es mit der Maus.
    ''' </summary>
    Private Sub Kopfzeile_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Image1.MouseDown, TextBlock_Header.MouseDown
        MausLocation = e.GetPosition(Me)
    End Sub

    Private Sub Kopfzeile_MouseMove(sender As Object, e As MouseEventArgs) Handles Image1.MouseMove, TextBlock_Header.MouseMove
        If e.LeftButton = MouseButtonState.Pressed Then
            Dim p As System.Windows.Point = e.GetPosition(Me)
            Left += p.X - MausLocation.X
            Top += p.Y - MausLocation.Y
        End If
    End Sub
#End Region

#Region "Anzeige"
    ''' <summary>
    ''' Was nur gilt, wenn ein Kästchen oder eine Option es verlangt, lässt sich nur dann wählen: die
    ''' Farben und Bilder der Hintergründe, der Bildschirmschoner, das Logo und die Zeilen je Seite (A4).
    ''' </summary>
    Private Sub Abhaengige_Freigeben(sender As Object, e As RoutedEventArgs) Handles RadioButton_MainDefault.Checked, RadioButton_MainColor.Checked, RadioButton_MainImage.Checked,
            CheckBox_KM_Graphic.Checked, CheckBox_KM_Graphic.Unchecked, CheckBox_KM_BGColor.Checked, CheckBox_KM_BGColor.Unchecked, CheckBox_KB_BG.Checked, CheckBox_KB_BG.Unchecked,
            CheckBox_KM_BS.Checked, CheckBox_KM_BS.Unchecked, CheckBox_Logo.Checked, CheckBox_Logo.Unchecked, CheckBox_VoucherLogo.Checked, CheckBox_VoucherLogo.Unchecked,
            ComboBox_BonFormat.SelectionChanged
        ColorPicker_Main.IsEnabled = RadioButton_MainColor.IsChecked
        Button_Main_Grafik.IsEnabled = RadioButton_MainImage.IsChecked
        Button_KM_Grafik.IsEnabled = CheckBox_KM_Graphic.IsChecked
        ColorPicker_KM.IsEnabled = CheckBox_KM_BGColor.IsChecked
        ColorPicker_KB.IsEnabled = CheckBox_KB_BG.IsChecked
        Button_KM_Bildschirmschoner.IsEnabled = CheckBox_KM_BS.IsChecked
        IntegerUpDown_KM_BS.IsEnabled = CheckBox_KM_BS.IsChecked
        Slider_KM_BS_Volume.IsEnabled = CheckBox_KM_BS.IsChecked
        buttonLogo.IsEnabled = CheckBox_Logo.IsChecked OrElse CheckBox_VoucherLogo.IsChecked
        IUD_MaxEntriesPerPage.IsEnabled = ComboBox_BonFormat.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Das Hintergrundbild des Hauptfensters, wenn Main_Background 2 ist.
    ''' </summary>
    Private Sub Button_Main_Grafik_Click(sender As Object, e As RoutedEventArgs) Handles Button_Main_Grafik.Click
        My.Settings.Main_Image = WaehleDatei(Bilder, My.Settings.Main_Image)
    End Sub

    ''' <summary>
    ''' Das Hintergrundbild des Kundenmonitors, wenn Km_Graphic_Active gesetzt ist.
    ''' </summary>
    Private Sub Button_KM_Grafik_Click(sender As Object, e As RoutedEventArgs) Handles Button_KM_Grafik.Click
        My.Settings.Km_Image = WaehleDatei(Bilder, My.Settings.Km_Image)
    End Sub

    ''' <summary>
    ''' Das Video, das der Kundenmonitor als Bildschirmschoner zeigt.
    ''' </summary>
    Private Sub Button_KM_Bildschirmschoner_Click(sender As Object, e As RoutedEventArgs) Handles Button_KM_Bildschirmschoner.Click
        My.Settings.Km_BS = WaehleDatei("Videos (*.wmv;*.mp4;*.avi)|*.wmv;*.mp4;*.avi|Alle Dateien (*.*)|*.*", My.Settings.Km_BS)
    End Sub

    ' Was die offenen Fenster zeigen, ändert sich gleich mit; geladen hält das zurück,
    ' solange LoadSettings die Felder füllt. Gespeichert wird es erst mit OK oder Übernehmen.
    Private Sub RadioButton_MainSilver_Click(sender As Object, e As RoutedEventArgs) Handles RadioButton_MainSilver.Click
        MainWindow.ApplySilverTheme()
    End Sub

    Private Sub RadioButton_MainBlue_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_MainBlue.Checked
        If geladen Then MainWindow.BlueRibbon()
    End Sub

    Private Sub RadioButton_MainNight_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_MainNight.Checked
        If geladen Then MainWindow.BlackRibbon()
    End Sub

    Private Sub CheckBox_MainClock_Changed(sender As Object, e As RoutedEventArgs) Handles CheckBox_MainClock.Checked, CheckBox_MainClock.Unchecked
        If Not geladen Then Exit Sub
        Dim an As Boolean = CheckBox_MainClock.IsChecked
        MainInstance.GroupBox_Uhr.Visibility = If(an, Visibility.Visible, Visibility.Collapsed)
        MainInstance.clock.Enabled = an
        MainInstance.AnalogClock1.TimerClock.Enabled = an
    End Sub

    ''' <summary>
    ''' Zeigt den Infotext in ziel; ein leerer blendet ihn aus.
    ''' </summary>
    Private Sub ZeigeInfotext(ByVal ziel As TextBlock, ByVal text As String)
        If Not geladen Then Exit Sub
        ziel.Text = text
        ziel.Visibility = If(text = "", Visibility.Collapsed, Visibility.Visible)
    End Sub

    Private Sub TextBox_KM_InfoText_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_KM_InfoText.TextChanged
        ZeigeInfotext(km.TextBlock_Info, TextBox_KM_InfoText.Text)
    End Sub

    Private Sub TextBox_KB_Info_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_KB_Info.TextChanged
        ZeigeInfotext(kb.TextBlock_Info, TextBox_KB_Info.Text)
    End Sub

    Private Sub TextBox_RU_Info_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_RU_Info.TextChanged
        ZeigeInfotext(ru.TextBlock_Info, TextBox_RU_Info.Text)
    End Sub

    Private Sub TextBox_KM_Sperrtext_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_KM_Sperrtext.TextChanged
        If geladen Then km.Label_Lock.Content = TextBox_KM_Sperrtext.Text
    End Sub

    Private Sub TextBox_KB_Lock_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_KB_Lock.TextChanged
        If geladen Then kb.Label_Lock.Content = TextBox_KB_Lock.Text
    End Sub

    Private Sub IntegerUpDown_KM_BS_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles IntegerUpDown_KM_BS.ValueChanged
        ' Das Feld gibt Sekunden; ein geleertes lässt den Zeitgeber, wie er ist.
        If geladen AndAlso IntegerUpDown_KM_BS.Value > 0 Then km.screensaver.Interval = IntegerUpDown_KM_BS.Value * 1000
    End Sub

    Private Sub Slider_KM_BS_Volume_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider_KM_BS_Volume.ValueChanged
        If geladen Then km.MediaElement_Screensaver.Volume = Slider_KM_BS_Volume.Value / 100
    End Sub
#End Region

End Class
