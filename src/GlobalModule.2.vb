''' <summary>
''' The window-bound part of GlobalModule: the main window, the windows that exist once, and the
''' state of the session that every window shares.
''' </summary>
Partial Public Module GlobalModule
    Public MainInstance As MainWindow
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

    Public km As Kundenmonitor
    Public kb As Kundenbestellung
    Public ru As Rechnungsuebersicht
    Public sett As Einstellungen
    Public cal As CalendarWindow
    Public stat As Statistik
    Public gu As Geldumrechner
    Public gz As Geldzaehler
    Public CurrentChatWindow As NetworkChat
    Public CurrentNetworkCustomerInfo As SpecialMessages
    Public pdbs As Database_Product
    Public cdbs As Database_Customer
    Public tdbs As Database_Ticket
    Public vdbs As Database_Voucher
End Module
