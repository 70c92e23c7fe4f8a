' A WPF control that shows a name and passes the click and mouse events of its inner MainButton on
' as its own events, with the control as sender, so listeners can read _Name to tell instances
' apart.
Imports System.Windows
Imports System.Windows.Input

Public Class TUButton
    Public _Name As String = ""
    Public Sub New(ByVal name As String)
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        ' Must follow InitializeComponent, which creates TextBlockName.
        TextBlockName.Text = name
        _Name = name
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Public Event MainBtnClick(sender As Object, e As RoutedEventArgs)
    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs) Handles MainButton.Click
        ' Me replaces the inner button as sender, and the event arguments pass through unchanged.
        RaiseEvent MainBtnClick(Me, e)
    End Sub
    Public Event MainBtnDown(sender As Object, e As MouseButtonEventArgs)
    Private Sub MainButton_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles MainButton.MouseDown
        RaiseEvent MainBtnDown(Me, e)
    End Sub
    Public Event MainBtnUp(sender As Object, e As MouseButtonEventArgs)
    Private Sub MainButton_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles MainButton.MouseUp
        RaiseEvent MainBtnUp(Me, e)
    End Sub
    Public Event MainBtnMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
    ''' <summary>
    ''' Follows the same forwarding pattern as the click, down and up handlers.
    ''' </summary>
    Private Sub MainButton_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles MainButton.MouseMove
        RaiseEvent MainBtnMove(Me, e)
    End Sub
End Class
