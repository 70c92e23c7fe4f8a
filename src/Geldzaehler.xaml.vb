''' <summary>Counts the notes and coins of the till to a sum: one counter per value of Geldwerte.</summary>
Public Class Geldzaehler
    Public window_closed As Boolean = False
    ''' <summary>
    ''' The counters follow the order of Geldwerte, which is the order Geldsumme receives their
    ''' values in.
    ''' </summary>
    Private Zaehler As New List(Of Xceed.Wpf.Toolkit.IntegerUpDown)

    Public Sub New()
        InitializeComponent()
        For Each wert As Double In Geldwerte
            Dim beschriftung As New TextBlock With {.Text = FormatBetrag(wert) & " " & My.Settings.Waehrung, .FontSize = 14, .VerticalAlignment = VerticalAlignment.Center}
            Dim anzahl As New Xceed.Wpf.Toolkit.IntegerUpDown With {.Minimum = 0, .Value = 0, .Margin = New Thickness(0, 2, 0, 2)}
            Grid_Werte.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
            ' Zaehler.Count before the Add is this value's row, so the first value goes in row 0.
            Grid.SetRow(beschriftung, Zaehler.Count)
            Grid.SetRow(anzahl, Zaehler.Count)
            Grid.SetColumn(anzahl, 1)
            Grid_Werte.Children.Add(beschriftung)
            Grid_Werte.Children.Add(anzahl)
            ' Every change recomputes the sum, so Reset triggers Zaehle once for each counter it
            ' sets back.
            AddHandler anzahl.ValueChanged, AddressOf Zaehle
            Zaehler.Add(anzahl)
        Next
        ' This shows the sum of all zeros before any counter changes.
        Zaehle()
    End Sub

    Private Sub Zaehle()
        ' An emptied counter has the Value Nothing, which If(z.Value, 0) counts as 0.
        TextBlock_Summe.Text = "Summe: " & FormatBetrag(Geldsumme(Zaehler.Select(Function(z) If(z.Value, 0)).ToArray)) & " " & My.Settings.Waehrung
    End Sub

    Private Sub Geldzaehler_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub

    Private Sub Button_Reset_Click(sender As Object, e As RoutedEventArgs) Handles Button_Reset.Click
        For Each z As Xceed.Wpf.Toolkit.IntegerUpDown In Zaehler
            z.Value = 0
        Next
    End Sub
End Class
