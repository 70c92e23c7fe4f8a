Imports System.Windows

Public Class Warning

    ''' <summary>
    ''' Meant for ShowDialog: OK returns True and cancel returns False through DialogResult.
    ''' </summary>
    Sub New(product As Produkt)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        TextBlock_Descr.Text = product.Beschr

    End Sub

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        DialogResult = True
        Close()
    End Sub

    Private Sub Button_Abort_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abort.Click
        DialogResult = False
        Close()
    End Sub
End Class
