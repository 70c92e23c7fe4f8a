Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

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

Imports Fluent

Imports Microsoft.Win32


Partial Class MainWindow
    Inherits Fluent.RibbonWindow

End Class
