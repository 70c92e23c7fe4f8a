' Declares the state that the main Fluent ribbon window keeps across its partial class
' declarations: a public ODBC connection, the customers for the shopping cart and the delivery
' note, bill data, a tray menu item and the animation storyboards. Apart from the tray menu item,
' which is created with the window, every field starts as Nothing, so code in the class must
' assign a field before using it.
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
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Windows.Automation
Imports System.Windows.Media.Animation
Imports Xceed.Wpf.Toolkit
Imports Microsoft.Win32
Imports System.Media
Imports WinForms = System.Windows.Forms
Imports CheckoutDesk.Translation
Imports GeneralTools
Imports DatenaustauschDLL
Imports System.Windows.Controls.Primitives
Imports System.Data.SqlClient
Imports CheckoutDesk.CDAdressverwaltung.BusinessLogicLayer
Imports CheckoutDesk.CDAdressverwaltung.DatabaseLayer
Imports CheckoutDesk.CDAdressverwaltung.FormsLayer
Imports CheckoutDesk.CDArtikelverwaltung.BusinessLogicLayer
Imports CheckoutDesk.CDArtikelverwaltung.DatabaseLayer
Imports CheckoutDesk.CDArtikelverwaltung.FormsLayer
Imports CheckoutDesk.CDInvoice.BusinessLogicLayer
Imports CheckoutDesk.CDInvoice.DatabaseLayer
Imports CheckoutDesk.CDInvoice.FormsLayer
Imports CheckoutDesk.CheckoutDesk
Imports updateSystemDotNet.Controller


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

    ''' <summary>
    ''' A Dim field in a class is Private, so it is visible to every partial declaration of
    ''' MainWindow but not outside it.
    ''' </summary>
    Dim bc As BillControl
#End Region

#Region "MotherfuckingZiffernblock"
    'MotherfuckingZiffernblock:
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
    Private WithEvents Item_OpenCashDrawer As New System.Windows.Forms.ToolStripMenuItem("Kassenlade auswerfen")
#End Region


#Region "Globale Declarations"

#End Region

#Region "Properties"

#End Region

#Region "Ziffernblock Globale Declarations"
    ''' <summary>
    ''' This list is never created here and stays Nothing until assigned, so calling Add or
    ''' iterating it before then throws a NullReferenceException.
    ''' </summary>
    Dim currentBills As List(Of Rechnung)

#End Region

    ''' <summary>
    ''' These five storyboards are public but unassigned, so each needs a Storyboard assigned before
    ''' Begin can be called on it.
    ''' </summary>
    Public MainBlurAnim As Media.Animation.Storyboard
    Public MainDeblurAnim As Media.Animation.Storyboard
    Public GreenTipAnim As Media.Animation.Storyboard
    Public RedTipAnim As Media.Animation.Storyboard
    Public WhiteTipAnim As Media.Animation.Storyboard

    ''' <summary>
    ''' The Cursor type is written with its full namespace because System.Windows.Forms is also
    ''' imported, so an unqualified Cursor would be ambiguous.
    ''' </summary>
    Dim defaultcursor As System.Windows.Input.Cursor


    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to events of whatever MainWindow is
    ''' stored here; assigning another instance moves those handlers to it.
    ''' </summary>
    Dim WithEvents window As MainWindow

End Class
