' Handles the click of the ThumbBtn_CashDrawer button in this part of the MainWindow partial class
' by passing it straight to OpenCashDrawer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports Xceed
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.PropertyGrid
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors
Imports Microsoft.Win32
Imports Fluent
Imports System.Windows.Threading
Imports System.Drawing.Text


Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

#Region "Button Click - DropDownButton Click Events"

#Region "Thumbnailinfos"
    ''' <summary>
    ''' Bound through Handles, so it runs on every Click of ThumbBtn_CashDrawer. Sender and event
    ''' arguments are ignored.
    ''' </summary>
    Private Sub ThumbBtn_CashDrawer_Click(sender As Object, e As EventArgs) Handles ThumbBtn_CashDrawer.Click
        OpenCashDrawer()
    End Sub
#End Region

#End Region

End Class
