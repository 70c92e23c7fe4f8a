' Shows and maintains a customer list in a WPF window: customers are added, edited, deleted,
' searched, sorted, printed and saved, and their bills or a barcode can be opened. Every change
' goes through the CustomerControl in cc, which works either on an opened customer list or on an
' ODBC connection, and RefreshData then reloads db and rebinds the main ListView. db is replaced
' on each reload while SearchResult is refilled in place, so each change handler must also rebuild
' the ID combobox, rerun the search and update tdbs itself. Printing keeps PrintDB, PageNumber and
' Pages as fields because PrintDocument raises PrintPage once per page, and each call continues
' where the previous one stopped.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
''' <summary>
''' Window class; an instance is reused by ZeigeKunde until its Closing handler sets window_closed.
''' </summary>
Public Class Database_Customer

#Region "Init"

    ''' <summary>
    ''' Native layout for the DWM margins argument: four integers in the order left, right, top,
    ''' bottom, which sequential layout keeps as declared so the marshalled struct matches what
    ''' dwmapi reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure Margins
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer
        ''' <summary>
        ''' Thickness holds doubles, so CInt rounds each side to the nearest integer; a Thickness of
        ''' -1 on all sides gives -1 in every field.
        ''' </summary>
        Public Sub New(t As Thickness)
            Left = CInt(t.Left)
            Right = CInt(t.Right)
            Top = CInt(t.Top)
            Bottom = CInt(t.Bottom)
        End Sub
    End Structure

    ''' <summary>
    ''' ExactSpelling makes the runtime look up exactly this entry name in dwmapi.dll; the margins
    ''' struct goes by reference, as the native pointer argument.
    ''' </summary>
    <DllImport("dwmapi.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub DwmExtendFrameIntoClientArea(hWnd As IntPtr, ByRef pMarInset As Margins)
    End Sub

    ''' <summary>
    ''' Writes the composition state into b through the ByRef parameter; ExtendGlass extends the
    ''' frame only when it comes back True.
    ''' </summary>
    <DllImport("dwmapi.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub DwmIsCompositionEnabled(ByRef b As Boolean)
    End Sub

    ''' <summary>
    ''' The native window handle exists only once the HwndSource has been created, which is why the
    ''' glass effect is applied here rather than in the constructor, where
    ''' WindowInteropHelper.Handle would still be IntPtr.Zero.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub

    ''' <summary>
    ''' Checks that desktop composition is on, gets the window handle, makes the backgrounds
    ''' transparent and extends the frame. Any exception from the native calls, such as dwmapi.dll
    ''' not being loadable, is swallowed, so the window still opens, just without glass.
    ''' </summary>
    Private Sub ExtendGlass()
        Try
            Dim b As Boolean
            DwmIsCompositionEnabled(b)
            If b Then
                Dim h As IntPtr = New WindowInteropHelper(Me).Handle
                If h <> IntPtr.Zero Then
                    ' Both the WPF Background and the HwndSource's background colour must be
                    ' transparent; otherwise the window paints over the glass that DWM draws
                    ' behind the client area.
                    Background = Brushes.Transparent
                    HwndSource.FromHwnd(h).CompositionTarget.BackgroundColor = Colors.Transparent
                    ' Margins of -1 on every side make DWM extend the frame across the whole
                    ' client area instead of a fixed border width.
                    Dim m As Margins = New Margins(New Thickness(-1))
                    DwmExtendFrameIntoClientArea(h, m)
                End If
            End If
        Catch
        End Try
    End Sub

#End Region

    'Variablen
    Public db As New List(Of Kunde)
    Public separat As Boolean = False
    ''' <summary>
    ''' Path that Button_Save_Click passes to SaveCustomerDatabase together with db.
    ''' </summary>
    Public separat_path As String = ""
    ''' <summary>
    ''' Set only by the ODBC constructor; the bill handlers check it for Nothing and an open state
    ''' before taking the database route, and otherwise fall back to the bill folders.
    ''' </summary>
    Private GlobalDbConnection As Odbc.OdbcConnection
    ''' <summary>
    ''' Initialised with a Nothing connection so the field is never Nothing; both constructors
    ''' replace it before any handler can run.
    ''' </summary>
    Private cc As New CustomerControl(Nothing)
    ''' <summary>
    ''' Set by the Closing handler; ZeigeKunde reads it to decide whether this instance can still be
    ''' shown.
    ''' </summary>
    Public window_closed As Boolean = False


    ''' <summary>
    ''' Uses the given list (an opened customer file) as db; cc works on that list.
    ''' </summary>
    Public Sub New(database As List(Of Kunde))
        InitializeComponent()
        db = database
        ' db is the list passed in, and cc is built over the same argument with no connection, so
        ' this window works without a database.
        cc = New CustomerControl(Nothing, database)
    End Sub

    Public Sub New(DbConnection As Odbc.OdbcConnection)
        InitializeComponent()
        ' Kept because the bill viewers need the raw connection in addition to cc.
        GlobalDbConnection = DbConnection
        cc = New CustomerControl(DbConnection)
        ' db starts as the result of getCustomers with an empty argument, the same call
        ' RefreshData makes later.
        db = cc.getCustomers("")
    End Sub

    ''' <summary>
    ''' "Zum Kunden springen" der Ticket- und Gutscheindatenbank: zeigt den Kunden id in der
    ''' Kundendatenbank (cdbs), die dafür geöffnet wird, wenn sie es noch nicht ist.
    ''' </summary>
    Friend Shared Sub ZeigeKunde(DbConnection As Odbc.OdbcConnection, id As String)
        ' A closed WPF window cannot be shown again, so a new instance is created when none exists
        ' yet or its window_closed flag is set; an open instance is reused and only brought up by
        ' Show.
        If cdbs Is Nothing OrElse cdbs.window_closed Then cdbs = New Database_Customer(DbConnection)
        cdbs.Show()
        ' Find compares IDs exactly and case-sensitively; the first matching customer in db's
        ' current order is scrolled into view.
        cdbs.ListViewCustomerDatabase.ScrollIntoView(cdbs.db.Find(Function(k) k.ID = id))
    End Sub

    ''' <summary>
    ''' Called after every reload so the footer count matches the current db.
    ''' </summary>
    Public Sub AktualisiereAnzahl()
        TextBlock_Info.Text = "Kunden: " & db.Count.ToString
    End Sub

    ''' <summary>
    ''' Probes upwards from 0: each candidate is formatted with at least four digits and checked
    ''' through getCustomer, and the first one for which it returns Nothing is used. With 0000, 0001
    ''' and 0003 taken it returns 0002, so gaps are filled before higher numbers; beyond 9999 Format
    ''' simply yields more digits, such as 10000. Each probe is a separate getCustomer call.
    ''' </summary>
    Private Function GetNextID() As String
        Dim gefunden As Boolean = False
        Dim id As Integer = 0
        Do While Not gefunden
            If cc.getCustomer(Format(id, "0000")) Is Nothing Then
                gefunden = True
            Else
                id += 1
            End If
        Loop
        Return Format(id, "0000")
    End Function

#Region "Neuer Kunde"

    ''' <summary>
    ''' Only fills the picture path box of the add form; the chosen file itself is not opened or
    ''' copied here.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Dim dialog As New Windows.Forms.OpenFileDialog
        dialog.Filter = "Bilddateien|*.jpg;*.png;*.gif"
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then txt_picpath.Text = dialog.FileName
    End Sub

    ''' <summary>
    ''' Resets every input of the add form and puts the cursor back into the ID box for the next
    ''' entry.
    ''' </summary>
    Private Sub ClearFields()
        txt_id.Clear()
        txt_anrede.Clear()
        txt_name.Clear()
        txt_vorname.Clear()
        txt_email.Clear()
        txt_telefon.Clear()
        txt_mobil.Clear()
        txt_gebdatum.Clear()
        txt_adresse.Clear()
        txt_PLZ.Clear()
        txt_ort.Clear()
        txt_land.Clear()
        txt_bemerkungen.Clear()
        txt_status.Clear()
        txt_picpath.Clear()
        txt_id.Focus()
    End Sub

    ''' <summary>
    ''' Replaces db with a fresh list rather than editing it, so the ListView must be given the new
    ''' instance as ItemsSource before Items.Refresh. SearchResult and cb_id still hold the old data
    ''' until Suche and AktualisiereEditCombobox run.
    ''' </summary>
    Friend Sub RefreshData()
        db = cc.getCustomers("")
        ListViewCustomerDatabase.ItemsSource = db
        ListViewCustomerDatabase.Items.Refresh()
        AktualisiereAnzahl()
    End Sub

    ''' <summary>
    ''' Checks run in order: an ID is required, then a name, then getCustomer must find no customer
    ''' with that ID. Only then is the customer inserted, and the list, tdbs and the ID combobox are
    ''' refreshed before the form is cleared.
    ''' </summary>
    Private Sub btn_add_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_add.Click
        'Kunde hinzufügen
        If txt_id.Text <> "" Then
            If txt_name.Text <> "" Then
                If cc.getCustomer(txt_id.Text) Is Nothing Then
                    ' The Kunde constructor takes ID, Name, Vorname, EMail, Telefon, Mobil,
                    ' GebDatum, Adresse, PLZ, Ort, Land, Bemerkungen, Status, picture path and
                    ' Anrede in that order, with Anrede last; btn_edit_Click uses the same order.
                    cc.insertCustomer(New Kunde(txt_id.Text, txt_name.Text, txt_vorname.Text, txt_email.Text, txt_telefon.Text, txt_mobil.Text, txt_gebdatum.Text, txt_adresse.Text, txt_PLZ.Text, txt_ort.Text, txt_land.Text, txt_bemerkungen.Text, txt_status.Text, txt_picpath.Text, txt_anrede.Text))
                    RefreshData()
                    ' tdbs is refreshed only when it is not Nothing, so adding also works when it
                    ' has never been set.
                    If tdbs IsNot Nothing Then tdbs.AktualisiereCustomerCombobox()
                    AktualisiereEditCombobox()
                    ClearFields()
                Else
                    MessageBox.Show("Ein Kunde mit der ID '" & txt_id.Text & "' existiert bereits.", "Kunde konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Else
                MessageBox.Show("Bitte geben Sie einen Kundennamen ein.", "Kunde konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Else
            MessageBox.Show("Bitte geben Sie eine Kunden-ID ein.", "Kunde konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    Private Sub btn_getnextid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_getnextid.Click
        'Kunden ID generieren
        txt_id.Text = GetNextID()
    End Sub

    Private Sub Database_Customer_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>
    ''' Drops every selected customer by ID before any reload, so the SelectedItems collection being
    ''' looped over does not change during the loop; the following RefreshData rebinds the list,
    ''' which also clears the selection. The result of each dropCustomer call is not checked here.
    ''' </summary>
    Private Sub MarkierteLoeschen()
        'zu löschende Kunden selektieren
        For Each item As Kunde In ListViewCustomerDatabase.SelectedItems
            cc.dropCustomer(item.ID)
        Next
        RefreshData()
        AktualisiereEditCombobox()
        If tdbs IsNot Nothing Then tdbs.AktualisiereCustomerCombobox()
    End Sub

    ''' <summary>
    ''' The confirmation depends on how many rows are selected: none gives a hint, exactly one names
    ''' the customer, and more than one gives the number.
    ''' </summary>
    Private Sub KundenLöschen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles KundenLöschen.Click
        If ListViewCustomerDatabase.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ElseIf ListViewCustomerDatabase.SelectedItems.Count = 1 Then
            ' SelectedIndex is used as an index into db, which holds because db itself is the
            ' ListView's ItemsSource and the sort handlers reorder it in place, so view order and
            ' list order match.
            If MessageBox.Show("Möchten Sie wirklich den Kunden '" & db(ListViewCustomerDatabase.SelectedIndex).Name & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then MarkierteLoeschen()
        Else
            If MessageBox.Show("Möchten Sie wirklich " & ListViewCustomerDatabase.SelectedItems.Count.ToString & " Kunden löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then MarkierteLoeschen()
        End If
    End Sub

#End Region

#Region "Kunde bearbeiten"

    ''' <summary>
    ''' Binds both ListViews to the list instances db and SearchResult (cdbs is set by whoever
    ''' opens the program's customer window, not by a file window). SearchResult is later refilled
    ''' in place, while db is replaced and rebound by RefreshData.
    ''' </summary>
    Private Sub Database_Customer_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Kunden anzeigen
        ListViewCustomerDatabase.ItemsSource = db
        'Suchresultate anzeigen
        ListViewCustomerDatabaseSearch.ItemsSource = SearchResult
        'Anzeige aktualisieren
        ListViewCustomerDatabase.Items.Refresh()
        ' The ID combobox and the count are first filled here, after the bindings have been set.
        AktualisiereEditCombobox()
        AktualisiereAnzahl()
    End Sub

    Private Sub KundenBearbeiten_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles KundenBearbeiten.Click
        If ListViewCustomerDatabase.SelectedItems.Count = 1 Then
            ' Switches TabControl1 to its tab at index 3 (zero-based, so the fourth) before the
            ' customer's ID is put into cb_id.
            TabControl1.SelectedIndex = 3
            ' The ID is read from db at the selected index, which is valid because db is bound to
            ' this ListView.
            cb_id.Text = db(ListViewCustomerDatabase.SelectedIndex).ID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    Private Sub cb_id_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cb_id.SelectionChanged
        ' In a single-line If every colon-separated statement after Else belongs to the Else
        ' branch, so both buttons are disabled only when no item was added to the selection, such
        ' as when AktualisiereEditCombobox clears the items.
        If e.AddedItems.Count >= 1 Then AktualisiereEdit(e.AddedItems(0).ToString) Else btn_edit.IsEnabled = False : btn_delete.IsEnabled = False
    End Sub

    Private Sub cb_id_TextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles cb_id.TextInput
        ' A typed ID is looked up in db directly; an ID without an exact match disables editing
        ' and deleting.
        AktualisiereEdit(cb_id.Text)
    End Sub

    ''' <summary>
    ''' Searches db by exact ID; the first match fills all edit fields, enables both buttons and
    ''' returns early. If the loop ends without a match, the buttons are disabled and the fields
    ''' keep whatever they showed before.
    ''' </summary>
    Private Sub AktualisiereEdit(id As String)
        For Each item As Kunde In db
            If item.ID = id Then
                txt_anrede2.Text = item.Anrede
                txt_name2.Text = item.Name
                txt_vorname2.Text = item.Vorname
                txt_telefon2.Text = item.Telefon
                txt_mobil2.Text = item.Mobil
                txt_email2.Text = item.EMail
                txt_adresse2.Text = item.Adresse
                txt_land2.Text = item.Land
                txt_gebdatum2.Text = item.GebDatum
                txt_status2.Text = item.Status
                txt_bemerkungen2.Text = item.Bemerkungen
                txt_picpath2.Text = item.Bild
                txt_Ort2.Text = item.Ort
                txt_PLZ2.Text = item.PLZ
                btn_edit.IsEnabled = True
                btn_delete.IsEnabled = True
                Exit Sub
            End If
        Next
        btn_edit.IsEnabled = False
        btn_delete.IsEnabled = False
    End Sub

    Private Sub btn_edit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_edit.Click
        ' The ID in cb_id is both the key to update and the new record's ID, so the ID itself
        ' cannot be changed from this form. On success db is reloaded and the search rerun so that
        ' SearchResult holds the updated objects; cb_id is not rebuilt because the set of IDs
        ' stays the same.
        If cc.updateCustomer(cb_id.Text, New Kunde(cb_id.Text, txt_name2.Text, txt_vorname2.Text, txt_email2.Text, txt_telefon2.Text, txt_mobil2.Text, txt_gebdatum2.Text, txt_adresse2.Text, txt_PLZ2.Text, txt_Ort2.Text, txt_land2.Text, txt_bemerkungen2.Text, txt_status2.Text, txt_picpath2.Text, txt_anrede2.Text)) Then
            RefreshData()
            Suche(TextBox_SearchKeyword.Text)
        Else
            MessageBox.Show("Das Element konnte nicht bearbeitet werden.", "Fehler beim Bearbeiten", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the items from scratch in db's current order; it must be called after any add or
    ''' delete, since RefreshData does not touch cb_id.
    ''' </summary>
    Public Sub AktualisiereEditCombobox()
        'Kunden IDs in die ComboBox einfügen
        cb_id.Items.Clear()
        For Each item As Kunde In db
            cb_id.Items.Add(item.ID)
        Next
    End Sub

    ''' <summary>
    ''' Same picture picker as in the add form, writing into the edit form's path box.
    ''' </summary>
    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button22.Click
        Dim dialog As New Windows.Forms.OpenFileDialog
        dialog.Filter = "Bilddateien|*.jpg;*.png;*.gif"
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then txt_picpath2.Text = dialog.FileName
    End Sub

    ''' <summary>
    ''' Deletes the customer whose ID is in cb_id. Only when dropCustomer reports success are the
    ''' combobox text cleared and db, cb_id, tdbs and the search results refreshed; otherwise
    ''' nothing changes and no message is shown.
    ''' </summary>
    Private Sub btn_delete_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_delete.Click
        'ID des Kunden auslesen und löschen
        If cc.dropCustomer(cb_id.Text) Then
            cb_id.Text = ""
            cb_id.Focus()
            RefreshData()
            AktualisiereEditCombobox()
            If tdbs IsNot Nothing Then tdbs.AktualisiereCustomerCombobox()
            'Suchliste aktuallsieren
            Suche(TextBox_SearchKeyword.Text)
        End If
    End Sub

#End Region

#Region "Kunde suchen"

    'Enthält alle Suchresultate
    Private SearchResult As New List(Of Kunde)

    ''' <summary>
    ''' Refills SearchResult in place instead of creating a new list, so the binding set in Loaded
    ''' keeps working; Items.Refresh is needed because List(Of T) raises no change notifications.
    ''' Results follow db's current order. Matching is case-insensitive because both sides are
    ''' upper-cased: the term "mül" becomes "MÜL" and finds the name "Müller".
    ''' </summary>
    Private Sub Suche(Suchbegriff As String)
        'Liste leeren
        SearchResult.Clear()
        'Kunden finden, die den Suchbegriff enthalten
        For Each item As Kunde In db
            ' Searched fields are ID, Name, Mobil, Telefon, Adresse, EMail, Bemerkungen, GebDatum
            ' and Status; Vorname, PLZ, Ort, Land and Anrede are not searched. An empty search box
            ' lists all customers, since Contains returns True for an empty argument.
            If item.ID.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.Name.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.Mobil.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.Telefon.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.Adresse.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.EMail.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.Bemerkungen.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.GebDatum.ToUpper.Contains(Suchbegriff.ToUpper) _
            Or item.Status.ToUpper.Contains(Suchbegriff.ToUpper) _
            Then SearchResult.Add(item)
        Next
        'Infotext setzen
        TextBlock_InfoSearch.Text = "Kunden: " & SearchResult.Count.ToString
        'Anzeige aktualisieren
        ListViewCustomerDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same as MarkierteLoeschen but for the search list; RefreshData must run before Suche so the
    ''' search is rebuilt from the reloaded db and not from the old list.
    ''' </summary>
    Private Sub MarkierteLoeschenSearch()
        'zu löschende Kunden selektieren
        For Each item As Kunde In ListViewCustomerDatabaseSearch.SelectedItems
            cc.dropCustomer(item.ID)
        Next
        RefreshData()
        'Suche aktualisieren
        Suche(TextBox_SearchKeyword.Text)
        AktualisiereEditCombobox()
        If tdbs IsNot Nothing Then tdbs.AktualisiereCustomerCombobox()
        AktualisiereAnzahl()
    End Sub

    Private Sub TextBox_SearchKeyword_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextBox_SearchKeyword.TextChanged
        ' The search runs again over the whole of db on every text change.
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    Private Sub KundenLöschenSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles KundenLöschenSearch.Click
        If ListViewCustomerDatabaseSearch.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ElseIf ListViewCustomerDatabaseSearch.SelectedItems.Count = 1 Then
            ' Here SelectedIndex indexes SearchResult, the list bound to the search ListView.
            If MessageBox.Show("Möchten Sie wirklich den Kunden '" & SearchResult(ListViewCustomerDatabaseSearch.SelectedIndex).Name & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then MarkierteLoeschenSearch()
        Else
            If MessageBox.Show("Möchten Sie wirklich " & ListViewCustomerDatabaseSearch.SelectedItems.Count.ToString & " Kunden löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then MarkierteLoeschenSearch()
        End If
    End Sub

    Private Sub KundenBearbeitenSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles KundenBearbeitenSearch.Click
        If ListViewCustomerDatabaseSearch.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            cb_id.Text = SearchResult(ListViewCustomerDatabaseSearch.SelectedIndex).ID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Bills come from one of two places. When database storage is enabled in the settings and the
    ''' connection is open, OldBillControl.getBills supplies them for the customer ID. Otherwise the
    ''' folder WorkingDirectory\CustomerBills\&lt;ID&gt; is read, and if that folder does not exist
    ''' the user is told there are no bills. Exactly one customer must be selected.
    ''' </summary>
    Private Sub KundenRechnungen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles KundenRechnungen.Click
        Dim workingdirectory As String = My.Settings.WorkingDirectory
        If ListViewCustomerDatabase.SelectedItems.Count = 1 Then
            Dim customer_id As String = db(ListViewCustomerDatabase.SelectedIndex).ID
            ' AndAlso short-circuits, so the connection's State is only read once it is known not
            ' to be Nothing.
            If My.Settings.storage_method_db AndAlso GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim buc As New OldBillControl(GlobalDbConnection)
                Dim rv As New RechnungsListViewer(GlobalDbConnection, buc.getBills(customer_id, ""), "Rechnungen von '" & customer_id & "'")
                rv.Owner = Me
                rv.ShowDialog()
            ElseIf My.Computer.FileSystem.DirectoryExists(workingdirectory & "\CustomerBills\" & customer_id) Then
                ' The connection is passed on as it is, and may be Nothing when this window was
                ' opened on a customer list.
                Dim kr As New KundenRechnungen(GlobalDbConnection)
                kr.Owner = Me
                kr.Title = "Rechnungen von '" & db(ListViewCustomerDatabase.SelectedIndex).Name & "' (" & customer_id & ")"
                For Each datei As String In My.Computer.FileSystem.GetFiles(workingdirectory & "\CustomerBills\" & customer_id)
                    ' Each file becomes one entry named after the file, extension included, with
                    ' underscores turned into colons: "10_15.txt" is listed as "10:15.txt".
                    ' Windows file names cannot contain colons, so the underscore is mapped back
                    ' here; the print header applies the same replacement.
                    kr.Rechnungen.Add(New BenutzerRechnung(System.IO.Path.GetFileName(datei).Replace("_", ":"), datei))
                Next
                ' The count label is set from here because the list is filled from outside the
                ' KundenRechnungen window; an existing but empty folder still opens it, showing 0.
                kr.TextBlock_Rechnungen.Text = "Rechnungen: " & kr.Rechnungen.Count.ToString
                kr.kunde = customer_id
                kr.ShowDialog()
            Else
                MessageBox.Show("Dem ausgewählten Kunden wurden keine Rechnungen zugeordnet.", "Keine Rechnungen für diesen Kunden vorhanden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Kunden, um seine Rechnungen anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors KundenRechnungen_Click but takes the customer from SearchResult at the search
    ''' ListView's selected index.
    ''' </summary>
    Private Sub KundenRechnungenSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles KundenRechnungenSearch.Click
        Dim workingdirectory As String = My.Settings.WorkingDirectory
        If ListViewCustomerDatabaseSearch.SelectedItems.Count = 1 Then
            Dim customer_id As String = SearchResult(ListViewCustomerDatabaseSearch.SelectedIndex).ID
            If My.Settings.storage_method_db AndAlso GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
                Dim buc As New OldBillControl(GlobalDbConnection)
                Dim rv As New RechnungsListViewer(GlobalDbConnection, buc.getBills(customer_id, ""), "Rechnungen von '" & customer_id & "'")
                rv.Owner = Me
                rv.ShowDialog()
            ElseIf My.Computer.FileSystem.DirectoryExists(workingdirectory & "\CustomerBills\" & customer_id) Then
                Dim kr As New KundenRechnungen(GlobalDbConnection)
                kr.Owner = Me
                kr.Title = "Rechnungen von '" & SearchResult(ListViewCustomerDatabaseSearch.SelectedIndex).Name & "' (" & customer_id & ")"
                For Each datei As String In My.Computer.FileSystem.GetFiles(workingdirectory & "\CustomerBills\" & customer_id)
                    kr.Rechnungen.Add(New BenutzerRechnung(System.IO.Path.GetFileName(datei).Replace("_", ":"), datei))
                Next
                kr.TextBlock_Rechnungen.Text = "Rechnungen: " & kr.Rechnungen.Count.ToString
                kr.kunde = customer_id
                kr.ShowDialog()
            Else
                MessageBox.Show("Dem ausgewählten Kunden wurden keine Rechnungen zugeordnet.", "Keine Rechnungen für diesen Kunden vorhanden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Kunden, um seine Rechnungen anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

#End Region

#Region "Barcode"

    ''' <summary>
    ''' The barcode window is shown first, then given the customer ID, and then its Button2 is
    ''' clicked from code through the Windows Forms PerformClick. The window therefore acts on the
    ''' ID without any user input.
    ''' </summary>
    Private Sub BarcodeErstellen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BarcodeErstellen.Click
        If ListViewCustomerDatabase.SelectedItems.Count = 1 Then
            Dim bcde As New Barcode_erstellen
            bcde.Show()
            bcde.txtstring.Text = db(ListViewCustomerDatabase.SelectedIndex).ID
            bcde.Button2.PerformClick()
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

#End Region

    Private Sub ToggleButton1_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ToggleButton1.Checked
        ' Keeps the window above non-topmost windows while the toggle is on.
        Topmost = True
    End Sub

    Private Sub ToggleButton1_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ToggleButton1.Unchecked
        Topmost = False
    End Sub

    ''' <summary>
    ''' Writes db in its current order, including any order set by the sort buttons, to
    ''' separat_path.
    ''' </summary>
    Private Sub Button_Save_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_Save.Click
        'Speichern
        SaveCustomerDatabase(separat_path, db)
    End Sub


#Region "Drucken"

    'Drucken
    WithEvents doc As New PrintDocument()
    ''' <summary>
    ''' Zero-based index of the page that PrintPage renders next; each PrintPage call advances it by
    ''' one, and every print or preview resets it to 0 first.
    ''' </summary>
    Private PageNumber As Integer = 0
    ''' <summary>
    ''' Zero-based index of the last page, that is the page count minus one; it is recomputed from
    ''' PrintDB.Count before each print or preview.
    ''' </summary>
    Private Pages As Integer
    ''' <summary>
    ''' Customers per printed page. Each customer takes 190 units of height (eight 20-unit line
    ''' steps plus a 30-unit gap), so five of them need 950 units below the 50 units taken by the
    ''' header.
    ''' </summary>
    Private ItemsPerPage As Integer = 5

#Region "Normal"

    'Zu druckende DB
    Private PrintDB As List(Of Kunde)

    'Drucken-Menu-Eintrag geklickt
    Private Sub CM_Print_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CM_Print.Click
        'Datenbank zum Drucken setzen
        PrintDB = db
        'Drucker prüfen
        If PrinterExists(My.Settings.Printer_Lists_Name) Then
            'Startseite setzen
            PageNumber = 0
            ' PrintDB.Count / ItemsPerPage is a floating-point division; Aufrunden with 0 turns it
            ' into the page count, and 1 is subtracted to give the last page index. If 12
            ' customers give 2.4 and that is rounded up to 3, Pages is 2 and the headers read 1/3
            ' to 3/3.
            Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
            'Seiten zählen
            'Drucker zuweisen
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            'Druckt das Dokument.
            'Für jede Seite wird das PrintPage Ereignis ausgelöst.
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    'Druckvorschau-Menu-Eintrag geklickt
    Private Sub CM_PrintPreview_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CM_PrintPreview.Click
        'Datenbank zum Drucken setzen
        PrintDB = db
        'Startseite setzen
        PageNumber = 0
        Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
        'Druckvorschau öffnen
        Dim prew As New PrintPreview(Me, doc, Pages)
        ' PageNumber and Pages are set again after the dialog, so printing starts from the first
        ' page whatever the preview did with doc in the meantime.
        If prew.ShowDialog = True Then
            'Drucker prüfen
            If PrinterExists(My.Settings.Printer_Lists_Name) Then
                'Startseite setzen
                PageNumber = 0
                Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
                'Seiten zählen
                'Drucker festlegen
                doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
                'Druckt das Dokument.
                'Für jede Seite wird das PrintPage Ereignis ausgelöst.
                doc.Print()
            Else
                MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub

#End Region

#Region "Search"

    'Drucken-Menu-Eintrag geklickt
    Private Sub CM_Print_Search_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CM_Print_Search.Click
        'Datenbank zum Drucken setzen
        PrintDB = SearchResult
        'Drucker prüfen
        If PrinterExists(My.Settings.Printer_Lists_Name) Then
            'Startseite setzen
            PageNumber = 0
            ' PrintDB points to the SearchResult instance itself, so the printout shows the search
            ' results in their current sorted order.
            Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
            'Seiten zählen
            'Drucker zuweisen
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            'Druckt das Dokument.
            'Für jede Seite wird das PrintPage Ereignis ausgelöst.
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    'Druckvorschau-Menu-Eintrag geklickt
    Private Sub CM_PrintPreview_Search_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CM_PrintPreview_Search.Click
        'Datenbank zum Drucken setzen
        PrintDB = SearchResult
        'Startseite setzen
        PageNumber = 0
        Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
        'Druckvorschau öffnen
        Dim prew As New PrintPreview(Me, doc, Pages)
        If prew.ShowDialog = True Then
            'Drucker prüfen
            If PrinterExists(My.Settings.Printer_Lists_Name) Then
                'Startseite setzen
                PageNumber = 0
                Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
                doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
                doc.Print()
            Else
                MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        End If
    End Sub

#End Region

    'Dokument wird gedruckt. Die Seiteneinstellungen werden festgelegt.
    Private Sub doc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles doc.PrintPage
        'Ränder für die erste Seite
        Dim y As Integer = 20
        'Bereich um Text auf der Seite zu platzieren
        Dim drawArea = e.Graphics
        'Text drucken
        drawArea.DrawString("CheckoutDesk - Kundendatenbank - " & GetDateTime(DateFormat.DateAndTime).Replace("_", ":") & " - " & "Seite " & (PageNumber + 1).ToString & "/" & (Pages + 1).ToString, New System.Drawing.Font("Segoe UI", 12, System.Drawing.FontStyle.Italic), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
        'Rand zur Kopfzeile
        y += 30
        ' Renders one page per call: a header showing the page as PageNumber + 1 of Pages + 1,
        ' then up to ItemsPerPage customers starting at PageNumber * ItemsPerPage. For page index
        ' 1, Offset is 5 and TillItem is 10, so PrintDB(5) to PrintDB(9) are drawn.
        Dim c As Integer = 0
        Dim Offset As Integer = PageNumber * ItemsPerPage
        Dim TillItem As Integer = PageNumber * ItemsPerPage + ItemsPerPage
        'Seite jedes Kunden schreiben
        c = Offset
        ' The loop stops at TillItem or at the end of PrintDB. After it, HasMorePages is set from
        ' PageNumber < Pages before PageNumber is increased, so with Pages = 2 pages 0 and 1 ask
        ' for another page and page 2 ends the job.
        Do While c <> TillItem
            ' Ends the last page early: with 12 customers, page index 2 draws items 10 and 11,
            ' then c + 1 = 13 exceeds the count and the loop stops.
            If c + 1 > PrintDB.Count Then
                Exit Do
            End If
            drawArea = e.Graphics
            ' Each customer takes nine text lines at x = 20, in 12-point Segoe UI, each 20 units
            ' below the one before.
            drawArea.DrawString("ID: " & PrintDB(c).ID, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("Name, Vorname: " & PrintDB(c).Name & ", " & PrintDB(c).Vorname, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("Geburtstag: " & PrintDB(c).GebDatum & "    Status: " & PrintDB(c).Status, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("E-Mail: " & PrintDB(c).EMail, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("Telefon: " & PrintDB(c).Telefon.ToString, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("Mobil: " & PrintDB(c).Mobil, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("Straße: " & PrintDB(c).Adresse, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("PLZ, Ort, Land: " & PrintDB(c).PLZ & ", " & PrintDB(c).Ort & ", " & PrintDB(c).Land, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            y += 20
            drawArea = e.Graphics
            drawArea.DrawString("Bemerkungen: " & PrintDB(c).Bemerkungen, New System.Drawing.Font("Segoe UI", 12), System.Drawing.Brushes.Black, New System.Drawing.Point(20, y))
            c += 1
            'Genug Platz nach jedem Dtetail?
            y += 30
        Loop
        'Anzeigen, ob weitere Seiten vorhanden sind oder nicht
        e.HasMorePages = PageNumber < Pages
        'Seitenzähler aktualisieren
        PageNumber += 1
    End Sub

#End Region

#Region "Sorting"

    'Boolean for up or down 
    Dim IDupordown As Boolean = True
    ''' <summary>
    ''' Each flag holds the direction of the next click on its column, True meaning ascending. The
    ''' main list and the search list have separate flags, so sorting one does not change the
    ''' other's next direction.
    ''' </summary>
    Dim LANDupordown As Boolean = True
    Dim NAMEupordown As Boolean = True
    Dim VNAMEupordown As Boolean = True
    Dim IDSEARCHupordown As Boolean = True
    Dim NAMESEARCHupordown As Boolean = True
    Dim VNAMESEARCHupordown As Boolean = True
    Dim LANDSEARCHupordown As Boolean = True


#Region "Normal"

    ''' <summary>
    ''' A click sorts db by ID in the direction of the flag, then flips the flag and shows the arrow
    ''' for the direction the next click will use: the first click sorts ascending and leaves "▼".
    ''' The other column handlers follow the same pattern.
    ''' </summary>
    Private Sub Button_SortID_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_SortID.Click
        ' Sorting db does not reorder cb_id's items, which keep the order from the last
        ' AktualisiereEditCombobox call.
        SortItID(db, IDupordown)
        IDupordown = Not IDupordown
        If IDupordown = True Then

            TextBlock_SortID.Text = "▲"
        Else
            TextBlock_SortID.Text = "▼"
        End If
    End Sub

    Private Sub Button_SortLand_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortLand.Click
        SortItLand(db, LANDupordown)
        LANDupordown = Not LANDupordown
        If LANDupordown = True Then

            TextBlock_SortLand.Text = "▲"
        Else
            TextBlock_SortLand.Text = "▼"
        End If
    End Sub

    Private Sub Button_SortName_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortName.Click
        SortItName(db, NAMEupordown)
        NAMEupordown = Not NAMEupordown
        If NAMEupordown = True Then

            TextBlock_SortName.Text = "▲"
        Else
            TextBlock_SortName.Text = "▼"
        End If
    End Sub

    Private Sub Button_SortVName_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortVName.Click
        SortItVName(db, VNAMEupordown)
        VNAMEupordown = Not VNAMEupordown
        If VNAMEupordown = True Then

            TextBlock_SortVName.Text = "▲"
        Else
            TextBlock_SortVName.Text = "▼"
        End If
    End Sub

#End Region

#Region "Search"

    ''' <summary>
    ''' Same toggle pattern as for the main list, but sorting SearchResult in place; the next Suche
    ''' call refills it in db's order and discards this sort.
    ''' </summary>
    Private Sub Button_SortSearchID_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortSearchID.Click
        SortItID(SearchResult, IDSEARCHupordown)
        IDSEARCHupordown = Not IDSEARCHupordown
        If IDSEARCHupordown = True Then

            TextBlock_SortIDSearch.Text = "▲"
        Else
            TextBlock_SortIDSearch.Text = "▼"
        End If
    End Sub

    Private Sub Button_SortSearchName_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortSearchName.Click
        SortItName(SearchResult, NAMESEARCHupordown)
        NAMESEARCHupordown = Not NAMESEARCHupordown
        If NAMESEARCHupordown = True Then

            TextBlock_SortNameSearch.Text = "▲"
        Else
            TextBlock_SortNameSearch.Text = "▼"
        End If
    End Sub

    Private Sub Button_SortSearchVName_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortSearchVName.Click
        SortItVName(SearchResult, VNAMESEARCHupordown)
        VNAMESEARCHupordown = Not VNAMESEARCHupordown
        If VNAMESEARCHupordown = True Then

            TextBlock_SortVNameSearch.Text = "▲"
        Else
            TextBlock_SortVNameSearch.Text = "▼"
        End If
    End Sub

    Private Sub Button_SortSearchLand_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_SortSearchLand.Click
        SortItLand(SearchResult, LANDSEARCHupordown)
        LANDSEARCHupordown = Not LANDSEARCHupordown
        If LANDSEARCHupordown = True Then

            TextBlock_SortLandSearch.Text = "▲"
        Else
            TextBlock_SortLandSearch.Text = "▼"
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Sorts the given list in place, so a ListView bound to that exact instance keeps its binding.
    ''' The ordered query is copied into temp first because LINQ queries run lazily, and clearing
    ''' InputDB before reading them would leave nothing to sort. Order By uses the default string
    ''' comparer and keeps customers with equal IDs in their previous order.
    ''' </summary>
    Private Sub SortItID(InputDB As List(Of Kunde), up As Boolean)
        Dim temp As New List(Of Kunde)
        If up = True Then
            Dim q = From word In InputDB Order By word.ID Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        Else
            Dim q = From word In InputDB Order By word.ID Descending Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        End If

        ' Both views are refreshed because InputDB can be either db or SearchResult.
        ListViewCustomerDatabase.Items.Refresh()
        ListViewCustomerDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same copy, clear and refill approach as SortItID, ordered by Name.
    ''' </summary>
    Private Sub SortItName(InputDB As List(Of Kunde), up As Boolean)
        Dim temp As New List(Of Kunde)
        If up = True Then
            Dim q = From word In InputDB Order By word.Name Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        Else
            Dim q = From word In InputDB Order By word.Name Descending Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        End If

        ListViewCustomerDatabase.Items.Refresh()
        ListViewCustomerDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same approach as SortItID, ordered by Vorname.
    ''' </summary>
    Private Sub SortItVName(InputDB As List(Of Kunde), up As Boolean)
        Dim temp As New List(Of Kunde)
        If up = True Then
            Dim q = From word In InputDB Order By word.Vorname Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        Else
            Dim q = From word In InputDB Order By word.Vorname Descending Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        End If

        ListViewCustomerDatabase.Items.Refresh()
        ListViewCustomerDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same approach as SortItID, ordered by Land.
    ''' </summary>
    Private Sub SortItLand(InputDB As List(Of Kunde), up As Boolean)
        Dim temp As New List(Of Kunde)
        If up = True Then
            Dim q = From word In InputDB Order By word.Land Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        Else
            Dim q = From word In InputDB Order By word.Land Descending Select word
            For Each d In q
                temp.Add(d)
            Next
            InputDB.Clear()
            For Each d In temp
                InputDB.Add(d)
            Next
        End If

        ListViewCustomerDatabase.Items.Refresh()
        ListViewCustomerDatabaseSearch.Items.Refresh()
    End Sub

#End Region

    Private Sub Button_Options_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Options.Click
        ' Opens the context menu when it is closed and closes it when it is open, so one button
        ' serves both.
        CM_Options.IsOpen = Not CM_Options.IsOpen
    End Sub

    Private Sub Button_Options_Search_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Options_Search.Click
        CM_OptionsSerach.IsOpen = Not CM_OptionsSerach.IsOpen
    End Sub
End Class
