Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Data.Odbc

Partial Public Class Einstellungen
    Inherits System.Windows.Window

#Region "Benutzer"
    ''' <returns>Den markierten Benutzer, wenn genau einer markiert ist; sonst, nach einem Hinweis, Nothing.</returns>
    Private Function MarkierterBenutzer() As Benutzer
        If ListView_Benutzer.SelectedItems.Count = 1 Then Return DirectCast(ListView_Benutzer.SelectedItem, Benutzer)
        MessageBox.Show("Bitte markieren Sie genau 1 Benutzer.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Return Nothing
    End Function

    ''' <summary>
    ''' Ersetzt den Benutzer b durch neu und zeigt die Benutzerliste neu.
    ''' </summary>
    Private Sub AendereBenutzer(ByVal b As Benutzer, ByVal neu As Benutzer)
        uc.updateUser(b.BenutzerName, neu)
        ListView_Benutzer.ItemsSource = uc.getUsers()
        ListView_Benutzer.Items.Refresh()
    End Sub

    Private Sub BenutzerName_Click(sender As Object, e As RoutedEventArgs) Handles BenutzerName.Click
        Dim b As Benutzer = MarkierterBenutzer()
        If b Is Nothing Then Exit Sub
        Dim name As String = Show_AdvancedInputBox("Neuer Name für den Benutzer '" & b.BenutzerName & "':", b.BenutzerName)
        If name = "" OrElse name = b.BenutzerName Then Exit Sub
        If ExistsUser(name) Then
            MessageBox.Show("Der eingegebene Benutzername existiert bereits.", "Benutzer konnte nicht umbenannt werden", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            AendereBenutzer(b, New Benutzer(name, b.BenutzerPasswort, b.BenutzerRang))
        End If
    End Sub

    ''' <summary>
    ''' Setzt ein neues Kennwort; eine leere Eingabe gilt als Abbruch.
    ''' </summary>
    Private Sub BenutzerKennwort_Click(sender As Object, e As RoutedEventArgs) Handles BenutzerKennwort.Click
        Dim b As Benutzer = MarkierterBenutzer()
        If b Is Nothing Then Exit Sub
        Dim kennwort As String = Show_AdvancedInputBox("Neues Kennwort für den Benutzer '" & b.BenutzerName & "':", "")
        If kennwort <> "" Then AendereBenutzer(b, New Benutzer(b.BenutzerName, kennwort, b.BenutzerRang))
    End Sub

    ''' <summary>
    ''' Erstellt oder löscht den KeyPass des markierten Benutzers auf einem Laufwerk.
    ''' </summary>
    Private Sub BenutzerKeyPass_Click(sender As Object, e As RoutedEventArgs) Handles BenutzerKeyPass.Click
        Dim b As Benutzer = MarkierterBenutzer()
        If b Is Nothing Then Exit Sub
        Dim kp As New CreateKeyPass
        kp.user = b
        kp.Owner = Me
        kp.ShowDialog()
    End Sub

    Private Sub Button_BenutzerOptions_Click(sender As Object, e As RoutedEventArgs) Handles Button_BenutzerOptions.Click
        CM_BenutzerOptions.IsOpen = Not CM_BenutzerOptions.IsOpen
    End Sub
#End Region

#Region "Listen"
    ''' <summary>
    ''' Die Liste, die ein Knopf "hinzufügen" oder "entfernen" bearbeitet: die Standardtexte, die
    ''' Rechnungen der Kundenbestellung (KB_ShowBillMode) oder die Produkte der Rechnungsübersicht
    ''' (RU_LockProductsMode).
    ''' </summary>
    Private Function ListeVon(ByVal knopf As Object) As ListBox
        If knopf Is Button3 OrElse knopf Is Button4 Then Return ListBox_SelectedBills
        If knopf Is Button5 OrElse knopf Is Button6 Then Return ListBox_RU_LockedProducts
        If knopf Is Button_AddText_ManuellerAufpreis OrElse knopf Is Button_RemoveText_ManuellerAufpreis Then Return ListBox_Text_ManuellerAufpreis
        Return ListBox_Text_ManuellerPreisnachlass
    End Function

    ''' <summary>
    ''' Fragt nach einem Eintrag und nimmt ihn in die Liste auf, wenn sie ihn noch nicht hat.
    ''' </summary>
    Private Sub Hinzufuegen_Click(sender As Object, e As RoutedEventArgs) Handles Button_AddText_ManuellerAufpreis.Click, Button_AddText_ManuellerPreisnachlass.Click, Button3.Click, Button5.Click
        Dim eintrag As String = Show_AdvancedInputBox("Neuer Eintrag:", "")
        If eintrag <> "" Then MergeStringsToListBoxItems(New List(Of String) From {eintrag}, ListeVon(sender))
    End Sub

    Private Sub Entfernen_Click(sender As Object, e As RoutedEventArgs) Handles Button_RemoveText_ManuellerAufpreis.Click, Button_RemoveText_ManuellerPreisnachlass.Click, Button4.Click, Button6.Click
        Dim lb As ListBox = ListeVon(sender)
        If lb.SelectedItem IsNot Nothing Then lb.Items.Remove(lb.SelectedItem)
    End Sub
#End Region

#Region "Netzwerk"
    ''' <summary>
    ''' Öffnet die Datenquelle aus TextBox_Network_DSN, gibt sie an aktion und meldet, ob das gelang.
    ''' </summary>
    Private Sub MitDatenquelle(ByVal aktion As Action(Of OdbcConnection), ByVal erfolg As String)
        Try
            Using conn As New OdbcConnection("DSN=" & TextBox_Network_DSN.Text)
                conn.Open()
                aktion(conn)
            End Using
            MessageBox.Show(erfolg, "Datenbankserver", MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As Exception
            MessageBox.Show("Die Datenquelle '" & TextBox_Network_DSN.Text & "' meldet einen Fehler:" & Environment.NewLine & Environment.NewLine & ex.Message, "Datenbankserver", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Button_Network_Test_Click(sender As Object, e As RoutedEventArgs) Handles Button_Network_Test.Click
        MitDatenquelle(Sub(conn) conn.Close(), "Die Verbindung zur Datenquelle '" & TextBox_Network_DSN.Text & "' wurde hergestellt.")
    End Sub

    ''' <summary>
    ''' Legt die Tabellen von CheckoutDesk in der Datenquelle an; vorhandene Tabellen bleiben, wie sie sind.
    ''' </summary>
    Private Sub Button_Network_ConfigureSQLServer_Click(sender As Object, e As RoutedEventArgs) Handles Button_Network_ConfigureSQLServer.Click
        MitDatenquelle(AddressOf DatabaseSchema.CreateTables, "Die Tabellen von CheckoutDesk sind in der Datenquelle '" & TextBox_Network_DSN.Text & "' angelegt.")
    End Sub

    ''' <summary>
    ''' Öffnet die ODBC-Datenquellenverwaltung von Windows, in der die DSN eingerichtet wird.
    ''' </summary>
    Private Sub HyperlinkODBC_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkODBC.Click
        Process.Start("odbcad32.exe")
    End Sub
#End Region

#Region "Drucker"
    ''' <summary>
    ''' Öffnet die Druckeinstellungen des Bondruckers: dessen Treiber öffnet die Kassenlade, wenn er
    ''' dort so eingestellt ist.
    ''' </summary>
    Private Sub buttonKassenladeDrucker_Click(sender As Object, e As RoutedEventArgs) Handles buttonKassenladeDrucker.Click
        Process.Start("rundll32.exe", "printui.dll,PrintUIEntry /e /n """ & ComboBoxBonPrinter.Text & """")
    End Sub

    ''' <summary>
    ''' Eine Beispielrechnung für die Vorschauen, die wie die gespeicherten Einstellungen drucken.
    ''' </summary>
    Private Shared Function Beispielrechnung() As Rechnung
        Dim p As New Produkt("1", "Beispielprodukt", 2.5, "", "", "19", "", False, 0)
        p.Amount = 2
        p.OverAllPrice = 5
        Return New Rechnung("Beispiel", New List(Of Produkt) From {p, New Produkt("2", "Zweites Produkt", 1.2, "", "", "7", "", False, 0)}, False, "Beispiel")
    End Function

    Private Sub buttonPrintPreview_Bon_Click(sender As Object, e As RoutedEventArgs) Handles buttonPrintPreview_Bon.Click
        Call New PrintBill(Beispielrechnung(), Nothing, 6.2, "", PrintBill.BillType.Rechnung, MainWindow.Bezahlmethode.Bar, Date.Now, PrintBill.ForcePrintType.UseDefaults).ShowPreview()
    End Sub

    Private Sub buttonPrintPreview_Kitchen_Click(sender As Object, e As RoutedEventArgs) Handles buttonPrintPreview_Kitchen.Click
        Call New PrintBill(Beispielrechnung(), Nothing, 0, "", PrintBill.BillType.Kuechenbon, MainWindow.Bezahlmethode.Bar, Date.Now, PrintBill.ForcePrintType.UseDefaults).ShowPreview()
    End Sub

    Private Sub buttonPrintPreview_Voucher_Click(sender As Object, e As RoutedEventArgs) Handles buttonPrintPreview_Voucher.Click
        Call New PrintVoucher(New Gutschein("0001", 10, "", "", Now.ToString, ""), "Gutschein", GlobalDbConnection).ShowPreview()
    End Sub
#End Region

End Class
