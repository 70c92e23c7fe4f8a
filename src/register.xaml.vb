Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Registration window that switches between panels: the start grid leads either to a request form
''' (Grid_Register) sent to the server in WebBrowser1, or to a key check (Grid_Check), whose server
''' reply is read in check_wb_DocumentCompleted and, if accepted, saved by Register.
''' </summary>
Public Class register
    ''' <summary>
    ''' A Windows Forms browser created in code and never placed in the layout; it only fetches the
    ''' key-check reply, and WithEvents lets check_wb_DocumentCompleted receive its
    ''' DocumentCompleted event.
    ''' </summary>
    Public WithEvents check_wb As New System.Windows.Forms.WebBrowser
    ''' <summary>
    ''' Uses reflection to reach the WPF WebBrowser's private COM object and late-bind its Silent
    ''' property to Hide, which controls script error dialogs. If the field is not found or its
    ''' value is Nothing, the method returns without changing anything.
    ''' </summary>
    Public Sub HideScriptErrors(ByVal wb As System.Windows.Controls.WebBrowser, _
       ByVal Hide As Boolean)
        ' Get a reference to the non-public "_axIWebBrowser2" field within the WebBrowser  
        ' control.  
        Dim fiComWebBrowser As System.Reflection.FieldInfo = GetType( _
           System.Windows.Controls.WebBrowser).GetField("_axIWebBrowser2", _
           System.Reflection.BindingFlags.Instance Or _
           System.Reflection.BindingFlags.NonPublic)
        Dim objComWebBrowser As Object
        If fiComWebBrowser Is Nothing Then
            Return
        End If
        ' Get the reference to the internal web browser and hide  
        ' script errors  
        objComWebBrowser = fiComWebBrowser.GetValue(wb)
        If objComWebBrowser Is Nothing Then
            Return
        End If
        objComWebBrowser.GetType.InvokeMember("Silent", _
           System.Reflection.BindingFlags.SetProperty, _
           Nothing, objComWebBrowser, New Object() { Hide })
    End Sub

    ''' <summary>
    ''' Cancelling the close and hiding instead keeps this window instance and its panel state, so
    ''' it can be shown again.
    ''' </summary>
    Private Sub register_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.Hide()
        e.Cancel = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button_Send.Click

        ' Only the company field is tested here; the TextChanged handler already keeps the button
        ' disabled until name, company and e-mail are all non-empty.
        If Me.TextBox_Firma.Text <> "" Then

            Dim serialno As String
            Dim oRandom As Random = New Random()
            ' The serial has the form DDMMYYYY-HHMMSS-NNNNNN from the local clock. The year is not
            ' padded. Next(1, 1000000) yields 1 to 999999, padded to six digits, so 42 becomes
            ' "000042".
            serialno = Format(My.Computer.Clock.LocalTime.Day, "00") & Format(My.Computer.Clock.LocalTime.Month, "00") & My.Computer.Clock.LocalTime.Year & "-" & Format(My.Computer.Clock.LocalTime.Hour, "00") & Format(My.Computer.Clock.LocalTime.Minute, "00") & Format(My.Computer.Clock.LocalTime.Second, "00") & "-" & Format(oRandom.Next(1, 1000000), "000000")


            ' These are saved before navigating, so Window_Loaded can disable Button_Register
            ' again in later sessions even if the request page never loads.
            My.Settings.Send_Regist = True
            My.Settings.Registed_SerialNo = serialno
            My.Settings.Save()

            Button_Register.IsEnabled = False

            ' Form values go straight into the query string. Only "&" in the company and info
            ' fields becomes %26, so it is not read as a parameter separator. Line breaks in info
            ' become " <br> ". line1 combines the name with the e-mail in parentheses.
            WebBrowser1.Navigate("http://licensing.example/public_html/Data/CheckoutDesk/License/register_license.php?key=" & serialno & "&line1=" & Me.TextBox_Name.Text & " (" & Me.TextBox_EMail.Text & ")" & "&line2=" & Me.TextBox_Firma.Text.Replace("&", "%26") & "&name=" & Me.TextBox_Name.Text & "&org=" & Me.TextBox_Firma.Text.Replace("&", "%26") & "&mail=" & Me.TextBox_EMail.Text & "&info=" & Me.TextBox_Info.Text.Replace(Environment.NewLine, " <br> ").Replace("&", "%26"))
            ' Called after Navigate; if the browser's COM object is not yet available,
            ' HideScriptErrors simply returns.
            HideScriptErrors(WebBrowser1, True)
            WebBrowser1.Visibility = Windows.Visibility.Visible
        End If

    End Sub

    ''' <summary>
    ''' One handler for all four boxes. The info box is not required, but editing it also re-runs
    ''' the check. The button is enabled only when name, company and e-mail are all non-empty.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles TextBox_Info.TextChanged, TextBox_EMail.TextChanged, TextBox_Name.TextChanged, TextBox_Firma.TextChanged
        If Me.TextBox_Name.Text = "" Or Me.TextBox_Firma.Text = "" Or Me.TextBox_EMail.Text = "" Then
            Button_Send.IsEnabled = False
        Else
            Button_Send.IsEnabled = True
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button2.Click
        MessageBox.Show("Bitte geben Sie Ihren vollständigen, realen Namen an. Ansonsten wird die Registrierung nicht freigeschaltet.", "Name", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub Button3_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button3.Click
        MessageBox.Show("Geben Sie in diesem Feld Ihren Firmennamen an. Sollte dies nicht zutreffen, geben Sie alternativ Ihre Organisation, Verein oder einen Verwendungszweck wie Schüler, Privatgebrauch, usw. ein.", "Firma / Verwendungszweck", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub Button4_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button4.Click
        MessageBox.Show("Geben Sie eine E-Mail-Adresse ein, unter der Sie ständig erreichbar sind. Wegwerf-Adressen sind NICHT zulässig. Wir behandeln Ihre E-Mail Adresse vertraulich und geben diese NICHT an Dritte weiter. Wir nutzen Ihre Adresse auch NICHT um Ihnen Werbung oder Spam zuzusenden.", "E-Mail", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' Shows the request form in place of the start grid.
    ''' </summary>
    Private Sub Button_Register_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button_Register.Click
        Grid_Start.Visibility = Windows.Visibility.Hidden
        Grid_Register.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Button_CheckLicenseKey_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button_CheckLicenseKey.Click
        Grid_Start.Visibility = Windows.Visibility.Hidden
        Grid_Check.Visibility = Windows.Visibility.Visible
        ' Focus goes to the key box so the user can type at once.
        TextBox_LicenseKey.Focus()
    End Sub

    Private Sub Button_CheckLicenseNow_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button_CheckLicenseNow.Click
        ' The key is appended without changes. Navigate returns at once, and the reply is handled
        ' in check_wb_DocumentCompleted. Meanwhile, the input panel is swapped for the wait panel.
        check_wb.Navigate("http://licensing.example/public_html/Data/CheckoutDesk/License/check_license.php?key=" & Me.TextBox_LicenseKey.Text)
        StackPanel_GridCheck_Input.Visibility = Windows.Visibility.Hidden
        StackPanel_GridCheck_Wait.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub check_wb_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles check_wb.DocumentCompleted
        ' The reply is split only on carriage returns, so every line after the first keeps a
        ' leading line feed. For example, "license ok" CR LF "A" CR LF "B" CR LF "3" gives
        ' "license ok", LF "A", LF "B" and LF "3". The Replace(Chr(10)) calls below remove those
        ' line feeds.
        Dim lines() As String = check_wb.Document.Body.InnerText.Split(ControlChars.Cr)

        ' The status line must match exactly. Any other text, including an error page, falls
        ' through to the connection-problem branch.
        If lines(0) = "license invalid" Then
            RunTextCheckOKHeader.Text = "Der eingegebene Registrierungsschlüssel ist ungültig."
            RunTextCheckOKText.Text = "Bitte überprüfen Sie die Ihre Eingabe und versuchen Sie es erneut. Geben Sie auch Bindestriche ein und achten Sie auf Groß- und Kleinschreibung."
            Image_CheckResultError.Visibility = Windows.Visibility.Visible
            Image_CheckResultOK.Visibility = Windows.Visibility.Hidden
        ElseIf lines(0) = "license expired" Then
            RunTextCheckOKHeader.Text = "Ihr Registrierungsschlüssel wurde zu oft benutzt."
            RunTextCheckOKText.Text = "Bitte kontaktieren Sie uns über das Feedbacksystem, wir schalten Ihnen Ihren Registrierungschlüssel für weitere Aktivierungen frei. Bitte schicken Sie KEINE neue Registrierung ab."

            Image_CheckResultError.Visibility = Windows.Visibility.Visible
            Image_CheckResultOK.Visibility = Windows.Visibility.Hidden
        ElseIf lines(0) = "license ok" Then
            Dim line1 As String = lines(1).Replace(Chr(10), "")
            Dim line2 As String = lines(2).Replace(Chr(10), "")
            RunTextCheckOKHeader.Text = "Vielen Dank, CheckoutDesk wurde erfolgreich registriert."
            RunTextCheckOKText.Text = Chr(13) & Chr(10) & "Ihre Registrierungsdaten lauten:" & Chr(13) & Chr(10) & line1 & Chr(13) & Chr(10) & line2 & Chr(13) & Chr(10) & "Verbleibende Registrierungen: " & lines(3).Replace(Chr(10), "")
            ' The data is saved before the result panel becomes visible.
            Register(line1, line2)
            Image_CheckResultError.Visibility = Windows.Visibility.Hidden
            Image_CheckResultOK.Visibility = Windows.Visibility.Visible
        Else
            RunTextCheckOKHeader.Text = "Es besteht ein Problem mit der Verbindung zum Registrierungsserver."
            RunTextCheckOKText.Text = "Stellen Sie sicher, dass Sie mit dem Internet verbunden sind und versuchen Sie es später erneut."
            Image_CheckResultError.Visibility = Windows.Visibility.Visible
            Image_CheckResultOK.Visibility = Windows.Visibility.Hidden
        End If
        ' Every branch ends here, replacing the check grid with the result grid.
        Grid_Check.Visibility = Windows.Visibility.Hidden
        Grid_CheckResult.Visibility = Windows.Visibility.Visible

    End Sub

    ''' <summary>
    ''' CreateSubKey opens the key under the current user's Software hive, or creates it if it is
    ''' missing. It stores a Registration flag and both text lines, then calls
    ''' MainInstance.CheckRegistration.
    ''' </summary>
    Public Sub Register(line1 As String, line2 As String)

        Dim objXMLSetting As RegistryKey
        objXMLSetting = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CheckoutDesk")

        objXMLSetting.SetValue("Registration", True)
        objXMLSetting.SetValue("Line1", line1)
        objXMLSetting.SetValue("Line2", line2)

        MainInstance.CheckRegistration()

    End Sub

    ''' <summary>
    ''' The start grid is restored before Close, which the Closing handler turns into Hide, so a
    ''' re-shown window opens on the start panel.
    ''' </summary>
    Private Sub Button_CheckLicenseResultOK_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button_CheckLicenseResultOK.Click
        Grid_Start.Visibility = Windows.Visibility.Visible
        Grid_CheckResult.Visibility = Windows.Visibility.Hidden
        Me.Close()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Once a request has been sent, a new request stays blocked in later sessions.
        If My.Settings.Send_Regist = True Then
            Button_Register.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Back button of the request form, returning to the start grid.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As Windows.RoutedEventArgs) Handles Button1.Click
        Grid_Start.Visibility = Windows.Visibility.Visible
        Grid_Register.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Leaves the check panel without contacting the server.
    ''' </summary>
    Private Sub Button_CheckLicenseAbort_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button_CheckLicenseAbort.Click
        Grid_Start.Visibility = Windows.Visibility.Visible
        Grid_Check.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub TextBox_LicenseKey_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles TextBox_LicenseKey.TextChanged
        ' The check button is enabled only while a key has been entered.
        If Me.TextBox_LicenseKey.Text = "" Then
            Button_CheckLicenseNow.IsEnabled = False
        Else
            Button_CheckLicenseNow.IsEnabled = True
        End If
    End Sub

End Class
