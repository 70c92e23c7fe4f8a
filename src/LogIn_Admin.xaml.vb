Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Windows.Media.Imaging
Imports System.Windows.Media
Imports System.Data

''' <summary>
''' Accepts a login only for accounts whose rank is "Chef", ending the dialog with DialogResult True
''' on success and False on cancel. The name and password boxes go through ExistsAdmin and then
''' IsPasswordCorrect, and each reloads the user list through GlobalDbConnection. When the KeyPass
''' setting is on, a one-second timer also scans every drive for a keypass.cdkp file whose text
''' names a Chef account. The opener assigns GlobalDbConnection; Loaded subscribes to its
''' StateChange for the status icon, Closing unsubscribes, and ExecuteAnims toggles the blur
''' animations on MainInstance.
''' </summary>
Public Class LogIn_Admin

    ''' <summary>
    ''' When False, Loaded and Closing skip the blur and deblur animations on MainInstance.
    ''' </summary>
    Private ExecuteAnims As Boolean = True
    ''' <summary>
    ''' If still Nothing at Loaded, the status icon is hidden and no StateChange handler is
    ''' attached.
    ''' </summary>
    Public GlobalDbConnection As OdbcConnection

    ''' <summary>
    ''' Matches the native MARGINS layout of four Integers, so the field order Left, Right, Top,
    ''' Bottom must stay as it is for the DWM call.
    ''' </summary>
    Private Structure Margins
        Public Left, Right, Top, Bottom As Integer
        Public Sub New(t As Thickness)
            Left = t.Left
            Right = t.Right
            Top = t.Top
            Bottom = t.Bottom
        End Sub
    End Structure


    ' Import the function from DwmApi.dll
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)

    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (ByVal hWnd As IntPtr, ByRef pMarInset As Margins)

    ''' <summary>
    ''' Glass is applied here rather than in the constructor because the window handle exists only
    ''' once the source is initialized.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub

    ''' <summary>
    ''' Any failure, such as dwmapi.dll being absent, is swallowed so the window keeps its normal
    ''' background.
    ''' </summary>
    Private Sub ExtendGlass()
        Try
            Dim b As Boolean
            DwmIsCompositionEnabled(b)
            If Not b Then Exit Sub

            Dim mainWindowPtr As IntPtr = New System.Windows.Interop.WindowInteropHelper(Me).Handle
            If mainWindowPtr = IntPtr.Zero Then Exit Sub

            ' Both the WPF background and the HwndSource composition target must be transparent,
            ' or the glass area stays painted.
            Me.Background = Brushes.Transparent

            HwndSource.FromHwnd(mainWindowPtr).CompositionTarget.BackgroundColor = Colors.Transparent

            ' A margin of -1 on every side asks DWM to extend the frame over the entire client
            ' area.
            Dim margins As New Margins(New Thickness(-1))
            DwmExtendFrameIntoClientArea(mainWindowPtr, margins)
        Catch
        End Try
    End Sub

    Public Sub New(Optional ByVal _ExecuteAnims As Boolean = True)
        InitializeComponent()
        ExecuteAnims = _ExecuteAnims
    End Sub

    ''' <summary>
    ''' Names are compared case-insensitively via ToUpper, but the rank must equal "Chef" exactly;
    ''' e.g. "admin" matches a user "Admin" ranked "Chef" but not one ranked "chef".
    ''' </summary>
    Private Function ExistsAdmin(ByVal name As String) As Boolean
        Dim c As New UserControl(GlobalDbConnection)
        For Each user As Benutzer In c.getUsers
            If user.BenutzerName.ToUpper = name.ToUpper And user.BenutzerRang = "Chef" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' When no name matches, it returns a Benutzer filled with "dummy" rather than Nothing.
    ''' </summary>
    Private Function GetUser(ByVal name As String) As Benutzer
        Dim c As New UserControl(GlobalDbConnection)
        For Each user As Benutzer In c.getUsers
            If user.BenutzerName.ToUpper = name.ToUpper Then
                Return user
            End If
        Next
        Return New Benutzer("dummy", "dummy", "dummy")
    End Function

    ''' <summary>
    ''' Only the name is case-insensitive, and any user with that name qualifies, so the rank test
    ''' has to come from ExistsAdmin running first.
    ''' </summary>
    Private Function IsPasswordCorrect(ByVal name As String, ByVal password As String) As Boolean
        Dim c As New UserControl(GlobalDbConnection)
        For Each user As Benutzer In c.getUsers
            If user.BenutzerName.ToUpper = name.ToUpper AndAlso user.BenutzerPasswort = password Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The rank check runs before the password check so the two messages can tell an unknown or
    ''' non-Chef name apart from a wrong password.
    ''' </summary>
    Private Sub UeberpruefeZugangsdaten()
        If ExistsAdmin(TextBox_Username.Text) Then
            If IsPasswordCorrect(TextBox_Username.Text, PasswordBox_Password.Password) Then
                DialogResult = True
                Close()
            Else
                MessageBox.Show("Das eingegebene Kennwort ist falsch.", "Anmeldung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error)
                PasswordBox_Password.Clear()
                PasswordBox_Password.Focus()
            End If
        Else
            MessageBox.Show("Der eingegebene Benutzername existiert nicht oder ist kein Chefkonto.", "Anmeldung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error)
            PasswordBox_Password.Clear()
            TextBox_Username.SelectAll()
            TextBox_Username.Focus()
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        UeberpruefeZugangsdaten()
    End Sub

    Private Sub TextBox_Username_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_Username.KeyDown
        If e.Key = Input.Key.Enter Then
            PasswordBox_Password.Focus()
        End If
    End Sub

    Private Sub PasswordBox_Password_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles PasswordBox_Password.KeyDown
        If e.Key = Input.Key.Enter Then
            UeberpruefeZugangsdaten()
        End If
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button2.Click
        DialogResult = False
        Close()
    End Sub

    ''' <summary>
    ''' Runs on every close path (success, cancel or keypass), stopping the scan and detaching the
    ''' handler added in Loaded so the connection no longer references this window.
    ''' </summary>
    Private Sub LogIn_Admin_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If ExecuteAnims Then MainInstance.MainDeblurAnim.Begin()
        timer.Stop()
        If GlobalDbConnection IsNot Nothing Then RemoveHandler GlobalDbConnection.StateChange, AddressOf DbConnStateChanged
    End Sub

    ''' <summary>
    ''' A WinForms timer raises Tick on the UI thread, so the handler can set DialogResult and close
    ''' directly.
    ''' </summary>
    Private WithEvents timer As New Forms.Timer

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If GlobalDbConnection Is Nothing Then
            Image_DBConnection.Visibility = Windows.Visibility.Collapsed
        Else
            AddHandler GlobalDbConnection.StateChange, AddressOf DbConnStateChanged
            Image_DBConnection.Visibility = Windows.Visibility.Visible
            ' Called once with the current state because StateChange fires only on later changes.
            DbConnStateChanged(GlobalDbConnection.State)
        End If

        If ExecuteAnims Then MainInstance.MainBlurAnim.Begin()

        If My.Settings.KeyPass = True Then
            Image_KeyPass.Visibility = Windows.Visibility.Visible
            timer.Interval = 1000
            timer.Start()
        Else
            Image_KeyPass.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' On each tick the file text at every drive root, e.g. "D:\keypass.cdkp", is treated as a
    ''' username and passes when it names a Chef account. Errors from drives that are not ready are
    ''' ignored, and the scan repeats on the next tick.
    ''' </summary>
    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Try
            Dim Laufwerk As IO.DriveInfo
            For Each Laufwerk In IO.DriveInfo.GetDrives
                If My.Computer.FileSystem.FileExists(Laufwerk.Name & "keypass.cdkp") Then
                    Dim pass As String = My.Computer.FileSystem.ReadAllText(Laufwerk.Name & "keypass.cdkp")
                    If ExistsAdmin(pass) = True Then
                        DialogResult = True
                        Close()
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any state other than Open, including Connecting or Broken, shows the failure icon and the
    ''' reconnect button.
    ''' </summary>
    Private Sub DbConnStateChanged(ByVal state As ConnectionState)
        If state = ConnectionState.Open Then
            Button_ReconnectDb.Visibility = Windows.Visibility.Collapsed
            Image_DBConnection.Source = New BitmapImage(New System.Uri("pack://application:,,,/CheckoutDesk;component/Images/Daten/database-ok.png"))
            Image_DBConnection.ToolTip = "Datenbankverbindung aktiv."
        Else
            Button_ReconnectDb.Visibility = Windows.Visibility.Visible
            Image_DBConnection.Source = New BitmapImage(New System.Uri("pack://application:,,,/CheckoutDesk;component/Images/Daten/database-fail.png"))
            Image_DBConnection.ToolTip = "Keine Verbindung zum Datenbankserver."
        End If
    End Sub
    Private Sub DbConnStateChanged(ByVal sender As Object, ByVal e As StateChangeEventArgs)
        DbConnStateChanged(e.CurrentState)
    End Sub

    ''' <summary>
    ''' Hands this window and the connection to NeuVerbinden; the icon then follows any state change
    ''' through StateChange.
    ''' </summary>
    Private Sub Button_ReconnectDb_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_ReconnectDb.Click
        NeuVerbinden(Me, GlobalDbConnection)
    End Sub
End Class
