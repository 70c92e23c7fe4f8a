''' <summary>
''' Zeigt einen Fehler, den niemand abgefangen hat (Application_DispatcherUnhandledException).
''' </summary>
Public Class ErrorPool

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        Close()
    End Sub
End Class
