Imports System.Windows
Imports System.Windows.Controls


Partial Public Class Einstellungen
    Inherits Window
End Class
