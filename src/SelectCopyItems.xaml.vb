' Copies or moves the product lines selected in the main window's current bill onto either a new
' bill named in the text box or an existing bill picked from the combo box. Window_Loaded fills
' the combo box and limits the amount spinner, and the radio buttons switch which input is active.
' Each button handler calls AddToRechnung for every selected line, then writes the affected bills
' through the BillControl built from the passed connection. Both handlers end in Finish, which
' clears the main window's selection and closes the dialog with a true result.
Imports System.Data.Odbc
Imports System.Windows

''' <summary>
''' Interaktionslogik für SelectCopyItems.xaml
''' </summary>
Partial Public Class SelectCopyItems
    Inherits System.Windows.Window

    Public Sub New(DbConnection As OdbcConnection)
        ' Dieser Aufruf ist erforderlich für den Designer.
        InitializeComponent()

        GlobalDbConnection = DbConnection
        bc = New BillControl(GlobalDbConnection)
    End Sub

    Private GlobalDbConnection As OdbcConnection
    Private bc As BillControl

    ''' <summary>
    ''' Clears the combo box and refills it with the RID of every bill bc returns, so repeated calls
    ''' leave no duplicates.
    ''' </summary>
    Private Sub AktualisiereRechnungsCombobox()
        ComboBox_Existing.Items.Clear()

        Dim bill As Rechnung
        For Each bill In bc.getBills("")
            ComboBox_Existing.Items.Add(bill.RID)
        Next
    End Sub

    Private Sub Button_Copy_Click(sender As Object, e As RoutedEventArgs) Handles Button_Copy.Click
        If RadioButton_New.IsChecked Then
            ' An empty name stops here with a warning. A bill is created only when getBill finds
            ' no bill with that name.
            If Not TextBox_New.Text = "" Then
                If bc.getBill(TextBox_New.Text) Is Nothing Then
                    ' The new bill starts with no products and takes the next bill number from the
                    ' main window. It joins the in-memory list, and the bills view is refreshed
                    ' before any lines are added.
                    Dim newBill As New Rechnung(TextBox_New.Text, New List(Of Produkt)(), True, GlobalModule.MainInstance.GetNextRechnungsNummer(), "")
                    LoadAndSaveDatabases.Rechnungen.Add(newBill)
                    GlobalModule.MainInstance.ListViewRechnungen.Items.Refresh()

                    For Each prod As Produkt In GlobalModule.MainInstance.ListViewRechnung.SelectedItems
                        ' IsChecked is a nullable Boolean, so an unset checkbox counts as
                        ' unchecked. When it is ticked, only the spinner's amount is copied;
                        ' otherwise the line's full Amount is copied.
                        If CheckBox_Anzahl.IsChecked Then
                            GlobalModule.MainInstance.AddToRechnung(newBill, prod, IUD_Anzahl.Value, False, False)
                        Else
                            GlobalModule.MainInstance.AddToRechnung(newBill, prod, prod.Amount, False, False)
                        End If
                    Next

                    ' The bill is inserted only after all lines are added, so the stored row
                    ' already holds them.
                    bc.insertBill(newBill)

                    Finish()
                Else
                    MessageBox.Show("Eine Rechnung mit dem Namen '" + TextBox_New.Text + "' existiert bereits.", "Ungültiger Rechnungsname", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If
            Else
                MessageBox.Show("Bitte geben Sie einen Namen für die neue Rechnung ein.", "Kein Rechnungsname eingegeben", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        Else
            ' Loads the target bill by the combo box text and writes it back under that same key
            ' once the lines are added.
            Dim bill As Rechnung = bc.getBill(ComboBox_Existing.Text)

            For Each prod As Produkt In GlobalModule.MainInstance.ListViewRechnung.SelectedItems
                If CheckBox_Anzahl.IsChecked Then
                    GlobalModule.MainInstance.AddToRechnung(bill, prod, IUD_Anzahl.Value, False, False)
                Else
                    GlobalModule.MainInstance.AddToRechnung(bill, prod, prod.Amount, False, False)
                End If
            Next

            bc.updateBill(ComboBox_Existing.Text, bill)
            Finish()
        End If
    End Sub

    Private Sub Button_Move_Click(sender As Object, e As RoutedEventArgs) Handles Button_Move.Click
        If RadioButton_New.IsChecked Then
            If Not TextBox_New.Text = "" Then
                If bc.getBill(TextBox_New.Text) Is Nothing Then
                    Dim newBill As New Rechnung(TextBox_New.Text, New List(Of Produkt)(), True, GlobalModule.MainInstance.GetNextRechnungsNummer(), "")
                    LoadAndSaveDatabases.Rechnungen.Add(newBill)
                    GlobalModule.MainInstance.ListViewRechnungen.Items.Refresh()

                    Dim toRemoveProducts As New List(Of Produkt)()
                    For Each prod As Produkt In GlobalModule.MainInstance.ListViewRechnung.SelectedItems
                        If CheckBox_Anzahl.IsChecked Then
                            GlobalModule.MainInstance.AddToRechnung(newBill, prod, IUD_Anzahl.Value, False, False)
                            ' A partial move keeps the rest on the source line. With Amount 5 and
                            ' the spinner at 2, the new bill gets 2 and 3 stay; with the spinner
                            ' at 5, the line drops to 0 and is queued for removal.
                            prod.Amount -= IUD_Anzahl.Value
                            If prod.Amount = 0 Then
                                toRemoveProducts.Add(prod)
                            End If
                        Else
                            GlobalModule.MainInstance.AddToRechnung(newBill, prod, prod.Amount, False, False)
                            toRemoveProducts.Add(prod)
                        End If
                    Next

                    ' Removal waits until after the loop so the source bill's product list does
                    ' not change while the selection is still being walked.
                    For Each prod As Produkt In toRemoveProducts
                        GlobalModule.MainInstance.currentRechnung.Products.Remove(prod)
                    Next

                    ' The shortened source bill is saved before the new bill is inserted.
                    bc.updateBill(GlobalModule.MainInstance.currentRechnung.RID, GlobalModule.MainInstance.currentRechnung)
                    bc.insertBill(newBill)

                    Finish()
                Else
                    MessageBox.Show("Eine Rechnung mit dem Namen '" + TextBox_New.Text + "' existiert bereits.", "Ungültiger Rechnungsname", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If
            Else
                MessageBox.Show("Bitte geben Sie einen Namen für die neue Rechnung ein.", "Kein Rechnungsname eingegeben", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        ElseIf ComboBox_Existing.Text = GlobalModule.MainInstance.currentRechnung.RID Then
            ' The lines are on this bill already: moving them there would store them twice.
            MessageBox.Show("Die Produkte stehen bereits auf der Rechnung '" + ComboBox_Existing.Text + "'.", "Ungültige Rechnung", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            ' Same steps as the new-bill branch, but the target is an existing bill, so both bills
            ' are updated instead of one being inserted.
            Dim bill As Rechnung = bc.getBill(ComboBox_Existing.Text)

            Dim toRemoveProducts As New List(Of Produkt)()
            For Each prod As Produkt In GlobalModule.MainInstance.ListViewRechnung.SelectedItems
                If CheckBox_Anzahl.IsChecked Then
                    GlobalModule.MainInstance.AddToRechnung(bill, prod, IUD_Anzahl.Value, False, False)
                    prod.Amount -= IUD_Anzahl.Value
                    If prod.Amount = 0 Then
                        toRemoveProducts.Add(prod)
                    End If
                Else
                    GlobalModule.MainInstance.AddToRechnung(bill, prod, prod.Amount, False, False)
                    toRemoveProducts.Add(prod)
                End If
            Next

            For Each prod As Produkt In toRemoveProducts
                GlobalModule.MainInstance.currentRechnung.Products.Remove(prod)
            Next

            bc.updateBill(GlobalModule.MainInstance.currentRechnung.RID, GlobalModule.MainInstance.currentRechnung)
            bc.updateBill(bill.RID, bill)
            Finish()
        End If
    End Sub

    Private Sub Finish()
        ' Leaves the main list showing the changed lines with nothing selected. A true
        ' DialogResult tells the caller that lines were copied or moved.
        GlobalModule.MainInstance.ListViewRechnung.Items.Refresh()
        GlobalModule.MainInstance.ListViewRechnung.UnselectAll()
        GlobalModule.MainInstance.ListViewRechnung.Items.Refresh()
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AktualisiereRechnungsCombobox()

        ' Preselects the first bill so the combo box has a value if the user switches to an
        ' existing bill.
        ComboBox_Existing.SelectedIndex = 0

        ' Checking this fires RadioButton_New_Checked, which enables and focuses the name box.
        RadioButton_New.IsChecked = True
        TextBlock_Elemente.Text = "Ausgewählte Produkte: " + GlobalModule.MainInstance.ListViewRechnung.SelectedItems.Count.ToString()

        ' A partial amount is offered only when exactly one line is selected. With several lines
        ' or none, full amounts are used.
        If Not GlobalModule.MainInstance.ListViewRechnung.SelectedItems.Count = 1 Then
            Label_Anzahl.IsEnabled = False
            CheckBox_Anzahl.IsEnabled = False
            IUD_Anzahl.IsEnabled = False
        Else
            Label_Anzahl.IsEnabled = True
            CheckBox_Anzahl.IsEnabled = True
            IUD_Anzahl.IsEnabled = True
            ' The spinner's upper bound is the selected line's Amount, read from
            ' currentRechnung.Products at the list's selected index, so the list must show the
            ' products in that same order.
            IUD_Anzahl.Maximum = CInt(GlobalModule.MainInstance.currentRechnung.Products(GlobalModule.MainInstance.ListViewRechnung.SelectedIndex).Amount)
        End If
    End Sub

    ''' <summary>
    ''' Each radio handler enables only the input for its target and moves focus to it.
    ''' </summary>
    Private Sub RadioButton_New_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_New.Checked
        TextBox_New.IsEnabled = True
        ComboBox_Existing.IsEnabled = False
        TextBox_New.Focus()
    End Sub

    Private Sub RadioButton_Existing_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Existing.Checked
        TextBox_New.IsEnabled = False
        ComboBox_Existing.IsEnabled = True
        ComboBox_Existing.Focus()
    End Sub
End Class
