Imports System
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports Xceed.Wpf.Toolkit
Imports Fluent
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.Media
Imports WinForms = System.Windows.Forms
Imports CheckoutDesk.Translation

Partial Public Class MainWindow
	Inherits Fluent.RibbonWindow

End Class
