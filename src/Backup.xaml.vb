''' <summary>
''' Copies the working directory, which holds all the local data, into a folder the user picks, and
''' copies such a backup back.
''' </summary>
Public Class Backup
    Private Sub Button_Sichern_Click(sender As Object, e As RoutedEventArgs) Handles Button_Sichern.Click
        Dim fb As New Forms.FolderBrowserDialog
        fb.Description = "Wählen Sie den Ordner, in dem die Sicherung angelegt wird."
        If fb.ShowDialog <> Forms.DialogResult.OK Then Return
        ' The lists in memory are written first, so the backup holds the current state.
        If DatabasesLoaded Then
            AutoSaveDatabases(My.Settings.WorkingDirectory)
        End If
        Dim ziel As String = IO.Path.Combine(fb.SelectedPath, "CheckoutDesk-Sicherung " & GetDateTime(DateFormat.DateAndTime))
        My.Computer.FileSystem.CopyDirectory(My.Settings.WorkingDirectory, ziel)
        MessageBox.Show("Die Daten wurden gesichert in:" & Environment.NewLine & ziel, "Sicherung erstellt", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub Button_Wiederherstellen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Wiederherstellen.Click
        Dim fb As New Forms.FolderBrowserDialog
        fb.Description = "Wählen Sie den Ordner der Sicherung, die wiederhergestellt werden soll."
        If fb.ShowDialog <> Forms.DialogResult.OK Then Return
        If MessageBox.Show("Die Dateien der Sicherung ersetzen die aktuellen Daten. Danach wird CheckoutDesk beendet und lädt die Sicherung beim nächsten Start." & Environment.NewLine & Environment.NewLine & "Möchten Sie die Sicherung jetzt wiederherstellen?", "Sicherung wiederherstellen", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) <> MessageBoxResult.Yes Then Return
        My.Computer.FileSystem.CopyDirectory(fb.SelectedPath, My.Settings.WorkingDirectory, True)
        ' End skips the save at exit, which would write the lists in memory over the restored files.
        End
    End Sub

    Private Sub Button_Schliessen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Schliessen.Click
        Close()
    End Sub
End Class
