' A customer ordering window: products from the database are listed through ProductControl, and
' the customer collects picks in a cart, sends them to a bill chosen in the combo box, and can ask
' staff for help or for payment. CurrentBestellung is the ItemsSource of the order list, so every
' change to it is followed by Items.Refresh and Berechne, which recomputes totals and button
' states. Two separate locks exist: locked with password holds the borderless full-screen kiosk
' state, while islocked with Lock switches the window to a lock tab. Most messages go through
' ShowInfoPanel, a blurred overlay that blocks the main panel until OK is pressed.
Imports System.Data.Odbc
Imports System.Windows.Controls
Imports System.Windows.Forms

Public Class Kundenbestellung
    Private CurrentBestellung As New List(Of Produkt) 'Aktuelle Bestellung (Warenkorb) des Kunden
    Private locked As Boolean = False 'Fullscreen gelockt?
    Private password As String = "" 'Admin-Passwort, +Altgr
    Public islocked As Boolean = False 'Kundenbestellung gesperrt?

    ''' <summary>
    ''' Shared by every ProductControl, BillControl and SpecialMessagesControl this window creates;
    ''' it may be closed, which the help and payment handlers check before sending.
    ''' </summary>
    Private GlobalDbConnection As OdbcConnection

    Private pc As ProductControl

    Sub New(ByVal DbConnection As OdbcConnection)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        GlobalDbConnection = DbConnection
        ' Built once here and reused for listing, searching and re-reading products by ID when an
        ' order is sent.
        pc = New ProductControl(GlobalDbConnection)
    End Sub

    ''' <summary>
    ''' Tab index 1 shows the lock label and index 0 the ordering page. The main window's menu text
    ''' is switched so that it offers the opposite action.
    ''' </summary>
    Sub Lock(ByVal LockOrUnlock As Boolean) 'True=Lock, False=UnLock
        If LockOrUnlock = True Then
            MainInstance.buttonKBLock.Header = "Entsperren"
            TabControl1.SelectedIndex = 1
            Label_Lock.Content = My.Settings.Kb_Lock
            islocked = True
        Else
            MainInstance.buttonKBLock.Header = "Sperren"
            TabControl1.SelectedIndex = 0
            islocked = False
        End If
    End Sub

    ''' <summary>
    ''' Public and set as soon as closing begins; nothing here resets it.
    ''' </summary>
    Public window_closed As Boolean = False
    Private Sub Kundenbestellung_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        window_closed = True
    End Sub

    ''' <summary>
    ''' Despite the name, this only shows or hides the password prompt; the switch into or out of
    ''' full screen happens when Return is pressed in PasswordBox1.
    ''' </summary>
    Private Sub toggleFullscreen()
        If PasswordBox1.Visibility = Windows.Visibility.Hidden Then
            PasswordBox1.Visibility = Windows.Visibility.Visible
            TextBlock_Password.Visibility = Windows.Visibility.Visible
            PasswordBox1.Focus()
        Else
            PasswordBox1.Visibility = Windows.Visibility.Hidden
            TextBlock_Password.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub Kundenbestellung_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = System.Windows.Input.Key.F2 Then
            toggleFullscreen()
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' An empty filter loads every product.
        ListView_Database.ItemsSource = pc.getProducts("") 'Produkte anzeigen
        ' A plain List raises no change notifications, so every edit to the cart must be followed
        ' by ListView_Bestellung.Items.Refresh.
        ListView_Bestellung.ItemsSource = CurrentBestellung 'Bestellung anzeigen

        AktualisiereRechnungsComboBox()

        ' Locking here happens after the bill list is filled, so the lock tab comes up over a
        ' ready ordering page.
        If My.Settings.Kb_Lock_Active = True Then
            Lock(True)
        End If

        kb.Column_Price.Text = "Preis " & My.Settings.Waehrung
        kb.Column_Price2.Text = "Preis " & My.Settings.Waehrung

        ' The screen is used only when its index passes IsvalidScreenIndex. The window is moved 2
        ' pixels up and left and made 2 pixels larger, which pushes its left and top edges just
        ' off-screen. On a 1920×1080 screen at X=1920, Y=0, this gives Left 1918, Top -2, Width
        ' 1922 and Height 1082.
        Dim KB_Screen As Integer = My.Settings.KB_Auto_Screen
        If My.Settings.KB_AutoStart = True And IsvalidScreenIndex(KB_Screen) Then
            Me.WindowStyle = Windows.WindowStyle.None
            Me.Left = Screen.AllScreens(KB_Screen).Bounds.X - 2
            Me.Top = Screen.AllScreens(KB_Screen).Bounds.Y - 2
            Me.Height = Screen.AllScreens(KB_Screen).Bounds.Height + 2
            Me.Width = Screen.AllScreens(KB_Screen).Bounds.Width + 2
            Me.ResizeMode = Windows.ResizeMode.NoResize
            ' This locks without setting a password, so only a Chef account unlocks it.
            locked = True
        End If

        ' An empty info setting collapses the block so that it takes no layout space.
        If My.Settings.Kb_Info = "" Then
            TextBlock_Info.Visibility = Windows.Visibility.Collapsed
        Else
            TextBlock_Info.Visibility = Windows.Visibility.Visible
            TextBlock_Info.Text = My.Settings.Kb_Info
        End If

        If My.Settings.KB_Color_Active = True Then
            ' Each setting is converted to Byte, so it has to lie between 0 and 255.
            Dim alpha As Byte = My.Settings.KB_Color_A
            Dim red As Byte = My.Settings.KB_Color_R
            Dim green As Byte = My.Settings.KB_Color_G
            Dim blue As Byte = My.Settings.KB_Color_B
            kb.TabControl1.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(alpha, red, green, blue))
        End If
    End Sub

    'Das sind meine "Filter"
    Private Function IsBillForbidden(ByVal bill As String) As Boolean 'Ist eine Rechnung versteckt?
        ' The stored list is reloaded on every call, so a change to the setting applies at the
        ' next refresh without reopening the window.
        For Each p In LoadAndSaveDatabases.LoadList(My.Settings.KB_SelectedBills)
            If p = bill Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub AktualisiereRechnungsComboBox() 'Aktualisiert die Rechnungs-Auswahl-Box. Dazu müssen vordefinierte Einstellungen beachtet werden
        ' Clearing the items also clears the selection, which raises SelectionChanged with no
        ' added item.
        ComboBox_Rechnungen.Items.Clear()
        Dim billC As New BillControl(GlobalDbConnection)
        ' Bill IDs are compared as strings with the entries of the KB_SelectedBills list; any mode
        ' other than 1 or 2 shows every bill.
        For Each b In billC.getBills("")

            'Check ShowBillMode (= an, aus, oder alle anzeigen)
            If My.Settings.KB_ShowBillMode = 1 Then 'Modus: Nur nicht verbotene Rechnungen
                If IsBillForbidden(b.RID) = False Then 'Ist die Rechnung nicht verboten?
                    ComboBox_Rechnungen.Items.Add(b.RID)
                End If

            ElseIf My.Settings.KB_ShowBillMode = 2 Then 'Modus: Nur verbotene Rechnungen
                If IsBillForbidden(b.RID) = True Then 'Ist die Rechnung verboten?
                    ComboBox_Rechnungen.Items.Add(b.RID)
                End If

            Else 'Modus: Alle Rechnungen
                ComboBox_Rechnungen.Items.Add(b.RID)
            End If

        Next
        ' Selecting the first entry raises SelectionChanged, which sets Bezahlen for that bill;
        ' any exception from this is ignored.
        Try
            ComboBox_Rechnungen.SelectedIndex = 0
        Catch ex As Exception

        End Try

    End Sub

    Private Sub PasswordBox1_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles PasswordBox1.KeyDown
        If e.Key = Windows.Input.Key.Return Then
            ' The password is only captured here. While it is empty, as after the auto-start lock,
            ' the lock is lifted only by a Chef account's login.
            If locked = False Then
                ' The entered text, even an empty one, becomes the unlock password before the
                ' prompt is cleared.
                password = PasswordBox1.Password 'Passwort erfassen
                PasswordBox1.Password = ""
                PasswordBox1.Visibility = Windows.Visibility.Hidden
                TextBlock_Password.Visibility = Windows.Visibility.Hidden
                Me.WindowStyle = Windows.WindowStyle.None
                locked = True 'Zustand ändern
                ' get_screen receives Height before Width; its result picks the screen the window
                ' is on, and the same 2-pixel overhang as in Window_Loaded is applied.
                Dim screenIndex As Integer = get_screen(CInt(Me.Left), CInt(Me.Top), CInt(Me.Height), CInt(Me.Width))
                Me.Left = Screen.AllScreens(screenIndex).Bounds.X - 2
                Me.Top = Screen.AllScreens(screenIndex).Bounds.Y - 2
                Me.Height = Screen.AllScreens(screenIndex).Bounds.Height + 2
                Me.Width = Screen.AllScreens(screenIndex).Bounds.Width + 2
                Me.ResizeMode = Windows.ResizeMode.NoResize
            Else
                ' VB's If operator evaluates only the branch it chooses, so the admin login is
                ' started only when no password is stored.
                If If(password = "", GetAdminRights(Me, GlobalDbConnection, False), PasswordBox1.Password = password) Then
                    locked = False 'Zustand ändern
                    PasswordBox1.Visibility = Windows.Visibility.Hidden
                    TextBlock_Password.Visibility = Windows.Visibility.Hidden
                    PasswordBox1.Password = ""
                    ' Border and resizing come back, but size and position stay at the full-screen
                    ' values.
                    Me.WindowStyle = Windows.WindowStyle.SingleBorderWindow
                    Me.ResizeMode = Windows.ResizeMode.CanResize
                Else 'Passwort falsch
                    PasswordBox1.Password = ""
                    ShowInfoPanel("Das eingegebene Passwort ist falsch.")
                End If
            End If
        End If
    End Sub

    Private Sub Berechne() 'Berechnet die Rechnung und zeigt Infos an.
        ' Each cart entry counts once at its own price: three entries at 2.50 give 7.50 and 3
        ' products.
        Dim price As Double = 0.0
        Dim amount As Integer = CurrentBestellung.Count
        For Each p In CurrentBestellung
            price = price + p.Preis
        Next
        TextBlock_Zwischensumme.Text = "Preis: " & FormatBetrag(price) & " " & My.Settings.Waehrung
        TextBlock_Produktzahl.Text = "Produkte: " & amount.ToString
        ' With an empty cart, sending and cancelling are disabled, so Button_Send never runs on an
        ' empty order.
        If amount = 0 Then
            Button_Send.IsEnabled = False
            Button_Cancel.IsEnabled = False
        Else
            Button_Send.IsEnabled = True
            Button_Cancel.IsEnabled = True
        End If
    End Sub

    Private Sub buttonZurBestellung_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles buttonZurBestellung.Click
        Execute()
    End Sub

    Private Sub buttonVonBestellungLoeschen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles buttonVonBestellungLoeschen.Click
        Delete()
    End Sub

    Private Sub Reset() 'Bestellung zurücksetzen
        ' Totals and button states are recomputed at once, which disables Send and Cancel.
        CurrentBestellung.Clear()
        ListView_Bestellung.Items.Refresh()
        Berechne()
    End Sub

    Private Sub Button_Cancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Cancel.Click
        Reset()
    End Sub

    Private Sub Delete()
        If Not ListView_Bestellung.SelectedItems.Count = 0 Then
            ' List.Remove takes out only the first entry equal to each selected row, so selecting
            ' one of two identical products removes one of them.
            For Each p As Produkt In ListView_Bestellung.SelectedItems
                CurrentBestellung.Remove(p)
            Next
            ListView_Bestellung.Items.Refresh()
            Berechne()
        Else
            ShowInfoPanel("Es ist kein Produkt ausgewählt. Sie müssen mindestens 1 Produkt auswählen.")
        End If
    End Sub

    Private Sub Execute() 'Produkte in die Bestellung übernehmen.
        ' The same Produkt can be added many times, and each copy counts in the total.
        If Not ListView_Database.SelectedItems.Count = 0 Then
            For Each p As Produkt In ListView_Database.SelectedItems
                CurrentBestellung.Add(p)
            Next
            ' Clearing the source selection means pressing Add again does not add the same
            ' products a second time.
            ListView_Database.SelectedItems.Clear()
            ListView_Bestellung.Items.Refresh()
            Berechne()
        Else
            ShowInfoPanel("Es ist kein Produkt ausgewählt. Sie müssen mindestens 1 Produkt auswählen.")
        End If
    End Sub

    Private Sub ShowInfoPanel(ByVal Text As String)
        ' Disabling DockPanelMain leaves only the overlay usable until btnOK calls HideInfoPanel.
        MainEffect.Radius = 15
        InfoGrid.Visibility = Windows.Visibility.Visible
        TextBlock_InfoText.Text = Text
        DockPanelMain.IsEnabled = False
        btnOK.Focus()
    End Sub

    Private Sub HideInfoPanel()
        MainEffect.Radius = 0
        InfoGrid.Visibility = Windows.Visibility.Collapsed
        DockPanelMain.IsEnabled = True
    End Sub

    Private Sub Button_Send_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Send.Click
        Dim billC As New BillControl(GlobalDbConnection)
        ' The bill is looked up again by the combo text, because it may have been removed since
        ' the list was filled; Nothing is treated as a deleted bill.
        Dim b As Rechnung = billC.getBill(ComboBox_Rechnungen.Text)

        If Not b Is Nothing Then 'Rechnung existiert
            For Each p As Produkt In CurrentBestellung
                ' Each product is re-read by ID and added with quantity 1, once for every cart
                ' entry, so two identical entries add two single items.
                MainInstance.ListViewRechnung.ScrollIntoView(MainInstance.AddToRechnung(b, pc.getProduct(p.ID), 1, False, False))
            Next
            ShowInfoPanel("Ihre Bestellung wurde erfolgreich aufgegeben.")
            ' This runs after the items are added, so a bill that was empty now enables Bezahlen.
            AktualisiereBezahlButton(ComboBox_Rechnungen.Text)
            MainInstance.AktualisiereRechnung()
            ' The cart is emptied only after a successful send; on failure the customer keeps the
            ' order.
            Reset()
        Else
            ShowInfoPanel("Ihre Bestellung konnte nicht abgeschickt werden. Die angegebene Rechnung existiert nicht mehr.")
        End If


    End Sub

    Private Sub Button_Personal_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Personal.Click
        ' The main window's help controls and the sound are triggered even without a database
        ' connection; only the message to staff needs an open connection.
        MainInstance.buttonCustomerHelp.Visibility = Windows.Visibility.Visible
        MainInstance.RibbonGroup_NetMessages.Visibility = Windows.Visibility.Visible
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)
        If (GlobalDbConnection IsNot Nothing) AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            ShowInfoPanel("Das Personal wurde zu Ihnen zur Hilfe gerufen. Bitte haben Sie einen Moment Geduld.")
            Dim sc As New SpecialMessagesControl(GlobalDbConnection)
            ' The machine name identifies the table that asked for help.
            sc.sendMessage(Environment.MachineName, 2)
        Else
            ShowInfoPanel("Keine Datenbankverbindung. Es konnte keine Hilfe angefordert werden.")
        End If
    End Sub

    Private Sub ListView_Database_MouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListView_Database.MouseDoubleClick
        Execute()
    End Sub

    ''' <summary>
    ''' A double-click on a cart row removes it, just as a double-click on the product list adds
    ''' one.
    ''' </summary>
    Private Sub ListView_Bestellung_MouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListView_Bestellung.MouseDoubleClick
        Delete()
    End Sub

    Private Sub btnFullscreen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnFullscreen.Click
        toggleFullscreen()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        HideInfoPanel()
    End Sub

    Private Sub btnRefresh_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnRefresh.Click
        ' A manual refresh picks up bills created or removed since the window opened.
        AktualisiereRechnungsComboBox()
    End Sub

    Private Sub AktualisiereBezahlButton(ByVal rech As String)
        Dim bc As New BillControl(GlobalDbConnection)
        Dim Rechnung As Rechnung = bc.getBill(rech)
        ' Bezahlen is enabled only when the bill exists and holds at least one product.
        If Not Rechnung Is Nothing Then
            If Rechnung.Products.Count > 0 Then
                Button_Bezahlen.IsEnabled = True
            Else
                Button_Bezahlen.IsEnabled = False
            End If
        Else
            Button_Bezahlen.IsEnabled = False
        End If
    End Sub

    Private Sub ComboBox_Rechnungen_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_Rechnungen.SelectionChanged
        Try
            ' AddedItems is empty when the selection is cleared, for example by Items.Clear on
            ' refresh. Index 0 then throws, and with no bill selected Bezahlen is disabled.
            AktualisiereBezahlButton(e.AddedItems(0).ToString)
        Catch ex As Exception
            ' A failed lookup or an empty selection both leave payment disabled.
            Button_Bezahlen.IsEnabled = False

        End Try

    End Sub

    Private Sub Button_Bezahlen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Bezahlen.Click
        Dim bc As New BillControl(GlobalDbConnection)
        Dim Rechnung As Rechnung = bc.getBill(ComboBox_Rechnungen.Text)
        If Not Rechnung Is Nothing Then
            Dim sum As Double = 0
            For Each p In Rechnung.Products
                ' The total is price times quantity: 2 × 3.00 plus 1 × 1.50 gives 7.50.
                sum = sum + (p.Preis * p.Amount)
            Next

            If (GlobalDbConnection IsNot Nothing) AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                ShowInfoPanel("Zu zahlen: " & FormatBetrag(sum) & My.Settings.Waehrung & Environment.NewLine & "Bitte haben Sie einen Moment Geduld, dem Personal wurde ein Zeichen zum Bezahlen gegeben.")
                Dim sc As New SpecialMessagesControl(GlobalDbConnection)
                ' The message carries the machine name and the bill ID, for example "PC - 12", so
                ' that staff can match the payment request.
                sc.sendMessage(Environment.MachineName & " - " & Rechnung.RID, 1)
            Else
                ShowInfoPanel("Zu zahlen: " & FormatBetrag(sum) & My.Settings.Waehrung & Environment.NewLine & "Nicht mit Netzwerk verbunden. Es wurde kein Bezahlhinweis an das Personal gesendet.")
            End If
        Else
            ' The bill was deleted after the list was filled; pressing refresh removes it from the
            ' box.
            ShowInfoPanel("Fehler: Die angegebene Rechnung existiert nicht mehr.")
        End If
    End Sub

    Private Sub TextBox_Search_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_Search.KeyDown
        If e.Key = System.Windows.Input.Key.Return Then
            ' Every product whose ID equals the text exactly is added. If nothing matches, nothing
            ' is added and the box is still cleared.
            For Each p In pc.getProducts("")
                If p.ID = TextBox_Search.Text Then
                    CurrentBestellung.Add(p)
                    ListView_Bestellung.Items.Refresh()
                    Berechne()
                End If
            Next
            ' Clearing the box raises TextChanged, which reloads the complete product list.
            TextBox_Search.Clear()
        End If
    End Sub

    Private Sub TextBox_Search_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TextBox_Search.TextChanged
        ' An empty box shows all products; otherwise the filtered results are copied into a fresh
        ' list that becomes the new ItemsSource.
        If TextBox_Search.Text = "" Then
            ListView_Database.ItemsSource = pc.getProducts("")
        Else
            Dim products As New List(Of Produkt)
            For Each p In pc.getProducts(TextBox_Search.Text)
                products.Add(p)
            Next
            ListView_Database.ItemsSource = products
        End If
        ' This explicit refresh also covers the case where the same list object is reassigned.
        ListView_Database.Items.Refresh()
    End Sub

    Private Sub Button_Add_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Add.Click
        ' The Add button, a double-click and buttonZurBestellung all share Execute, so they behave
        ' the same.
        Execute()
    End Sub

    Private Sub Button_Remove_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Remove.Click
        ' The Remove button, a double-click and buttonVonBestellungLoeschen all share Delete, with
        ' the same warning when no row is selected.
        Delete()
    End Sub
End Class
