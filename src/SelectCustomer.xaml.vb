' Shows a modal customer picker. The constructor loads every customer once into db, and
' Window_Loaded copies them into SearchResult, which the ListView displays. Each keystroke in the
' search box refilters SearchResult from db in place. A customer is chosen by double click or the
' OK button on a single selected row, or by pressing Enter with text the customer lookup resolves.
' The choice goes into KundeWaehlenResult and the window closes with DialogResult True, while
' Escape or the cancel button close it with False.
Imports System.Data.Odbc

Imports System.Data.SqlTypes
Imports System
Imports System.Windows.Forms
Imports updateSystemDotNet
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

Class SelectCustomer
    ' Erstelle eine Liste für die Suchergebnisse
    Private SearchResult As New List(Of Kunde)
    Dim GlobalDbConnection As OdbcConnection

    ' Erstelle einen Datenbankclient
    Dim db As List(Of Kunde)
    Dim cc As CustomerControl

    Public Sub New(DbConnection As OdbcConnection)
        'Das Datenbankfenster
        InitializeComponent()
        GlobalDbConnection = DbConnection
        cc = New CustomerControl(GlobalDbConnection)
        ' An empty filter is passed, and db stays this snapshot for the window's life, so
        ' searching never goes back to the database and misses changes made after the window
        ' opened.
        db = cc.getCustomers("")
    End Sub

    Private Sub SelectCustomer_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.Escape Then
            DialogResult = False
            Me.Close()
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Das Datenbankfenster mit allen Einträgen füllen
        For Each b As Kunde In db
            SearchResult.Add(b)
        Next
        ' SearchResult is bound only once here; Suche later changes this same list instead of
        ' rebinding it.
        ListViewCustomerDatabase.ItemsSource = SearchResult
    End Sub

    ''' <summary>
    ''' Keeps a customer when the term occurs, ignoring case, in any of nine text fields. An empty
    ''' term matches every customer because Contains with an empty string returns True, so clearing
    ''' the box shows the full list again. Example: the term 'mei' becomes 'MEI' and keeps a
    ''' customer whose Adresse contains 'Meier'.
    ''' </summary>
    Private Sub Suche(Suchbegriff As String)
        SearchResult.Clear()
        For Each b As Kunde In db
            If b.ID.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.Name.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.Mobil.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.Telefon.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.Adresse.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.EMail.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.Bemerkungen.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.GebDatum.ToUpper.Contains(Suchbegriff.ToUpper) Or
                b.Status.ToUpper.Contains(Suchbegriff.ToUpper) Then
                SearchResult.Add(b)
            End If
        Next
        ' List(Of T) raises no change notifications, so the bound ListView must be told to redraw
        ' after the list was refilled.
        ListViewCustomerDatabase.Items.Refresh()
    End Sub

    Private Sub TextBox_SearchKeyword_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_SearchKeyword.KeyDown
        If e.Key = Key.Enter Then
            ' Enter bypasses the filtered list and asks the customer lookup directly for the typed
            ' text; on a miss the text is selected so the next keystroke replaces it.
            Dim k As Kunde = cc.getCustomer(TextBox_SearchKeyword.Text)
            If Not k Is Nothing Then
                KundeWaehlenResult = k
                DialogResult = True
                Me.Close()
            Else
                TextBox_SearchKeyword.SelectAll()
            End If
        End If
    End Sub

    Private Sub TextBox_SearchKeyword_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TextBox_SearchKeyword.TextChanged
        Suche(TextBox_SearchKeyword.Text)
    End Sub

    Private Sub Button2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub Execute()
        ' Only a single selected row is accepted; with none selected a double click or OK does
        ' nothing.
        If ListViewCustomerDatabase.SelectedItems.Count = 1 Then
            KundeWaehlenResult = CType(ListViewCustomerDatabase.SelectedItem, Kunde)
            DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Execute()
    End Sub

    Private Sub ListViewCustomerDatabase_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListViewCustomerDatabase.MouseDoubleClick
        Execute()
    End Sub

    Private Sub ListViewCustomerDatabase_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListViewCustomerDatabase.SelectionChanged
        ' Keeps the OK button usable only when Execute would accept the selection.
        If ListViewCustomerDatabase.SelectedItems.Count = 1 Then
            Button1.IsEnabled = True
        Else
            Button1.IsEnabled = False
        End If
    End Sub
End Class
