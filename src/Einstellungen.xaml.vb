Imports System.Windows.Media.Animation
Imports System.Data.Odbc
Imports System.Drawing
Imports System.Drawing.Printing

Partial Public Class Einstellungen
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

#Region "DwmExtenFrame BS"
    ''' <summary>
    ''' An ODBC connection holds a native handle until it is closed or disposed, so whichever code
    ''' opens it here must also close it when the window goes away.
    ''' </summary>
    Private GlobalDbConnection As System.Data.Odbc.OdbcConnection
    Private uc As UserControl
    ''' <summary>
    ''' This needs the full name because System.Drawing is imported above and also has a Point. This
    ''' is WPF's point, with Double coordinates in device-independent units rather than pixels.
    ''' </summary>
    Private MausLocation As System.Windows.Point

    ''' <summary>
    ''' Because this is declared as a Sub, the native result code is thrown away and only the value
    ''' written into b reaches the caller. dwmapi.dll exists only from Windows Vista on, and on
    ''' older systems the first call raises DllNotFoundException, so callers have to guard it.
    ''' </summary>
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)
    ''' <summary>
    ''' This needs a native window handle, which a WPF Window has only once its source is
    ''' initialized, so calls belong in SourceInitialized or later. With desktop composition off the
    ''' native call fails, and since the result code is dropped the frame just stays as it was.
    ''' </summary>
    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (ByVal hWnd As System.IntPtr, _
                                                                       ByRef pMarInset As Margins)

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
#End Region

    ''' <summary>
    ''' These WithEvents fields are filled from the named XAML elements when the component is
    ''' connected. Assigning a WithEvents field moves every Handles-clause handler from the old
    ''' object to the new one, so replacing a control in code keeps its handlers, and setting the
    ''' field to Nothing detaches them.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents TabControl2 As System.Windows.Controls.TabControl
    Friend WithEvents TabItem_Allgemein_Programm As System.Windows.Controls.TabItem
    Friend WithEvents GroupBox2 As System.Windows.Controls.GroupBox
    Friend WithEvents CheckBox_ClipboardWatching As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_Autostart As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_Filetypes As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_IntelliSense As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_ExitWithPassword As System.Windows.Controls.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Controls.GroupBox
    Friend WithEvents buttonBarProgramm As System.Windows.Controls.Button
    Friend WithEvents ButtonUnbarProgramm As System.Windows.Controls.Button
    Friend WithEvents ButtonOnlineProgramm As System.Windows.Controls.Button
    Friend WithEvents GroupBox5 As System.Windows.Controls.GroupBox
    Friend WithEvents buttonBeta As System.Windows.Controls.Button
    Friend WithEvents CheckBox_AutoUpdate As System.Windows.Controls.CheckBox
    Friend WithEvents Grid_Mitarbeiter As System.Windows.Controls.Grid
    ''' <summary>
    ''' System.Drawing, imported above, also has an Image class, so this field and Image1 keep the
    ''' full name to mean the WPF element.
    ''' </summary>
    Friend WithEvents Image2 As System.Windows.Controls.Image
    Friend WithEvents TextBlock_DoesntExist As System.Windows.Controls.TextBlock
    Friend WithEvents TabItem_Allgemein_Variablen As System.Windows.Controls.TabItem
    ''' <summary>
    ''' Value on the toolkit's IntegerUpDown is a Nullable(Of Integer) and becomes Nothing when the
    ''' box is cleared, so every read needs a fallback. The same holds for the other IntegerUpDown
    ''' fields here.
    ''' </summary>
    ''' <summary>
    ''' DecimalUpDown.Value is a Nullable(Of Decimal) as well, so an emptied percentage comes back
    ''' as Nothing, not as zero.
    ''' </summary>
    ''' <summary>
    ''' Tax rates are entered as free text, so reading them means parsing a string that may be
    ''' empty, non-numeric, or written with the current culture's decimal separator.
    ''' </summary>
    ''' <summary>
    ''' A Hyperlink is an inline text element rather than a control. Outside a navigation host it
    ''' does not navigate on its own, so clicking it does only what a handler on this field does.
    ''' </summary>
    ''' <summary>
    ''' The limit is plain text as well, so it has to be parsed and checked before it is used.
    ''' </summary>
    Friend WithEvents rb_KassenladeProgramm As System.Windows.Controls.RadioButton
    Friend WithEvents buttonKassenladeProgramm As System.Windows.Controls.Button
    Friend WithEvents cb_KassenladePara As System.Windows.Controls.CheckBox
    Friend WithEvents txt_KassenladePara As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_AutoBon As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_CutBon As System.Windows.Controls.CheckBox
    Friend WithEvents RadioButton_WindowsPrinter_Bon As System.Windows.Controls.RadioButton
    Friend WithEvents ComboBoxBonPrinter As System.Windows.Controls.ComboBox
    Friend WithEvents buttonSchriftart As System.Windows.Controls.Button
    Friend WithEvents buttonPrintPreview_Bon As System.Windows.Controls.Button
    Friend WithEvents RadioButton_DirectPrinter_Bon As System.Windows.Controls.RadioButton
    Friend WithEvents ComboBox_DirectPort As System.Windows.Controls.ComboBox
    Friend WithEvents IntegerUpDown_DirectBaud As Xceed.Wpf.Toolkit.IntegerUpDown
    Friend WithEvents CheckBox_CutBon_Kitchen As System.Windows.Controls.CheckBox
    Friend WithEvents RadioButton_WindowsPrinter_Kitchen As System.Windows.Controls.RadioButton
    Friend WithEvents ComboBoxKitchenPrinter As System.Windows.Controls.ComboBox
    Friend WithEvents buttonSchriftart_Kitchen As System.Windows.Controls.Button
    Friend WithEvents buttonPrintPreview_Kitchen As System.Windows.Controls.Button
    Friend WithEvents RadioButton_DirectPrinter_Kitchen As System.Windows.Controls.RadioButton
    Friend WithEvents ComboBox_DirectPort_Kitchen As System.Windows.Controls.ComboBox
    Friend WithEvents IntegerUpDown_DirectBaud_Kitchen As Xceed.Wpf.Toolkit.IntegerUpDown
    Friend WithEvents CheckBox_CutBon_Voucher As System.Windows.Controls.CheckBox
    Friend WithEvents RadioButton_WindowsPrinter_Voucher As System.Windows.Controls.RadioButton
    Friend WithEvents ComboBoxVoucherPrinter As System.Windows.Controls.ComboBox
    Friend WithEvents buttonSchriftart_Voucher As System.Windows.Controls.Button
    Friend WithEvents buttonPrintPreview_Voucher As System.Windows.Controls.Button
    Friend WithEvents RadioButton_DirectPrinter_Voucher As System.Windows.Controls.RadioButton
    Friend WithEvents ComboBox_DirectPort_Voucher As System.Windows.Controls.ComboBox
    Friend WithEvents IntegerUpDown_DirectBaud_Voucher As Xceed.Wpf.Toolkit.IntegerUpDown
    Friend WithEvents ComboBoxListsPrinter As System.Windows.Controls.ComboBox
    Friend WithEvents buttonSchriftart_Lists As System.Windows.Controls.Button
    Friend WithEvents txtDirectTitle As System.Windows.Controls.TextBox
    Friend WithEvents txtDirectSubtitle As System.Windows.Controls.TextBox
    Friend WithEvents txtBonHeadline As System.Windows.Controls.TextBox
    Friend WithEvents txtBonHeadlineDirect As System.Windows.Controls.TextBox
    Friend WithEvents txtPrintAddress1 As System.Windows.Controls.TextBox
    Friend WithEvents txtPrintAddress2 As System.Windows.Controls.TextBox
    Friend WithEvents txtTextBefore As System.Windows.Controls.TextBox
    Friend WithEvents txtTextBehind As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_Bon_Barcode As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_Angestellter As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_Logo As System.Windows.Controls.CheckBox
    Friend WithEvents buttonLogo As System.Windows.Controls.Button
    Friend WithEvents IUD_MaxEntriesPerPage As Xceed.Wpf.Toolkit.IntegerUpDown
    Friend WithEvents ComboBox_BonFormat As System.Windows.Controls.ComboBox
    Friend WithEvents CheckBox_SendPrintLogoCmd As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_PrintHeaderTxt As System.Windows.Controls.CheckBox
    Friend WithEvents txtNormLine As System.Windows.Controls.TextBox
    Friend WithEvents txtBoldLine As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_VoucherLogo As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_VoucherBarcode As System.Windows.Controls.CheckBox
    Friend WithEvents TextBox_VoucherBefore As System.Windows.Controls.TextBox
    Friend WithEvents TextBox_VoucherAfter As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_PriceTagBarcode As System.Windows.Controls.CheckBox
    Friend WithEvents TextBox_PricetagBefore As System.Windows.Controls.TextBox
    Friend WithEvents TextBox_PricetagAfter As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_TicketBarcode As System.Windows.Controls.CheckBox
    Friend WithEvents TextBox_TicketBefore As System.Windows.Controls.TextBox
    Friend WithEvents TextBox_TicketAfter As System.Windows.Controls.TextBox
    Friend WithEvents TextBlock2 As System.Windows.Controls.TextBlock
    Friend WithEvents TabItem_Anzeige As System.Windows.Controls.TabItem
    Friend WithEvents TabControl_Anzeige As System.Windows.Controls.TabControl
    Friend WithEvents RadioButton_MainDefault As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_MainColor As System.Windows.Controls.RadioButton
    Friend WithEvents ColorPicker_Main As Xceed.Wpf.Toolkit.ColorPicker
    Friend WithEvents RadioButton_MainImage As System.Windows.Controls.RadioButton
    Friend WithEvents Button_Main_Grafik As System.Windows.Controls.Button
    Friend WithEvents RadioButton_MainSilver As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_MainBlue As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_MainNight As System.Windows.Controls.RadioButton
    Friend WithEvents ColorPicker_MainForeground As Xceed.Wpf.Toolkit.ColorPicker
    Friend WithEvents CheckBox_MainClock As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBox_KM_Graphic As System.Windows.Controls.CheckBox
    Friend WithEvents Button_KM_Grafik As System.Windows.Controls.Button
    Friend WithEvents CheckBox_KM_BGColor As System.Windows.Controls.CheckBox
    Friend WithEvents ColorPicker_KM As Xceed.Wpf.Toolkit.ColorPicker
    Friend WithEvents CheckBox_KM_Auto_Screen As System.Windows.Controls.CheckBox
    Friend WithEvents ComboBox_KM_Monitor As System.Windows.Controls.ComboBox
    Friend WithEvents CheckBox_KM_BS As System.Windows.Controls.CheckBox
    Friend WithEvents Button_KM_Bildschirmschoner As System.Windows.Controls.Button
    Friend WithEvents IntegerUpDown_KM_BS As Xceed.Wpf.Toolkit.IntegerUpDown
    Friend WithEvents Slider_KM_BS_Volume As System.Windows.Controls.Slider
    Friend WithEvents CheckBox_KM_AutoLock As System.Windows.Controls.CheckBox
    Friend WithEvents TextBox_KM_Sperrtext As System.Windows.Controls.TextBox
    Friend WithEvents TextBlock3 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBox_KM_InfoText As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_KB_BG As System.Windows.Controls.CheckBox
    Friend WithEvents ColorPicker_KB As Xceed.Wpf.Toolkit.ColorPicker
    Friend WithEvents CheckBox_KB_AutoScreen As System.Windows.Controls.CheckBox
    Friend WithEvents ComboBox_KB_Screen As System.Windows.Controls.ComboBox
    Friend WithEvents RadioButton_KB_AllBills As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_KB_SelectedBills As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_KB_ExcludeBills As System.Windows.Controls.RadioButton
    Friend WithEvents Button3 As System.Windows.Controls.Button
    Friend WithEvents Button4 As System.Windows.Controls.Button
    Friend WithEvents ListBox_SelectedBills As System.Windows.Controls.ListBox
    Friend WithEvents TextBox_KB_Lock As System.Windows.Controls.TextBox
    Friend WithEvents TextBox_KB_Info As System.Windows.Controls.TextBox
    Friend WithEvents CheckBox_RU_Auto_Screen As System.Windows.Controls.CheckBox
    Friend WithEvents ComboBox_RU_Screen As System.Windows.Controls.ComboBox
    Friend WithEvents RadioButton_RU_AllProducts As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_RU_SelectedProducts As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButton_RU_ExcludeProducts As System.Windows.Controls.RadioButton
    Friend WithEvents Button5 As System.Windows.Controls.Button
    Friend WithEvents Button6 As System.Windows.Controls.Button
    Friend WithEvents ListBox_RU_LockedProducts As System.Windows.Controls.ListBox
    Friend WithEvents TextBox_RU_Info As System.Windows.Controls.TextBox
    Friend WithEvents button_OK As System.Windows.Controls.Button
    Friend WithEvents button_Abort As System.Windows.Controls.Button
    Friend WithEvents button_Set As System.Windows.Controls.Button
    Friend WithEvents TextBlock_Header As System.Windows.Controls.TextBlock
    Friend WithEvents Image1 As System.Windows.Controls.Image

End Class
