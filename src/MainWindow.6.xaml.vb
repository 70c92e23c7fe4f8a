Imports GeneralTools
Imports System.Windows.Threading
Imports DatenaustauschDLL
Imports System.Net.Mail
Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

End Class
