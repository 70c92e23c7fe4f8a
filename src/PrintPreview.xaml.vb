' Shows a print document in a preview control inside a modal window, and the window's result tells
' the caller whether to print. The caller passes the owner, the document and the page count to the
' constructor. On Loaded the window fills the page list and sets a flag; only after that do the
' zoom and page lists change the preview. Print closes the window with True and Close closes it
' with False.
Imports System.Windows.Forms
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Drawing.Printing

Partial Public Class PrintPreview
    ''' <summary>
    ''' Stays False until Loaded, so selection events raised while the window is still being built
    ''' leave the preview alone.
    ''' </summary>
    Private initialised As Boolean = False
    Private _pages As Integer = 0
    ''' <summary>
    ''' With the default of 0 pages, SetPages adds no items and the page list stays empty.
    ''' </summary>
    Public Sub New(ByVal owner As Window, ByVal document As PrintDocument, Optional ByVal pages As Integer = 0)
        ' This call is required by the designer.
        InitializeComponent()
        Me.Owner = owner
        PrintPreviewControlMain.Document = document
        _pages = pages
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ButtonPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonPrint.Click
        ' Setting DialogResult works only on a window opened with ShowDialog, and the value
        ' becomes that call's return value.
        DialogResult = True
        Close()

    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonClose.Click
        DialogResult = False
        Close()
    End Sub

    Private Sub ComboBoxZoom_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxZoom.SelectionChanged
        If initialised Then
            If Convert.ToString(DirectCast(e.AddedItems(0), ComboBoxItem).Content) = "Auto" Then
                PrintPreviewControlMain.AutoZoom = True
            Else
                PrintPreviewControlMain.AutoZoom = False
                ' The item's text is read as a number, so an item of 0.5 shows the page at half
                ' size.
                PrintPreviewControlMain.Zoom = Convert.ToDouble(DirectCast(e.AddedItems(0), ComboBoxItem).Content)
            End If
        End If
    End Sub
    Private Sub SetPages(ByVal i As Integer)
        ComboBoxPage.Items.Clear()
        For z As Integer = 1 To i
            Dim item As New ComboBoxItem()
            item.Content = z.ToString()
            ComboBoxPage.Items.Add(item)
        Next
        ComboBoxPage.SelectedIndex = 0
    End Sub


    Private Sub ComboBoxPage_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxPage.SelectionChanged
        If initialised Then
            Try
                ' Items are numbered from 1 but StartPage counts from 0, so choosing 3 sets
                ' StartPage to 2; text that fails to convert leaves the page unchanged.
                PrintPreviewControlMain.StartPage = Convert.ToInt32(DirectCast(e.AddedItems(0), ComboBoxItem).Content) - 1
            Catch ex As Exception
            End Try

        End If
    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Set before SetPages, so that selecting the first page there already reaches the preview.
        initialised = True
        SetPages(_pages)
        ' The side panel takes the preview control's colour at full opacity so the two areas
        ' match.
        StackPanelSide.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, PrintPreviewControlMain.BackColor.R, PrintPreviewControlMain.BackColor.G, PrintPreviewControlMain.BackColor.B))
    End Sub
End Class
