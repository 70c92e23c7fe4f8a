' Builds a button control that shows a name, a price and an optional picture. The constructor
' fills these visual parts. Four handlers re-raise the inner MainButton's click and mouse events
' as the control's own events, with the control itself as sender, so listeners can read _ID, _Name
' and _PictPath from it.
Imports System.Windows.Media.Imaging
Partial Public Class SGButton
#Region "Vars"
    Public _ID As String
    Public _Name As String
    Public _PictPath As String
#End Region

#Region "Events"

    Public Event MainBtnClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    Public Event MainBtnUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    Public Event MainBtnDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    Public Event MainBtnMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)


#End Region


#Region "Events werben geroutet weiter"
    
    Private Sub MainButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MainButton.Click
        ' The sender is replaced with Me so handlers get this control rather than the inner
        ' button.
        RaiseEvent MainBtnClick(Me, e)
    End Sub

    Private Sub MainButton_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles MainButton.MouseDown
        RaiseEvent MainBtnDown(Me, e)
    End Sub

    Private Sub MainButton_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles MainButton.MouseUp
        RaiseEvent MainBtnUp(Me, e)

    End Sub

    Private Sub MainButton_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles MainButton.MouseMove
        RaiseEvent MainBtnMove(Me, e)
    End Sub

#End Region

    Public Sub New(ID As String, Name As String, PicturePath As String, price As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _ID = ID
        _Name = Name
        _PictPath = PicturePath
        ' An empty path or this listed path hides the image instead of trying to load it.
        If PicturePath = "" Or PicturePath = "Images\Daten\none.png" Then
            ImagePic.Visibility = Windows.Visibility.Collapsed
        Else
            ' Any exception while building the Uri, for example from a relative or malformed path,
            ' or while creating the BitmapImage is caught, and the image is hidden instead of
            ' construction failing.
            Try
                ImagePic.Source = New BitmapImage(New Uri(PicturePath))
            Catch ex As Exception
                ImagePic.Visibility = Windows.Visibility.Collapsed
            End Try
        End If
        TextBlockName.Text = Name
        TextBlockPrice.Text = price

    End Sub
End Class
