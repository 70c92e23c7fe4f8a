''' <summary>
''' Interaction logic for Restore_Rechnung.xaml
''' </summary>
Partial Public Class Restore_Rechnung
    Inherits System.Windows.Window

    ''' <summary>
    ''' Restores exactly one old invoice. It appends the selected entry to Rechnungen, removes it
    ''' from Old_Rechnungen and closes with DialogResult True. With several entries selected,
    ''' nothing happens and the window stays open.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        If Me.ListViewRechnungen.SelectedItems.Count = 1 Then
            ' The entry is read before RemoveAt because both calls use the same SelectedIndex, and
            ' removing first would shift it. For example, index 2 would then address the former
            ' third entry.
            Rechnungen.Add(Old_Rechnungen(Me.ListViewRechnungen.SelectedIndex))
            Old_Rechnungen.RemoveAt(Me.ListViewRechnungen.SelectedIndex)
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The list shows Old_Rechnungen itself, so both buttons act on the collection that is
        ' displayed.
        Me.ListViewRechnungen.ItemsSource = Old_Rechnungen
    End Sub

    Private Sub Button2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click
        ' Deletes every selected old invoice from Old_Rechnungen without restoring it, and the
        ' window stays open.
        If Me.ListViewRechnungen.SelectedItems.Count <> 0 Then
            Dim rch As Rechnung
            For Each rch In Me.ListViewRechnungen.SelectedItems
                Old_Rechnungen.Remove(rch)
            Next
            Me.ListViewRechnungen.Items.Refresh()
        End If
    End Sub

    'Button Deaktivieren, wenn die Listview nichts ausgewähltes enthält
    Private Sub ListViewRechnungen_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListViewRechnungen.SelectionChanged
        ' Both buttons are enabled for any non-empty selection, including one where Button1 acts
        ' only if a single item is chosen.
        If Me.ListViewRechnungen.SelectedItems.Count = 0 Then
            Me.Button1.IsEnabled = False
            Me.Button2.IsEnabled = False
        Else
            Me.Button1.IsEnabled = True
            Me.Button2.IsEnabled = True
        End If
    End Sub
End Class
