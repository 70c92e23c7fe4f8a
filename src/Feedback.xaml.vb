''' <summary>
''' A message to the developers. It goes out through the user's mail program: Senden opens a new
''' mail to them with the text filled in.
''' </summary>
Public Class Feedback
    Private Const Empfaenger As String = "feedback@softwareblog.example"

    Private Sub Feedback_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TextBox_Nachricht.Focus()
    End Sub

    ''' <summary>
    ''' Trim makes a message of only spaces or line breaks count as empty, so no mail program opens
    ''' and FeedbackSent stays unchanged.
    ''' </summary>
    Private Sub Button_Senden_Click(sender As Object, e As RoutedEventArgs) Handles Button_Senden.Click
        If TextBox_Nachricht.Text.Trim = "" Then
            MessageBox.Show("Bitte geben Sie eine Nachricht ein.", "Keine Nachricht", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If
        Dim betreff As String = "Feedback zu CheckoutDesk " & My.Application.Info.Version.ToString
        Try
            ' EscapeDataString keeps spaces, line breaks and "&" in the subject or message from
            ' breaking the mailto query, and Process.Start hands the link to the default mail
            ' handler.
            Process.Start("mailto:" & Empfaenger & "?subject=" & Uri.EscapeDataString(betreff) & "&body=" & Uri.EscapeDataString(TextBox_Nachricht.Text))
        Catch ex As Exception
            MessageBox.Show("Es konnte kein E-Mail-Programm geöffnet werden. Bitte senden Sie Ihre Nachricht an " & Empfaenger & ".", "Feedback senden", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End Try
        ' This is reached only when the mail program opened, because the Catch returns first.
        My.Settings.FeedbackSent = True
        My.Settings.Save()
        Close()
    End Sub

    Private Sub Button_Abbrechen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abbrechen.Click
        Close()
    End Sub
End Class
