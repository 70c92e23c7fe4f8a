' Sets up the settings window. The constructor stores the ODBC connection, builds a user control
' with it, and enables or locks parts of the window based on the logged-in user's rank. Once the
' native window exists, the glass frame is extended over the client area if desktop composition is
' on. Two helpers refill the port and printer combo boxes from what the machine currently reports.
Imports System.Data.Odbc
Imports System.Windows.Threading
Imports updateSystemDotNet.Controller
Imports System.Drawing.Printing

Partial Public Class Einstellungen
    Inherits System.Windows.Window

#Region "variables"
    Public window_closed As Boolean = False

    Dim geladen As Boolean = False

#End Region

#Region "controls"
#End Region

#Region "DWM"
    ''' <summary>
    ''' The native handle is only available from this point, so the glass setup runs here rather
    ''' than in the constructor.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub

    Private Sub ExtendGlass()
        'this function extends the glass effect in windows 7 or Windows Vista with aero effect window border
        Try
            Dim b As Boolean
            ' Glass is only tried when composition reports enabled. Otherwise the window keeps its
            ' normal background.
            DwmIsCompositionEnabled(b)
            If b Then
                Dim mainWindowPtr As IntPtr = New System.Windows.Interop.WindowInteropHelper(Me).Handle
                If mainWindowPtr <> IntPtr.Zero Then
                    ' Both the WPF background and the HWND composition target must be transparent,
                    ' or they would paint over the extended frame.
                    Me.Background = System.Windows.Media.Brushes.Transparent
                    System.Windows.Interop.HwndSource.FromHwnd(mainWindowPtr).CompositionTarget.BackgroundColor = System.Windows.Media.Colors.Transparent
                    ' A margin of -1 on every side extends the frame across the entire client
                    ' area.
                    Dim margins As New Margins(New System.Windows.Thickness(-1))
                    DwmExtendFrameIntoClientArea(mainWindowPtr, margins)
                End If
            End If
        Catch
            ' do nothing, glass effects could not been used
        End Try
    End Sub

    ''' <summary>
    ''' The transparent rectangle over the window's lower edge moves the window, which has no frame.
    ''' </summary>
    Private Sub rect_mouse_down_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' DragMove needs the left button held down, so other buttons are ignored.
        If e.ChangedButton = MouseButton.Left Then DragMove()
    End Sub

    ''' <summary>
    ''' The rates are read from the four boxes when the settings are saved; typing needs nothing more.
    ''' </summary>
    Private Sub Txt_MwSt_A_TextChanged(sender As Object, e As TextChangedEventArgs)
    End Sub

#End Region

    Public Sub New(ByVal DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
        uc = New UserControl(GlobalDbConnection)

        ' Only the exact rank "Chef" unlocks these tabs and the exit-with-password option. Any
        ' other rank gets them disabled, sees the employee grid, and has both tab controls reset
        ' to their first tab.
        If Eingeloggter_Benutzer.BenutzerRang = "Chef" Then
            TabItem_Benutzer.IsEnabled = True
            TabItem_Netzwerk.IsEnabled = True
            CheckBox_ExitWithPassword.IsEnabled = True
            TabItem_Allgemein_Standardtext.IsEnabled = True
            TabItem_Allgemein_Variablen.IsEnabled = True
            Grid_Mitarbeiter.Visibility = Windows.Visibility.Collapsed
        Else
            TabItem_Benutzer.IsEnabled = False
            TabItem_Netzwerk.IsEnabled = False
            CheckBox_ExitWithPassword.IsEnabled = False
            TabItem_Allgemein_Standardtext.IsEnabled = False
            TabItem_Allgemein_Variablen.IsEnabled = False
            Grid_Mitarbeiter.Visibility = Windows.Visibility.Visible
            TabControl1.SelectedIndex = 0
            TabControl2.SelectedIndex = 0
        End If

    End Sub

    Private Sub RefreshPorts()

        ' Clearing first keeps repeated calls from duplicating entries. All five boxes get the
        ' same port names in the same order.
        ComboBox_DirectPort.Items.Clear()
        ComboBox_DirectPort_Voucher.Items.Clear()
        ComboBox_DirectPort_Kitchen.Items.Clear()
        cb_KassenladePort.Items.Clear()
        ComboBox_KassenladeBondrucker_DirectPort.Items.Clear()

        For Each s As String In My.Computer.Ports.SerialPortNames
            Me.ComboBox_DirectPort.Items.Add(s)
            Me.ComboBox_DirectPort_Voucher.Items.Add(s)
            Me.ComboBox_DirectPort_Kitchen.Items.Add(s)
            Me.cb_KassenladePort.Items.Add(s)
            Me.ComboBox_KassenladeBondrucker_DirectPort.Items.Add(s)
        Next
    End Sub

    Private Sub RefreshPrinter()

        ' The four printer boxes are cleared and then filled identically from the installed
        ' printers.
        ComboBoxBonPrinter.Items.Clear()
        ComboBoxKitchenPrinter.Items.Clear()
        ComboBoxVoucherPrinter.Items.Clear()
        ComboBoxListsPrinter.Items.Clear()

        For Each s As Object In PrinterSettings.InstalledPrinters
            Me.ComboBoxBonPrinter.Items.Add(s)
            Me.ComboBoxKitchenPrinter.Items.Add(s)
            Me.ComboBoxVoucherPrinter.Items.Add(s)
            Me.ComboBoxListsPrinter.Items.Add(s)
        Next

    End Sub
End Class
