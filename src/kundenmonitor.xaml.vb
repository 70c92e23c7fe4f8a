' Runs a customer-facing display window that shows a clock, optional info text, a lock overlay and
' a looping screensaver video after idle time. A one-second clock timer refreshes the date and
' time label. When enabled, the screensaver timer is armed on load and fires once; that tick fades
' the video in and plays it, and MediaEnded keeps it looping. ResetScreensaver re-arms the
' countdown and fades the video out. Closing sets window_closed so that a pending tick plays
' nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms

Public Class Kundenmonitor
    Dim WithEvents clock As New Timer
    Public WithEvents screensaver As New Timer
    ''' <summary>
    ''' Passed to toggleFullscreen; set True only when Loaded places the window on the configured
    ''' screen.
    ''' </summary>
    Dim locked As Boolean = False
    Public islocked As Boolean = False
    Public window_closed As Boolean = False
    Public FadeInAnim As Animation.Storyboard
    Public FadeOutAnim As Animation.Storyboard
    ''' <summary>
    ''' True shows the overlay with the configured text and sets the main menu item to "Entsperren";
    ''' False hides the overlay. islocked mirrors the state.
    ''' </summary>
    Public Sub Lock(ByVal LockOrUnlock As Boolean)
        If LockOrUnlock Then
            MainInstance.buttonKMLock.Header = "Entsperren"
            Grid_Lock.Visibility = Windows.Visibility.Visible
            Label_Lock.Content = My.Settings.Km_LockText
            islocked = True
        Else
            MainInstance.buttonKMLock.Header = "Sperren"
            Grid_Lock.Visibility = Windows.Visibility.Hidden
            islocked = False
        End If
    End Sub
    Public Sub ResetScreensaver()
        ' Stopping before starting restarts the full interval, so each call postpones the
        ' screensaver.
        screensaver.Stop()
        If My.Settings.Km_BS_Active Then screensaver.Start()
        If FadeOutAnim IsNot Nothing Then
            FadeOutAnim.Begin()
        End If
        MediaElement_Screensaver.Stop()
    End Sub

    Private Sub clock_Tick(sender As Object, e As EventArgs) Handles clock.Tick

        AktualisiereUhrzeit()

    End Sub

    Private Sub AktualisiereUhrzeit()

        ' Day 5, month 3 and hour 9 become "05.03." and "09:"; the year is not padded. LocalTime
        ' is read once per part, so the parts can straddle a second boundary.
        Label_DateTime.Text = Format(My.Computer.Clock.LocalTime.Day, "00") & "." & Format(My.Computer.Clock.LocalTime.Month, "00") & "." & My.Computer.Clock.LocalTime.Year.ToString & " - " & Format(My.Computer.Clock.LocalTime.Hour, "00") & ":" & Format(My.Computer.Clock.LocalTime.Minute, "00") & ":" & Format(My.Computer.Clock.LocalTime.Second, "00")

    End Sub

    Private Sub Kundenmonitor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        MediaElement_Screensaver.Stop()
        clock.Stop()
        window_closed = True
    End Sub

    Private Sub Kundenmonitor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.F2 Then toggleFullscreen(Me, locked)
    End Sub

    Private Sub Kundenmonitor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Milliseconds. The direct call below fills the label before the first tick.
        clock.Interval = 1000
        clock.Enabled = True
        AktualisiereUhrzeit()

        ' TryFindResource gives Nothing for a missing key, which is why the animations are
        ' null-checked before Begin.
        FadeInAnim = TryFindResource("FadeInAnimation")
        FadeOutAnim = TryFindResource("FadeOutAnimation")

        Dim Kunde_Screen_Index As Integer = My.Settings.Km_Auto_Screen
        If My.Settings.Km_AutoStart And IsvalidScreenIndex(Kunde_Screen_Index) Then
            WindowStyle = Windows.WindowStyle.None
            ' Shifts the window 2 px up and left and enlarges it by 2 px, so its edge sits just
            ' past the screen bounds.
            Left = Screen.AllScreens(Kunde_Screen_Index).Bounds.X - 2
            Top = Screen.AllScreens(Kunde_Screen_Index).Bounds.Y - 2
            Height = Screen.AllScreens(Kunde_Screen_Index).Bounds.Height + 2
            Width = Screen.AllScreens(Kunde_Screen_Index).Bounds.Width + 2
            ResizeMode = System.Windows.ResizeMode.NoResize
            locked = True
        End If
        If My.Settings.Km_Info = "" Then
            TextBlock_Info.Visibility = Windows.Visibility.Hidden
        Else
            TextBlock_Info.Visibility = Windows.Visibility.Visible
            TextBlock_Info.Text = My.Settings.Km_Info
        End If
        ' The setting is a percentage: 50 gives 0.5.
        MediaElement_Screensaver.Volume = My.Settings.KM_BS_Volume / 100
        If My.Settings.Km_BS_Active = True Then
            ' Seconds to milliseconds: 30 gives 30000.
            screensaver.Interval = My.Settings.Km_BS_Time * 1000
            MediaElement_Screensaver.Source = New Uri(My.Settings.Km_BS)
            MediaElement_Screensaver.Stop()
            screensaver.Start()
            Grid_Screensaver.Visibility = Windows.Visibility.Visible
        End If
        MainInstance.AktualisiereRechnung()
    End Sub

    Private Sub btnFullscreen_Click(sender As Object, e As RoutedEventArgs) Handles btnFullscreen.Click
        toggleFullscreen(Me, locked)
    End Sub

    Private Sub screensaver_Tick(sender As Object, e As EventArgs) Handles screensaver.Tick
        ' Stopping makes the timer one-shot; only ResetScreensaver arms it again.
        screensaver.Stop()
        If window_closed Then
            Return
        End If
        If FadeInAnim IsNot Nothing Then
            FadeInAnim.Begin()
        End If
        MediaElement_Screensaver.Play()
    End Sub

    Private Sub MediaElement_Screensaver_MediaEnded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MediaElement_Screensaver.MediaEnded
        ' Rewinding and replaying loops the video.
        MediaElement_Screensaver.Position = TimeSpan.Zero
        MediaElement_Screensaver.Play()
    End Sub
End Class
