'''<summary>
'''RechnungViewer
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class RechnungViewer
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents ListViewRechnung As System.Windows.Controls.ListView

    Friend WithEvents CM_Main As System.Windows.Controls.ContextMenu

    Friend WithEvents CM_Drucken As System.Windows.Controls.MenuItem

    Friend WithEvents CM_PrintPreview As System.Windows.Controls.MenuItem

    Friend WithEvents TextBlock_PreisHeader As System.Windows.Controls.TextBlock

    Friend WithEvents TextBlock_Summe As System.Windows.Controls.TextBlock

    Friend WithEvents TextBlock_RNr As System.Windows.Controls.TextBlock

    Friend WithEvents Button_BenutzerOptions As System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/CheckoutDesk;component/rechnungviewer.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ListViewRechnung = CType(target,System.Windows.Controls.ListView)
            Return
        End If
        If (connectionId = 2) Then
            Me.CM_Main = CType(target,System.Windows.Controls.ContextMenu)
            Return
        End If
        If (connectionId = 3) Then
            Me.CM_Drucken = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 4) Then
            Me.CM_PrintPreview = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 5) Then
            Me.TextBlock_PreisHeader = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 6) Then
            Me.TextBlock_Summe = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 7) Then
            Me.TextBlock_RNr = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.Button_BenutzerOptions = CType(target,System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
