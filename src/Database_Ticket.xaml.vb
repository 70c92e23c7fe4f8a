' Manages a ticket window: tickets are loaded through a TicketControl into the db list, shown in a
' main list view and a search list view, and can be added, edited, deleted, sorted, searched and
' printed. Each change goes to the store first, then RefreshData reloads db and rebinds the main
' view, the ID combobox is rebuilt and, where needed, Suche reruns so SearchResult stays current.
' Sorting reorders db or SearchResult in place, so lookups by SelectedIndex keep matching the
' views. List printing shares one PrintDocument whose PrintPage handler pages through PrintDB
' using PageNumber and Pages, which every print action resets first.
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.Win32

Public Class Database_Ticket

    ''' <summary>
    ''' Ticket list bound to the main list view; handlers index it with the view's SelectedIndex,
    ''' which works because the view's ItemsSource is this same list.
    ''' </summary>
    Public db As New List(Of Ticket)
    Dim GlobalDbConnection As System.Data.Odbc.OdbcConnection
    ''' <summary>
    ''' Starts with no connection; only the connection constructor replaces it with one built on
    ''' that connection.
    ''' </summary>
    Dim tc As New TicketControl(Nothing)
    ''' <summary>
    ''' Set when the window closes; public so code holding the window can see whether it is still
    ''' open.
    ''' </summary>
    Public window_closed As Boolean = False
    ''' <summary>
    ''' Always the same list instance, bound once in Loaded; Suche clears and refills it rather than
    ''' replacing it, so the binding stays valid.
    ''' </summary>
    Dim SearchResult As New List(Of Ticket)
    ''' <summary>
    ''' WithEvents lets doc_PrintPage handle this document's PrintPage event.
    ''' </summary>
    Private WithEvents doc As New PrintDocument
    ''' <summary>
    ''' Zero-based index of the page doc_PrintPage draws next; it advances once per page, so each
    ''' print action resets it to 0.
    ''' </summary>
    Dim PageNumber As Int32 = 0
    ''' <summary>
    ''' Zero-based index of the last page, not the page count; the header shows Pages + 1 as the
    ''' total.
    ''' </summary>
    Dim Pages As Int32 = 0
    ''' <summary>
    ''' Rows per printed page; doc_PrintPage uses it for both the slice of PrintDB and the row
    ''' layout.
    ''' </summary>
    Dim ItemsPerPage As Int32 = 54
    ''' <summary>
    ''' Points at db or SearchResult itself, not a copy, chosen by the print handler that starts the
    ''' job.
    ''' </summary>
    Dim PrintDB As List(Of Ticket)
    ''' <summary>
    ''' Each of these six flags holds the direction the next click applies: True sorts ascending,
    ''' and the handler flips it after sorting.
    ''' </summary>
    Dim IDupordown As Boolean = True
    Dim KUNDEupordown As Boolean = True
    Dim STATUSupordown As Boolean = True
    Dim IDSEARCHupordown As Boolean = True
    Dim KUNDESEARCHupordown As Boolean = True
    Dim STATUSSEARCHupordown As Boolean = True

#Region "Glass"
    ''' <summary>
    ''' Field order Left, Right, Top, Bottom matches the native MARGINS layout that
    ''' DwmExtendFrameIntoClientArea reads, so it must not be reordered.
    ''' </summary>
    Private Structure Margins
        Public Left, Right, Top, Bottom As Integer

        Public Sub New(t As Thickness)
            Left = CInt(t.Left)
            Right = CInt(t.Right)
            Top = CInt(t.Top)
            Bottom = CInt(t.Bottom)
        End Sub

    End Structure

    ''' <summary>
    ''' Writes True into b when desktop composition is on; ExtendGlass checks this before touching
    ''' the frame.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Private Shared Sub DwmIsCompositionEnabled(ByRef b As Boolean)

    End Sub

    <System.Runtime.InteropServices.DllImport("dwmapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Private Shared Sub DwmExtendFrameIntoClientArea(hWnd As IntPtr, ByRef pMarInset As Margins)

    End Sub

    ''' <summary>
    ''' Runs once the window has a native handle, which ExtendGlass needs; calling it earlier would
    ''' give a zero handle.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        Me.ExtendGlass()
    End Sub

    ''' <summary>
    ''' Makes the whole window glass: margins of -1 on every side tell DWM to extend the frame over
    ''' the entire client area, and the WPF and composition backgrounds are made transparent so the
    ''' glass shows through.
    ''' </summary>
    Private Sub ExtendGlass()

        Try
            Dim b As Boolean = False
            DwmIsCompositionEnabled(b)

            If b Then

                Dim i As IntPtr = (New System.Windows.Interop.WindowInteropHelper(Me)).Handle

                ' With no handle there is nothing to extend, so the window keeps its normal
                ' background.
                If (i = IntPtr.Zero) Then Return

                Me.Background = Media.Brushes.Transparent
                ' The composition target also has to be transparent; otherwise WPF paints its own
                ' background over the glass.
                Dim hwndSor As System.Windows.Interop.HwndSource = System.Windows.PresentationSource.FromVisual(Me)
                hwndSor.CompositionTarget.BackgroundColor = Colors.Transparent

                DwmExtendFrameIntoClientArea(i, New Margins(New System.Windows.Thickness(-1)))

            End If

        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Uses the given list as db; tc and GlobalDbConnection stay without a connection in this case.
    ''' </summary>
    Public Sub New(ByVal database As List(Of Ticket))
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        db = database

    End Sub

    ''' <summary>
    ''' Keeps the connection for customer lookups and ticket printing and loads the initial list by
    ''' calling getTickets with an empty string.
    ''' </summary>
    Public Sub New(ByVal DbConnection As System.Data.Odbc.OdbcConnection)

        InitializeComponent()

        GlobalDbConnection = DbConnection
        tc = New TicketControl(DbConnection)
        db = tc.getTickets("")

    End Sub

    ''' <summary>
    ''' Shows the size of db, so it must run after any change that replaces or refills db.
    ''' </summary>
    Sub AktualisiereAnzahl()
        TextBlock_Info.Text = "Tickets: " & db.Count.ToString
    End Sub

    Private Sub Database_Ticket_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    ''' <summary>
    ''' Binds both views and fills the customer and ID comboboxes; the ID combobox reads db, so it
    ''' is filled after db is bound.
    ''' </summary>
    Private Sub Database_Ticket_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ListViewTicketDatabase.ItemsSource = db
        ListViewTicketDatabaseSearch.ItemsSource = SearchResult

        AktualisiereCustomerCombobox()
        AktualisiereAnzahl()
        ListViewTicketDatabase.Items.Refresh()
        AktualisiereEditCombobox()

    End Sub

    ''' <summary>
    ''' Asks the store for each four-digit ID in turn from "0000" and returns the first one with no
    ''' ticket. Example: if "0000" and "0001" exist but "0002" does not, it returns "0002". Past
    ''' 9999 the format gives five digits, e.g. "10000".
    ''' </summary>
    Private Function GetNextID() As String

        Dim gefunden As Boolean = False
        Dim counter As Int32 = 0
        While gefunden = False

            If tc.getTicket(Format(counter, "0000")) Is Nothing Then
                gefunden = True

            Else
                counter += 1
            End If

        End While

        Return Format(counter, "0000")

    End Function

    Private Sub btn_getnextid_Click(sender As Object, e As RoutedEventArgs) Handles btn_getnextid.Click
        txt_id.Text = GetNextID()
    End Sub

    ''' <summary>
    ''' Resets the add form to its start state: empty ID, first status entry, no customer, and focus
    ''' back on the ID box for the next entry.
    ''' </summary>
    Private Sub ClearFields()
        txt_id.Clear()
        cb_status.SelectedIndex = 0
        cb_Kunde.Text = ""
        txt_id.Focus()
    End Sub

    ''' <summary>
    ''' Replaces db with a fresh list from the store, so ItemsSource has to be set again;
    ''' SearchResult is not rebuilt here, and callers that need it current call Suche afterwards.
    ''' </summary>
    Friend Sub RefreshData()
        db = tc.getTickets("")
        ListViewTicketDatabase.ItemsSource = db
        ListViewTicketDatabase.Items.Refresh()
        AktualisiereAnzahl()
    End Sub

    ''' <summary>
    ''' Adds a ticket only if an ID was entered and the store has no ticket with that ID; on success
    ''' the list, ID combobox and form are refreshed in that order.
    ''' </summary>
    Private Sub btn_add_Click(sender As Object, e As RoutedEventArgs) Handles btn_add.Click
        If txt_id.Text <> "" Then
            If tc.getTicket(txt_id.Text) Is Nothing Then
                tc.insertTicket(New Ticket(txt_id.Text, cb_status.Text, cb_Kunde.Text))
                RefreshData()
                AktualisiereEditCombobox()
                ClearFields()
            Else
                MessageBox.Show("Ein Ticket mit der ID '" & txt_id.Text & "' existiert bereits.", "Ticket konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte geben Sie eine ID ein.", "Ticket konnte nicht hinzugefügt werden", MessageBoxButton.OK, MessageBoxImage.Error)
        End If

    End Sub

    ''' <summary>
    ''' Deletes each selected ticket from the store. db is only replaced by RefreshData after the
    ''' loop, so SelectedItems stays unchanged while it is being read.
    ''' </summary>
    Private Sub MarkierteLoeschen()
        For Each i As Ticket In Me.ListViewTicketDatabase.SelectedItems
            tc.dropTicket(i.TID)
        Next
        RefreshData()
        AktualisiereEditCombobox()
        Return
    End Sub

    ''' <summary>
    ''' Asks for confirmation in one of three ways: a warning for no selection, the ticket's ID for
    ''' exactly one, and the count for several.
    ''' </summary>
    Private Sub TicketLöschen_Click(sender As Object, e As RoutedEventArgs) Handles TicketLöschen.Click

        If ListViewTicketDatabase.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ElseIf ListViewTicketDatabase.SelectedItems.Count = 1 Then
            ' db(SelectedIndex) is the selected ticket because the view shows db in its current
            ' order.
            If MessageBox.Show("Möchten Sie wirklich das Ticket '" & db(ListViewTicketDatabase.SelectedIndex).TID & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                MarkierteLoeschen()
            End If
        Else
            If MessageBox.Show("Möchten Sie wirklich " & ListViewTicketDatabase.SelectedItems.Count.ToString & " Tickets löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                MarkierteLoeschen()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switches to the tab at index 3 and loads the selected ticket's ID into cb_id so it can be
    ''' edited there.
    ''' </summary>
    Private Sub TicketBearbeiten_Click(sender As Object, e As RoutedEventArgs) Handles TicketBearbeiten.Click

        If ListViewTicketDatabase.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            cb_id.Text = db.Item(ListViewTicketDatabase.SelectedIndex).TID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' The ID from cb_id is both the key and the new ticket's ID, so only status and customer can
    ''' change here; the view is reloaded only if the store reports success.
    ''' </summary>
    Private Sub btn_edit_Click(sender As Object, e As RoutedEventArgs) Handles btn_edit.Click

        If tc.updateTicket(cb_id.Text, New Ticket(cb_id.Text, cb_status2.Text, cb_Kunde2.Text)) = True Then
            RefreshData()
        End If

    End Sub

    ''' <summary>
    ''' AddedItems is empty when the selection is cleared, and then editing and deleting are
    ''' disabled.
    ''' </summary>
    Private Sub cb_id_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_id.SelectionChanged
        If e.AddedItems.Count >= 1 Then
            AktualisiereEdit(e.AddedItems.Item(0).ToString)
        Else
            btn_edit.IsEnabled = False
            btn_delete.IsEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Keeps the edit fields and buttons in step with IDs that are typed in rather than picked.
    ''' </summary>
    Private Sub cb_id_TextInput(sender As Object, e As TextCompositionEventArgs) Handles cb_id.TextInput
        AktualisiereEdit(cb_id.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds the ID list from db; it has to run after RefreshData, or it would list the IDs that
    ''' were there before.
    ''' </summary>
    Sub AktualisiereEditCombobox()

        cb_id.Items.Clear()
        For Each i As Ticket In db
            cb_id.Items.Add(i.TID)
        Next
    End Sub

    ''' <summary>
    ''' Both customer comboboxes, for adding and for editing, get the same list of customer IDs.
    ''' </summary>
    Sub AktualisiereCustomerCombobox()

        cb_Kunde.Items.Clear()
        cb_Kunde2.Items.Clear()
        For Each i As Kunde In New CustomerControl(GlobalDbConnection).getCustomers("")
            cb_Kunde.Items.Add(i.ID)
            cb_Kunde2.Items.Add(i.ID)
        Next
    End Sub

    ''' <summary>
    ''' Looks for the first ticket in db with this ID. On a match it fills status and customer and
    ''' enables editing and deleting; with no match, e.g. a half-typed ID, both buttons are
    ''' disabled.
    ''' </summary>
    Private Sub AktualisiereEdit(ByVal id As String)

        For Each i As Ticket In db
            If i.TID = id Then
                cb_status2.Text = i.Status
                cb_Kunde2.Text = i.Kunde
                btn_edit.IsEnabled = True
                btn_delete.IsEnabled = True
                Exit Sub
            End If
        Next
        btn_edit.IsEnabled = False
        btn_delete.IsEnabled = False

    End Sub

    ''' <summary>
    ''' After a successful delete the ID box is cleared, the list and ID combobox are rebuilt, and
    ''' the search runs again with the current keyword so the search view drops the deleted ticket.
    ''' </summary>
    Private Sub btn_delete_Click(sender As Object, e As RoutedEventArgs) Handles btn_delete.Click

        If tc.dropTicket(cb_id.Text) = True Then
            cb_id.Text = ""
            cb_id.Focus()
            RefreshData()
            AktualisiereEditCombobox()
            Suche(Me.TextBox_SearchKeyword.Text)
        End If

    End Sub

    ''' <summary>
    ''' Looks up the customer whose ID is stored in the selected ticket and, if one exists, opens it
    ''' through Database_Customer.ZeigeKunde.
    ''' </summary>
    Private Sub ZuKundenSpringen_Click(sender As Object, e As RoutedEventArgs) Handles ZuKundenSpringen.Click


        If ListViewTicketDatabase.SelectedItems.Count = 1 Then
            Dim c As New CustomerControl(GlobalDbConnection)
            Dim cus As Kunde = c.getCustomer(db(ListViewTicketDatabase.SelectedIndex).Kunde)
            ' Reads as (cus Is Nothing) = False, so this branch runs when a customer was found.
            If cus Is Nothing = False Then
                Database_Customer.ZeigeKunde(GlobalDbConnection, cus.ID)
            Else
                MessageBox.Show("Die angegebene Kunden-ID existiert nicht in der Kundendatenbank.", "Kunde existiert nicht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um den zugehörigen Kunden anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on ID, customer and status; a ticket is kept if any one of
    ''' them contains the keyword. An empty keyword matches every ticket, so the search view then
    ''' shows all of db.
    ''' </summary>
    Private Sub Suche(ByVal Suchbegriff As String)
        'Search In Database and Update Searchresult & List

        SearchResult.Clear()
        For Each i As Ticket In db
            If i.TID.ToUpper.Contains(Suchbegriff.ToUpper) Or i.Kunde.ToUpper.Contains(Suchbegriff.ToUpper) Or i.Status.ToUpper.Contains(Suchbegriff.ToUpper) Then
                SearchResult.Add(i)
            End If
        Next
        TextBlock_InfoSearch.Text = "Ticket: " & SearchResult.Count.ToString
        ' SearchResult is the bound instance, so refreshing the items is enough; no rebinding is
        ' needed.
        ListViewTicketDatabaseSearch.Items.Refresh()

    End Sub

    Private Sub TextBox_SearchKeyword_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_SearchKeyword.TextChanged
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    ''' <summary>
    ''' Same as MarkierteLoeschen but for the search view; Suche must run after RefreshData so the
    ''' new search result is built from the reloaded db.
    ''' </summary>
    Private Sub MarkierteLoeschenSearch()
        For Each i As Ticket In Me.ListViewTicketDatabaseSearch.SelectedItems
            tc.dropTicket(i.TID)
        Next
        RefreshData()
        Suche(Me.TextBox_SearchKeyword.Text)
        AktualisiereEditCombobox()
        TextBlock_InfoSearch.Text = "Ticket: " & SearchResult.Count.ToString
        Return
    End Sub

    Private Sub TicketLöschenSearch_Click(sender As Object, e As RoutedEventArgs) Handles TicketLöschenSearch.Click

        If Me.ListViewTicketDatabaseSearch.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte markieren Sie mindestens 1 Element, um es zu löschen.", "Kein Element markiert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ElseIf Me.ListViewTicketDatabaseSearch.SelectedItems.Count = 1 Then
            ' SearchResult(SelectedIndex) is the selected ticket because the search view shows
            ' SearchResult in its current order.
            If MessageBox.Show("Möchten Sie wirklich das Ticket '" & SearchResult(ListViewTicketDatabaseSearch.SelectedIndex).TID & "' löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                MarkierteLoeschenSearch()
            End If
        Else
            If MessageBox.Show("Möchten Sie wirklich " & ListViewTicketDatabaseSearch.SelectedItems.Count.ToString & " Tickets löschen?", "Löschvorgang bestätigen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                MarkierteLoeschenSearch()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Like TicketBearbeiten_Click, but takes the ticket from SearchResult.
    ''' </summary>
    Private Sub TicketBearbeitenSearch_Click(sender As Object, e As RoutedEventArgs) Handles TicketBearbeitenSearch.Click

        If Me.ListViewTicketDatabaseSearch.SelectedItems.Count = 1 Then
            TabControl1.SelectedIndex = 3
            Me.cb_id.Text = SearchResult.Item(Me.ListViewTicketDatabaseSearch.SelectedIndex).TID
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Like ZuKundenSpringen_Click, but takes the customer ID from the selected ticket in
    ''' SearchResult.
    ''' </summary>
    Private Sub ZuKundenSpringenSearch_Click(sender As Object, e As RoutedEventArgs) Handles ZuKundenSpringenSearch.Click


        If ListViewTicketDatabaseSearch.SelectedItems.Count = 1 Then
            Dim c As New CustomerControl(GlobalDbConnection)
            Dim cus As Kunde = c.getCustomer(SearchResult(ListViewTicketDatabaseSearch.SelectedIndex).Kunde)
            If cus Is Nothing = False Then
                Database_Customer.ZeigeKunde(GlobalDbConnection, cus.ID)
            Else
                MessageBox.Show("Die angegebene Kunden-ID existiert nicht in der Kundendatenbank.", "Kunde existiert nicht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um den zugehörigen Kunden anzuzeigen.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Opens the barcode window with the selected ticket's ID and triggers its Button2; the window
    ''' is shown before its text is set and the button is clicked.
    ''' </summary>
    Private Sub BarcodeErstellen_Click(sender As Object, e As RoutedEventArgs) Handles BarcodeErstellen.Click


        If Me.ListViewTicketDatabase.SelectedItems.Count = 1 Then

            Dim bov As New Barcode_erstellen
            bov.Show()
            bov.txtstring.Text = db.Item(Me.ListViewTicketDatabase.SelectedIndex).TID
            bov.Button2.PerformClick()
        Else
            MessageBox.Show("Bitte markieren Sie genau 1 Element, um es zu bearbeiten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Keeps the window above other windows while the toggle is checked.
    ''' </summary>
    Private Sub ToggleButton1_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButton1.Checked
        Me.Topmost = True
    End Sub

    Private Sub ToggleButton1_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleButton1.Unchecked
        Me.Topmost = False

    End Sub

    ''' <summary>
    ''' Prints all of db as a list on the configured list printer, after checking that the printer
    ''' exists.
    ''' </summary>
    Private Sub CM_Print_Click(sender As Object, e As RoutedEventArgs) Handles CM_Print.Click

        PrintDB = db
        If PrinterExists(My.Settings.Printer_Lists_Name) Then
            PageNumber = 0
            ' Pages becomes the last zero-based page index, one less than the result of Aufrunden
            ' on rows divided by rows per page.
            Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
            doc.PrinterSettings.PrinterName = My.Settings.Printer_Lists_Name
            doc.Print()
        Else
            MessageBox.Show("Der eingestellte Drucker existiert nicht! Bitte überprüfen Sie die Druckereinstellungen für den Listendrucker.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' The preview gets the same doc and Pages. PageNumber and Pages are set again before printing,
    ''' because any PrintPage run the preview causes advances PageNumber.
    ''' </summary>
    Private Sub CM_PrintPreview_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreview.Click

        PrintDB = db
        PageNumber = 0
        Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
        Dim pv As New PrintPreview(Me, doc, Pages)
        If pv.ShowDialog() = True Then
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
    ''' Like CM_Print_Click, but prints only the current search result.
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
    ''' Like CM_PrintPreview_Click, but for the current search result.
    ''' </summary>
    Private Sub CM_PrintPreview_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreview_Search.Click
        PrintDB = SearchResult
        PageNumber = 0
        Pages = Aufrunden(PrintDB.Count / ItemsPerPage, 0) - 1
        Dim pv As New PrintPreview(Me, doc, Pages)
        If pv.ShowDialog() = True Then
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
    ''' Draws one page: a header with date and page x of Pages + 1, column headings, then up to
    ''' ItemsPerPage rows from PrintDB starting at PageNumber * ItemsPerPage.
    ''' </summary>
    Private Sub doc_PrintPage(sender As Object, e As PrintPageEventArgs) Handles doc.PrintPage

        Dim yAktuell As Int32 = 20
        Dim g As Graphics = e.Graphics

        'Header'
        g.DrawString("CheckoutDesk - Ticketdatenbank - " & GetDateTime(DateFormat.DateAndTime).Replace("_", ":") & " - Seite " & (PageNumber + 1).ToString & "/" & (Pages + 1).ToString, New Font("Segoe UI", 12, System.Drawing.FontStyle.Italic), Brushes.Black, New Point(20, yAktuell))
        ' Layout in points from the top: header at 20, column headings at 50, first row at 70,
        ' then 20 per row, so a full page of 54 rows ends at 70 + 53 * 20 = 1130.
        yAktuell += 30
        g.DrawString("ID", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(20, yAktuell))
        g.DrawString("Status", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(250, yAktuell))
        g.DrawString("Kunde", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(500, yAktuell))
        yAktuell += 20

        Dim i As Int32 = 0
        ' Example: on page index 1 the slice runs from 54 up to 108 (exclusive).
        Dim startvon As Int32 = PageNumber * ItemsPerPage
        Dim stopbei As Int32 = PageNumber * ItemsPerPage + ItemsPerPage
        i = startvon

        While i <> stopbei

            ' On the last page the slice can go past the list's end; with 60 tickets, page 1 draws
            ' rows 54 to 59 and stops here.
            If i + 1 > PrintDB.Count Then
                'Position mehr als es Einträge gibt -> raus
                Exit While
            End If
            'ID
            g.DrawString(PrintDB.Item(i).TID, New Font("Segoe UI", 12), Brushes.Black, New Point(20, yAktuell))
            'Status
            g.DrawString(PrintDB.Item(i).Status, New Font("Segoe UI", 12), Brushes.Black, New Point(250, yAktuell))
            'Kunde
            g.DrawString(PrintDB.Item(i).Kunde, New Font("Segoe UI", 12), Brushes.Black, New Point(500, yAktuell))


            i += 1
            yAktuell += 20
        End While

        ' Another page follows while this page index is below Pages. Example: with Pages = 2,
        ' pages 0, 1 and 2 are printed, and after page 2 HasMorePages is False.
        e.HasMorePages = PageNumber < Pages
        PageNumber += 1

    End Sub

    ''' <summary>
    ''' The first click sorts ascending because the flag starts True; the flag then flips and the
    ''' arrow shows ▼ for the next, descending, click.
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
    ''' Same toggle as for the ID column, sorting db by customer.
    ''' </summary>
    Private Sub Button_SortKunde_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortKunde.Click

        SortItKunde(db, KUNDEupordown)
        KUNDEupordown = Not KUNDEupordown
        If KUNDEupordown = True Then
            TextBlock_SortCustomer.Text = "▲"
        Else
            TextBlock_SortCustomer.Text = "▼"
        End If

    End Sub

    ''' <summary>
    ''' Same toggle as for the ID column, sorting db by status.
    ''' </summary>
    Private Sub Button_SortStatus_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortStatus.Click

        SortItStatus(db, STATUSupordown)
        STATUSupordown = Not STATUSupordown
        If STATUSupordown = True Then
            TextBlock_SortState.Text = "▲"
        Else
            TextBlock_SortState.Text = "▼"
        End If

    End Sub

    ''' <summary>
    ''' These three handlers sort SearchResult with their own flags, so the two views keep separate
    ''' sort directions.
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

    Private Sub Button_SortSearchKunde_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchKunde.Click

        SortItKunde(SearchResult, KUNDESEARCHupordown)
        KUNDESEARCHupordown = Not KUNDESEARCHupordown
        If KUNDESEARCHupordown = True Then
            TextBlock_SortCustomerSearch.Text = "▲"
        Else
            TextBlock_SortCustomerSearch.Text = "▼"
        End If

    End Sub

    Private Sub Button_SortSearchStatus_Click(sender As Object, e As RoutedEventArgs) Handles Button_SortSearchStatus.Click

        SortItStatus(SearchResult, STATUSSEARCHupordown)
        STATUSSEARCHupordown = Not STATUSSEARCHupordown
        If STATUSSEARCHupordown = True Then
            TextBlock_SortStateSearch.Text = "▲"
        Else
            TextBlock_SortStateSearch.Text = "▼"
        End If

    End Sub

    ''' <summary>
    ''' Builds a sorted copy and then clears and refills the same list, so the caller's db or
    ''' SearchResult and the view bound to it are reordered in place without rebinding.
    ''' </summary>
    Private Sub SortItID(ByVal InputDB As List(Of Ticket), ByVal up As Boolean)

        Dim permutation As New List(Of Ticket)

        If up = True Then
            Dim squery = From word As Ticket In InputDB Order By word.TID Ascending Select word
            For Each s As Ticket In squery
                permutation.Add(s)
            Next
            InputDB.Clear()
            For Each s As Ticket In permutation
                InputDB.Add(s)
            Next
        Else
            Dim squery = From word As Ticket In InputDB Order By word.TID Descending Select word
            For Each s As Ticket In squery
                permutation.Add(s)
            Next
            InputDB.Clear()
            For Each s As Ticket In permutation
                InputDB.Add(s)
            Next
        End If
        ' Both views are refreshed because either list may have been sorted.
        Me.ListViewTicketDatabase.Items.Refresh()
        Me.ListViewTicketDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same in-place reorder as SortItID, keyed on the customer.
    ''' </summary>
    Private Sub SortItKunde(ByVal InputDB As List(Of Ticket), ByVal up As Boolean)

        Dim permutation As New List(Of Ticket)

        If up = True Then
            Dim squery = From word As Ticket In InputDB Order By word.Kunde Ascending Select word
            For Each s As Ticket In squery
                permutation.Add(s)
            Next
            InputDB.Clear()
            For Each s As Ticket In permutation
                InputDB.Add(s)
            Next
        Else
            Dim squery = From word As Ticket In InputDB Order By word.Kunde Descending Select word
            For Each s As Ticket In squery
                permutation.Add(s)
            Next
            InputDB.Clear()
            For Each s As Ticket In permutation
                InputDB.Add(s)
            Next
        End If
        Me.ListViewTicketDatabase.Items.Refresh()
        Me.ListViewTicketDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Same in-place reorder as SortItID, keyed on the status.
    ''' </summary>
    Private Sub SortItStatus(ByVal InputDB As List(Of Ticket), ByVal up As Boolean)

        Dim permutation As New List(Of Ticket)

        If up = True Then
            Dim squery = From word As Ticket In InputDB Order By word.Status Ascending Select word
            For Each s As Ticket In squery
                permutation.Add(s)
            Next
            InputDB.Clear()
            For Each s As Ticket In permutation
                InputDB.Add(s)
            Next
        Else
            Dim squery = From word As Ticket In InputDB Order By word.Status Descending Select word
            For Each s As Ticket In squery
                permutation.Add(s)
            Next
            InputDB.Clear()
            For Each s As Ticket In permutation
                InputDB.Add(s)
            Next
        End If
        Me.ListViewTicketDatabase.Items.Refresh()
        Me.ListViewTicketDatabaseSearch.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the main list's options menu, or closes it if it is already open.
    ''' </summary>
    Private Sub Button_Options_Click(sender As Object, e As RoutedEventArgs) Handles Button_Options.Click
        Me.CM_Options.IsOpen = Not Me.CM_Options.IsOpen

    End Sub

    ''' <summary>
    ''' Same as Button_Options_Click, for the search list's options menu.
    ''' </summary>
    Private Sub Button_Options_Search_Click(sender As Object, e As RoutedEventArgs) Handles Button_Options_Search.Click
        Me.CM_Options_Search.IsOpen = Not Me.CM_Options_Search.IsOpen

    End Sub

    ''' <summary>
    ''' Each ticket gets its own PrintTicket and its own PrintVoucher call, in list order.
    ''' </summary>
    Private Sub DoPrintTicket(ByVal items As List(Of Ticket))
        Dim pt As PrintTicket
        For Each e As Ticket In items
            pt = New PrintTicket(e, "Ticket", GlobalDbConnection)
            pt.PrintVoucher()
        Next
    End Sub

    ''' <summary>
    ''' Each ticket gets its own PrintTicket and its own ShowPreview call, in list order.
    ''' </summary>
    Private Sub DoPrintPreviewTicket(ByVal items As List(Of Ticket))
        Dim pt As PrintTicket
        For Each e As Ticket In items
            pt = New PrintTicket(e, "Ticket", GlobalDbConnection)
            pt.ShowPreview()
        Next
    End Sub

    ''' <summary>
    ''' Copies the selection into a List(Of Ticket), the type DoPrintTicket takes; with nothing
    ''' selected it shows the shared warning instead.
    ''' </summary>
    Private Sub CM_PrintTicket_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintTicket.Click
        If Me.ListViewTicketDatabase.SelectedItems.Count >= 1 Then

            Dim itemsToPrint As New List(Of Ticket)
            For Each mti As Ticket In Me.ListViewTicketDatabase.SelectedItems
                itemsToPrint.Add(mti)
            Next

            DoPrintTicket(itemsToPrint)

        Else

            Message_SelectMinOneTicket()

        End If

    End Sub

    ''' <summary>
    ''' Same as CM_PrintTicket_Click, for the search view's selection.
    ''' </summary>
    Private Sub CM_PrintTicket_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintTicket_Search.Click
        If Me.ListViewTicketDatabaseSearch.SelectedItems.Count >= 1 Then

            Dim itemsToPrint As New List(Of Ticket)
            For Each mti As Ticket In Me.ListViewTicketDatabaseSearch.SelectedItems
                itemsToPrint.Add(mti)
            Next

            DoPrintTicket(itemsToPrint)

        Else

            Message_SelectMinOneTicket()

        End If

    End Sub

    ''' <summary>
    ''' Like CM_PrintTicket_Click, but shows a preview for each selected ticket.
    ''' </summary>
    Private Sub CM_PrintPreviewTicket_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreviewTicket.Click
        If Me.ListViewTicketDatabase.SelectedItems.Count >= 1 Then

            Dim itemsToPrint As New List(Of Ticket)
            For Each mti As Ticket In Me.ListViewTicketDatabase.SelectedItems
                itemsToPrint.Add(mti)
            Next

            DoPrintPreviewTicket(itemsToPrint)

        Else

            Message_SelectMinOneTicket()

        End If
    End Sub

    ''' <summary>
    ''' Like CM_PrintPreviewTicket_Click, for the search view's selection.
    ''' </summary>
    Private Sub CM_PrintPreviewTicket_Search_Click(sender As Object, e As RoutedEventArgs) Handles CM_PrintPreviewTicket_Search.Click
        If Me.ListViewTicketDatabaseSearch.SelectedItems.Count >= 1 Then

            Dim itemsToPrint As New List(Of Ticket)
            For Each mti As Ticket In Me.ListViewTicketDatabaseSearch.SelectedItems
                itemsToPrint.Add(mti)
            Next

            DoPrintPreviewTicket(itemsToPrint)

        Else

            Message_SelectMinOneTicket()

        End If
    End Sub

    ''' <summary>
    ''' Shared warning for the four single-ticket print actions when nothing is selected.
    ''' </summary>
    Private Sub Message_SelectMinOneTicket()
        MessageBox.Show("Bitte markieren Sie mindestens ein Ticket, für welches Sie einen Kundenexemplar-Druck durchführen möchten.", "Ungültige Auswahl", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Sub


End Class
