Imports System.IO

''' <summary>
''' Interaction logic for CreateKeyPass.xaml
''' </summary>
Public Class CreateKeyPass
    ''' <summary>
    ''' Must be set before the window loads: Window_Loaded shows its BenutzerName, and Button1_Click
    ''' writes that name into the key file.
    ''' </summary>
    Public user As Benutzer

    ''' <summary>
    ''' Each DriveInfo.Name is a root ending in a backslash, such as "E:\", so appending
    ''' "keypass.cdkp" gives a root path like "E:\keypass.cdkp". Setting SelectedIndex to 0 raises
    ''' SelectionChanged, which sets Button2 for the first drive.
    ''' </summary>
    Private Sub RefreshDrives()
        ComboBox1.Items.Clear()
        Dim d As DriveInfo
        For Each d In DriveInfo.GetDrives()
            ComboBox1.Items.Add(d.Name)
        Next
        ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        TextBlock_Fuer.Text = user.BenutzerName

        RefreshDrives()
    End Sub

    ''' <summary>
    ''' Button2 deletes the key file on the selected drive. On failure the error is shown and the
    ''' button stays enabled.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Try
            My.Computer.FileSystem.DeleteFile(ComboBox1.SelectedItem.ToString & "keypass.cdkp")
            Button2.IsEnabled = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub ComboBox1_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox1.SelectionChanged
        ' Clear() in RefreshDrives also raises this event while SelectedItem is Nothing. The
        ' resulting exception is swallowed here, so Button2 is left as it was.
        Try
            If My.Computer.FileSystem.FileExists(ComboBox1.SelectedItem.ToString & "keypass.cdkp") Then
                Button2.IsEnabled = True
            Else
                Button2.IsEnabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Try
            ' With append set to False, an existing key file is overwritten. Its whole content is
            ' the user name.
            My.Computer.FileSystem.WriteAllText(ComboBox1.SelectedItem.ToString & "keypass.cdkp", user.BenutzerName, False)
            Button2.IsEnabled = True
            MessageBox.Show("Der KeyPass wurde erstellt.", "Erfolg", MessageBoxButton.OK, MessageBoxImage.Information)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btn_getnextid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_getnextid.Click
        RefreshDrives()

        ' Repeats the SelectionChanged existence check for the drive selected after the refresh.
        If My.Computer.FileSystem.FileExists(ComboBox1.SelectedItem.ToString & "keypass.cdkp") Then
            Button2.IsEnabled = True
        Else
            Button2.IsEnabled = False
        End If
    End Sub
End Class
