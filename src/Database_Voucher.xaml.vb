' Shows the voucher table from a database connection in a WPF window with glass behind it, and
' lets the user add, edit, delete, search, sort and print vouchers. Voucher reads and writes go
' through vc, customer lookups through cc, and after each write RefreshData reloads db and rebinds
' the main list. db and SearchResult are plain lists bound as ItemsSource, so every change is
' followed by an Items.Refresh call. Printing shares the fields PrintDB, PageNumber and Pages
' between the click handlers and doc_PrintPage, and each click handler resets them before calling
' doc.Print.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Data.Odbc

Partial Public Class Database_Voucher
    Inherits System.Windows.Window

#Region "Extend glass over window for blur (http://www.dreamincode.net/forums/topic/250136-using-aero-glass-with-wpf/)"
    ''' <summary>
    ''' These Declare statements bind the DWM entry points at call time; if the library cannot be
    ''' loaded the call throws, and ExtendGlass catches it.
    ''' </summary>
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)
    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (hWnd As IntPtr, ByRef pMarInset As Margins)
    ''' <summary>
    ''' The native window handle exists by the time OnSourceInitialized runs, so ExtendGlass can get
    ''' a nonzero handle here; earlier, in the constructor, it would get IntPtr.Zero.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)

        ExtendGlass()
    End Sub
    ''' <summary>
    ''' Mirrors the Win32 MARGINS structure; the field order Left, Right, Top, Bottom must match the
    ''' native layout because the value is passed ByRef to DwmExtendFrameIntoClientArea.
    ''' </summary>
    Private Structure Margins
        ''' <summary>
        ''' Converts WPF device-independent Double values to the Integer widths DWM expects; New
        ''' Thickness(-1) gives -1 on all four sides.
        ''' </summary>
        Public Sub New(t As Thickness)
            Left = CInt(t.Left)
            Right = CInt(t.Right)
            Top = CInt(t.Top)
            Bottom = CInt(t.Bottom)
        End Sub
        Public Left, Right, Top, Bottom As Integer
    End Structure
    ''' <summary>
    ''' Extends the frame only when composition reports enabled and a handle exists; otherwise the
    ''' window keeps its normal background.
    ''' </summary>
    Private Sub ExtendGlass()
        ' Extend glass to whole window
        Try

            Dim dwm As Boolean
            DwmIsCompositionEnabled(dwm)
            ' The ByRef flag stays False if composition is off, so the glass path is skipped.
            If dwm Then
                Dim hWnd As IntPtr = New WindowInteropHelper(Me).Handle
                If hWnd <> IntPtr.Zero Then
                    ' Both the WPF background and the HwndSource render surface must be
                    ' transparent; if either stays opaque, it paints over the glass DWM draws
                    ' underneath.
                    Background = Brushes.Transparent
                    HwndSource.FromHwnd(hWnd).CompositionTarget.BackgroundColor = Colors.Transparent

                    ' A margin of -1 on every side tells DWM to turn the whole client area into
                    ' glass rather than a border of fixed width.
                    DwmExtendFrameIntoClientArea(hWnd, New Margins(New Thickness(-1)))
                End If
            End If

        Catch
            ''No dwm on Vista/Win7 when DefaultAero not set - Resolve by: Right-click on Desktop -> Properties -> Schedule -> Enable Transparent Glass
        End Try

    End Sub
#End Region


#Region "Globalvariables"
    ''' <summary>
    ''' Current voucher list and ItemsSource of the main list view. RefreshData replaces it with a
    ''' new list object, so code that keeps the old reference, such as SearchResult items, can hold
    ''' stale entries until Suche runs again.
    ''' </summary>
    Dim db As New List(Of Gutschein)
    ''' <summary>
    ''' Bound once in Window_Loaded and never replaced; Suche clears and refills this same list so
    ''' the binding stays valid.
    ''' </summary>
    Dim SearchResult As New List(Of Gutschein)
    Dim GlobalDbConnection As OdbcConnection
    ''' <summary>
    ''' The field initializers build vc and cc with a Nothing connection; only the OdbcConnection
    ''' constructor replaces them with instances tied to a connection.
    ''' </summary>
    Dim vc As New VoucherControl(Nothing)
    Dim cc As New CustomerControl(Nothing)
    ''' <summary>
    ''' Set by the Closing handler so that code holding this window can check whether it has been
    ''' closed.
    ''' </summary>
    Public window_closed As Boolean = False

#End Region

    ''' <summary>
    ''' Takes a ready-made voucher list; vc, cc and GlobalDbConnection keep their field-initializer
    ''' values, so this path does not set up a database connection.
    ''' </summary>
    Public Sub New(ByVal database As List(Of Gutschein))


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        db = database

    End Sub
    ''' <summary>
    ''' The connection is stored for later use by the customer window and the voucher printouts, and
    ''' the initial list is loaded with an empty filter.
    ''' </summary>
    Public Sub New(ByVal DbConnection As OdbcConnection)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        GlobalDbConnection = DbConnection
        vc = New VoucherControl(DbConnection)
        cc = New CustomerControl(DbConnection)
        db = vc.getVouchers("") 'GlobalDbConnection defined in Private Class Database_Voucher
    End Sub

    Private Sub Database_Voucher_Closing(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles Me.Closing
        window_closed = True

    End Sub

    ''' <summary>
    ''' List(Of T) raises no change notifications, so from here on every change to db or
    ''' SearchResult needs an explicit Items.Refresh.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ListViewVoucherDatabase.ItemsSource = db
        ListViewVoucherDatabaseSearch.ItemsSource = SearchResult
        ListViewVoucherDatabase.Items.Refresh()
        AktualisiereEditCombobox()
        AktualisiereCustomerCombobox()
        AktualisiereAnzahl()
        Column_Price.Text = "Guthaben " & My.Settings.Waehrung
    End Sub

    ''' <summary>
    ''' Treats a voucher with an empty eingeloest value as open and any other value as redeemed; VB
    ''' string equality also counts Nothing as empty. Example: 5 vouchers, 2 with a redemption date,
    ''' give "Gutscheine: 5 | Offen: 3 | Eingelöst: 2".
    ''' </summary>
    Public Sub AktualisiereAnzahl()
        Dim auf, ein As Integer
        auf = 0
        ein = 0
        For Each Gutschein As Gutschein In db
            If Gutschein.eingeloest = "" Then
                auf = auf + 1
            Else
                ein = ein + 1
            End If
        Next
        TextBlock_Info.Text = "Gutscheine: " & db.Count.ToString & "  |  Offen: " & auf.ToString & "  |  Eingelöst: " & ein.ToString
    End Sub

    ''' <summary>
    ''' Rebuilds the ID drop-down from db in its current order; callers must run this after
    ''' RefreshData, because RefreshData does not touch cb_id.
    ''' </summary>
    Public Sub AktualisiereEditCombobox()
        cb_id.Items.Clear()

        For Each Gutschein As Gutschein In db
            cb_id.Items.Add(Gutschein.VID)
        Next
    End Sub
    ''' <summary>
    ''' A single getCustomers("") call fills all four customer drop-downs, so the add form and the
    ''' edit form offer the same IDs.
    ''' </summary>
    Public Sub AktualisiereCustomerCombobox()
        cb_fuerKunde.Items.Clear()
        cb_vonKunde.Items.Clear()
        cb_vonKunde2.Items.Clear()
        cb_fuerKunde2.Items.Clear()


        For Each Customer In cc.getCustomers("")
            cb_fuerKunde.Items.Add(Customer.ID)
            cb_fuerKunde2.Items.Add(Customer.ID)
            cb_vonKunde.Items.Add(Customer.ID)
            cb_vonKunde2.Items.Add(Customer.ID)
        Next

    End Sub
    ''' <summary>
    ''' Resets only the add form and returns focus to the ID box for the next entry.
    ''' CheckBox_Massengutschein keeps its state.
    ''' </summary>
    Private Sub ClearFields()
        txt_id.Clear()
        txt_betrag.Clear()
        cb_vonKunde.Text = ""
        cb_fuerKunde.Text = ""
        TextBox_Ausgestellt.Clear()
        TextBox_Eingelöst.Clear()
        txt_id.Focus()
    End Sub

    ''' <summary>
    ''' Reassigning ItemsSource is required because db is now a different list object; the old
    ''' binding would still show the previous list.
    ''' </summary>
    Friend Sub RefreshData()
        db = vc.getVouchers("") 'GlobalDbConnection defined in Private Class Database_Voucher
        ListViewVoucherDatabase.ItemsSource = db
        ListViewVoucherDatabase.Items.Refresh()
        AktualisiereAnzahl()
    End Sub


    ''' <summary>
    ''' Checks run in order: ID present, amount numeric, ID not yet in the database. Only when all
    ''' three pass is the voucher inserted, the list reloaded and the form cleared.
    ''' </summary>
    Private Sub btn_add_Click(sender As Object, e As RoutedEventArgs) Handles btn_add.Click
        If txt_id.Text <> "" Then
            If IsNumeric(txt_betrag.Text) = True Then
                ' The duplicate check asks the database through vc, not the in-memory db, so IDs
                ' added elsewhere since the last reload are also caught.
                If vc.getVoucher(txt_id.Text) Is Nothing Then

                    ' IsNumeric and CDbl both use the current culture, so a value that passes the
                    ' check also converts. The constructor order is ID, amount, from-customer,
                    ' for-customer, issued, redeemed, mass flag.
                    vc.insertVoucher(New Gutschein(txt_id.Text, CDbl(txt_betrag.Text), cb_vonKunde.Text, cb_fuerKunde.Text, TextBox_Ausgestellt.Text, TextBox_Eingelöst.Text, CheckBox_Massengutschein.IsChecked))
                    RefreshData()
                    AktualisiereEditCombobox()
                    ClearFields()
                Else
                    MessageBox.Show("Ein Ticket mit der ID '" & txt_id.Text & "' existiert bereits.", "Ticket konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Else
                MessageBox.Show("Bitte geben Sie einen numerischen Betrag ein.", "Gutschein konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Else
            MessageBox.Show("Bitte geben Sie eine ID ein.", "Gutschein konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub
    ''' <summary>
    ''' Case-insensitive substring match over VID, both customer fields and both date fields. An
    ''' empty term matches every voucher because Contains("") is True, so clearing the search box
    ''' lists all of db.
    ''' </summary>
    Private Sub Suche(ByVal Suchbegriff As String)
        SearchResult.Clear()
        For Each item In db
            If item.VID.ToUpper.Contains(Suchbegriff.ToUpper) Or item.vonKunde.ToUpper.Contains(Suchbegriff.ToUpper) Or item.fuerKunde.ToUpper.Contains(Suchbegriff.ToUpper) Or item.ausgestellt.ToUpper.Contains(Suchbegriff.ToUpper) Or item.eingeloest.ToUpper.Contains(Suchbegriff.ToUpper) Then
                SearchResult.Add(item)
            End If
        Next
        TextBlock_InfoSearch.Text = "Gutscheine: " & SearchResult.Count.ToString
        ListViewVoucherDatabaseSearch.Items.Refresh()
    End Sub
    Private Sub TextBox_SearchKeyword_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_SearchKeyword.TextChanged
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    ''' <summary>
    ''' With no added item, for example when the selection is cleared, the edit and delete buttons
    ''' are disabled so they cannot act on an empty ID.
    ''' </summary>
    Private Sub cb_id_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_id.SelectionChanged
        If e.AddedItems.Count >= 1 Then
            AktualisiereEdit(e.AddedItems(0).ToString)
        Else
            btn_edit.IsEnabled = False
            btn_delete.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Linear search for the first voucher with this VID. If it is found, the edit fields are
    ''' filled and the buttons are enabled; if not, falling out of the loop disables them.
    ''' </summary>
    Private Sub AktualisiereEdit(ByVal id As String)

        'Es wird bei jedem Change zur entsprechenden ID navigiert
        'und die Daten mit den Feldern synchronisiert
        'Suche des gewählten VIDs
        'Setzen der Controls
        For Each item In db
            If item.VID = id Then
                cb_fuerKunde2.Text = item.fuerKunde
                cb_vonKunde2.Text = item.vonKunde
                ' Betrag is converted to text implicitly, using the current culture's number
                ' format.
                txt_betrag2.Text = item.Betrag
                TextBox_Ausgestellt2.Text = item.ausgestellt
                TextBox_Eingelöst2.Text = item.eingeloest
                CheckBox_Massengutschein2.IsChecked = item.infinitely
                btn_edit.IsEnabled = True
                btn_delete.IsEnabled = True
                Exit Sub
            End If
        Next
        btn_edit.IsEnabled = False
        btn_delete.IsEnabled = False
    End Sub
    ''' <summary>
    ''' The record is keyed by cb_id.Text and written back with that same ID as its VID, so this
    ''' form cannot change a voucher's ID.
    ''' </summary>
    Private Sub btn_edit_Click(sender As Object, e As RoutedEventArgs) Handles btn_edit.Click
        If Not IsNumeric(txt_betrag2.Text) Then
            MessageBox.Show("Bitte geben Sie einen numerischen Betrag ein.", "Gutschein konnte nicht geändert werden", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        'Eintrag ersetzen
        If vc.updateVoucher(cb_id.Text, New Gutschein(cb_id.Text, CDbl(txt_betrag2.Text), cb_vonKunde2.Text, cb_fuerKunde2.Text, TextBox_Ausgestellt2.Text, TextBox_Eingelöst2.Text, CheckBox_Massengutschein2.IsChecked)) = True Then
            RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' After a delete the list is reloaded, the ID drop-down rebuilt and the search rerun, so
    ''' neither list view nor cb_id still shows the removed voucher.
    ''' </summary>
    Private Sub btn_delete_Click(sender As Object, e As RoutedEventArgs) Handles btn_delete.Click
        If vc.dropVoucher(cb_id.Text) = True Then
            cb_id.Text = ""
            cb_id.Focus()
            RefreshData()
            AktualisiereEditCombobox()
            Suche(TextBox_SearchKeyword.Text)
        End If
    End Sub


    ''' <summary>
    ''' These four buttons stamp the current local date and time, in the culture's default format,
    ''' into the issued or redeemed box of the add form or the edit form.
    ''' </summary>
    Private Sub Button_generateAusgestellt_Click(sender As Object, e As RoutedEventArgs) Handles Button_generateAusgestellt.Click
        TextBox_Ausgestellt.Text = DateTime.Now.ToString
    End Sub

    Private Sub Button_generateEingeloest_Click(sender As Object, e As RoutedEventArgs) Handles Button_generateEingeloest.Click
        TextBox_Eingelöst.Text = DateTime.Now.ToString
    End Sub
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        TextBox_Ausgestellt2.Text = DateTime.Now.ToString
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        TextBox_Eingelöst2.Text = DateTime.Now.ToString
    End Sub

    ''' <summary>
    ''' SelectedIndex can be used to index db because db is the ItemsSource of this list view, also
    ''' after in-place sorting. Setting cb_id.Text hands the ID to the edit form on tab index 3.
    ''' </summary>
    Private Sub GutscheinBearbeiten_Click(sender As Object, e As RoutedEventArgs) Handles GutscheinBearbeiten.Click
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            cb_id.Text = db(ListViewVoucherDatabase.SelectedIndex).VID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Deletes each selected voucher by VID, ignoring dropVoucher's result, and reloads once at the
    ''' end. RefreshData runs after the loop, so the selection being walked is not replaced
    ''' mid-loop.
    ''' </summary>
    Private Sub MarkierteLoeschen()
        Dim g As Gutschein
        For Each g In ListViewVoucherDatabase.SelectedItems
            vc.dropVoucher(g.VID)
        Next
        RefreshData()
        AktualisiereEditCombobox()
    End Sub

    ''' <summary>
    ''' One selected item gets a confirmation naming its VID, several get one naming the count; both
    ''' paths go through the same delete routine.
    ''' </summary>
    Private Sub GutscheinLöschen_Click(sender As Object, e As RoutedEventArgs) Handles GutscheinLöschen.Click
        If ListViewVoucherDatabase.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            If MessageBox.Show("Möchten Sie wirklich den Gutschein '" & db(ListViewVoucherDatabase.SelectedIndex).VID & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschen()
            End If
        Else
            If MessageBox.Show("Möchten Sie wirklich " & ListViewVoucherDatabase.SelectedItems.Count.ToString & " Gutscheine löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschen()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same as MarkierteLoeschen for the search view, but it also reruns Suche so SearchResult is
    ''' rebuilt from the reloaded db and drops the deleted vouchers.
    ''' </summary>
    Private Sub MarkierteLoeschenSearch()
        Dim g As Gutschein
        For Each g In ListViewVoucherDatabaseSearch.SelectedItems
            vc.dropVoucher(g.VID)
        Next
        RefreshData()
        Suche(TextBox_SearchKeyword.Text)
        AktualisiereEditCombobox()
        AktualisiereAnzahl()
        TextBlock_InfoSearch.Text = "Gutscheine: " & SearchResult.Count.ToString
    End Sub

    ''' <summary>
    ''' SearchResult is the ItemsSource of the search view, so its SelectedIndex indexes
    ''' SearchResult directly.
    ''' </summary>
    Private Sub GutscheinLöschenSearch_Click(sender As Object, e As RoutedEventArgs) Handles GutscheinLöschenSearch.Click
        If ListViewVoucherDatabaseSearch.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If
        If ListViewVoucherDatabaseSearch.SelectedItems.Count = 1 Then
            If MessageBox.Show("Möchten Sie wirklich das Ticket '" & SearchResult(ListViewVoucherDatabaseSearch.SelectedIndex).VID & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschenSearch()
            End If
        Else
            If MessageBox.Show("Möchten Sie wirklich " & ListViewVoucherDatabaseSearch.SelectedItems.Count.ToString & " Tickets löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschenSearch()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same hand-off to the edit tab as GutscheinBearbeiten, but it reads the VID from the search
    ''' results.
    ''' </summary>
    Private Sub GutscheinBearbeitenSearch_Click(sender As Object, e As RoutedEventArgs) Handles GutscheinBearbeitenSearch.Click
        If ListViewVoucherDatabaseSearch.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            cb_id.Text = SearchResult(ListViewVoucherDatabaseSearch.SelectedIndex).VID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Probes IDs 0000, 0001, … against the database and returns the first one not found, formatted
    ''' to four digits. Example: if 0000 and 0001 exist, it returns "0002" after three getVoucher
    ''' calls. Gaps are filled first, and past 9999 the format gives five digits.
    ''' </summary>
    Public Function GetNextID() As String
        Dim found As Boolean = False
        Dim runner As Integer = 0
        While found = False
            If vc.getVoucher(Format(runner, "0000")) Is Nothing Then
                found = True
            Else
                runner += 1
            End If
        End While
        Return Format(runner, "0000")
    End Function
    Private Sub btn_getnextid_Click(sender As Object, e As RoutedEventArgs) Handles btn_getnextid.Click
        txt_id.Text = GetNextID()
    End Sub

    ''' <summary>
    ''' Opens the customer view only if the for-customer ID of the selected voucher exists in the
    ''' customer table; a voucher whose customer field names no stored customer gets a message
    ''' instead.
    ''' </summary>
    Private Sub SpringeFuerKunde_Click(sender As Object, e As RoutedEventArgs) Handles SpringeFuerKunde.Click
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            If cc.getCustomer(db(ListViewVoucherDatabase.SelectedIndex).fuerKunde) IsNot Nothing Then
                Database_Customer.ZeigeKunde(GlobalDbConnection, db(ListViewVoucherDatabase.SelectedIndex).fuerKunde)
            Else
                MessageBox.Show("Die angegebene Kunden-ID existiert nicht in der Kundendatenbank.", "Kunde existiert nicht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um den zugehörigen Kunden anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Same check and jump as SpringeFuerKunde, using the from-customer field of the selected
    ''' voucher.
    ''' </summary>
    Private Sub SpringeVonKunde_Click(sender As Object, e As RoutedEventArgs) Handles SpringeVonKunde.Click
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            If cc.getCustomer(db(ListViewVoucherDatabase.SelectedIndex).vonKunde) IsNot Nothing Then
                Database_Customer.ZeigeKunde(GlobalDbConnection, db(ListViewVoucherDatabase.SelectedIndex).vonKunde)
            Else
                MessageBox.Show("Die angegebene Kunden-ID existiert nicht in der Kundendatenbank.", "Kunde existiert nicht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um den zugehörigen Kunden anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Search-view variants of the two jump handlers, indexing SearchResult instead of db.
    ''' </summary>
    Private Sub SpringeFuerKunde2_Click(sender As Object, e As RoutedEventArgs) Handles SpringeFuerKunde2.Click
        If ListViewVoucherDatabaseSearch.SelectedItems.Count = 1 Then
            If cc.getCustomer(SearchResult(ListViewVoucherDatabaseSearch.SelectedIndex).fuerKunde) IsNot Nothing Then
                Database_Customer.ZeigeKunde(GlobalDbConnection, SearchResult(ListViewVoucherDatabaseSearch.SelectedIndex).fuerKunde)
            Else
                MessageBox.Show("Die angegebene Kunden-ID existiert nicht in der Kundendatenbank.", "Kunde existiert nicht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um den zugehörigen Kunden anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub
    Private Sub SpringeVonKunde2_Click(sender As Object, e As RoutedEventArgs) Handles SpringeVonKunde2.Click
        If ListViewVoucherDatabaseSearch.SelectedItems.Count = 1 Then
            If cc.getCustomer(SearchResult(ListViewVoucherDatabaseSearch.SelectedIndex).vonKunde) IsNot Nothing Then
                Database_Customer.ZeigeKunde(GlobalDbConnection, SearchResult(ListViewVoucherDatabaseSearch.SelectedIndex).vonKunde)
            Else
                MessageBox.Show("Die angegebene Kunden-ID existiert nicht in der Kundendatenbank.", "Kunde existiert nicht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um den zugehörigen Kunden anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' The barcode window is shown first, then the selected VID is put into its text box and its
    ''' Button2 click is triggered from code, so the barcode is built without user input.
    ''' </summary>
    Private Sub BarcodeErstellen_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellen.Click
        If ListViewVoucherDatabase.SelectedItems.Count = 1 Then
            Dim b As New Barcode_erstellen
            b.Show()
            b.txtstring.Text = db(ListViewVoucherDatabase.SelectedIndex).VID
            b.Button2.PerformClick()
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Pinning follows the toggle state: checked keeps the window above other windows, unchecked
    ''' releases it.
    ''' </summary>
    Private Sub ToggleButton1_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButton1.Checked
        Me.Topmost = True
    End Sub

    Private Sub ToggleButton1_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleButton1.Unchecked
        Me.Topmost = False
    End Sub

    ''' <summary>
    ''' Matches are collected first because removing from a List while a For Each walks it throws.
    ''' The removal affects only the in-memory db; nothing goes through vc, so the next RefreshData
    ''' brings the vouchers back.
    ''' </summary>
    Private Sub CM_RemoveZeros_Click(sender As Object, e As RoutedEventArgs) Handles CM_RemoveZeros.Click
        Dim toremove As New List(Of Gutschein)
        For Each Gutschein In db
            If Gutschein.Betrag = 0 Then
                toremove.Add(Gutschein)
            End If
        Next
        For Each Gutschein In toremove
            db.Remove(Gutschein)
        Next
        ListViewVoucherDatabase.Items.Refresh()
        AktualisiereAnzahl()
    End Sub
    ''' <summary>
    ''' One PrintDocument is reused for every list printout; WithEvents connects its PrintPage event
    ''' to doc_PrintPage.
    ''' </summary>
    Private WithEvents doc As New System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Zero-based page being printed; doc_PrintPage reads it and advances it once per page, so it
    ''' must be reset to 0 before each print run.
    ''' </summary>
    Private PageNumber As Integer = 0
    ''' <summary>
    ''' Zero-based index of the last page, derived from PrintDB.Count and ItemsPerPage before each
    ''' run.
    ''' </summary>
    Private Pages As Integer = 0
    ''' <summary>
    ''' Rows per page. At 20 units per row starting at y = 70, the last row of a full page sits at
    ''' 70 + 53 × 20 = 1130.
    ''' </summary>
    Private ItemsPerPage As Integer = 54
    ''' <summary>
    ''' Holds a reference to db or SearchResult, not a copy, so the printout reflects the list's
    ''' current contents and sort order.
    ''' </summary>
    Private PrintDB As List(Of Gutschein)
    ''' <summary>
    ''' Prints the full list directly to the configured list printer after checking that the printer
    ''' exists.
    ''' </summary>
    Private Sub CM_Print_Click(sender As Object, e As RoutedEventArgs) Handles CM_Print.Click
        PrintDB = db
        If PrinterExists(My.Settings.Printer_Lists_Name) Then
            PageNumber = 0
            ' Pages is one less than Aufrunden's result, giving the zero-based index of the last
            ' page that doc_PrintPage compares PageNumber against.
            Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' PageNumber and Pages are set for the preview and again before the real print, so the print
    ''' run starts at page 0 whatever state the preview left.
    ''' </summary>
    Private Sub CM_PrintPreview_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreview.Click
        PrintDB = db
        PageNumber = 0
        Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
        Dim pp As New PrintPreview(Me, doc, Pages)
        If pp.ShowDialog = True Then
            If PrinterExists(My.Settings.Printer_Lists_Name) Then
                PageNumber = 0
                Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
                doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
                doc.Print()
            Else
                MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as CM_Print_Click but prints only the current search results.
    ''' </summary>
    Private Sub CM_Print_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_Print_Search.Click
        PrintDB = SearchResult
        If PrinterExists(My.Settings.Printer_Lists_Name) Then
            PageNumber = 0
            Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Same preview-then-print sequence as CM_PrintPreview_Click, for the search results.
    ''' </summary>
    Private Sub CM_PrintPreview_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreview_Search.Click
        PrintDB = SearchResult
        PageNumber = 0
        Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
        Dim pp As New PrintPreview(Me, doc, Pages)
        If pp.ShowDialog = True Then
            If PrinterExists(My.Settings.Printer_Lists_Name) Then
                PageNumber = 0
                Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
                doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
                doc.Print()
            Else
                MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prints one page of PrintDB per call. Page PageNumber covers indices PageNumber *
    ''' ItemsPerPage up to ItemsPerPage - 1 beyond that. With 54 per page, the second page
    ''' (PageNumber 1) covers 54 to 107. Here start holds the first index and ende one past the
    ''' last.
    ''' </summary>
    Private Sub doc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles doc.PrintPage
        ' Layout: a title line at y 20, column headings 30 below, then one 20-unit row per
        ' voucher; the six columns start at x 20, 130, 260, 390, 520 and 650.
        Dim ypos As Integer = 20
        e.Graphics.DrawString("CheckoutDesk - Gutscheindatenbank - " & GetDateTime(DateFormat.DateAndTime).Replace("_", ":") & " - Seite " & (PageNumber + 1).ToString & "/" & (Pages + 1).ToString, New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Italic), System.Drawing.Brushes.Black, New System.Drawing.PointF(20, ypos))
        ypos += 30
        e.Graphics.DrawString("ID", New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.Black, New System.Drawing.PointF(20, ypos))
        e.Graphics.DrawString("Guthaben " & My.Settings.Waehrung, New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.Black, New System.Drawing.PointF(130, ypos))
        e.Graphics.DrawString("Von Kunde", New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.Black, New System.Drawing.PointF(260, ypos))
        e.Graphics.DrawString("Für Kunde", New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.Black, New System.Drawing.PointF(390, ypos))
        e.Graphics.DrawString("Ausgestellt", New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.Black, New System.Drawing.PointF(520, ypos))
        e.Graphics.DrawString("Eingelöst", New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.Black, New System.Drawing.PointF(650, ypos))
        ypos += 20
        Dim a As Integer = 0
        Dim start As Integer = PageNumber * ItemsPerPage
        Dim ende As Integer = (PageNumber * ItemsPerPage) + ItemsPerPage

        For a = start To ende - 1
            ' Stops early on the last, partly filled page. Example: with 60 vouchers, page 1 runs
            ' a from 54 and exits when a reaches 60.
            If a + 1 > PrintDB.Count Then
                Exit For
            End If

            e.Graphics.DrawString(PrintDB(a).VID, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.PointF(20, ypos))
            e.Graphics.DrawString(PrintDB(a).Betrag, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.PointF(130, ypos))
            e.Graphics.DrawString(PrintDB(a).vonKunde, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.PointF(260, ypos))
            e.Graphics.DrawString(PrintDB(a).fuerKunde, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.PointF(390, ypos))
            e.Graphics.DrawString(PrintDB(a).ausgestellt, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.PointF(520, ypos))
            e.Graphics.DrawString(PrintDB(a).eingeloest, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.PointF(650, ypos))
            ypos += 20
        Next
        ' Evaluated before PageNumber is incremented. With Pages = 2, pages 0 and 1 set
        ' HasMorePages True and page 2 sets it False, ending the run.
        e.HasMorePages = PageNumber < Pages
        PageNumber += 1
    End Sub
    ''' <summary>
    ''' Each voucher gets its own PrintVoucher built with the label "Gutschein" and the stored
    ''' connection, and is printed separately.
    ''' </summary>
    Private Sub DoPrintForCustomer(items As List(Of Gutschein))
        Dim pvg As PrintVoucher
        For Each voucher In items
            pvg = New PrintVoucher(voucher, "Gutschein", GlobalDbConnection)
            pvg.PrintVoucher()
        Next
    End Sub
    ''' <summary>
    ''' The selected items are copied into a List(Of Gutschein) because DoPrintForCustomer takes
    ''' that type rather than the list view's selection collection.
    ''' </summary>
    Private Sub CM_PrintForCustomer_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintForCustomer.Click
        If ListViewVoucherDatabase.SelectedItems.Count >= 1 Then
            Dim selectedItems As New List(Of Gutschein)
            Dim g As Gutschein
            For Each g In ListViewVoucherDatabase.SelectedItems
                selectedItems.Add(g)
            Next
            DoPrintForCustomer(selectedItems)
        Else
            MessageBox.Show("Bitte markieren Sie mindestens einen Gutschein, welchen Sie für den Kunden drucken möchten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Search-view counterpart of CM_PrintForCustomer_Click, taking vouchers from the search view's
    ''' selection.
    ''' </summary>
    Private Sub CM_PrintForCustomer_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintForCustomer_Search.Click
        If ListViewVoucherDatabaseSearch.SelectedItems.Count >= 1 Then
            Dim selectedItems As New List(Of Gutschein)
            Dim g As Gutschein
            For Each g In ListViewVoucherDatabaseSearch.SelectedItems
                selectedItems.Add(g)
            Next
            DoPrintForCustomer(selectedItems)
        Else
            MessageBox.Show("Bitte markieren Sie mindestens einen Gutschein, welchen Sie für den Kunden drucken möchten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Opens one preview per selected voucher, in the same way DoPrintForCustomer prints one
    ''' voucher at a time.
    ''' </summary>
    Private Sub DoPrintPreviewForCustomer(items As List(Of Gutschein))
        Dim pvg As PrintVoucher
        For Each voucher In items
            pvg = New PrintVoucher(voucher, "Gutschein", GlobalDbConnection)
            pvg.ShowPreview()
        Next
    End Sub

    ''' <summary>
    ''' Collects the selected vouchers of the main view and opens a customer preview for each.
    ''' </summary>
    Private Sub CM_PrintPreviewCustomer_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreviewCustomer.Click
        If ListViewVoucherDatabase.SelectedItems.Count >= 1 Then
            Dim selectedItems As New List(Of Gutschein)
            Dim g As Gutschein
            For Each g In ListViewVoucherDatabase.SelectedItems
                selectedItems.Add(g)
            Next
            DoPrintPreviewForCustomer(selectedItems)
        Else
            MessageBox.Show("Bitte markieren Sie mindestens einen Gutschein, welchen Sie für den Kunden drucken möchten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Search-view counterpart of CM_PrintPreviewCustomer_Click.
    ''' </summary>
    Private Sub CM_PrintPreviewCustomer_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreviewCustomer_Search.Click
        If ListViewVoucherDatabaseSearch.SelectedItems.Count >= 1 Then
            Dim selectedItems As New List(Of Gutschein)
            Dim g As Gutschein
            For Each g In ListViewVoucherDatabaseSearch.SelectedItems
                selectedItems.Add(g)
            Next
            DoPrintPreviewForCustomer(selectedItems)
        Else
            MessageBox.Show("Bitte markieren Sie mindestens einen Gutschein, welchen Sie für den Kunden drucken möchten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

#Region "Sortierung"
    ''' <summary>
    ''' Each flag names the direction of the next sort on its column: True sorts ascending. The main
    ''' view and the search view keep separate flags.
    ''' </summary>
    Private IDupordown As Boolean = True 'auf = true, ab = false
    Private GUTHABENupordown As Boolean = True 'auf = true, ab = false

    Private GUTHABENSEARCHupordown As Boolean = True 'auf = true, ab = false
    Private IDSEARCHupordown As Boolean = True 'auf = true, ab = false

    ''' <summary>
    ''' Sorts in the flagged direction, then flips the flag; the arrow shows the new flag, so it
    ''' points to the next direction. Example: first click sorts ascending, flag becomes False,
    ''' arrow shows ▼.
    ''' </summary>
    Private Sub Button_SortID_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortID.Click

        SortItID(db, IDupordown)
        IDupordown = Not IDupordown
        If IDupordown = True Then
            TextBlock_SortID.Text = "▲"
        Else
            TextBlock_SortID.Text = "▼"
        End If
    End Sub


    ''' <summary>
    ''' Same toggle scheme as Button_SortID_Click, applied to the balance column of the main list.
    ''' </summary>
    Private Sub Button_SortGuthaben_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortGuthaben.Click

        SortItGuthaben(db, GUTHABENupordown)
        GUTHABENupordown = Not GUTHABENupordown
        If GUTHABENupordown = True Then
            TextBlock_SortCredit.Text = "▲"
        Else
            TextBlock_SortCredit.Text = "▼"
        End If
    End Sub

    ''' <summary>
    ''' Sorts SearchResult only; the order of db in the main view is unchanged.
    ''' </summary>
    Private Sub Button_SortSearchGuthaben_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchGuthaben.Click

        SortItGuthaben(SearchResult, GUTHABENSEARCHupordown)
        GUTHABENSEARCHupordown = Not GUTHABENSEARCHupordown
        If GUTHABENSEARCHupordown = True Then
            TextBlock_SortCreditSearch.Text = "▲"
        Else
            TextBlock_SortCreditSearch.Text = "▼"
        End If
    End Sub
    ''' <summary>
    ''' ID sort for the search results, with its own direction flag and arrow.
    ''' </summary>
    Private Sub Button_SortSearchID_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchID.Click

        SortItID(SearchResult, IDSEARCHupordown)
        IDSEARCHupordown = Not IDSEARCHupordown
        If IDSEARCHupordown = True Then
            TextBlock_SortIDSearch.Text = "▲"
        Else
            TextBlock_SortIDSearch.Text = "▼"
        End If
    End Sub
    ''' <summary>
    ''' Sorts the given list in place so the same object stays bound as ItemsSource. The query runs
    ''' while temp is filled, before Clear, because LINQ queries are deferred and would read the
    ''' emptied list otherwise.
    ''' </summary>
    Private Sub SortItID(ByVal InputDB As List(Of Gutschein), up As Boolean)
        Dim temp As New List(Of Gutschein)
        If up = True Then
            ' VID is ordered as text, so "0010" comes after "0002" only because GetNextID pads to
            ' four digits; unpadded IDs such as "9" and "10" would sort as "10", "9".
            Dim sortedQuery = From word In InputDB
                  Order By word.VID
                  Select word
            For Each item In sortedQuery
                temp.Add(item)
            Next
            InputDB.Clear()
            For Each item In temp
                InputDB.Add(item)
            Next
        Else
            Dim sortedQuery = From word In InputDB
                  Order By word.VID Descending
                  Select word
            For Each item In sortedQuery
                temp.Add(item)
            Next
            InputDB.Clear()
            For Each item In temp
                InputDB.Add(item)
            Next
        End If
        ' Both views are refreshed because either list may have been the one sorted.
        ListViewVoucherDatabase.Items.Refresh()
        ListViewVoucherDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same in-place, materialize-then-clear pattern as SortItID, ordered by Betrag.
    ''' </summary>
    Private Sub SortItGuthaben(ByVal InputDB As List(Of Gutschein), up As Boolean)
        Dim temp As New List(Of Gutschein)
        If up = True Then
            Dim sortedQuery = From word In InputDB
                  Order By word.Betrag
                  Select word
            For Each item In sortedQuery
                temp.Add(item)
            Next
            InputDB.Clear()
            For Each item In temp
                InputDB.Add(item)
            Next
        Else
            Dim sortedQuery = From word In InputDB
                  Order By word.Betrag Descending
                  Select word
            For Each item In sortedQuery
                temp.Add(item)
            Next
            InputDB.Clear()
            For Each item In temp
                InputDB.Add(item)
            Next
        End If
        ListViewVoucherDatabase.Items.Refresh()
        ListViewVoucherDatabaseSearch.Items.Refresh()
    End Sub


#End Region


    ''' <summary>
    ''' Each options button toggles its context menu: a click opens it when closed and closes it
    ''' when open.
    ''' </summary>
    Private Sub Button_Options_Click(sender As Object, e As RoutedEventArgs) Handles Button_Options.Click
        CM_Options.IsOpen = Not CM_Options.IsOpen
    End Sub

    Private Sub Button_Options_Search_Click(sender As Object, e As RoutedEventArgs) Handles Button_Options_Search.Click
        CM_Options_Search.IsOpen = Not CM_Options_Search.IsOpen
    End Sub
End Class
