' Shows bill lines grouped by bill in a window that can be pinned on top, placed borderless on a
' chosen screen at start, or switched to full screen. Loaded binds the shared item list and groups
' it, and Aktualisiere rebinds and refreshes it. Ticking a line as done writes the bill back and
' has the main window rebuild the list. Closing only hides the window, so the same instance can be
' shown again.
Imports Xceed.Wpf.Toolkit
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Public Class Rechnungsuebersicht
    ''' <summary>
    ''' True once the window has been placed on a screen at start; it is passed to every full-screen
    ''' toggle.
    ''' </summary>
    Dim locked As Boolean = False
    Public window_closed As Boolean = False

    Private Sub Rechnungsuebersicht_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub Rechnungsuebersicht_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Input.Key.F2 Then
            toggleFullscreen(Me, locked)
        End If
    End Sub


    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ListView_R.ItemsSource = RechnungsuebersichtItems
        Column_Price.Text = "Preis " & My.Settings.Waehrung

        ' Grouping by RID puts all lines of one bill under one group in the list.
        Dim view As CollectionView = CType(CollectionViewSource.GetDefaultView(ListView_R.ItemsSource), CollectionView)
        Dim groupDescription As New PropertyGroupDescription("RID")
        view.GroupDescriptions.Add(groupDescription)

        Dim screenIndex As Integer = My.Settings.RU_Auto_Screen
        If My.Settings.RU_Autostart And IsvalidScreenIndex(screenIndex) Then
            Me.WindowStyle = System.Windows.WindowStyle.None
            ' The window is moved 2 pixels past the screen's left and top edges and made 2 pixels
            ' larger. For a screen at X 1920, Y 0 of 1280 by 1024, it spans 1918 to 3200 across
            ' and -2 to 1024 down.
            Me.Left = Forms.Screen.AllScreens(screenIndex).Bounds.X - 2
            Me.Top = Forms.Screen.AllScreens(screenIndex).Bounds.Y - 2
            Me.Height = Forms.Screen.AllScreens(screenIndex).Bounds.Height + 2
            Me.Width = Forms.Screen.AllScreens(screenIndex).Bounds.Width + 2
            Me.ResizeMode = Windows.ResizeMode.NoResize
            locked = True
        End If

        If My.Settings.RU_Info = "" Then
            TextBlock_Info.Visibility = Windows.Visibility.Collapsed
        Else
            TextBlock_Info.Visibility = Windows.Visibility.Visible
            TextBlock_Info.Text = My.Settings.RU_Info
        End If
    End Sub

    ''' <summary>
    ''' Mode 1 treats the stored list as banned ids, mode 2 treats it as allowed ids, and any other
    ''' mode bans nothing. In mode 2, an id missing from a list of A and B is banned, but with an
    ''' empty list every id is allowed.
    ''' </summary>
    Function IsProductForbidden(ByVal id As String) As Boolean
        If My.Settings.RU_LockProductsMode = 1 Then
            For Each t As String In LoadList(My.Settings.RU_LockedProducts)
                If t = id Then
                    Return True
                End If
            Next
            Return False
        ElseIf My.Settings.RU_LockProductsMode = 2 Then
            Dim allowed As List(Of String) = LoadList(My.Settings.RU_LockedProducts)
            For Each t As String In allowed
                If t = id Then
                    Return False
                End If
            Next
            Return allowed.Count > 0
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' This runs from the Erledigt checkbox: the line is marked done on its bill, which is stored,
    ''' and the main window rebuilds the list, where only items not yet done are listed.
    ''' </summary>
    Private Sub AktualisiereSelf(sender As Object, e As RoutedEventArgs)
        Dim item As RechnungsuebersichtItem = CType(sender, FrameworkElement).DataContext
        Dim bc As New BillControl(MainInstance.GlobalDbConnection)
        ' The current bill is the main window's own object, so the mark is made there.
        Dim r As Rechnung = MainInstance.currentRechnung
        ' With no current bill, or one with another RID, the bill is loaded from the database
        ' instead.
        If r Is Nothing OrElse r.RID <> item.RID Then r = bc.getBill(item.RID)
        GetUnerledigtProductOnBill(item.ID, r).Erledigt = True
        bc.updateBill(r.RID, r)
        MainInstance.AktualisiereRechnung()
    End Sub

    Public Sub Aktualisiere()
        ListView_R.ItemsSource = RechnungsuebersichtItems
        Dim view As CollectionView = CType(CollectionViewSource.GetDefaultView(ListView_R.ItemsSource), CollectionView)
        ' Refresh makes the view read the list again, so changes the list did not announce still
        ' show.
        view.Refresh()
    End Sub

    Private Sub btnVordergrund_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnVordergrund.Click
        ' The button's checked state is set along with Topmost so that the two match.
        If Me.Topmost = False Then
            Me.Topmost = True
            btnVordergrund.IsChecked = True

        Else
            Me.Topmost = False
            btnVordergrund.IsChecked = False
        End If
    End Sub

    Private Sub btnFullscreen_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnFullscreen.Click
        toggleFullscreen(Me, locked)
    End Sub
End Class
