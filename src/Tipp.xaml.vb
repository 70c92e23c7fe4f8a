''' <summary>Shows tips on using CheckoutDesk, starting with a random one.</summary>
Public Class Tipp
    ''' <summary>
    ''' The order of this array sets which tip the back and next buttons show next.
    ''' </summary>
    Private Shared ReadOnly Tipps As String() = {
        "Mit F1 öffnen Sie das Handbuch.",
        "F5 startet das Bezahlen der aktuellen Rechnung, F6 zeigt die offenen Rechnungen zum Wechseln.",
        "F2 entfernt das zuletzt eingegebene Produkt, F3 die markierten und F4 alle Produkte der Rechnung.",
        "Mit F7 sperren Sie die Kasse, bis sich wieder ein Benutzer anmeldet.",
        "F9 erstellt einen neuen Gutschein, F11 öffnet die Retoure.",
        "Halten Sie beim Hinzufügen eines Produkts die Umschalttaste gedrückt, erhält es eine eigene Zeile auf der Rechnung, auch wenn es dort schon steht.",
        "Ist die Überwachung der Zwischenablage eingeschaltet, übernimmt CheckoutDesk jeden kopierten Text als Eingabe, zum Beispiel von einem Barcodescanner.",
        "Mit einem KeyPass auf einem USB-Stick melden Sie sich an, indem Sie den Stick einstecken.",
        "Beginnt die Beschreibung eines Produkts mit einem Ausrufezeichen, muss sein Verkauf bestätigt werden.",
        "Der Geldzähler unter Extras zählt Scheine und Münzen der Kasse zu einer Summe zusammen.",
        "Der Tagesabschluss zeigt die Einnahmen des Tages je Zahlungsart und beginnt die Zählung neu."}
    ''' <summary>
    ''' Random.Next(n) gives 0 up to n-1, so the start index is always a valid one.
    ''' </summary>
    Private nummer As Integer = New Random().Next(Tipps.Length)

    Private Sub Zeige(schritt As Integer)
        ' Adding Tipps.Length keeps the dividend from going negative, because VB's Mod takes the
        ' sign of the dividend. With 11 tips, starting at 0 with a step of -1 gives (0-1+11) Mod
        ' 11 = 10, the last tip. Starting at 10 with a step of +1 gives (10+1+11) Mod 11 = 0, the
        ' first tip.
        nummer = (nummer + schritt + Tipps.Length) Mod Tipps.Length
        TextBlock_Tipp.Text = Tipps(nummer)
    End Sub

    Private Sub Tipp_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A step of 0 shows the randomly chosen starting tip without moving.
        Zeige(0)
    End Sub

    Private Sub Button_Zurueck_Click(sender As Object, e As RoutedEventArgs) Handles Button_Zurueck.Click
        Zeige(-1)
    End Sub

    Private Sub Button_Weiter_Click(sender As Object, e As RoutedEventArgs) Handles Button_Weiter.Click
        Zeige(1)
    End Sub

    Private Sub Button_Schliessen_Click(sender As Object, e As RoutedEventArgs) Handles Button_Schliessen.Click
        Close()
    End Sub
End Class
