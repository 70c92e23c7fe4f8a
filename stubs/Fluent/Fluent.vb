' Stand-in for the Fluent.Ribbon library (namespace Fluent, xmlns "urn:fluent-ribbon"), which the
' package registry here does not serve. It holds only the types and members that CheckoutDesk uses,
' each on the plain WPF control whose behaviour the program relies on.

<Assembly: XmlnsDefinition("urn:fluent-ribbon", "Fluent")>
<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>

''' <summary>The main window base: a plain Window.</summary>
Public Class RibbonWindow
    Inherits Window
End Class

''' <summary>
''' The ribbon: a tab control of RibbonTabItems; Menu (the backstage) is shown as its first tab. Its
''' background is the theme's RibbonBackgroundBrush, looked up again whenever the theme is swapped.
''' </summary>
<ContentProperty("Tabs")>
Public Class Ribbon
    Inherits TabControl

    Public Shared ReadOnly IsMinimizedProperty As DependencyProperty =
        DependencyProperty.Register("IsMinimized", GetType(Boolean), GetType(Ribbon),
                                    New PropertyMetadata(False, AddressOf OnIsMinimizedChanged))
    Public Shared ReadOnly MenuProperty As DependencyProperty =
        DependencyProperty.Register("Menu", GetType(Object), GetType(Ribbon), New PropertyMetadata(Nothing, AddressOf OnMenuChanged))

    Public Event IsMinimizedChanged As DependencyPropertyChangedEventHandler

    Public Property ShowQuickAccessToolBarAboveRibbon As Boolean = True
    Public ReadOnly Property ContextualGroups As New ObservableCollection(Of RibbonContextualTabGroup)
    Private menuTab As TabItem

    Public Sub New()
        SetResourceReference(BackgroundProperty, "RibbonBackgroundBrush")
    End Sub

    Public ReadOnly Property Tabs As ItemCollection
        Get
            Return Items
        End Get
    End Property

    Public Property IsMinimized As Boolean
        Get
            Return CBool(GetValue(IsMinimizedProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsMinimizedProperty, value)
        End Set
    End Property

    Public Property Menu As Object
        Get
            Return GetValue(MenuProperty)
        End Get
        Set(value As Object)
            SetValue(MenuProperty, value)
        End Set
    End Property

    Private Shared Sub OnIsMinimizedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim r = DirectCast(d, Ribbon)
        r.RaiseIsMinimizedChanged(e)
    End Sub

    Private Sub RaiseIsMinimizedChanged(e As DependencyPropertyChangedEventArgs)
        RaiseEvent IsMinimizedChanged(Me, e)
    End Sub

    Private Shared Sub OnMenuChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim r = DirectCast(d, Ribbon)
        If r.menuTab Is Nothing Then
            r.menuTab = New TabItem With {.Header = "Datei"}
            r.Items.Insert(0, r.menuTab)
        End If
        r.menuTab.Content = e.NewValue
    End Sub
End Class

''' <summary>A ribbon tab; Group names the contextual group whose visibility it follows.</summary>
Public Class RibbonTabItem
    Inherits TabItem

    Public Shared ReadOnly GroupProperty As DependencyProperty =
        DependencyProperty.Register("Group", GetType(RibbonContextualTabGroup), GetType(RibbonTabItem), New PropertyMetadata(Nothing, AddressOf OnGroupChanged))

    Public Property Group As RibbonContextualTabGroup
        Get
            Return DirectCast(GetValue(GroupProperty), RibbonContextualTabGroup)
        End Get
        Set(value As RibbonContextualTabGroup)
            SetValue(GroupProperty, value)
        End Set
    End Property

    Private Shared Sub OnGroupChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim t = DirectCast(d, RibbonTabItem)
        If e.NewValue IsNot Nothing Then
            t.SetBinding(VisibilityProperty, New Data.Binding("Visibility") With {.Source = e.NewValue})
        End If
    End Sub
End Class

''' <summary>A contextual tab group: its Visibility shows or hides the tabs that name it.</summary>
Public Class RibbonContextualTabGroup
    Inherits Control

    Public Property Header As Object
End Class

''' <summary>A group of controls on a ribbon tab, with a header below it.</summary>
Public Class RibbonGroupBox
    Inherits HeaderedItemsControl

    Public Sub New()
        ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(WrapPanel)))
    End Sub
End Class

''' <summary>A ribbon button: a plain Button whose Header is its content.</summary>
Public Class Button
    Inherits System.Windows.Controls.Button

    Public Property LargeIcon As Object
    Public Property Icon As Object
    Public Property SizeDefinition As String
    Public Property CanAddToQuickAccessToolBar As Boolean = True

    Public Property Header As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property
End Class

''' <summary>A ribbon menu item: a plain MenuItem.</summary>
Public Class MenuItem
    Inherits System.Windows.Controls.MenuItem

    Public Property LargeIcon As Object
    Public Property SizeDefinition As String
    Public Property CanAddToQuickAccessToolBar As Boolean = True
End Class

''' <summary>
''' A button that opens its items (menu items) below it when clicked: the SplitButton's menu, opened by
''' a left click instead of raising Click. A click on an item raises that item's Click and closes the menu.
''' </summary>
Public Class DropDownButton
    Inherits SplitButton

    Protected Overrides Sub OnClick()
        ContextMenu.PlacementTarget = Me
        ContextMenu.Placement = Primitives.PlacementMode.Bottom
        ContextMenu.IsOpen = True
    End Sub
End Class

''' <summary>
''' A button that raises Click for itself; its items (menu items) are in a menu that opens on a
''' right click, so their clicks stay their own.
''' </summary>
<ContentProperty("Items")>
Public Class SplitButton
    Inherits Button

    Public Sub New()
        ContextMenu = New ContextMenu
    End Sub

    Public ReadOnly Property Items As ItemCollection
        Get
            Return ContextMenu.Items
        End Get
    End Property
End Class

''' <summary>The application menu: a plain content control.</summary>
Public Class ApplicationMenu
    Inherits ContentControl
End Class

''' <summary>The backstage view: a tab control of BackstageTabItems.</summary>
Public Class BackstageTabControl
    Inherits TabControl
End Class

''' <summary>A backstage page.</summary>
Public Class BackstageTabItem
    Inherits TabItem
End Class

''' <summary>A separator between backstage pages that shows a header text.</summary>
Public Class SeparatorTabItem
    Inherits TabItem

    Public Sub New()
        IsEnabled = False
    End Sub
End Class
