Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Fluent
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Partial Public Class MainWindow
    Inherits RibbonWindow


#Region "Properties"

#End Region


End Class
