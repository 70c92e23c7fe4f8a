'''<summary>
'''RegConfigNew
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class RegConfigNew
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents CheckBox1 As System.Windows.Controls.CheckBox

    Friend WithEvents GroupBox1 As System.Windows.Controls.GroupBox

    Friend WithEvents TextBox1 As System.Windows.Controls.TextBox

    Friend WithEvents TextBox2 As System.Windows.Controls.TextBox

    Friend WithEvents CheckBox2 As System.Windows.Controls.CheckBox

    Friend WithEvents Button1 As System.Windows.Controls.Button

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
        Dim resourceLocater As System.Uri = New System.Uri("/CheckoutDesk;component/regconfignew.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.CheckBox1 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 2) Then
            Me.GroupBox1 = CType(target,System.Windows.Controls.GroupBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.TextBox1 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.TextBox2 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.CheckBox2 = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Button1 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
