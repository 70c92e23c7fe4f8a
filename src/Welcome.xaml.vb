' Runs a first-start dialog in a tab control. Ticking CheckBox1 enables ButtonNext1, which moves
' to the second tab. Button2 records acceptance in the user settings and closes the window.
' ButtonExit2 ends the whole program. On load the window strips its system menu, which removes the
' title-bar close button.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop


Public Class Welcome

    ''' <summary>
    ''' &amp;HFFFFFFF0 is -16 as an Integer, the Win32 index for a window's style.
    ''' </summary>
    Private Const GWL_STYLE As Integer = &HFFFFFFF0
    ''' <summary>
    ''' Bit 19 is &amp;H80000, the Win32 WS_SYSMENU style bit.
    ''' </summary>
    Private Const WS_SYSMENU As Integer = 1 << 19

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Private Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer,
                                          ByVal dwNewLong As Integer) As Integer
    End Function

    ''' <summary>
    ''' The native handle exists only once the window has been created, so the style is changed here
    ''' and not in the constructor.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim interopHwnd As New WindowInteropHelper(Me)
        Dim hWnd As IntPtr = interopHwnd.Handle
        Dim nStyle As Integer = GetWindowLong(hWnd, GWL_STYLE)
        Dim newStyle As Integer = nStyle And Not WS_SYSMENU
        SetWindowLong(hWnd, GWL_STYLE, newStyle)
    End Sub


    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' End stops the process at once, so read_license is never set or saved.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExit2.Click
        End
    End Sub

    Private Sub ButtonNext1_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNext1.Click
        TabControl1.SelectedIndex = 1
    End Sub

    Private Sub CheckBox1_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Checked
        ButtonNext1.IsEnabled = True
    End Sub

    Private Sub CheckBox1_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Unchecked
        ButtonNext1.IsEnabled = False
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        My.Settings.read_license = True
        ' Without Save, the flag would not outlast the current run.
        My.Settings.Save()
        Close()
    End Sub
End Class
