Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Drawing.Printing
Imports System.Math
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Runtime.InteropServices
Imports Font = System.Drawing.Font
Imports Brushes = System.Drawing.Brushes
Imports Point = System.Drawing.Point

''' <summary>
''' Window for maintaining the product list through a ProductControl. It has a main list view bound
''' to db and a search list view bound to SearchResult. Adding, editing, deleting, changing IDs and
''' recording deliveries all go through pc, and every change is followed by a reload via RefreshData
''' so the views show the stored state.
''' </summary>
Public Class Database_Product

    ''' <summary>
    ''' Backing list of the main list view. RefreshData replaces it wholesale, and the sort buttons
    ''' reorder it in place. Lookups such as db(ListViewProductDatabase.SelectedIndex) depend on the
    ''' view showing this list in this exact order.
    ''' </summary>
    Public db As New List(Of Produkt)
    ''' <summary>
    ''' When True, RefreshData leaves db as it is instead of reloading it from pc.
    ''' </summary>
    Public separat As Boolean = False
    ''' <summary>
    ''' File path that Button_Save writes db to.
    ''' </summary>
    Public separat_path As String = ""

    ''' <summary>
    ''' Set only by the connection constructor; with the list constructor it stays Nothing. It is
    ''' passed on to the rights prompts and to the bill, delivery and price tag objects.
    ''' </summary>
    Private GlobalDbConnection As OdbcConnection

    ''' <summary>
    ''' Placeholder instance; both constructors replace it before the window is shown.
    ''' </summary>
    Dim pc As New ProductControl(Nothing)

    ''' <summary>
    ''' Set in the Closing handler so code that keeps a reference to this window can tell it has
    ''' been closed.
    ''' </summary>
    Public window_closed As Boolean = False
    ''' <summary>
    ''' Bound to the search view once in Loaded. Every method clears and refills this same instance
    ''' and never assigns a new list, so the binding keeps seeing the current results.
    ''' </summary>
    Dim SearchResult As New List(Of Produkt)

    ''' <summary>
    ''' Sequential layout of four Integers in left, right, top, bottom order matches the native
    ''' MARGINS structure that DwmExtendFrameIntoClientArea reads by reference. Reordering the
    ''' fields would change which edges are extended.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure Margins
        Public Left As Integer, Right As Integer, Top As Integer, Bottom As Integer

        ''' <summary>
        ''' CInt rounds each Thickness side to whole pixels, so a Thickness of -1 gives -1 on every
        ''' side.
        ''' </summary>
        Public Sub New(t As Thickness)
            Left = CInt(t.Left)
            Right = CInt(t.Right)
            Top = CInt(t.Top)
            Bottom = CInt(t.Bottom)
        End Sub
    End Structure

    ''' <summary>
    ''' The DWM call writes its answer into the ByRef Boolean, which stays False if composition is
    ''' off.
    ''' </summary>
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)

    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (hWnd As System.IntPtr, ByRef pMarInset As Margins)

    ''' <summary>
    ''' When desktop composition is on, makes both the WPF background and the HWND composition
    ''' target transparent, then extends the window frame over the client area. Any exception from
    ''' the native calls is caught and ignored, so the window simply keeps its normal background
    ''' when glass cannot be applied.
    ''' </summary>
    Private Sub ExtendGlass()
        Try
            Dim enabled As Boolean
            DwmIsCompositionEnabled(enabled)
            If enabled Then
                Dim hWnd As IntPtr = New WindowInteropHelper(Me).Handle
                ' The handle is IntPtr.Zero until the native window exists; in that case nothing
                ' is changed.
                If hWnd <> IntPtr.Zero Then
                    ' Both the WPF background and the HwndSource background have to be
                    ' transparent, otherwise they would paint over the glass the frame extension
                    ' draws behind the content.
                    Me.Background = System.Windows.Media.Brushes.Transparent
                    HwndSource.FromHwnd(hWnd).CompositionTarget.BackgroundColor = Colors.Transparent
                    ' A margin of -1 on all four sides is the DWM convention for extending the
                    ' frame across the entire client area.
                    Dim margin As Margins = New Margins(New Thickness(-1))
                    DwmExtendFrameIntoClientArea(hWnd, margin)
                End If
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The native handle exists from SourceInitialized on, so glass is applied here. In the
    ''' constructor, WindowInteropHelper(Me).Handle would still be zero and ExtendGlass would do
    ''' nothing.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As System.EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub

    ''' <summary>
    ''' List mode: db is the caller's list itself, and pc is built over that same list.
    ''' GlobalDbConnection stays Nothing in this mode.
    ''' </summary>
    Public Sub New(database As List(Of Produkt))

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        db = database
        pc = New ProductControl(Nothing, database)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Connection mode: pc works over the ODBC connection and db is filled from getProducts("").
    ''' The list views are bound later, in the Loaded handler.
    ''' </summary>
    Public Sub New(DbConnection As OdbcConnection)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        GlobalDbConnection = DbConnection
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        pc = New ProductControl(DbConnection)
        db = pc.getProducts("")
    End Sub

    ''' <summary>
    ''' The counter always reflects db.Count, so it is called after every reload.
    ''' </summary>
    Public Sub AktualisiereAnzahl()
        TextBlock_Info.Text = "Produkte: " & db.Count.ToString
    End Sub

    ''' <summary>
    ''' Probes IDs as four-digit zero-padded strings from 0000 upward through pc.getProduct and
    ''' returns the first one with no product. With 0000 and 0001 taken it makes three lookups and
    ''' returns "0002". Gaps come first: with only 0000 and 0005 taken it returns "0001". Past 9999,
    ''' Format yields wider strings such as "10000".
    ''' </summary>
    Private Function GetNextID() As String
        Dim id As Integer = 0
        Dim gefunden As Boolean = False

        While Not gefunden
            If pc.getProduct(Format(id, "0000")) Is Nothing Then
                gefunden = True
            Else
                id = id + 1
            End If

        End While

        Return Format(id, "0000")
    End Function


    ''' <summary>
    ''' Rebuilds the edit tab's ID choices from db. It must run after RefreshData whenever IDs are
    ''' added, removed or renamed.
    ''' </summary>
    Public Sub AktualisiereEditCombobox()
        cb_id.Items.Clear()
        For Each produkt As Produkt In db
            cb_id.Items.Add(produkt.ID)
        Next
    End Sub

    ''' <summary>
    ''' Checks names against LoadAndSaveDatabases.ProductDatabase, not db. On the first match it
    ''' asks the user: Yes returns False (add anyway), No returns True. Without a match it returns
    ''' False and asks nothing.
    ''' </summary>
    Private Function ExistsProductName(Name As String) As Boolean
        For Each item As Produkt In LoadAndSaveDatabases.ProductDatabase
            If item.Name = Name Then
                If MessageBox.Show("Ein Produkt mit dem Namen '" & Name & "' existiert bereits." & Environment.NewLine & Environment.NewLine & "Möchten Sie es trotzdem hinzufügen?", "'" & Name & "' existiert bereits", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    Return False
                Else
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resets the add form, selects the first VAT entry and puts the focus back on the ID field for
    ''' the next entry.
    ''' </summary>
    Private Sub ClearFields()
        txt_id.Clear()
        txt_bez.Clear()
        DUD_Price.Value = Decimal.Zero
        DUD_EKPrice.Value = Decimal.Zero
        txt_descr.Clear()
        DUD_Lager.Value = Decimal.Zero
        txt_picpath.Clear()
        cb_mwst.SelectedIndex = 0
        txt_id.Focus()
    End Sub

    ''' <summary>
    ''' In connection or list mode, getProducts returns a list that replaces db, so ItemsSource must
    ''' be reassigned or the view would keep showing the old list. Stock flags are recomputed before
    ''' Items.Refresh so the images match the new values. SearchResult still holds the earlier
    ''' objects, which is why several callers run Suche afterwards.
    ''' </summary>
    Friend Sub RefreshData()
        If separat = False Then
            db = pc.getProducts("")
            Me.ListViewProductDatabase.ItemsSource = db
        End If

        AktualisiereBestandsMarkierung()
        Me.ListViewProductDatabase.Items.Refresh()

        AktualisiereAnzahl()

    End Sub

    ''' <summary>
    ''' Checks run in this order: ID present, name present, permission, string validity, then ID
    ''' uniqueness. The first failing check ends the method.
    ''' </summary>
    Private Sub btn_add_Click(sender As Object, e As RoutedEventArgs) Handles btn_add.Click

        If txt_id.Text = "" Then
            MessageBox.Show("Bitte geben Sie eine Produkt-ID ein.", "Produkt konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        If txt_bez.Text = "" Then
            MessageBox.Show("Bitte geben Sie eine Produktbezeichnung ein.", "Produkt konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        ' Users with rank "Chef", or any user when the User_PDB setting is on, skip the prompt.
        ' Everyone else must pass GetAdminRights or nothing is added. Both sides of And are always
        ' evaluated.
        If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_PDB = False Then
            If Not GetAdminRights(Me, GlobalDbConnection, True) Then
                Exit Sub
            End If
        End If

        ' And evaluates all three IsCorrectDBString checks even after one fails. If any fails, the
        ' method ends here without a message of its own.
        If IsCorrectDBString(txt_id.Text) And IsCorrectDBString(txt_descr.Text) And IsCorrectDBString(txt_bez.Text) Then
            ' Uniqueness is checked through pc, that is, against stored products rather than only
            ' against the displayed list.
            If pc.getProduct(txt_id.Text) Is Nothing Then
                ' Stock is stored as text: the numeric field's string, or "∞" when the endless
                ' toggle is checked. An empty picture path becomes Images\Daten\none.png, and
                ' Erledigt starts as False.
                pc.insertProduct(New Produkt(txt_id.Text, txt_bez.Text, Convert.ToDouble(DUD_Price.Value), txt_descr.Text, If(TB_Endless.IsChecked = False, DUD_Lager.Value.ToString, "∞"), cb_mwst.Text, If(txt_picpath.Text = "", "Images\Daten\none.png", txt_picpath.Text), False, Convert.ToDouble(DUD_EKPrice.Value)))
                ' RefreshData must come before AktualisiereEditCombobox because the combo box is
                ' built from the reloaded db.
                RefreshData()
                AktualisiereEditCombobox()
                ClearFields()
            Else
                MessageBox.Show("Ein Produkt mit der ID '" & txt_id.Text & "' existiert bereits.", "Produkt konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If

        End If


    End Sub


    Private Sub Database_Product_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>
    ''' Binds both list views to their lists, fills flags, the combo box and the counter, presets
    ''' both VAT fields to "/" and adds the currency setting to both price column headers.
    ''' </summary>
    Private Sub Database_Product_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.ListViewProductDatabase.ItemsSource = db
        Me.ListViewProductDatabaseSearch.ItemsSource = SearchResult
        AktualisiereBestandsMarkierung()
        Me.ListViewProductDatabase.Items.Refresh()
        AktualisiereEditCombobox()
        AktualisiereAnzahl()
        Me.cb_mwst.Text = "/"
        Me.cb_mwst2.Text = "/"
        Me.Column_Price.Text = "Preis " & My.Settings.Waehrung
        Me.Column_Price2.Text = "Preis " & My.Settings.Waehrung
    End Sub


    ''' <summary>
    ''' Files larger than 500000 bytes need confirmation. Answering No leaves the previous path in
    ''' txt_picpath unchanged.
    ''' </summary>
    Private Sub Button_SearchPictureAdd_Click(sender As Object, e As RoutedEventArgs) Handles Button_SearchPictureAdd.Click
        Dim OpenFileDialog As New Forms.OpenFileDialog
        OpenFileDialog.Filter = "Bilddateien|*.jpg;*.png;*.gif"
        If OpenFileDialog.ShowDialog() = Forms.DialogResult.OK Then
            If My.Computer.FileSystem.GetFileInfo(OpenFileDialog.FileName).Length > 500000 Then
                If MessageBox.Show("Das Bild '" & OpenFileDialog.FileName & "' ist sehr groß für die Miniaturansicht in der Produktdatenbank (größer als 500 KB). Dies kann die Performance extrem verringen. Sie sollten das Bild zunächst komprimieren." & Environment.NewLine & Environment.NewLine & "Möchten Sie das Bild trotzden verwenden?", "Das ausgewählte Bild ist zu groß", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                    txt_picpath.Text = OpenFileDialog.FileName
                End If

            Else
                txt_picpath.Text = OpenFileDialog.FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same size rule as for the add form, but writes to the edit form's txt_picpath2.
    ''' </summary>
    Private Sub Button_SearchPictureEdit_Click(sender As Object, e As RoutedEventArgs) Handles Button_SearchPictureEdit.Click
        Dim OpenFileDialog As New Forms.OpenFileDialog
        OpenFileDialog.Filter = "Bilddateien|*.jpg;*.png;*.gif"
        If OpenFileDialog.ShowDialog() = Forms.DialogResult.OK Then
            If My.Computer.FileSystem.GetFileInfo(OpenFileDialog.FileName).Length > 500000 Then
                If MessageBox.Show("Das Bild '" & OpenFileDialog.FileName & "' ist sehr groß für die Miniaturansicht in der Produktdatenbank (größer als 500 KB). Dies kann die Performance extrem verringen. Sie sollten das Bild zunächst komprimieren." & Environment.NewLine & Environment.NewLine & "Möchten Sie das Bild trotzden verwenden?", "Das ausgewählte Bild ist zu groß", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                    txt_picpath2.Text = OpenFileDialog.FileName
                End If

            Else
                txt_picpath2.Text = OpenFileDialog.FileName
            End If
        End If
    End Sub

    Private Sub btn_getnextid_Click(sender As Object, e As RoutedEventArgs) Handles btn_getnextid.Click
        txt_id.Text = GetNextID()
    End Sub

    ''' <summary>
    ''' Each selected product is deleted by ID through pc, and the views are reloaded once after the
    ''' loop rather than per item.
    ''' </summary>
    Private Sub MarkierteLoeschen()
        For Each item As Produkt In Me.ListViewProductDatabase.SelectedItems
            pc.dropProduct(item.ID)
        Next

        RefreshData()
        AktualisiereEditCombobox()
    End Sub

    ''' <summary>
    ''' For one selection the dialog shows the name found at db(SelectedIndex), which matches
    ''' because the view shows db in its own order. For several it shows only the count.
    ''' </summary>
    Private Sub DelSelected()
        If Me.ListViewProductDatabase.SelectedItems.Count = 1 Then
            If MessageBox.Show("Möchten Sie wirklich das Produkt '" & db(Me.ListViewProductDatabase.SelectedIndex).Name & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschen()
            End If
        Else
            If MessageBox.Show("Möchten Sie wirklich " & Me.ListViewProductDatabase.SelectedItems.Count.ToString & " Elemente löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschen()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty selection is rejected before any rights prompt, and rights are checked once for the
    ''' whole batch.
    ''' </summary>
    Private Sub ProduktLöschen_Click(sender As Object, e As RoutedEventArgs) Handles ProduktLöschen.Click
        If Me.ListViewProductDatabase.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else

            If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_PDB = False Then
                If GetAdminRights(Me, GlobalDbConnection, True) Then
                    DelSelected()
                End If
            Else
                DelSelected()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Exactly one selected product switches to tab index 3 and puts its ID into cb_id, the key the
    ''' edit tab works on.
    ''' </summary>
    Private Sub ProduktBearbeiten_Click(sender As Object, e As RoutedEventArgs) Handles ProduktBearbeiten.Click
        If Me.ListViewProductDatabase.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            cb_id.Text = db(Me.ListViewProductDatabase.SelectedIndex).ID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' An empty AddedItems means the selection was cleared. The three buttons are then disabled so
    ''' they cannot act on a stale ID.
    ''' </summary>
    Private Sub cb_id_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_id.SelectionChanged
        If Not e.AddedItems.Count < 1 Then
            AktualisiereEdit(e.AddedItems.Item(0).ToString)
        Else
            btn_edit.IsEnabled = False
            btn_delete.IsEnabled = False
            Button_ChangeID.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Typed text is looked up as it stands; an unknown ID disables the edit buttons through
    ''' AktualisiereEdit.
    ''' </summary>
    Private Sub cb_id_TextInput(sender As Object, e As TextCompositionEventArgs) Handles cb_id.TextInput
        AktualisiereEdit(cb_id.Text)
    End Sub

    ''' <summary>
    ''' Linear search of db for the ID. The first match fills the edit fields and enables edit,
    ''' delete and change-ID; no match disables all three. For "∞" the endless toggle is checked and
    ''' DUD_Lager2 keeps whatever value it had. Any other stock text goes through Convert.ToDecimal.
    ''' </summary>
    Private Sub AktualisiereEdit(id As String)
        For Each output As Produkt In db
            If output.ID = id Then
                txt_bez2.Text = output.Name
                DUD_Price2.Value = Convert.ToDecimal(output.Preis)
                DUD_EKPrice2.Value = Convert.ToDecimal(output.EKPreis)
                txt_descr2.Text = output.Beschr
                If output.Lager = "∞" Then : TB_Endless2.IsChecked = True
                Else
                    TB_Endless2.IsChecked = False
                    DUD_Lager2.Value = Convert.ToDecimal(output.Lager)
                End If

                cb_mwst2.Text = output.MwSt
                txt_picpath2.Text = output.Bild

                btn_edit.IsEnabled = True
                btn_delete.IsEnabled = True
                Button_ChangeID.IsEnabled = True
                Exit Sub
            End If
        Next
        btn_edit.IsEnabled = False
        btn_delete.IsEnabled = False
        Button_ChangeID.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Replaces the stored product whose key is cb_id.Text with one built from the edit fields
    ''' under the same ID. Unlike the add form, the picture path is taken as typed, without a
    ''' default. On success the views, the main window's quick access entries and the search results
    ''' are rebuilt, so the search view stops pointing at the pre-reload objects.
    ''' </summary>
    Private Sub Edit()
        If IsCorrectDBString(txt_descr2.Text) And IsCorrectDBString(txt_bez2.Text) Then
            If pc.updateProduct(cb_id.Text, New Produkt(cb_id.Text, txt_bez2.Text, Convert.ToDouble(DUD_Price2.Value), txt_descr2.Text, If(TB_Endless2.IsChecked = False, DUD_Lager2.Value.ToString, "∞"), cb_mwst2.Text, txt_picpath2.Text, False, Convert.ToDouble(DUD_EKPrice2.Value))) Then
                RefreshData()
                MainInstance.AktualisiereSchnellzugriffe()
                Suche(TextBox_SearchKeyword.Text)
            Else
                MessageBox.Show("Das Element konnte nicht bearbeitet werden.", "Fehler beim Bearbeiten", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same permission gate as adding: rank "Chef" or User_PDB skips the prompt.
    ''' </summary>
    Private Sub btn_edit_Click(sender As Object, e As RoutedEventArgs) Handles btn_edit.Click

        If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_PDB = False Then
            If GetAdminRights(Me, GlobalDbConnection, True) Then
                Edit()
            End If
        Else
            Edit()
        End If

    End Sub

    ''' <summary>
    ''' Deletes by the combo box text. On success it clears the combo box, reloads, rebuilds the ID
    ''' list and reruns the search so the deleted product leaves the results too.
    ''' </summary>
    Private Sub DelCurrent()
        If pc.dropProduct(cb_id.Text) Then
            cb_id.Text = ""
            cb_id.Focus()
            RefreshData()
            AktualisiereEditCombobox()
            Suche(TextBox_SearchKeyword.Text)
        Else
            MessageBox.Show("Das Element konnte nicht gelöscht werden.", "Fehler beim Löschen", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    Private Sub btn_delete_Click(sender As Object, e As RoutedEventArgs) Handles btn_delete.Click

        If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_PDB = False Then
            If GetAdminRights(Me, GlobalDbConnection, True) Then
                DelCurrent()
            End If
        Else
            DelCurrent()
        End If

    End Sub

    ''' <summary>
    ''' Case-insensitive match by upper-casing both sides against ID, Name, Beschr and Preis as text
    ''' in the current culture. The term "ab" matches ID "AB01" and name "Kabel". An empty term
    ''' matches every product because Contains("") is True. SearchResult is refilled in place, so
    ''' Items.Refresh is enough to update the view.
    ''' </summary>
    Private Sub Suche(Suchbegriff As String)
        SearchResult.Clear()
        For Each eintrag As Produkt In db
            If eintrag.ID.ToUpper.Contains(Suchbegriff.ToUpper) Or eintrag.Name.ToUpper.Contains(Suchbegriff.ToUpper) Or eintrag.Beschr.ToUpper.Contains(Suchbegriff.ToUpper) Or eintrag.Preis.ToString.ToUpper.Contains(Suchbegriff.ToUpper) Then
                SearchResult.Add(eintrag)
            End If
        Next
        TextBlock_InfoSearch.Text = "Produkte: " & SearchResult.Count.ToString
        Me.ListViewProductDatabaseSearch.Items.Refresh()
    End Sub


    Private Sub TextBox_SearchKeyword_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_SearchKeyword.TextChanged
        ' Runs on every keystroke, so the result list always reflects the current text.
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    ''' <summary>
    ''' Suche reads db, so it has to run after RefreshData has reloaded db; otherwise deleted
    ''' products would still appear in the results.
    ''' </summary>
    Private Sub MarkierteLoeschenSearch()

        For Each item As Produkt In Me.ListViewProductDatabaseSearch.SelectedItems
            pc.dropProduct(item.ID)
        Next

        RefreshData()
        Suche(TextBox_SearchKeyword.Text)
        AktualisiereEditCombobox()
    End Sub

    ''' <summary>
    ''' For one selection the name comes from SearchResult at the selected index, since the search
    ''' view shows that list in its order.
    ''' </summary>
    Private Sub DelSelectedSearch()
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count = 1 Then
            If MessageBox.Show("Möchten Sie wirklich das Produkt '" & SearchResult(Me.ListViewProductDatabaseSearch.SelectedIndex).Name & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschenSearch()
            End If
        Else
            If MessageBox.Show("Möchten Sie wirklich " & Me.ListViewProductDatabaseSearch.SelectedItems.Count.ToString & " Elemente löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                MarkierteLoeschenSearch()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same empty-selection check and permission gate as deleting from the main view.
    ''' </summary>
    Private Sub ProduktLöschenSearch_Click(sender As Object, e As RoutedEventArgs) Handles ProduktLöschenSearch.Click
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else

            If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_PDB = False Then
                If GetAdminRights(Me, GlobalDbConnection, True) Then
                    DelSelectedSearch()
                End If
            Else
                DelSelectedSearch()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the edit tab for the single selected search result, taking its ID from SearchResult.
    ''' </summary>
    Private Sub ProduktBearbeitenSearch_Click(sender As Object, e As RoutedEventArgs) Handles ProduktBearbeitenSearch.Click
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            cb_id.Text = Me.SearchResult(Me.ListViewProductDatabaseSearch.SelectedIndex).ID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Acts only while all three of the main window's tab controls are on index 0. Each selected
    ''' product is passed to AddToRechnung, and the returned entry is scrolled into view in the bill
    ''' list. The bill is then saved once through BillControl.updateBill under its RID.
    ''' </summary>
    Private Sub ListViewProductDatabase_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListViewProductDatabase.MouseDoubleClick
        If MainInstance.TabControl1.SelectedIndex = 0 And MainInstance.TabControl2.SelectedIndex = 0 And MainInstance.TabControl3.SelectedIndex = 0 Then
            For Each eintrag As Produkt In Me.ListViewProductDatabase.SelectedItems
                MainInstance.ListViewRechnung.ScrollIntoView(MainInstance.AddToRechnung(MainInstance.currentRechnung, eintrag, 1.0R, False, True))
            Next
            Dim b As New BillControl(GlobalDbConnection)
            b.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung)
        Else
            MessageBox.Show("Bitte kehren Sie zu einer Rechnung zurück, um ein Produkt hinzuzufügen.", "Aktuell keine Rechnung geladen", MessageBoxButton.OK, MessageBoxImage.Error)
        End If

    End Sub

    ''' <summary>
    ''' Same as the main view's double-click, using the search view's selection.
    ''' </summary>
    Private Sub ListViewProductDatabaseSearch_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListViewProductDatabaseSearch.MouseDoubleClick
        If MainInstance.TabControl1.SelectedIndex = 0 And MainInstance.TabControl2.SelectedIndex = 0 And MainInstance.TabControl3.SelectedIndex = 0 Then
            For Each eintrag As Produkt In Me.ListViewProductDatabaseSearch.SelectedItems
                MainInstance.ListViewRechnung.ScrollIntoView(MainInstance.AddToRechnung(MainInstance.currentRechnung, eintrag, 1.0R, False, True))
            Next
            Dim b As New BillControl(GlobalDbConnection)
            b.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung)
        Else
            MessageBox.Show("Bitte kehren Sie zu einer Rechnung zurück, um ein Produkt hinzuzufügen.", "Aktuell keine Rechnung geladen", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' The barcode window is shown first, the ID is then placed in txtstring, and only then is
    ''' Button2 clicked. Its handler therefore runs with the ID already filled in.
    ''' </summary>
    Private Sub BarcodeErstellen_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellen.Click
        If Me.ListViewProductDatabase.SelectedItems.Count = 1 Then
            Dim x = New Barcode_erstellen
            x.Show()
            x.txtstring.Text = db(Me.ListViewProductDatabase.SelectedIndex).ID
            x.Button2.PerformClick()
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um einen Barcode zu erstellen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    Private Sub ToggleButton1_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButton1.Checked
        Topmost = True
    End Sub

    Private Sub ToggleButton1_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleButton1.Unchecked
        Topmost = False
    End Sub

    ''' <summary>
    ''' Writes the whole db list, in its current display order, to separat_path.
    ''' </summary>
    Private Sub Button_Save_Click(sender As Object, e As RoutedEventArgs) Handles Button_Save.Click
        SaveProductDatabase(separat_path, db)
    End Sub

    ''' <summary>
    ''' Same as the main view's barcode entry, with the ID taken from SearchResult.
    ''' </summary>
    Private Sub BarcodeErstellenSearch_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellenSearch.Click
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count = 1 Then
            Dim x = New Barcode_erstellen
            x.Show()
            x.txtstring.Text = SearchResult(Me.ListViewProductDatabaseSearch.SelectedIndex).ID
            x.Button2.PerformClick()
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um einen Barcode zu erstellen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Renames a product after the permission gate. The prompt is prefilled with the current ID,
    ''' and an empty answer cancels. The new ID must not exist yet. Every field of the stored
    ''' product is copied into a new Produkt carrying the new ID, and that product replaces the row
    ''' keyed by the old ID. If the old ID has no stored product, nothing happens.
    ''' </summary>
    Private Sub Button_ChangeID_Click(sender As Object, e As RoutedEventArgs) Handles Button_ChangeID.Click
        If Eingeloggter_Benutzer.BenutzerRang <> "Chef" And My.Settings.User_PDB = False Then
            If Not GetAdminRights(Me, GlobalDbConnection, True) Then
                Exit Sub
            End If
        End If

        Dim newid As String = Show_AdvancedInputBox("Bitte geben Sie eine neue ID ein.", cb_id.Text)
        If newid = "" Then
            Exit Sub
        End If

        Dim checkProduct As Produkt = pc.getProduct(newid)
        If checkProduct Is Nothing Then

            Dim oldProduct As Produkt = pc.getProduct(cb_id.Text)
            If Not oldProduct Is Nothing Then
                pc.updateProduct(cb_id.Text, New Produkt(newid, oldProduct.Name, oldProduct.Preis, oldProduct.Beschr, oldProduct.Lager, oldProduct.MwSt, oldProduct.Bild, oldProduct.Erledigt, oldProduct.EKPreis))
                RefreshData()
                ' The ID list is rebuilt before cb_id.Text is set, so the new ID is among the
                ' combo box items when it is selected.
                AktualisiereEditCombobox()
                cb_id.Text = newid
                Suche(TextBox_SearchKeyword.Text)
            End If
        Else
            MessageBox.Show("Die eingegebene ID existiert bereits.", "ID konnte nicht geändert werden", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub


    ''' <summary>
    ''' While endless is checked the stock number is disabled; Edit stores "∞" instead of its value.
    ''' </summary>
    Private Sub TB_Endless2_Checked(sender As Object, e As RoutedEventArgs) Handles TB_Endless2.Checked
        DUD_Lager2.IsEnabled = False
    End Sub

    Private Sub TB_Endless2_Unchecked(sender As Object, e As RoutedEventArgs) Handles TB_Endless2.Unchecked
        DUD_Lager2.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Same toggle logic for the add form's stock field.
    ''' </summary>
    Private Sub TB_Endless_Checked(sender As Object, e As RoutedEventArgs) Handles TB_Endless.Checked
        DUD_Lager.IsEnabled = False
    End Sub

    Private Sub TB_Endless_Unchecked(sender As Object, e As RoutedEventArgs) Handles TB_Endless.Unchecked
        DUD_Lager.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Opens the delivery dialog sharing this window's pc. With exactly one product selected, its
    ''' ID is prefilled and the focus goes to the amount; otherwise the focus goes to the name
    ''' field. ShowDialog blocks, so RefreshData runs only after the dialog closes and picks up
    ''' whatever it stored.
    ''' </summary>
    Private Sub CM_Lieferung_Click(sender As Object, e As RoutedEventArgs) Handles CM_Lieferung.Click
        Dim nv = New Lieferung(GlobalDbConnection) With {.pc = pc}
        nv.Owner = Me
        If Me.ListViewProductDatabase.SelectedItems.Count = 1 Then
            nv.TextBox_Name.Text = Me.db(Me.ListViewProductDatabase.SelectedIndex).ID
            nv.DUD_Amount.Focus()
        Else
            nv.TextBox_Name.Focus()
        End If
        nv.ShowDialog()
        RefreshData()
    End Sub


    ''' <summary>
    ''' Same as the main view's entry, but also reruns the search so the results show the reloaded
    ''' stock.
    ''' </summary>
    Private Sub CM_Lieferung2_Click(sender As Object, e As RoutedEventArgs) Handles CM_Lieferung2.Click
        Dim nv = New Lieferung(GlobalDbConnection) With {.pc = pc}
        nv.Owner = Me
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count = 1 Then
            nv.TextBox_Name.Text = Me.SearchResult(Me.ListViewProductDatabaseSearch.SelectedIndex).ID
            nv.DUD_Amount.Focus()
        Else
            nv.TextBox_Name.Focus()
        End If
        nv.ShowDialog()
        RefreshData()
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    ''' <summary>
    ''' Sets each product's flag image from its stock text against the KritischerProduktbestand
    ''' setting. With a setting of 5: "∞" and "7" give green, "3" gives yellow, and "0" or "-2" give
    ''' red. Items of the main view are db itself, so the flags are written onto db's objects.
    ''' </summary>
    Public Sub AktualisiereBestandsMarkierung()
        For Each eintrag As Produkt In Me.ListViewProductDatabase.Items
            If eintrag.Lager = "∞" Then
                eintrag.BestandMarkierung = "Images\Daten\Bestand\Flag_green.png"
            Else
                If Convert.ToDouble(eintrag.Lager) >= My.Settings.KritischerProduktbestand Then
                    eintrag.BestandMarkierung = "Images\Daten\Bestand\Flag_green.png"
                ElseIf Convert.ToDouble(eintrag.Lager) < My.Settings.KritischerProduktbestand And Convert.ToDouble(eintrag.Lager) > 0 Then
                    eintrag.BestandMarkierung = "Images\Daten\Bestand\Flag_yellow.png"
                ElseIf Convert.ToDouble(eintrag.Lager) <= 0 Then
                    eintrag.BestandMarkierung = "Images\Daten\Bestand\Flag_red.png"
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Print state shared by all four print entries. PrintDB is the list being printed, PageNumber
    ''' the zero-based page to render next, Pages the last zero-based page index, and ItemsPerPage
    ''' the row count, which PrintPage resets per orientation.
    ''' </summary>
    Private WithEvents doc As New PrintDocument
    Dim PageNumber As Integer = 0
    Dim Pages As Integer = 0
    Dim ItemsPerPage As Integer = 51

    Dim PrintDB As List(Of Produkt)

    Private Sub CM_Print_Click(sender As Object, e As RoutedEventArgs) Handles CM_Print.Click
        PrintDB = db
        If PrinterExists(My.Settings.Printer_Lists_Name) = True Then
            PageNumber = 0
            ' Pages is the Aufrunden result minus one. For 120 products and a result of 3, pages
            ' 0, 1 and 2 are printed.
            Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If


    End Sub

    ''' <summary>
    ''' Pages is handed to the preview window before anything is printed. The real print starts only
    ''' if the preview dialog returns True.
    ''' </summary>
    Private Sub CM_PrintPreview_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreview.Click

        PrintDB = db
        PageNumber = 0
        Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1


        Dim PrintPreview As New PrintPreview(Me, doc, Pages)
        If PrintPreview.ShowDialog() = True Then
            If PrinterExists(My.Settings.Printer_Lists_Name) = True Then

                ' PrintPage advances PageNumber on every rendered page, so any pass through doc
                ' during the preview would leave it past the first page. That is why it is reset
                ' here.
                PageNumber = 0
                Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1

                doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
                doc.Print()
            Else
                MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints SearchResult, the very list shown in the search view, including any sort applied
    ''' there.
    ''' </summary>
    Private Sub CM_Print_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_Print_Search.Click
        PrintDB = SearchResult


        If PrinterExists(My.Settings.Printer_Lists_Name) = True Then
            PageNumber = 0
            Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the main preview, over the search results.
    ''' </summary>
    Private Sub CM_PrintPreview_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreview_Search.Click
        PrintDB = SearchResult
        PageNumber = 0
        Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1


        Dim PrintPreview As New PrintPreview(Me, doc, Pages)
        If PrintPreview.ShowDialog() = True Then
            If PrinterExists(My.Settings.Printer_Lists_Name) = True Then
                PageNumber = 0
                Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
                doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
                doc.Print()
            Else
                MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called once per page. It renders the header and the rows of PrintDB for PageNumber, sets
    ''' HasMorePages, then advances PageNumber for the next call.
    ''' </summary>
    Private Sub doc_PrintPage(ByVal sender As Object,
                                  ByVal e As PrintPageEventArgs) Handles doc.PrintPage
        If doc.DefaultPageSettings.Landscape = False Then


            'Portrait:
            ItemsPerPage = 51
            ' Pages is recomputed here because ItemsPerPage depends on orientation: 51 rows in
            ' portrait.
            Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
            Dim y As Integer = 20

            ' Title line with the date, where "_" is replaced by ":", and "Seite n/m" taken from
            ' PageNumber + 1 and Pages + 1.
            e.Graphics.DrawString("CheckoutDesk - Produktdatenbank - " & GetDateTime(DateFormat.DateAndTime).Replace("_", ":") & " - Seite " & (PageNumber + 1).ToString & "/" & (Pages + 1).ToString, New Font("Segoe UI", 12, System.Drawing.FontStyle.Italic), Brushes.Black, New Point(20, y))
            y = y + 30

            e.Graphics.DrawString("ID", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(20, y))
            e.Graphics.DrawString("Bezeichnung", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(210, y))
            e.Graphics.DrawString("Preis " & My.Settings.Waehrung, New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(420, y))
            e.Graphics.DrawString("EK-Preis " & My.Settings.Waehrung, New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(520, y))
            e.Graphics.DrawString("Lager", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(630, y))
            e.Graphics.DrawString("MwSt", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(720, y))
            y = y + 20

            Dim i As Integer = 0

            ' z is the first row index and k is one past the last. For PageNumber 1 in portrait
            ' that is rows 51 through 101.
            Dim z As Integer = (PageNumber * ItemsPerPage)
            Dim k As Integer = ((PageNumber * ItemsPerPage) + ItemsPerPage)

            i = z

            Do Until i = k
                ' Stops at the end of PrintDB, so the last page can be shorter. An empty list
                ' prints only the header lines.
                If i + 1 > PrintDB.Count Then
                    Exit Do
                End If
                ' Rows are spaced 20 units apart, starting at y = 70 below the title and the
                ' column header.
                e.Graphics.DrawString(PrintDB(i).ID, New Font("Segoe UI", 12), Brushes.Black, New Point(20, y))
                e.Graphics.DrawString(PrintDB(i).Name, New Font("Segoe UI", 12), Brushes.Black, New Point(210, y))
                e.Graphics.DrawString(FormatBetrag(PrintDB(i).Preis), New Font("Segoe UI", 12), Brushes.Black, New Point(420, y))
                e.Graphics.DrawString(FormatBetrag(PrintDB(i).EKPreis), New Font("Segoe UI", 12), Brushes.Black, New Point(520, y))
                e.Graphics.DrawString(PrintDB(i).Lager.ToString, New Font("Segoe UI", 12), Brushes.Black, New Point(630, y))
                e.Graphics.DrawString(PrintDB(i).MwSt, New Font("Segoe UI", 12), Brushes.Black, New Point(720, y))

                i += 1
                y = y + 20   'Add y position
            Loop

            'We have more pages to print
            If PageNumber < Pages Then
                ' e.HasMorePages is a boolean value that should be set to true if we have more pages to print in this job.
                e.HasMorePages = True
            Else
                ' When PageNumber has reached Pages this is the final page and the print job ends.
                e.HasMorePages = False
            End If
            'This increment us to the next page.
            PageNumber += 1

        Else
            'Landscape:
            ItemsPerPage = 35
            ' Landscape fits 35 rows, with columns spread wider across the page.
            Pages = CInt(Aufrunden(PrintDB.Count / ItemsPerPage, 0)) - 1
            Dim y As Integer = 20

            e.Graphics.DrawString("CheckoutDesk - Produktdatenbank - " & GetDateTime(DateFormat.DateAndTime).Replace("_", ":") & " - Seite " & (PageNumber + 1).ToString & "/" & (Pages + 1).ToString, New Font("Segoe UI", 12, System.Drawing.FontStyle.Italic), Brushes.Black, New Point(20, y))
            y = y + 30

            e.Graphics.DrawString("ID", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(20, y))
            e.Graphics.DrawString("Bezeichnung", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(230, y))
            e.Graphics.DrawString("Preis " & My.Settings.Waehrung, New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(640, y))
            e.Graphics.DrawString("EK-Preis " & My.Settings.Waehrung, New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(740, y))
            e.Graphics.DrawString("Lager", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(850, y))
            e.Graphics.DrawString("MwSt", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(950, y))
            y = y + 20

            Dim i As Integer = 0

            Dim z As Integer = (PageNumber * ItemsPerPage)
            Dim k As Integer = ((PageNumber * ItemsPerPage) + ItemsPerPage)

            i = z

            ' Same bounded row loop as portrait, over indices z up to k.
            Do Until i = k
                If i + 1 > PrintDB.Count Then
                    Exit Do
                End If
                e.Graphics.DrawString(PrintDB(i).ID, New Font("Segoe UI", 12), Brushes.Black, New Point(20, y))
                e.Graphics.DrawString(PrintDB(i).Name, New Font("Segoe UI", 12), Brushes.Black, New Point(230, y))
                e.Graphics.DrawString(FormatBetrag(PrintDB(i).Preis), New Font("Segoe UI", 12), Brushes.Black, New Point(640, y))
                e.Graphics.DrawString(FormatBetrag(PrintDB(i).EKPreis), New Font("Segoe UI", 12), Brushes.Black, New Point(740, y))
                e.Graphics.DrawString(PrintDB(i).Lager.ToString, New Font("Segoe UI", 12), Brushes.Black, New Point(850, y))
                e.Graphics.DrawString(PrintDB(i).MwSt, New Font("Segoe UI", 12), Brushes.Black, New Point(950, y))

                i += 1
                y = y + 20   'Add y position
            Loop

            'We have more pages to print
            If PageNumber < Pages Then
                ' e.HasMorePages is a boolean value that should be set to true if we have more pages to print in this job.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'This increment us to the next page.
            PageNumber += 1
        End If

    End Sub

    ''' <summary>
    ''' One direction flag per sortable column and view. True means the next click sorts ascending.
    ''' </summary>
    Dim IDupordown As Boolean = True

    ''' <summary>
    ''' Sorts with the current flag, then flips it, so the arrow shows the direction the next click
    ''' will use. After an ascending sort the flag is False and "▼" is shown.
    ''' </summary>
    Private Sub Button_SortID_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortID.Click
        SortItID(db, IDupordown)
        IDupordown = Not IDupordown
        If IDupordown = True Then
            Me.TextBlock_SortID.Text = "▲"
        Else
            Me.TextBlock_SortID.Text = "▼"
        End If


    End Sub

    Dim NAMEupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the name column of the main view.
    ''' </summary>
    Private Sub Button_SortName_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortName.Click
        SortItName(db, NAMEupordown)
        NAMEupordown = Not NAMEupordown
        If NAMEupordown = True Then
            Me.TextBlock_SortName.Text = "▲"
        Else
            Me.TextBlock_SortName.Text = "▼"
        End If
    End Sub

    Dim PRICEupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the price column of the main view.
    ''' </summary>
    Private Sub Button_SortPrice_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortPrice.Click
        SortItPreis(db, PRICEupordown)
        PRICEupordown = Not PRICEupordown
        If PRICEupordown = True Then
            Me.TextBlock_SortPrice.Text = "▲"
        Else
            Me.TextBlock_SortPrice.Text = "▼"
        End If

    End Sub

    Dim LAGERupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the stock column of the main view.
    ''' </summary>
    Private Sub Button_SortLager_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortLager.Click
        SortItLager(db, LAGERupordown)
        LAGERupordown = Not LAGERupordown
        If LAGERupordown = True Then
            Me.TextBlock_SortLager.Text = "▲"
        Else
            Me.TextBlock_SortLager.Text = "▼"
        End If


    End Sub

    Dim IDSEARCHupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the search view's ID column, with its own flag.
    ''' </summary>
    Private Sub Button_SortSearchID_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchID.Click
        SortItID(SearchResult, IDSEARCHupordown)
        IDSEARCHupordown = Not IDSEARCHupordown
        If IDSEARCHupordown = True Then
            Me.TextBlock_SortIDSearch.Text = "▲"
        Else
            Me.TextBlock_SortIDSearch.Text = "▼"
        End If
    End Sub

    Dim LAGERSEARCHupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the search view's stock column.
    ''' </summary>
    Private Sub Button_SortSearchLager_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchLager.Click
        SortItLager(SearchResult, LAGERSEARCHupordown)
        LAGERSEARCHupordown = Not LAGERSEARCHupordown
        If LAGERSEARCHupordown = True Then
            Me.TextBlock_SortLagerSearch.Text = "▲"
        Else
            Me.TextBlock_SortLagerSearch.Text = "▼"
        End If
    End Sub

    Dim NAMESEARCHupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the search view's name column.
    ''' </summary>
    Private Sub Button_SortSearchName_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchName.Click
        SortItName(SearchResult, NAMESEARCHupordown)
        NAMESEARCHupordown = Not NAMESEARCHupordown
        If NAMESEARCHupordown = True Then
            Me.TextBlock_SortNameSearch.Text = "▲"
        Else
            Me.TextBlock_SortNameSearch.Text = "▼"
        End If
    End Sub

    Dim PRICESEARCHupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the search view's price column.
    ''' </summary>
    Private Sub Button_SortSearchPrice_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchPrice.Click
        SortItPreis(SearchResult, PRICESEARCHupordown)
        PRICESEARCHupordown = Not PRICESEARCHupordown
        If PRICESEARCHupordown = True Then
            Me.TextBlock_SortPriceSearch.Text = "▲"
        Else
            Me.TextBlock_SortPriceSearch.Text = "▼"
        End If

    End Sub

    Dim EKPRICEupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the main view's purchase price column.
    ''' </summary>
    Private Sub Button_SortEKPrice_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortEKPrice.Click
        SortItEKPreis(db, EKPRICEupordown)
        EKPRICEupordown = Not EKPRICEupordown
        If EKPRICEupordown = True Then
            Me.TextBlock_SortEKPrice.Text = "▲"
        Else
            Me.TextBlock_SortEKPrice.Text = "▼"
        End If

    End Sub

    Dim EKPRICESEARCHupordown As Boolean = True

    ''' <summary>
    ''' Same toggle scheme for the search view's purchase price column.
    ''' </summary>
    Private Sub Button_SortSearchEKPrice_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchEKPrice.Click
        SortItEKPreis(SearchResult, EKPRICESEARCHupordown)
        EKPRICESEARCHupordown = Not EKPRICESEARCHupordown
        If EKPRICESEARCHupordown = True Then
            Me.TextBlock_SortEKPriceSearch.Text = "▲"
        Else
            Me.TextBlock_SortEKPriceSearch.Text = "▼"
        End If

    End Sub

    ''' <summary>
    ''' The LINQ query is evaluated lazily over InputDB, so it is copied into Products before
    ''' InputDB.Clear; clearing first would leave nothing to sort. Refilling in place keeps the same
    ''' list instance bound to the view. IDs sort as strings: "0009" before "0010", but "10" before
    ''' "9". Ties keep their relative order.
    ''' </summary>
    Private Sub SortItID(InputDB As List(Of Produkt), up As Boolean)

        Dim Products As New List(Of Produkt)

        If up = True Then

            Dim q = From word In InputDB
                    Order By word.ID
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next

        Else

            Dim q = From word In InputDB
                    Order By word.ID Descending
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next

        End If

        ' Both views are refreshed because the sorted list may back either one.
        Me.ListViewProductDatabase.Items.Refresh()
        Me.ListViewProductDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same copy-clear-refill sort, keyed on Name as a string.
    ''' </summary>
    Private Sub SortItName(InputDB As List(Of Produkt), up As Boolean)

        Dim Products As New List(Of Produkt)

        If up = True Then

            Dim q = From word In InputDB
                    Order By word.Name
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next

        Else

            Dim q = From word In InputDB
                    Order By word.Name Descending
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next


        End If

        Me.ListViewProductDatabase.Items.Refresh()
        Me.ListViewProductDatabaseSearch.Items.Refresh()

    End Sub

    Private Sub SortItLager(InputDB As List(Of Produkt), up As Boolean)

        Dim Products As New List(Of Produkt)

        If up = True Then

            Dim q = From word In InputDB
                    Order By If(word.Lager = "∞", Double.PositiveInfinity, Convert.ToDouble(word.Lager))
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next
        Else

            Dim q = From word In InputDB
                    Order By If(word.Lager = "∞", Double.PositiveInfinity, Convert.ToDouble(word.Lager)) Descending
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next

        End If

        Me.ListViewProductDatabase.Items.Refresh()
        Me.ListViewProductDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same copy-clear-refill sort, keyed on the numeric Preis.
    ''' </summary>
    Private Sub SortItPreis(InputDB As List(Of Produkt), up As Boolean)

        Dim Products As New List(Of Produkt)

        If up = True Then

            Dim q = From word In InputDB
                    Order By word.Preis
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next
        Else
            Dim q = From word In InputDB
                    Order By word.Preis Descending
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next
        End If

        Me.ListViewProductDatabase.Items.Refresh()
        Me.ListViewProductDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same copy-clear-refill sort, keyed on EKPreis.
    ''' </summary>
    Private Sub SortItEKPreis(InputDB As List(Of Produkt), up As Boolean)
        Dim Products As New List(Of Produkt)

        If up = True Then

            Dim q = From word In InputDB
                    Order By word.EKPreis
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next
        Else
            Dim q = From word In InputDB
                    Order By word.EKPreis Descending
                    Select word


            For Each word In q
                Products.Add(word)
            Next

            InputDB.Clear()

            For Each word In Products
                InputDB.Add(word)
            Next
        End If
        Me.ListViewProductDatabase.Items.Refresh()
        Me.ListViewProductDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' The button toggles its options menu, so a second click closes an open menu.
    ''' </summary>
    Private Sub Button_Options_Click(sender As Object, e As RoutedEventArgs) Handles Button_Options.Click
        Me.CM_Options.IsOpen = Not Me.CM_Options.IsOpen
    End Sub

    Private Sub Button_Options_Search_Click(sender As Object, e As RoutedEventArgs) Handles Button_Options_Search.Click
        Me.CM_Options_Search.IsOpen = Not Me.CM_Options_Search.IsOpen
    End Sub

    ''' <summary>
    ''' Fills SearchResult with products whose stock is below the KritischerProduktbestand setting
    ''' and switches to the search tab. AndAlso keeps "∞" from ever reaching the comparison, where
    ''' VB converts the stock text to a number. With a threshold of 5, "3", "0" and "-1" are listed
    ''' but "5" is not. The keyword box is left unchanged, and the next keystroke replaces this
    ''' list.
    ''' </summary>
    Private Sub CM_Kritisch_Click(sender As Object, e As RoutedEventArgs) Handles CM_Kritisch.Click
        SearchResult.Clear()
        For Each eintrag As Produkt In db
            If eintrag.Lager <> "∞" AndAlso eintrag.Lager < My.Settings.KritischerProduktbestand Then
                SearchResult.Add(eintrag)
            End If
        Next
        TabControl1.SelectedIndex = 1
        TextBlock_InfoSearch.Text = "Produkte: " & SearchResult.Count.ToString
        Me.ListViewProductDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Creates one PrintPriceTag per product, so each tag is printed as its own job.
    ''' </summary>
    Private Sub DoPrintPriceTag(items As List(Of Produkt))
        For Each u As Produkt In items
            Dim pricetag = New PrintPriceTag(u, GlobalDbConnection)
            pricetag.PrintVoucher()
        Next
    End Sub

    ''' <summary>
    ''' Opens one preview per product, in list order.
    ''' </summary>
    Private Sub DoPrintPreviewPriceTagPrint(items As List(Of Produkt))
        For Each u As Produkt In items
            Dim pricetag = New PrintPriceTag(u, GlobalDbConnection)
            pricetag.ShowPreview()
        Next
    End Sub

    ''' <summary>
    ''' The selection is copied into a plain list before printing starts.
    ''' </summary>
    Private Sub CM_PrintPriceTag_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPriceTag.Click
        If Me.ListViewProductDatabase.SelectedItems.Count >= 1 Then
            Dim items As New List(Of Produkt)
            For Each u As Produkt In Me.ListViewProductDatabase.SelectedItems
                items.Add(u)
            Next
            DoPrintPriceTag(items)
        Else
            Message_SelectMinOneProduct()
        End If
    End Sub

    ''' <summary>
    ''' Same as the main view's price tag entry, over the search view's selection.
    ''' </summary>
    Private Sub CM_PrintPriceTag_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPriceTag_Search.Click
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count >= 1 Then
            Dim items As New List(Of Produkt)
            For Each u As Produkt In Me.ListViewProductDatabaseSearch.SelectedItems
                items.Add(u)
            Next
            DoPrintPriceTag(items)
        Else
            Message_SelectMinOneProduct()
        End If
    End Sub

    ''' <summary>
    ''' Same copy of the selection, but each tag is previewed instead of printed.
    ''' </summary>
    Private Sub CM_PrintPreviewPriceTag_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreviewPriceTag.Click
        If Me.ListViewProductDatabase.SelectedItems.Count >= 1 Then
            Dim items As New List(Of Produkt)
            For Each u As Produkt In Me.ListViewProductDatabase.SelectedItems
                items.Add(u)
            Next
            DoPrintPreviewPriceTagPrint(items)
        Else
            Message_SelectMinOneProduct()
        End If
    End Sub

    ''' <summary>
    ''' Preview of price tags for the search view's selection.
    ''' </summary>
    Private Sub CM_PrintPreviewPriceTag_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreviewPriceTag_Search.Click
        If Me.ListViewProductDatabaseSearch.SelectedItems.Count >= 1 Then
            Dim items As New List(Of Produkt)
            For Each u As Produkt In Me.ListViewProductDatabaseSearch.SelectedItems
                items.Add(u)
            Next
            DoPrintPreviewPriceTagPrint(items)
        Else
            Message_SelectMinOneProduct()
        End If
    End Sub

    ''' <summary>
    ''' Shared by all four price tag entries when nothing is selected.
    ''' </summary>
    Private Sub Message_SelectMinOneProduct()
        MessageBox.Show("Bitte markieren Sie mindestens ein Produkt, für welches Sie ein Preisschild drucken möchten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
