' A dialog with an on-screen keyboard that edits one text box and hands its text back when
' confirmed. Many key buttons share one handler that inserts their caption in upper or lower case
' according to big_font, which Button55 toggles. Other buttons delete one character, clear the
' text, or show and hide the keyboard group. OK or Enter stores the text in
' AdvancedInputBox_Result and sets DialogResult True, while Cancel sets it False. Once the window
' handle exists, the whole client area becomes DWM glass if composition is on.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media

Public Class AdvancedInputBox

    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)
    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (hWnd As IntPtr, ByRef pMarInset As Margins)

    ''' <summary>
    ''' Field order Left, Right, Top, Bottom matches the native margins layout the DWM call reads.
    ''' The Thickness doubles are converted to Integer.
    ''' </summary>
    Private Structure Margins
        Sub New(t As Thickness)
            Left = t.Left
            Right = t.Right
            Top = t.Top
            Bottom = t.Bottom
        End Sub

        Public Left As Integer, Right As Integer, Top As Integer, Bottom As Integer
    End Structure

    ''' <summary>
    ''' The window handle only exists from this point on, so glass cannot be applied earlier.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub

    Private Sub ExtendGlass()
        Try
            Dim b As Boolean
            DwmIsCompositionEnabled(b)
            If b Then
                ' A Thickness of -1 gives negative margins, which extend the glass over the entire
                ' client area. Both the WPF background and the HWND composition background must be
                ' transparent, or they paint over the glass.
                Dim hWnd As IntPtr = New WindowInteropHelper(Me).Handle
                If hWnd <> IntPtr.Zero Then
                    Background = Brushes.Transparent
                    HwndSource.FromHwnd(hWnd).CompositionTarget.BackgroundColor = Colors.Transparent
                    DwmExtendFrameIntoClientArea(hWnd, New Margins(New Thickness(-1)))
                End If
            End If
        Catch
            'ignore, no dwm support
        End Try
    End Sub

    ''' <summary>
    ''' Starts True, so keys insert upper case until Button55 switches it.
    ''' </summary>
    Dim big_font As Boolean = True

    Private Sub Buttons_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click, Button47.Click, Button44.Click, Button45.Click, Button46.Click, Button48.Click, Button4.Click, Button49.Click, Button43.Click, Button40.Click, Button41.Click, Button42.Click, Button36.Click, Button37.Click, Button38.Click, Button33.Click, Button34.Click, Button35.Click, Button32.Click, Button5.Click, Button50.Click, Button51.Click, Button52.Click, Button53.Click, Button6.Click, Button7.Click, Button8.Click, Button9.Click, Button11.Click, Button12.Click, Button13.Click, Button14.Click, Button16.Click, Button17.Click, Button18.Click, Button19.Click, Button10.Click, Button20.Click, Button21.Click, Button22.Click, Button23.Click, Button15.Click, Button24.Click, Button25.Click, Button26.Click, Button27.Click, Button39.Click, Button28.Click, Button29.Click, Button30.Click, Button31.Click
        Dim b As Button = sender
        If big_font Then
            ' Setting SelectedText replaces any selection with the caption, so typing over
            ' selected text overwrites it.
            Me.TextBox_Eingabe.SelectedText = b.Content.ToString.ToUpper
        Else
            Me.TextBox_Eingabe.SelectedText = b.Content.ToString.ToLower
        End If
        Me.TextBox_Eingabe.Focus()
        ' Moves the caret to one past the selection start, which is just after a single inserted
        ' character.
        Me.TextBox_Eingabe.Select(Me.TextBox_Eingabe.SelectionStart + 1, 0)
    End Sub

    Private Sub Button55_Click(sender As Object, e As RoutedEventArgs) Handles Button55.Click
        ' The caption names the mode the next click switches to: it reads "Klein" while upper case
        ' is active.
        If Button55.Content = "Groß" Then
            Button55.Content = "Klein"
            big_font = True
        Else
            Button55.Content = "Groß"
            big_font = False
        End If
    End Sub

    Private Sub Button54_Click(sender As Object, e As RoutedEventArgs) Handles Button54.Click
        Try        'löscht zeichen
            Dim intIndex As Integer = Me.TextBox_Eingabe.SelectionStart
            ' Removes the character before the caret. With the caret at 0 the index is -1, Remove
            ' throws, and the catch leaves the text unchanged.
            TextBox_Eingabe.Text = TextBox_Eingabe.Text.Remove(Me.TextBox_Eingabe.SelectionStart - 1, 1)
            Me.TextBox_Eingabe.SelectionStart = intIndex - 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles Button_Cancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        Me.DialogResult = True
        AdvancedInputBox_Result = Me.TextBox_Eingabe.Text
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        'löscht alles
        Me.TextBox_Eingabe.Text = ""
    End Sub

    Private Sub TextBox_Eingabe_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Eingabe.KeyDown
        ' Enter confirms exactly like the OK button.
        If e.Key = Key.Enter Then
            Me.DialogResult = True
            AdvancedInputBox_Result = Me.TextBox_Eingabe.Text
            Me.Close()
        End If
    End Sub


    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        'zeigt bssonderzeichen an
        If Me.Height = 458 Then
            Me.Height = 221
            Me.GroupBox_Keyboard.Visibility = Windows.Visibility.Collapsed
        Else
            Me.Height = 458
            Me.GroupBox_Keyboard.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Selecting all on load means the first key press replaces any preset text instead of
    ''' appending to it.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        'alles markieren
        TextBox_Eingabe.SelectAll()
    End Sub
End Class
