''' <summary>
''' Converts an amount between currencies over their rates to the euro. The currencies are kept in
''' Waehrungen.cdw in the working directory; without that file only the euro is there.
''' </summary>
Public Class Geldumrechner
    ''' <summary>
    ''' This is set when the window closes and is never set back.
    ''' </summary>
    Public window_closed As Boolean = False
    Private Waehrungen As New List(Of Waehrung)
    ''' <summary>
    ''' The path is fixed when the window is built, so a later change of WorkingDirectory doesn't
    ''' move this window's file.
    ''' </summary>
    Private ReadOnly datei As String = IO.Path.Combine(My.Settings.WorkingDirectory, "Waehrungen.cdw")

    Private Sub Geldumrechner_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If My.Computer.FileSystem.FileExists(datei) Then
            ' Symbol and rate alternate in the stored list.
            Dim l As List(Of String) = LoadList(My.Computer.FileSystem.ReadAllText(datei))
            ' Entries are read in pairs, and an odd last entry is dropped. For example, 5 entries
            ' give i = 0 and 2, which makes two currencies.
            For i As Integer = 0 To l.Count - 2 Step 2
                Waehrungen.Add(New Waehrung(l(i), l(i + 1)))
            Next
        Else
            ' Without the file, the euro at rate 1 is the base; the file is first written by
            ' Speichere.
            Waehrungen.Add(New Waehrung("€", "1"))
        End If
        ' All three controls share one List, which doesn't notify them of changes, so Speichere
        ' refreshes them by hand.
        ListView_Waehrungen.ItemsSource = Waehrungen
        ComboBox_Von.ItemsSource = Waehrungen
        ComboBox_Nach.ItemsSource = Waehrungen
        ComboBox_Von.SelectedIndex = 0
        ComboBox_Nach.SelectedIndex = 0
        TextBox_Betrag.Focus()
    End Sub

    Private Sub Geldumrechner_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    Private Sub Rechne() Handles TextBox_Betrag.TextChanged, ComboBox_Von.SelectionChanged, ComboBox_Nach.SelectionChanged
        Dim betrag As Double
        ' A missing selection or an amount that doesn't parse in the current culture clears the
        ' result instead of showing an error.
        If ComboBox_Von.SelectedItem Is Nothing OrElse ComboBox_Nach.SelectedItem Is Nothing OrElse Not Double.TryParse(TextBox_Betrag.Text, betrag) Then
            TextBlock_Ergebnis.Text = ""
        Else
            TextBlock_Ergebnis.Text = FormatBetrag(Waehrung.Umrechnen(betrag, ComboBox_Von.SelectedItem, ComboBox_Nach.SelectedItem)) & " " & CType(ComboBox_Nach.SelectedItem, Waehrung).Waehrungssymbol
        End If
    End Sub

    Private Sub Speichere()
        ' SelectMany writes symbol then rate for each currency, the same alternating order that
        ' Loaded reads; False overwrites the file.
        My.Computer.FileSystem.WriteAllText(datei, SaveList(Waehrungen.SelectMany(Function(w) {w.Waehrungssymbol, w.Waehrungskurs}).ToList), False)
        ListView_Waehrungen.Items.Refresh()
        ComboBox_Von.Items.Refresh()
        ComboBox_Nach.Items.Refresh()
        ' A changed or removed rate changes the shown result, so it is computed again.
        Rechne()
    End Sub

    ''' <summary>A symbol already in the list gets the new rate; the rate must be a number above 0.</summary>
    Private Sub Button_Uebernehmen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Uebernehmen.Click
        ' OrElse stops early, so CDbl runs only on text that IsNumeric accepted.
        If TextBox_Symbol.Text = "" OrElse Not GlobalModule.IsNumeric(TextBox_Kurs.Text) OrElse CDbl(TextBox_Kurs.Text) <= 0 Then
            MessageBox.Show("Bitte geben Sie ein Symbol und einen Kurs größer als 0 ein.", "Ungültige Eingabe", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If
        ' Symbols are compared exactly, so "usd" and "USD" become two entries.
        Dim w As Waehrung = Waehrungen.Find(Function(x) x.Waehrungssymbol = TextBox_Symbol.Text)
        If w Is Nothing Then
            Waehrungen.Add(New Waehrung(TextBox_Symbol.Text, TextBox_Kurs.Text))
        Else
            w.Waehrungskurs = TextBox_Kurs.Text
        End If
        Speichere()
    End Sub

    Private Sub Button_Entfernen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Entfernen.Click
        If ListView_Waehrungen.SelectedItem IsNot Nothing Then
            Waehrungen.Remove(ListView_Waehrungen.SelectedItem)
            Speichere()
        End If
    End Sub

    Private Sub ListView_Waehrungen_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListView_Waehrungen.SelectionChanged
        If ListView_Waehrungen.SelectedItem IsNot Nothing Then
            ' Selecting a currency fills the edit boxes, so Übernehmen after editing the rate
            ' updates that same entry.
            TextBox_Symbol.Text = CType(ListView_Waehrungen.SelectedItem, Waehrung).Waehrungssymbol
            TextBox_Kurs.Text = CType(ListView_Waehrungen.SelectedItem, Waehrung).Waehrungskurs
        End If
    End Sub
End Class
