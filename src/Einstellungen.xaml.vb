' Holds this WPF window's fields and declares the native DWM calls and margin structure used to
' extend the glass frame into the client area.
Imports System.Windows.Media.Animation
Imports System.Data.Odbc
Imports System.Drawing
Imports System.Drawing.Printing

Partial Public Class Einstellungen
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

#Region "DwmExtenFrame BS"
    Private GlobalDbConnection As System.Data.Odbc.OdbcConnection
    Private uc As UserControl
    ''' <summary>The bill number UD_RNr showed when loaded or last saved.</summary>
    Private RNrGezeigt As Integer
    Private MausLocation As System.Windows.Point

    ''' <summary>
    ''' The result comes back through the ByRef Boolean, not as a return value.
    ''' </summary>
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)
    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (ByVal hWnd As System.IntPtr, _
                                                                       ByRef pMarInset As Margins)

    ''' <summary>
    ''' The field order Left, Right, Top, Bottom must match the native margin layout that
    ''' DwmExtendFrameIntoClientArea reads, so do not reorder the fields.
    ''' </summary>
    Private Structure Margins
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer
        ''' <summary>
        ''' CInt rounds each fractional Thickness value to the nearest even integer, so 2.5 becomes
        ''' 2 and 3.5 becomes 4.
        ''' </summary>
        Public Sub New(ByVal t As Thickness)
            Left = CInt(t.Left)
            Right = CInt(t.Right)
            Top = CInt(t.Top)
            Bottom = CInt(t.Bottom)
        End Sub
    End Structure
#End Region

End Class
