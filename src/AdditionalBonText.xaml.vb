Imports System.Windows

''' <summary>
''' Interaction logic for AdditionalBonText.xaml
''' </summary>
Partial Public Class AdditionalBonText
    Inherits System.Windows.Window

    Public Sub New(ByVal text As String)

        ' Dieser Aufruf ist zur Designerunterstützung erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.TextBox_Text.Text = text

    End Sub

    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click

        ' Two line breaks before and after set the text apart on the receipt.
        MainInstance.additionalText = vbCrLf & vbCrLf & Me.TextBox_Text.Text & vbCrLf & vbCrLf
        ' Keeps the text as typed, without that padding.
        MainInstance.additionalText_original = Me.TextBox_Text.Text
        Me.DialogResult = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Cancel leaves both MainInstance values unchanged.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
