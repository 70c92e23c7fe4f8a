' Dialog for adding, editing or removing a product's quick-access entry, which stores a height,
' width and X/Y position. The combo box is filled with product IDs, and the selected ID is the key
' for every shortcut lookup. Choosing an ID loads that product's stored values, or defaults if it
' has none. Saving or removing writes through the shortcut control, which shares the connection
' given to the constructor, then closes with a positive result.
Imports System.Data.Odbc
Imports System.Windows.Media.Animation
Imports Xceed.Wpf.Toolkit

Public Class Schnellzugriff_hinzufuegen
    Dim geladen As Boolean = False
    Dim GlobalDbConnection As OdbcConnection
    Dim psc As ProductShortcutControl

    Sub New(DbConnection As OdbcConnection)
        MyBase.New()
        InitializeComponent()
        GlobalDbConnection = DbConnection
        psc = New ProductShortcutControl(GlobalDbConnection)
    End Sub

    Private Sub AktualisiereComboBox()
        ComboBox_Rechnungen.Items.Clear()
        Dim PControl As New ProductControl(GlobalDbConnection)

        ' An empty filter is passed, and only the IDs are added, so the combo text is exactly the
        ' shortcut key.
        For Each p As Produkt In PControl.getProducts("")
            ComboBox_Rechnungen.Items.Add(p.ID)
        Next

    End Sub

    Private Sub buttonAktualisieren_Click(sender As Object, e As RoutedEventArgs) Handles buttonAktualisieren.Click
        AktualisiereComboBox()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AktualisiereComboBox()
        geladen = True
        ' Setting the index after filling raises SelectionChanged, which fills the four numeric
        ' fields for the first product.
        ComboBox_Rechnungen.SelectedIndex = 0


    End Sub

    Private Sub Button_Add_Click(sender As Object, e As RoutedEventArgs) Handles Button_Add.Click
        ' An existing entry is fetched and updated with the field values; otherwise a new one is
        ' inserted.
        If psc.ExistsProductShortcut(ComboBox_Rechnungen.Text) Then
            Dim itm As SchnellzugriffItem = psc.GetProductShortcut(ComboBox_Rechnungen.Text)
            itm.Height = IUD_Height.Value
            itm.Width = IUD_Width.Value
            itm.X = IUD_X.Value
            itm.Y = IUD_Y.Value
            psc.updateProductShortcut(ComboBox_Rechnungen.Text, itm)
        Else
            psc.insertProductShortcut(New SchnellzugriffItem(ComboBox_Rechnungen.Text, IUD_Height.Value, IUD_Width.Value, IUD_X.Value, IUD_Y.Value))
        End If
        ' A true result tells the caller of ShowDialog that something was saved.
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub ComboBox_Rechnungen_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Rechnungen.SelectionChanged
        ' A non-zero count counts as true, so events with no added item, as when the items are
        ' cleared, are ignored.
        If e.AddedItems.Count Then

            If psc.ExistsProductShortcut(e.AddedItems(0).ToString) Then
                Button_Add.Content = "Übernehmen"
                Button_SchnellzugriffEntfernen.Visibility = Windows.Visibility.Visible
                Dim itm As SchnellzugriffItem = psc.GetProductShortcut(e.AddedItems(0).ToString)
                IUD_Height.Value = itm.Height
                IUD_Width.Value = itm.Width
                IUD_X.Value = itm.X
                IUD_Y.Value = itm.Y
            Else
                Button_Add.Content = "Hinzufügen"
                Button_SchnellzugriffEntfernen.Visibility = Windows.Visibility.Hidden
                ' Products without a shortcut start at 100 by 100 at position 0,0.
                IUD_Height.Value = 100
                IUD_Width.Value = 100
                IUD_X.Value = 0
                IUD_Y.Value = 0
            End If


        End If

    End Sub

    Private Sub Button_SchnellzugriffEntfernen_Click(sender As Object, e As RoutedEventArgs) Handles Button_SchnellzugriffEntfernen.Click
        ' The stored item is looked up by the combo text and passed to the delete call.
        psc.dropProductShortcut(psc.GetProductShortcut(ComboBox_Rechnungen.Text))
        DialogResult = True
        Close()
    End Sub
End Class
