''' <summary>
''' Two buttons on this window both lead to a non-modal Feedback window owned by this one. The
''' develop button first shows a German information message listing the kinds of help sought. Only
''' after that message is dismissed does it open the same Feedback window.
''' </summary>
Public Class Contribute


    Private Sub Button_Feedback_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Feedback.Click
        Dim dlg As New Feedback
        ' Making this window the Owner keeps the Feedback window above it in WPF and closes it
        ' along with this window. Show returns at once, so both windows stay usable.
        dlg.Owner = Me
        dlg.Show()
    End Sub

    Private Sub Button_Develop_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Develop.Click
        MessageBox.Show("Vielen Dank, dass Sie das kostenfreie Projekt CheckoutDesk voranbringen möchten!" _
                        & vbNewLine & "Folgende Unterstützung suchen wir:" _
                        & vbNewLine _
                        & vbNewLine & "PROGRAMMIERER - Einbringung neuer Ideen und Überarbeitung des Quelltextes, in Hinsicht auf Verbesserungen sowie langfristige Projekte wie integration 'echter Datenbanken', Mehrsprachigkeit und Entwicklung einer CheckoutDesk-App für Mobilgeräte. Diese großen Projekte sind für unser kleines Entwicklerteam nicht mehr zu stemmen." _
                        & vbNewLine & "GRAFIKER/DESIGNER - Ideen und Konzepte, u.a. zur Verbesserung der Nutzbarkeit auf Touchscreens; Überarbeitung bzw. zeitgemäße Neugestaltung etc." _
                        & vbNewLine & "HARDWARESPONSOR - Um CheckoutDesk mit möglichst viel Kassenhardware kompatibel zu machen, benötigen wir diese Exemplare am besten direkt vor uns. Gerne auch nur für die Zeit der Entwicklung geliehen." _
                        & vbNewLine & "INITIATIVBEWERBUNG - Auch weitere Hilfe, die nicht oben genannt wurde und für das CheckoutDesk Projekt nützlich sein könnte, nehmen wir dankend an." _
                        & vbNewLine _
                       & vbNewLine & "Schreiben Sie uns bei Interesse einfach. Alles weitere können wir persönlich klären. Wir freuen uns auf Ihre Mithilfe!", _
                        "An der Entwicklung beteiligen", MessageBoxButton.OK, MessageBoxImage.Information)

        ' MessageBox.Show blocks until OK is pressed, so the Feedback window appears only after
        ' the message is closed.
        Dim dlg As New Feedback
        dlg.Owner = Me
        dlg.Show()
    End Sub
End Class
