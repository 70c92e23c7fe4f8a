Imports System
Imports System.Xml.Serialization
Imports System.Printing
Imports System.ComponentModel.DataAnnotations
Imports System.Data.SqlTypes
Imports System.Threading
Imports System.Net.Mail
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Documents
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Windows.Forms
Imports System.Windows.Shell
Imports Fluent
Imports System.Net.Sockets
Imports System.Windows.Markup


Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow
    
#Region "Motherfucking Global Declarations"
#Region "MotherfuckingDB"
    'MotherfuckingDB:
    Public GlobalDbConnection As OdbcConnection 'Global All around DB
#End Region
#Region "MotherfuckingRechnung"
    'MotherfuckingRechnung:
#End Region
#Region "MotherfuckingCustomer"
    'MotherfuckingCustomer:
    ''' <summary>
    ''' Definiert den Kunden des Warenkorbes
    ''' </summary>
    Public currentCustomer As Kunde
    ''' <summary>
    ''' Definiert den Kunden des Lieferscheines
    ''' </summary>
    Dim currentLieferscheinCustomer As Kunde
#End Region
#Region "MotherfuckingBill"

    Dim bc As BillControl
#End Region

#Region "MotherfuckingZiffernblock"
    'MotherfuckingZiffernblock:
    Dim WithEvents focuser2 As System.Windows.Forms.Timer
#End Region
#End Region

    

#Region "Bezahlmethode.payed_method"

#End Region

#Region "Tray declaration"
#End Region

#Region "NotifyIcon Context Menu"
    'NotifyIcon Context Menu
    ''' <summary>
    ''' Handles clauses can only bind to WithEvents fields. The menu item can use them, but events
    ''' on ContextMenuStrip_NotifyIcon would need AddHandler.
    ''' </summary>
    Private WithEvents Item_OpenCashDrawer As System.Windows.Forms.ToolStripMenuItem
#End Region


#Region "Globale Declarations"

#End Region

#Region "Ziffernblock Globale Declarations"
    ''' <summary>
    ''' Nothing until a list is assigned, the same as newAddedProducts.
    ''' </summary>
    Dim currentBills As List(Of Rechnung)

#End Region

    ''' <summary>
    ''' Public, so these storyboards can be begun from outside this class. Each one is Nothing until
    ''' a storyboard is assigned.
    ''' </summary>
    Public MainBlurAnim As Media.Animation.Storyboard
    Public MainDeblurAnim As Media.Animation.Storyboard
    Public GreenTipAnim As Media.Animation.Storyboard
    Public RedTipAnim As Media.Animation.Storyboard
    Public WhiteTipAnim As Media.Animation.Storyboard

    ''' <summary>
    ''' Qualified because System.Windows.Forms also defines a Cursor class. This is the WPF type
    ''' taken by FrameworkElement.Cursor and Mouse.OverrideCursor.
    ''' </summary>
    Dim defaultcursor As System.Windows.Input.Cursor


    Dim WithEvents window As MainWindow
    ''' <summary>
    ''' A ThumbButtonInfo raises Click when its button under the taskbar thumbnail is pressed, and
    ''' WithEvents lets a Handles clause receive it.
    ''' </summary>
    Dim WithEvents ThumbBtn_CashDrawer As System.Windows.Shell.ThumbButtonInfo

#Region "MainWindow.xaml Controls"

    ''' <summary>
    ''' These are typed with full namespaces because Fluent, System.Windows.Controls and
    ''' System.Windows.Forms are all imported and share names such as Button and MenuItem. Because
    ''' of WithEvents, assigning one of these fields detaches its Handles handlers from the old
    ''' control and attaches them to the new one. While a field is Nothing, no handler is attached.
    ''' </summary>
    Protected WithEvents MainRibbon As Fluent.Ribbon
    Protected WithEvents BezahlenContextGroup As Fluent.RibbonContextualTabGroup
    Protected WithEvents TischuebersichtContextGroup As Fluent.RibbonContextualTabGroup
    Protected WithEvents MainRibbonBackstage As Fluent.BackstageTabControl
    Protected WithEvents BackstageVerwaltung As Fluent.BackstageTabItem
    Protected WithEvents GridVerwaltungBackstage As System.Windows.Controls.Grid
    Protected WithEvents lbl_RegistState As Fluent.SeparatorTabItem
    Protected WithEvents buttonResetRegistration As System.Windows.Controls.MenuItem
    Protected WithEvents lbl_Regist1 As System.Windows.Controls.TextBlock
    Protected WithEvents lbl_Regsit2 As System.Windows.Controls.TextBlock
    Protected WithEvents buttonRegistrieren As Fluent.Button
    Protected WithEvents OSInfoBorder As System.Windows.Controls.Border
    Protected WithEvents UpdateInfoBorder As System.Windows.Controls.Border
    Protected WithEvents LastUpdateInfoBorder As System.Windows.Controls.Border
    Protected WithEvents TextBlock_LastUpdateInfo As System.Windows.Controls.TextBlock
    Protected WithEvents lblVersion As System.Windows.Controls.TextBlock
    Protected WithEvents Image_CheckoutDesk As System.Windows.Controls.Image
    Protected WithEvents buttonWebsite As Fluent.Button
    Protected WithEvents buttonContribute As Fluent.Button
    Protected WithEvents Exp_Wort As System.Windows.Controls.Expander
    Protected WithEvents HypFeedback As System.Windows.Documents.Hyperlink
    Protected WithEvents Exp_Komp As System.Windows.Controls.Expander
    Protected WithEvents buttonWPFRibbon As Fluent.Button
    Protected WithEvents buttonUpdateSystemdotNet As Fluent.Button
    Protected WithEvents buttonWPFToolkit As Fluent.Button
    Protected WithEvents MainIconHyperlink As System.Windows.Documents.Hyperlink
    Protected WithEvents IconArchiveHyperlink As System.Windows.Documents.Hyperlink
    Protected WithEvents IconFinderHyperlink As System.Windows.Documents.Hyperlink
    Protected WithEvents IFatCowHyperlink As System.Windows.Documents.Hyperlink

    Protected WithEvents Exp_Lic As System.Windows.Controls.Expander
    Protected WithEvents buttonEinstellungen As Fluent.Button
    Protected WithEvents buttonBackup As Fluent.Button
    Protected WithEvents buttonKassenlade As Fluent.Button
    Protected WithEvents buttonBonAbschneiden As Fluent.Button
    Protected WithEvents buttonClearTemp As Fluent.Button
    Protected WithEvents buttonWebcamBarcode As Fluent.Button

    Protected WithEvents buttonUpdate As Fluent.Button
    Protected WithEvents buttonHandbuch As Fluent.Button
    Protected WithEvents buttonOtherDocuments As Fluent.Button
    Protected WithEvents buttonTipps As Fluent.Button
    Protected WithEvents buttonFeedback As Fluent.Button

    Protected WithEvents Headline_Games As System.Windows.Controls.TabControl
    Protected WithEvents buttonGameBallBreaker As Fluent.Button
    Protected WithEvents buttonGameMrWorm As Fluent.Button
    Protected WithEvents buttonGamePong As Fluent.Button
    Protected WithEvents buttonWinBlack As Fluent.Button
    Protected WithEvents buttonWinShutdown As Fluent.Button
    Protected WithEvents buttonWinRestart As Fluent.Button
    Protected WithEvents buttonWinLogOff As Fluent.Button


    Protected WithEvents TabNewsCenter As Fluent.BackstageTabItem
    Protected WithEvents NewsCenterWebBrowser As System.Windows.Controls.WebBrowser
    Protected WithEvents buttonNewsCenterBack As Fluent.Button
    Protected WithEvents buttonNewsCenterForeward As Fluent.Button
    Protected WithEvents buttonNewsCenterHome As Fluent.Button

    Protected WithEvents buttonExit As Fluent.Button

    Protected WithEvents GroupBox_Rechnungen As Fluent.RibbonGroupBox
    Protected WithEvents buttonNeueRechnung As Fluent.SplitButton
    Protected WithEvents buttonNeuerechnung2 As Fluent.MenuItem
    Protected WithEvents buttonMehrereNeueRechnungen As Fluent.MenuItem
    Protected WithEvents buttonGespeicherterechnungLaden As Fluent.MenuItem
    Protected WithEvents buttonRechnungWechseln As Fluent.Button
    Protected WithEvents buttonRetoure As Fluent.Button
    Protected WithEvents buttonSammelRechnung As Fluent.Button
    Protected WithEvents buttonAlleRechnungEntfernen As Fluent.Button

    Protected WithEvents GroupBox_AktuelleRechnung As Fluent.RibbonGroupBox
    Protected WithEvents buttonBezahlen As Fluent.Button
    Protected WithEvents buttonLoeschenLast As Fluent.Button
    Protected WithEvents buttonLoeschenSelected As Fluent.Button
    Protected WithEvents buttonLoeschenAll As Fluent.Button
    Protected WithEvents buttonRechnungZuKunde As Fluent.Button
    Protected WithEvents buttonNewGutschein As Fluent.Button

    Protected WithEvents buttonSchnellzugriff As Fluent.DropDownButton
    Protected WithEvents buttonSchnellHinzufügen As Fluent.MenuItem
    Protected WithEvents buttonSchnellAlleEntfernen As Fluent.MenuItem
    Protected WithEvents buttonSchnellMode As Fluent.MenuItem
    Protected WithEvents buttonSchnellNormal As Fluent.MenuItem

    Protected WithEvents buttonSchnellBearbeiten As Fluent.MenuItem
    Protected WithEvents buttonSchnellLöschen As Fluent.MenuItem
    Protected WithEvents buttonSchnellVerschieben As Fluent.MenuItem
    Protected WithEvents buttonSchnellImport As Fluent.MenuItem
    Protected WithEvents buttonSchnellExport As Fluent.MenuItem

    Protected WithEvents buttonRechnungsOptionen As Fluent.DropDownButton
    Protected WithEvents buttonRechnungsnameAendern As Fluent.MenuItem
    Protected WithEvents buttonWarenkorbBeimBezahlenLeeren As Fluent.MenuItem
    Protected WithEvents buttonSubBonUnerledigt As Fluent.MenuItem
    Protected WithEvents buttonSubBonNew As Fluent.MenuItem
    Protected WithEvents buttonRechnungSpeichern As Fluent.MenuItem
    Protected WithEvents buttonRechnungEntfernen As Fluent.MenuItem
    Protected WithEvents buttonMarkErledigt As Fluent.MenuItem
    Protected WithEvents buttonMarkAusstehend As Fluent.MenuItem
    Protected WithEvents buttonSplit As Fluent.MenuItem
    Protected WithEvents buttonSubBon As Fluent.MenuItem
    Protected WithEvents buttonRabattArtikel As Fluent.MenuItem
    Protected WithEvents buttonEditArtikel As Fluent.MenuItem

    Protected WithEvents Label_Benutzername As System.Windows.Controls.Label
    Protected WithEvents Label_BenutzerChefrechte As System.Windows.Controls.Label
    Protected WithEvents buttonSperren As Fluent.Button

    Protected WithEvents RibbonGroup_NetMessages As Fluent.RibbonGroupBox
    Protected WithEvents buttonDbReconnect As Fluent.Button
    Protected WithEvents Separator_NetworkInfos As System.Windows.Controls.Separator
    Protected WithEvents buttonCustomerHelp As Fluent.Button
    Protected WithEvents buttonChat As Fluent.Button

    Protected WithEvents RibbonGroup_OSWarn As Fluent.RibbonGroupBox
    Protected WithEvents buttonOSWarn As Fluent.Button

    Protected WithEvents buttonNewProduct As Fluent.Button
    Protected WithEvents buttonNewCustomer As Fluent.Button
    Protected WithEvents buttonNewTicket As Fluent.Button
    Protected WithEvents buttonNewVoucher As Fluent.Button
    Protected WithEvents buttonDatabaseProduct As Fluent.SplitButton
    Protected WithEvents buttonDatabaseProduct2 As Fluent.MenuItem
    Protected WithEvents buttonExportProduct As Fluent.MenuItem
    Protected WithEvents buttonImportProduct As Fluent.MenuItem
    Protected WithEvents buttonDatabaseCustomer As Fluent.SplitButton
    Protected WithEvents buttonDatabaseCustomer2 As Fluent.MenuItem
    Protected WithEvents buttonExportKunde As Fluent.MenuItem
    Protected WithEvents buttonImportKunde As Fluent.MenuItem
    Protected WithEvents buttonDatabaseTicket As Fluent.SplitButton
    Protected WithEvents buttonDatabaseTicket2 As Fluent.MenuItem
    Protected WithEvents buttonExportTicket As Fluent.MenuItem
    Protected WithEvents buttonImportTicket As Fluent.MenuItem
    Protected WithEvents buttonDatabaseVoucher As Fluent.SplitButton
    Protected WithEvents buttonDatabaseVoucher2 As Fluent.MenuItem
    Protected WithEvents buttonExportVoucher As Fluent.MenuItem
    Protected WithEvents buttonImportVoucher As Fluent.MenuItem
    Protected WithEvents buttonSaveAllDatabases As Fluent.Button
    Protected WithEvents buttonAlteRechnungen As Fluent.Button
    Protected WithEvents buttonRechnungWiederherstellen As Fluent.Button
    Protected WithEvents buttonTicketer As Fluent.Button

    Protected WithEvents buttonTischuebersicht As Fluent.Button
    Protected WithEvents buttonNetzwerk As Fluent.DropDownButton
    Protected WithEvents buttonNetzwerkChat As Fluent.MenuItem
    Protected WithEvents buttonNetzwerkCustomerInfo As Fluent.MenuItem
    Protected WithEvents buttonNetzwerkImport As Fluent.MenuItem
    Protected WithEvents buttonNetzwerkExport As Fluent.MenuItem
    Protected WithEvents buttonStatistik As Fluent.Button
    Protected WithEvents buttonTagesabschluss As Fluent.Button

    Protected WithEvents buttonKalender As Fluent.Button
    Protected WithEvents buttonUmrechner As Fluent.Button
    Protected WithEvents buttonGeldzähler As Fluent.Button
    Protected WithEvents buttonToucscreenReinigen As Fluent.Button
    Protected WithEvents buttonBarcodeErstellen As Fluent.Button
    Protected WithEvents buttonCalc As Fluent.Button
    Protected WithEvents buttonPaint As Fluent.Button

    Protected WithEvents buttonKioskMode As Fluent.Button
    Protected WithEvents buttonKundenmonitor As Fluent.SplitButton
    Protected WithEvents buttonKMShow As Fluent.MenuItem
    Protected WithEvents buttonKMHide As Fluent.MenuItem
    Protected WithEvents buttonKMLock As Fluent.MenuItem
    Protected WithEvents buttonKMSett As Fluent.MenuItem

    Protected WithEvents buttonKundenbestellung As Fluent.SplitButton
    Protected WithEvents buttonKBShow As Fluent.MenuItem
    Protected WithEvents buttonKBHide As Fluent.MenuItem
    Protected WithEvents buttonKBLock As Fluent.MenuItem
    Protected WithEvents buttonKBSett As Fluent.MenuItem

    Protected WithEvents buttonRechnungsübersicht As Fluent.SplitButton
    Protected WithEvents buttonRUShow As Fluent.MenuItem
    Protected WithEvents buttonRUHide As Fluent.MenuItem
    Protected WithEvents buttonRUSett As Fluent.MenuItem

    Protected WithEvents buttonBildschirmtastatur As Fluent.Button


    Protected WithEvents BezahlenGroup As Fluent.RibbonTabItem
    Protected WithEvents buttonRFertig As Fluent.Button
    Protected WithEvents buttonRAbbruch As Fluent.Button
    Protected WithEvents buttonBar As Fluent.Button
    Protected WithEvents buttonUnbar As Fluent.Button
    Protected WithEvents buttonOnline As Fluent.Button
    Protected WithEvents CheckBox_BezahlenLager As System.Windows.Controls.CheckBox
    Protected WithEvents buttonBezahlenechnungZuKunde As Fluent.Button
    Protected WithEvents buttonGutschein As Fluent.Button
    Protected WithEvents buttonBezahlenDetails As Fluent.Button
    Protected WithEvents buttonBezahlenUmrechnen As Fluent.Button
    Protected WithEvents buttonBezahlenSammelrechnung As Fluent.Button
    Protected WithEvents buttonBezahlenBonDrucken As Fluent.SplitButton
    Protected WithEvents buttonBezahlenBonDruckenWindowsDrucker As Fluent.MenuItem
    Protected WithEvents buttonBezahlenBonDruckenDirektdruck As Fluent.MenuItem
    Protected WithEvents buttonLieferschein As Fluent.SplitButton
    Protected WithEvents buttonLieferschein2 As Fluent.MenuItem
    Protected WithEvents buttonLieferscheinZuKunde As Fluent.MenuItem
    Protected WithEvents buttonBezahlenBonVorschau As Fluent.SplitButton
    Protected WithEvents buttonBezahlenBonVorschauKundenbeleg As Fluent.MenuItem
    Protected WithEvents buttonBezahlenBonVorschauLieferschein As Fluent.MenuItem
    Protected WithEvents buttonBezahlenBonConfig As Fluent.DropDownButton
    Protected WithEvents buttonBezahlenBonConfigPrinter As Fluent.MenuItem
    Protected WithEvents buttonBezahlenBonConfigText As Fluent.MenuItem


    Protected WithEvents TischuebersichtGroup As Fluent.RibbonTabItem
    Protected WithEvents buttonTischBeenden As Fluent.Button
    Protected WithEvents buttonTischHinzufügen As Fluent.Button
    Protected WithEvents buttonTischAlleEntfernen As Fluent.Button
    Protected WithEvents buttonTischNormal As Fluent.Button
    Protected WithEvents buttonTischBearbeiten As Fluent.Button
    Protected WithEvents buttonTischLöschen As Fluent.Button
    Protected WithEvents buttonTischVerschieben As Fluent.Button
    Protected WithEvents buttonTischImport As Fluent.Button
    Protected WithEvents buttonTischExport As Fluent.Button

    Protected WithEvents TabControl3 As System.Windows.Controls.TabControl
    Protected WithEvents MainBlur As System.Windows.Media.Effects.BlurEffect
    Protected WithEvents TabItem_Main As System.Windows.Controls.TabItem
    Protected WithEvents TabControl1 As System.Windows.Controls.TabControl
    Protected WithEvents TabItemRechnung As System.Windows.Controls.TabItem

    Protected WithEvents SchnellzugriffRow As System.Windows.Controls.RowDefinition
    Protected WithEvents GroupBox_Rechnung As System.Windows.Controls.GroupBox

    Protected WithEvents KundenzuordnungsGrid As System.Windows.Controls.Grid
    Protected WithEvents KundenzuordnungsGridTextBlock As System.Windows.Controls.TextBlock
    Protected WithEvents KundenzuordnungsgridButtonDelete As System.Windows.Controls.Button
    Protected WithEvents RechnungsnummerGrid As System.Windows.Controls.Grid
    Protected WithEvents TextBlock_Rechnungsnummer As System.Windows.Controls.TextBlock
    Protected WithEvents RechnungsnummerButtonRefresh As System.Windows.Controls.Button
    Protected WithEvents ListViewRechnung As System.Windows.Controls.ListView

    Protected WithEvents buttonMarkErledigt2 As System.Windows.Controls.MenuItem
    Protected WithEvents buttonMarkAusstehend2 As System.Windows.Controls.MenuItem
    Protected WithEvents buttonSplit2 As System.Windows.Controls.MenuItem
    Protected WithEvents buttonSubBon2 As System.Windows.Controls.MenuItem
    Protected WithEvents buttonRabattArtikel2 As System.Windows.Controls.MenuItem
    Protected WithEvents buttonEditArtikel2 As System.Windows.Controls.MenuItem
    Protected WithEvents chk_Products As System.Windows.Controls.CheckBox
    Protected WithEvents GVC_Bild As System.Windows.Controls.GridViewColumn
    Protected WithEvents Column_Price As System.Windows.Controls.TextBlock
    Protected WithEvents SchnellzugriffGrid As System.Windows.Controls.Grid

    Protected WithEvents TabItemRechnungWechseln As System.Windows.Controls.TabItem
    Protected WithEvents GroupBox_Rechnungen1 As System.Windows.Controls.GroupBox
    Protected WithEvents ListViewRechnungen As System.Windows.Controls.ListView

    Protected WithEvents buttonMarkierteRechnungNamenAendern As System.Windows.Controls.MenuItem
    Protected WithEvents buttonMarkierteRechnungenLoeschen As System.Windows.Controls.MenuItem
    Protected WithEvents RechnungsnameGridViewColumn As System.Windows.Controls.GridViewColumn

    Protected WithEvents Button_Tischuebersicht As System.Windows.Controls.Button

    Protected WithEvents TabControl2 As System.Windows.Controls.TabControl
    Protected WithEvents TabItem_Rechnung_Left As System.Windows.Controls.TabItem

    Protected WithEvents GroupBox_Zwischensumme As System.Windows.Controls.GroupBox
    Protected WithEvents lbl_Products As System.Windows.Controls.TextBlock
    Protected WithEvents lbl_Elements As System.Windows.Controls.TextBlock
    Protected WithEvents lbl_Price As System.Windows.Controls.TextBlock

    Protected WithEvents GroupBox_Eingabe As System.Windows.Controls.GroupBox
    Protected WithEvents lblEingabeInfo As System.Windows.Controls.TextBlock
    Protected WithEvents Border_TextBox_Eingabe_Container As System.Windows.Controls.Border
    Protected WithEvents TextBox_Eingabe As System.Windows.Controls.TextBox

    Protected WithEvents GroupBox_Uhr As System.Windows.Controls.GroupBox
    Protected WithEvents GridClock As System.Windows.Controls.Grid
    Protected WithEvents ClockHour As System.Windows.Documents.Run
    Protected WithEvents ClockMinutes As System.Windows.Documents.Run
    Protected WithEvents ClockDate As System.Windows.Documents.Run
    Protected WithEvents AnalogClock1 As CheckoutDesk.AnalogClock
    Protected WithEvents TabItem_Bezahlen_Left As System.Windows.Controls.TabItem
    Protected WithEvents TextBlock_ZuZahlen As System.Windows.Controls.TextBlock

    Protected WithEvents lbl_ZuZahlen As System.Windows.Controls.TextBlock
    Protected WithEvents TextBlock_Gegeben As System.Windows.Controls.TextBlock
    Protected WithEvents txt_Gegeben As System.Windows.Controls.TextBox
    Protected WithEvents lbl_Gegeben_Waehrung As System.Windows.Controls.TextBlock
    Protected WithEvents TextBlock_Rueckgeld As System.Windows.Controls.TextBlock
    Protected WithEvents lbl_Rueckgeld As System.Windows.Controls.TextBlock

    Protected WithEvents GroupBox_Ziffernblock As System.Windows.Controls.GroupBox
    Protected WithEvents Button1 As System.Windows.Controls.Button
    Protected WithEvents Button2 As System.Windows.Controls.Button
    Protected WithEvents Button3 As System.Windows.Controls.Button
    Protected WithEvents Button4 As System.Windows.Controls.Button
    Protected WithEvents Button5 As System.Windows.Controls.Button
    Protected WithEvents Button6 As System.Windows.Controls.Button
    Protected WithEvents Button7 As System.Windows.Controls.Button
    Protected WithEvents Button8 As System.Windows.Controls.Button
    Protected WithEvents Button9 As System.Windows.Controls.Button
    Protected WithEvents ButtonOK As System.Windows.Controls.Button
    Protected WithEvents ButtonCancel As System.Windows.Controls.Button
    Protected WithEvents ButtonKomma As System.Windows.Controls.Button
    Protected WithEvents Button0 As System.Windows.Controls.Button
    Protected WithEvents ButtonMore As System.Windows.Controls.Button
    Protected WithEvents ManualAdd As System.Windows.Controls.MenuItem
    Protected WithEvents ManualSub As System.Windows.Controls.MenuItem
    Protected WithEvents MultiAdd As System.Windows.Controls.MenuItem
    Protected WithEvents ManualRab As System.Windows.Controls.MenuItem

    Protected WithEvents TabItem_Tisch As System.Windows.Controls.TabItem
    Protected WithEvents TischuebersichtGrid As System.Windows.Controls.Grid
#End Region

End Class
