' Edits the registration values stored under HKCU\Software\CheckoutDesk. On load, the two text
' lines and the Registration flag are read back into the controls, and any failure is ignored.
' Clicking Button1 either reveals CheckBox2 or saves and closes. With CheckBox1 checked, both text
' boxes must be filled, and they are stored with Registration "True". With CheckBox1 unchecked,
' "False" and blank lines are stored. Either way CheckBox2 is saved as Private.
Partial Public Class RegConfigNew


    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        ' VB's And evaluates both keys. Holding Shift with Caps Lock on only shows the hidden
        ' checkbox, and nothing is saved on that click.
        If My.Computer.Keyboard.CapsLock And My.Computer.Keyboard.ShiftKeyDown Then
            CheckBox2.Visibility = System.Windows.Visibility.Visible
        Else
            If CheckBox1.IsChecked = True Then
                If TextBox1.Text = "" Or TextBox2.Text = "" Then
                    System.Windows.MessageBox.Show("Bitte füllen Sie die Felder aus.", "Fehlende Eingaben", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                Else
                    ' CreateSubKey opens the key if it already exists and creates it otherwise.
                    Dim regkey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")
                    ' The flag is stored as the string "True" or "False", which CBool in
                    ' Window_Loaded converts back.
                    regkey.SetValue("Registration", "True")
                    regkey.SetValue("Line1", TextBox1.Text)
                    regkey.SetValue("Line2", TextBox2.Text)
                    regkey.SetValue("Private", CBool(CheckBox2.IsChecked))
                    Me.Close()
                End If
            Else
                Dim regkey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")
                regkey.SetValue("Registration", "False")
                regkey.SetValue("Line1", "")
                regkey.SetValue("Line2", "")
                regkey.SetValue("Private", CBool(CheckBox2.IsChecked))
                Me.Close()
            End If
        End If
    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Dim regkey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")
            ' GetValue returns Nothing for a missing name, so ToString throws. The empty Catch
            ' then skips the remaining reads.
            TextBox1.Text = regkey.GetValue("Line1").ToString
            TextBox2.Text = regkey.GetValue("Line2").ToString
            CheckBox1.IsChecked = CBool(regkey.GetValue("Registration"))
        Catch ex As Exception

        End Try
    End Sub
End Class
