''' <summary>
''' The daily closing: shows the day's takings per payment method that no closing has taken yet and
''' then resets them, so the next closing counts only what is sold afterwards. The sales stay in the
''' statistics; what the last closing took is kept in Tagesabschluss.cdta in the working directory.
''' </summary>
Public Class Tagesabschluss
    Private Sub Tagesabschluss_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim datei As String = IO.Path.Combine(My.Settings.WorkingDirectory, "Tagesabschluss.cdta")
        Dim heute As String = GetDateTime(DateFormat.DateOnly)
        Dim stand As New List(Of String)
        If My.Computer.FileSystem.FileExists(datei) Then
            stand = LoadList(My.Computer.FileSystem.ReadAllText(datei))
        End If

        Dim summen As Double() = Tageseinnahmen(Verkaufslist, heute, stand)
        TextBlock_Datum.Text = "Tageseinnahmen vom " & heute
        TextBlock_Bar.Text = FormatBetrag(summen(0)) & " " & My.Settings.Waehrung
        TextBlock_Unbar.Text = FormatBetrag(summen(1)) & " " & My.Settings.Waehrung
        TextBlock_Online.Text = FormatBetrag(summen(2)) & " " & My.Settings.Waehrung
        TextBlock_Gesamt.Text = FormatBetrag(summen.Sum) & " " & My.Settings.Waehrung

        My.Computer.FileSystem.WriteAllText(datei, SaveList(AbschlussStand(Verkaufslist, heute)), False)
    End Sub

    Private Sub Button_Schliessen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Schliessen.Click
        Close()
    End Sub
End Class
