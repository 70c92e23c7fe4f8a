''' <summary>
''' Counts down on each Timer1 tick, showing the remaining seconds in Label2, and closes the form at
''' zero.
''' </summary>
Public Class Touchscreen_reinigen
    Dim count As Integer = 15
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        If count = 0 Then
            Me.Close()
        End If
        count -= 1
        Label2.Text = "Noch " & count & " Sekunden."
    End Sub
End Class
