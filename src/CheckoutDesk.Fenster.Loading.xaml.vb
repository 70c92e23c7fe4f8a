''' <summary>
''' A wait window showing a message, which another thread can close through its dispatcher.
''' </summary>
Public Class Loading

    Public Sub New(ByVal text As String, Optional ByVal title As String = "Bitte warten ...")

        InitializeComponent()
        Me.Title = title
        TextBlock_Main.Text = text
    End Sub

    Public Sub CloseMeFromOtherThread()
        ' Invoke runs Close on the window's own thread and blocks the caller until it has run.
        Me.Dispatcher.Invoke(Sub() Me.Close())
    End Sub
End Class
