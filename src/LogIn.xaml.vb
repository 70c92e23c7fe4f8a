Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Interop
Imports System.Data.Odbc
Imports updateSystemDotNet.Controller
Imports Fluent

''' <summary>
''' Login dialog. A successful login sets the logged-in user and closes the dialog with DialogResult
''' True. Any other close asks whether to quit the whole program.
''' </summary>
Public Class LogIn

    ''' <summary>
    ''' True means a close that was not caused by a login. Anmelden sets it to False before closing,
    ''' so the Closing handler skips the quit prompt and runs the deblur animation instead.
    ''' </summary>
    Private validCloseReason As Boolean = True

    ''' <summary>
    ''' Passed to every user lookup and watched for state changes while the window is loaded. It may
    ''' be Nothing, and then the connection indicator is hidden.
    ''' </summary>
    Public GlobalDbConnection As OdbcConnection


    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)
    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (ByVal hWnd As IntPtr, ByRef pMarInset As Margins)

    ''' <summary>
    ''' The field order left, right, top, bottom matches the native DWM MARGINS layout, so the
    ''' structure can be passed by reference to DwmExtendFrameIntoClientArea.
    ''' </summary>
    Private Structure Margins
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer
        Public Sub New(ByVal t As Thickness)
            Left = CInt(t.Left)
            Right = CInt(t.Right)
            Top = CInt(t.Top)
            Bottom = CInt(t.Bottom)
        End Sub
    End Structure

    ''' <summary>
    ''' ExtendGlass needs a native window handle, and that only exists from this point on. An
    ''' earlier call would get a zero handle and do nothing.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub
    ''' <summary>
    ''' A margin of -1 on every side extends the glass frame over the whole client area. Both the
    ''' WPF background and the HWND composition background must be transparent for the glass to
    ''' show. Any failure is swallowed, for example when dwmapi.dll cannot be loaded, and the window
    ''' keeps its normal background.
    ''' </summary>
    Private Sub ExtendGlass()
        Try
            Dim compEnabled As Boolean
            DwmIsCompositionEnabled(compEnabled)
            If compEnabled Then
                Dim hWnd As IntPtr = (New WindowInteropHelper(Me)).Handle
                If hWnd <> IntPtr.Zero Then
                    Me.Background = Brushes.Transparent
                    HwndSource.FromHwnd(hWnd).CompositionTarget.BackgroundColor = Colors.Transparent
                    DwmExtendFrameIntoClientArea(hWnd, New Margins(New Thickness(-1)))
                End If
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Each lookup builds a new UserControl and reads the full user list again. Names are compared
    ''' by upper-casing both sides, so "anna" matches "Anna".
    ''' </summary>
    Private Function ExistsUser(ByVal name As String) As Boolean
        Dim uc As New UserControl(GlobalDbConnection)
        For Each item As Benutzer In uc.getUsers()
            If item.BenutzerName.ToUpper = name.ToUpper Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the first name match. When nothing matches, it returns a Benutzer built from "dummy"
    ''' values rather than Nothing.
    ''' </summary>
    Private Function GetUser(ByVal name As String) As Benutzer
        Dim uc As New UserControl(GlobalDbConnection)
        For Each item As Benutzer In uc.getUsers()
            If item.BenutzerName.ToUpper = name.ToUpper Then Return item
        Next
        Return New Benutzer("dummy", "dummy", "dummy")
    End Function
    ''' <summary>
    ''' The name comparison ignores case, but the password must match exactly, including case.
    ''' </summary>
    Private Function IsPasswordCorrect(ByVal name As String, ByVal password As String) As Boolean
        Dim uc As New UserControl(GlobalDbConnection)
        For Each item As Benutzer In uc.getUsers()
            If item.BenutzerName.ToUpper = name.ToUpper AndAlso item.BenutzerPasswort = password Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' KeyPassLogIn marks a login by key file. The logout watcher starts only for such a login, and
    ''' only when the KeyPassLogOut setting is on.
    ''' </summary>
    Private Sub Anmelden(ByVal username As String, Optional ByVal KeyPassLogIn As Boolean = False)
        GlobalModule.LoggedInWithKeyPass = KeyPassLogIn
        If KeyPassLogIn And My.Settings.KeyPassLogOut Then MainInstance.KeyPass_LogOutWatcher.Start()
        ' The stored user comes from the list, so the label shows the name with its stored casing,
        ' not as typed.
        GlobalModule.Eingeloggter_Benutzer = GetUser(username)
        GlobalModule.km.Label_User.Text = GlobalModule.Eingeloggter_Benutzer.BenutzerName
        If My.Settings.Km_AutoLock Then GlobalModule.km.Lock(False)

        ' Must be set before Close, so that LogIn_Closing treats this close as a login and not as
        ' a request to quit.
        validCloseReason = False
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Existence is checked first so the two failures get separate messages. A wrong password keeps
    ''' the name and clears only the password. An unknown name clears the password and selects the
    ''' name for retyping.
    ''' </summary>
    Private Sub UeberpruefeZugangsdaten()
        If ExistsUser(TextBox_Username.Text) Then
            If IsPasswordCorrect(TextBox_Username.Text, PasswordBox_Password.Password) Then
                Anmelden(TextBox_Username.Text, False)
            Else
                MessageBox.Show("Das eingegebene Kennwort ist falsch.", "Anmeldung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error)
                PasswordBox_Password.Clear()
                PasswordBox_Password.Focus()
            End If
        Else
            MessageBox.Show("Der eingegebene Benutzername existiert nicht.", "Anmeldung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error)
            PasswordBox_Password.Clear()
            TextBox_Username.SelectAll()
            TextBox_Username.Focus()
        End If
    End Sub


    Private Sub Button_LogIn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_LogIn.Click
        UeberpruefeZugangsdaten()
    End Sub

    ''' <summary>
    ''' Enter in the name field moves focus to the password field, where Enter submits the login.
    ''' </summary>
    Private Sub TextBox_Username_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_Username.KeyDown
        If e.Key = Key.Enter Then
            PasswordBox_Password.Focus()
        End If
    End Sub

    Private Sub PasswordBox_Password_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles PasswordBox_Password.KeyDown
        If e.Key = Key.Enter Then
            UeberpruefeZugangsdaten()
        End If
    End Sub

    ''' <summary>
    ''' Settings are saved before the databases are auto-saved into the working directory. End then
    ''' stops the process at once, so no code after this call runs.
    ''' </summary>
    Private Sub ExitProgram()
        ' The settings hold the next bill number of the file mode (InvoiceCounterControl).
        My.Settings.Save()
        LoadAndSaveDatabases.AutoSaveDatabases(My.Settings.WorkingDirectory)
        MainInstance.ni.Visible = False
        If apply_update Then
            updController.applyUpdate()
        End If
        End
    End Sub

    ''' <summary>
    ''' Returns False only when PasswordOnExit is on and GetAdminRights refuses. Callers use that
    ''' result to keep the window open.
    ''' </summary>
    Private Function CheckAndExitProgram() As Boolean
        If My.Settings.PasswordOnExit Then
            If GetAdminRights(Me, Nothing, False) Then
                ExitProgram()
                Return True
            Else
                Return False
            End If
        Else
            ExitProgram()
            Return True
        End If
    End Function

    ''' <summary>
    ''' A non-login close asks whether to quit. Answering No, or a refused admin check, cancels the
    ''' close. A login close runs the deblur animation, which undoes the blur started in
    ''' Window_Loaded.
    ''' </summary>
    Private Sub LogIn_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If validCloseReason Then
            If MessageBox.Show("Möchten Sie CheckoutDesk wirklich beenden?", "CheckoutDesk-Anmeldung abbrechen", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                If Not CheckAndExitProgram() Then e.Cancel = True
            Else
                e.Cancel = True
            End If
        Else
            MainInstance.MainDeblurAnim.Begin()
        End If
        timer.Stop()
        ' The handler is removed only when the window really closes, so after a cancelled close
        ' the indicator keeps updating.
        If Not e.Cancel AndAlso GlobalDbConnection IsNot Nothing Then RemoveHandler GlobalDbConnection.StateChange, AddressOf DbConnStateChanged
    End Sub


    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so the tick handler can change controls
    ''' and close the window directly.
    ''' </summary>
    Private WithEvents timer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' After registering the handler, the state overload is called once with the current state, so
    ''' the icon is right before any change event fires.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If GlobalDbConnection Is Nothing Then
            Image_DBConnection.Visibility = Visibility.Collapsed
        Else
            AddHandler GlobalDbConnection.StateChange, AddressOf DbConnStateChanged
            Image_DBConnection.Visibility = Visibility.Visible
            DbConnStateChanged(GlobalDbConnection.State)
        End If
        MainInstance.MainBlurAnim.Begin()

        ' Key files are polled once per second (1000 ms), and only when the KeyPass setting is on.
        If My.Settings.KeyPass Then
            Image_KeyPass.Visibility = Visibility.Visible
            timer.Interval = 1000
            timer.Start()
        Else
            Image_KeyPass.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Checks every drive root for keypass.cdkp. The file's entire text is used as the user name,
    ''' and if that user exists, login happens without a password. Errors such as a drive that is
    ''' not ready are swallowed, and the next tick tries again.
    ''' </summary>
    Private Sub timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer.Tick
        Try
            For Each drive As IO.DriveInfo In IO.DriveInfo.GetDrives()
                If My.Computer.FileSystem.FileExists(drive.Name + "keypass.cdkp") Then
                    Dim key As String
                    key = My.Computer.FileSystem.ReadAllText(drive.Name + "keypass.cdkp")
                    If ExistsUser(key) Then
                        Anmelden(key, True)
                    End If
                End If
            Next drive
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button_ScreenOff_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_ScreenOff.Click
        TurnMonitorOff.MonitorAusschalten()
    End Sub

    Private Sub Button_Exit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Exit.Click
        CheckAndExitProgram()
    End Sub

    ''' <summary>
    ''' Any state other than Open, such as Closed or Broken, shows the failure icon and the
    ''' reconnect button.
    ''' </summary>
    Private Sub DbConnStateChanged(ByVal state As ConnectionState)
        If state = ConnectionState.Open Then
            Button_ReconnectDb.Visibility = Windows.Visibility.Collapsed
            Image_DBConnection.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CheckoutDesk;component/Images/Daten/database-ok.png"))
            Image_DBConnection.ToolTip = "Datenbankverbindung aktiv."
        Else
            Button_ReconnectDb.Visibility = Windows.Visibility.Visible
            Image_DBConnection.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CheckoutDesk;component/Images/Daten/database-fail.png"))
            Image_DBConnection.ToolTip = "Keine Verbindung zum Datenbankserver."
        End If
    End Sub

    ''' <summary>
    ''' This overload is the StateChange handler. It passes the new state to the overload above.
    ''' </summary>
    Private Sub DbConnStateChanged(ByVal sender As Object, ByVal e As System.Data.StateChangeEventArgs)
        DbConnStateChanged(e.CurrentState)
    End Sub

    ''' <summary>
    ''' NeuVerbinden receives the shared connection. If it changes the connection's state, the
    ''' StateChange handler updates the indicator.
    ''' </summary>
    Private Sub Button_ReconnectDb_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_ReconnectDb.Click
        NeuVerbinden(Me, GlobalDbConnection)
    End Sub
End Class
