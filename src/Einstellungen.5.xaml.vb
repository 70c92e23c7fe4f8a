Imports System.Windows.Controls
Imports System.Windows.Documents

Partial Public Class Einstellungen
    Inherits System.Windows.Window

End Class
