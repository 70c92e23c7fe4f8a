' Handles two application events. An unhandled dispatcher exception shows its message in a modal
' ErrorPool and is marked handled so the application continues. A startup argument OCD, in any
' letter case, calls KassenladeAuswerfen and then ends the process.
Partial Public Class Application
    Inherits System.Windows.Application

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Dim errorWindow As New ErrorPool
        errorWindow.TextBox_Error.Text = e.Exception.Message
        errorWindow.ShowDialog()
        e.Handled = True
    End Sub

    Private Sub Application_Startup(sender As Object, e As System.Windows.StartupEventArgs) Handles Me.Startup
        For Each arg In e.Args
            If arg.ToUpper() = "OCD" Then
                KassenladeAuswerfen()
                End
            End If
        Next
    End Sub
End Class
