Imports System.Data.Odbc

''' <summary>
''' The window-bound part of GlobalModule: the main window, the windows that exist once, and the
''' state of the session that every window shares.
''' </summary>
Partial Public Module GlobalModule
    ' MainInstance, km, pdbs and vdbs are named as GlobalModule.X by their callers, beside the
    ' module's WPF-free members. Their fields are kept as Object, so that the module still loads
    ' where WPF doesn't exist (the tests under Mono) and only these four properties need it.
    Private _MainInstance, _km, _pdbs, _vdbs As Object

    Public Property MainInstance As MainWindow
        Get
            Return _MainInstance
        End Get
        Set(value As MainWindow)
            _MainInstance = value
        End Set
    End Property

    Public Property km As Kundenmonitor
        Get
            Return _km
        End Get
        Set(value As Kundenmonitor)
            _km = value
        End Set
    End Property

    Public Property pdbs As Database_Product
        Get
            Return _pdbs
        End Get
        Set(value As Database_Product)
            _pdbs = value
        End Set
    End Property

    Public Property vdbs As Database_Voucher
        Get
            Return _vdbs
        End Get
        Set(value As Database_Voucher)
            _vdbs = value
        End Set
    End Property

    Public Eingeloggter_Benutzer As Benutzer
    Public LoggedInWithKeyPass As Boolean
    Public updController As New updateSystemDotNet.updateController
    ''' <summary>True when an update was downloaded and is to be installed at exit.</summary>
    Public apply_update As Boolean
    ''' <summary>The text that the last AdvancedInputBox was closed with.</summary>
    Public AdvancedInputBox_Result As String = ""
    ''' <summary>The customer last picked in SelectCustomer.</summary>
    Public KundeWaehlenResult As Kunde
    ''' <summary>The pending lines of all bills that the bill overview (ru) shows.</summary>
    Public RechnungsuebersichtItems As New List(Of RechnungsuebersichtItem)

    ''' <summary>
    ''' Fragt über LogIn_Admin nach einem Chefkonto.
    ''' </summary>
    ''' <param name="Anims">False, wenn das Fenster das Hauptfenster nicht weichzeichnen soll (LogIn).</param>
    ''' <returns>True, wenn sich ein Chef angemeldet hat.</returns>
    Public Function GetAdminRights(ByVal Owner As Window, ByVal DbConnection As OdbcConnection, ByVal Anims As Boolean) As Boolean
        Dim la As New LogIn_Admin(Anims)
        la.GlobalDbConnection = DbConnection
        la.Owner = Owner
        Return la.ShowDialog() = True
    End Function

    ''' <summary>
    ''' Fordert den Benutzer über einer Eingabemaske zum Eingeben einer Zeichenkette auf.
    ''' </summary>
    ''' <param name="Caption">Die Überschrift des Fensters.</param>
    ''' <param name="DefaultText">Der standardmäßig ausgefüllte Text, in der Text-Eingabe.</param>
    ''' <returns>Gibt die eingegebene Zeichenkette zurück oder gibt "" zurück, wenn der Benutzer drückt auf Abbrechen drückte.</returns>
    Public Function Show_AdvancedInputBox(ByVal Caption As String, ByVal DefaultText As String) As String
        Dim w As New AdvancedInputBox()
        w.Label_Caption.Text = Caption
        w.TextBox_Eingabe.Text = DefaultText
        w.Owner = MainInstance
        ' Cancel returns "", so callers cannot tell an empty entry from a cancel. The text comes
        ' from AdvancedInputBox_Result, not from the text box.
        Return If(w.ShowDialog() = True, AdvancedInputBox_Result, "")
    End Function

    ''' <summary>
    ''' "Neu verbinden": öffnet die Datenbankverbindung wieder, mit der Sanduhr am Fenster w; ein
    ''' Fehler wird gemeldet.
    ''' </summary>
    Public Sub NeuVerbinden(ByVal w As Window, ByVal DbConnection As OdbcConnection)
        Dim defaultcursor As Input.Cursor = w.Cursor
        w.Cursor = Input.Cursors.Wait
        Try
            DbConnection.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler beim Aufbau der Datenbankverbindung.", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        w.Cursor = defaultcursor
    End Sub

    ''' <summary>
    ''' Zeigt einen Hinweis über dem Symbol im Infobereich.
    ''' </summary>
    Public Sub ShowBalloon(ByVal Title As String, ByVal Text As String, ByVal Icon As Forms.ToolTipIcon)
        MainInstance.ni.ShowBalloonTip(5000, Title, Text, Icon)
    End Sub

    ''' <returns>True, wenn ein Drucker dieses Namens installiert ist.</returns>
    Public Function PrinterExists(ByVal PrinterName As String) As Boolean
        For Each p As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If p = PrinterName Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Ob ein Text als Produktdaten gespeichert werden kann. Beide Speicher nehmen jeden Text: die
    ''' Datenbank als Parameter, die Dateien in Anführungszeichen; Beschreibungen dürfen mehrzeilig
    ''' sein.
    ''' </summary>
    Public Function IsCorrectDBString(ByVal Text As String) As Boolean
        Return True
    End Function

    ''' <returns>Der Index in Screen.AllScreens des Bildschirms, auf dem die Mitte des Fensters liegt; sonst der des Hauptbildschirms.</returns>
    Public Function get_screen(ByVal Left As Integer, ByVal Top As Integer, ByVal Height As Integer, ByVal Width As Integer) As Integer
        Dim middle As New System.Drawing.Point(Left + Width \ 2, Top + Height \ 2)
        For i As Integer = 0 To Forms.Screen.AllScreens.Length - 1
            If Forms.Screen.AllScreens(i).Bounds.Contains(middle) Then Return i
        Next
        Return Array.IndexOf(Forms.Screen.AllScreens, Forms.Screen.PrimaryScreen)
    End Function

    ''' <returns>True, wenn Screen.AllScreens einen Bildschirm mit diesem Index hat; ein gespeicherter Index kann veraltet sein.</returns>
    Public Function IsvalidScreenIndex(ByVal Index As Integer) As Boolean
        Return Index >= 0 AndAlso Index < Forms.Screen.AllScreens.Length
    End Function

    ''' <summary>
    ''' Schaltet ein Fenster zwischen Vollbild auf seinem Bildschirm und einem normalen Fenster um;
    ''' Locked hält, in welchem der beiden es ist.
    ''' </summary>
    Public Sub toggleFullscreen(ByVal w As Window, ByRef Locked As Boolean)
        If Not Locked Then
            w.WindowStyle = WindowStyle.None
            Locked = True
            Dim s As Integer = get_screen(CInt(w.Left), CInt(w.Top), CInt(w.Height), CInt(w.Width))
            ' Moving left and up by 2 and growing by 2 keeps the right and bottom edges on the
            ' screen's own. For example, X 1920 and width 1280 give Left 1918, Width 1282 and a
            ' right edge at 3200.
            w.Left = Forms.Screen.AllScreens(s).Bounds.X - 2
            w.Top = Forms.Screen.AllScreens(s).Bounds.Y - 2
            w.Height = Forms.Screen.AllScreens(s).Bounds.Height + 2
            w.Width = Forms.Screen.AllScreens(s).Bounds.Width + 2
            w.ResizeMode = ResizeMode.NoResize
        Else
            ' Leaving fullscreen brings back the border and resizing but keeps the screen-sized
            ' position and size.
            Locked = False
            w.WindowStyle = WindowStyle.SingleBorderWindow
            w.ResizeMode = ResizeMode.CanResize
        End If
    End Sub

    ''' <returns>True, wenn die Dateiendung (z.B. ".cdp") in HKEY_CLASSES_ROOT eingetragen ist.</returns>
    Public Function IsFileRegisted(ByVal Extension As String) As Boolean
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Extension)
            Return key IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Verknüpft die Dateitypen, die CheckoutDesk beim Start öffnet (Produkte, Kunden, Tickets und
    ''' Gutscheine), mit diesem Programm, oder löst die Verknüpfung wieder. Das schreibt in
    ''' HKEY_CLASSES_ROOT und braucht Administratorrechte.
    ''' </summary>
    Public Sub RegisterFiletypes(ByVal Register As Boolean)
        Dim root As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        For Each ext As String In {".cdp", ".cdp2", ".cdc", ".cdc2", ".cdt", ".cdv"}
            If Register Then
                root.CreateSubKey(ext).SetValue("", "CheckoutDesk.Datenbank")
            Else
                root.DeleteSubKeyTree(ext, False)
            End If
        Next
        If Register Then
            root.CreateSubKey("CheckoutDesk.Datenbank\shell\open\command").SetValue("", """" & Forms.Application.ExecutablePath & """ ""%1""")
        Else
            root.DeleteSubKeyTree("CheckoutDesk.Datenbank", False)
        End If
    End Sub

    ''' <returns>True, wenn das Programm mit Administratorrechten läuft.</returns>
    Public Function IsAdmin() As Boolean
        Dim principal As New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())
        Return principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Fragt nach dem Herunterladen eines Updates, ob CheckoutDesk jetzt beendet werden soll; das
    ''' Update wird beim Beenden installiert (apply_update).
    ''' </summary>
    Public Function AskForExitAfterUpdate() As Boolean
        Return MessageBox.Show("Das Update wurde heruntergeladen und wird beim Beenden von CheckoutDesk installiert." & Environment.NewLine & Environment.NewLine & "Möchten Sie CheckoutDesk jetzt beenden?", "Update installieren", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes
    End Function
End Module

''' <summary>
''' Die Modi des Ziffernblocks, mit den Werten von MainWindow.ziffernblock_mode.
''' </summary>
Public Enum Ziffernblock_Modus
    ''' <summary>Produkt-IDs eingeben.</summary>
    Einkaufen = 1
    ''' <summary>Eine Rechnung aus der Liste wählen.</summary>
    RechnungWechseln = 2
    ''' <summary>Der Bezahlvorgang: der Ziffernblock schreibt in txt_Gegeben.</summary>
    TischVerbinden = 3
End Enum

''' <summary>
''' Die Hinweistexte unter der Eingabe des Hauptfensters.
''' </summary>
Public NotInheritable Class Lang
    Public Const Eingabe00 As String = "00: Bezahlen"
    Public Const Eingabe01 As String = "01: Letztes Produkt stornieren"
    Public Const Eingabe02 As String = "02: Alle Produkte stornieren"
    Public Const Eingabe03 As String = "03: Markierte Produkte stornieren"
    Public Const EingabeInfo As String = "Geben Sie eine Produkt-ID oder einen Befehl ein."
End Class

''' <summary>
''' Schaltet die Bildschirme aus; jede Maus- oder Tastatureingabe schaltet sie wieder ein.
''' </summary>
Public NotInheritable Class TurnMonitorOff
    Private Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    Private Const HWND_BROADCAST As Integer = &HFFFF
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_MONITORPOWER As Integer = &HF170

    Public Shared Sub MonitorAusschalten()
        ' lParam 2 switches the monitors off (1 is low power, -1 on).
        PostMessage(New IntPtr(HWND_BROADCAST), WM_SYSCOMMAND, New IntPtr(SC_MONITORPOWER), New IntPtr(2))
    End Sub
End Class

''' <summary>
''' The windows that exist once, beside MainInstance, km, pdbs and vdbs of GlobalModule.
''' </summary>
Public Module FensterModule
    Public kb As Kundenbestellung
    Public ru As Rechnungsuebersicht
    Public sett As Einstellungen
    Public cal As CalendarWindow
    Public stat As Statistik
    Public gu As Geldumrechner
    Public gz As Geldzaehler
    Public CurrentChatWindow As NetworkChat
    Public CurrentNetworkCustomerInfo As SpecialMessages
    Public cdbs As Database_Customer
    Public tdbs As Database_Ticket
End Module
