' Stand-in for the Extended WPF Toolkit (Xceed.Wpf.Toolkit, xmlns "http://schemas.xceed.com/wpf/xaml/toolkit"),
' which the package registry here does not serve. It holds only the controls and members that
' CheckoutDesk uses: the numeric up-down controls and the colour picker.

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

''' <summary>
''' A text box that holds a number: Value stays within Minimum and Maximum, the arrow keys and the
''' mouse wheel step it by Increment, typed text is taken on Enter or when the focus leaves, and
''' every change raises ValueChanged.
''' </summary>
Public MustInherit Class CommonNumericUpDown(Of T As {Structure, IComparable, IConvertible})
    Inherits TextBox

    ''' <summary>
    ''' In this stub the control is itself a TextBox, so Text, keys and focus are the TextBox's own.
    ''' In the toolkit the up-down controls derive from Control and hold their text box inside their
    ''' template.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty =
        DependencyProperty.Register("Value", GetType(T?), GetType(CommonNumericUpDown(Of T)),
                                    New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                                  AddressOf OnValueChanged, AddressOf CoerceValue))
    Public Shared ReadOnly MinimumProperty As DependencyProperty =
        DependencyProperty.Register("Minimum", GetType(T), GetType(CommonNumericUpDown(Of T)),
                                    New PropertyMetadata(MinOf(), AddressOf OnLimitChanged))
    Public Shared ReadOnly MaximumProperty As DependencyProperty =
        DependencyProperty.Register("Maximum", GetType(T), GetType(CommonNumericUpDown(Of T)),
                                    New PropertyMetadata(MaxOf(), AddressOf OnLimitChanged))
    Public Shared ReadOnly IncrementProperty As DependencyProperty =
        DependencyProperty.Register("Increment", GetType(T), GetType(CommonNumericUpDown(Of T)),
                                    New PropertyMetadata(CType(Convert.ChangeType(1, GetType(T)), T)))
    Public Shared ReadOnly ValueChangedEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble,
                                         GetType(RoutedPropertyChangedEventHandler(Of Object)), GetType(CommonNumericUpDown(Of T)))

    Public Property FormatString As String = ""
    Public Property Watermark As Object
    ''' <summary>
    ''' ShowButtonSpinner and Watermark are only stored in this stub: it draws no spinner buttons
    ''' and no watermark, unlike the toolkit's up-down controls, which show both. Here a value
    ''' changes only through the arrow keys, the mouse wheel, typed text or code.
    ''' </summary>
    Public Property ShowButtonSpinner As Boolean = True

    Public Custom Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)
        AddHandler(value As RoutedPropertyChangedEventHandler(Of Object))
            [AddHandler](ValueChangedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedPropertyChangedEventHandler(Of Object))
            [RemoveHandler](ValueChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
            [RaiseEvent](e)
        End RaiseEvent
    End Event

    Public Property Value As T?
        Get
            Return DirectCast(GetValue(ValueProperty), T?)
        End Get
        Set(value As T?)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property Minimum As T
        Get
            Return DirectCast(GetValue(MinimumProperty), T)
        End Get
        Set(value As T)
            SetValue(MinimumProperty, value)
        End Set
    End Property

    Public Property Maximum As T
        Get
            Return DirectCast(GetValue(MaximumProperty), T)
        End Get
        Set(value As T)
            SetValue(MaximumProperty, value)
        End Set
    End Property

    Public Property Increment As T
        Get
            Return DirectCast(GetValue(IncrementProperty), T)
        End Get
        Set(value As T)
            SetValue(IncrementProperty, value)
        End Set
    End Property

    Private Shared Function MinOf() As T
        Return CType(GetType(T).GetField("MinValue").GetValue(Nothing), T)
    End Function

    Private Shared Function MaxOf() As T
        Return CType(GetType(T).GetField("MaxValue").GetValue(Nothing), T)
    End Function

    Private Shared Function CoerceValue(d As DependencyObject, baseValue As Object) As Object
        If baseValue Is Nothing Then Return Nothing
        Dim c = DirectCast(d, CommonNumericUpDown(Of T))
        Dim v = DirectCast(baseValue, T)
        If v.CompareTo(c.Minimum) < 0 Then Return c.Minimum
        If v.CompareTo(c.Maximum) > 0 Then Return c.Maximum
        Return v
    End Function

    Private Shared Sub OnLimitChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        d.CoerceValue(ValueProperty)
    End Sub

    Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim c = DirectCast(d, CommonNumericUpDown(Of T))
        c.ShowValue()
        c.RaiseEvent(New RoutedPropertyChangedEventArgs(Of Object)(e.OldValue, e.NewValue, ValueChangedEvent))
    End Sub

    Private Sub ShowValue()
        Dim v = Value
        Text = If(v.HasValue, DirectCast(DirectCast(v.Value, Object), IFormattable).ToString(FormatString, Nothing), "")
    End Sub

    ''' <summary>Steps the value by Increment times the given sign, from Minimum (or 0) when it is empty.</summary>
    Public Sub [Step](sign As Integer)
        Dim start As Decimal = If(Value.HasValue, Convert.ToDecimal(Value.Value), Math.Max(0D, Convert.ToDecimal(Minimum)))
        Dim target As Decimal = start + sign * Convert.ToDecimal(Increment)
        If target > Convert.ToDecimal(Maximum) Then target = Convert.ToDecimal(Maximum)
        If target < Convert.ToDecimal(Minimum) Then target = Convert.ToDecimal(Minimum)
        Value = CType(Convert.ChangeType(target, GetType(T)), T)
    End Sub

    ''' <summary>
    ''' Takes the typed text as the value, read in the current culture as ShowValue writes it (with or
    ''' without the currency sign); text that is no number shows the value again.
    ''' </summary>
    Public Sub CommitText()
        Dim parsed As Decimal
        If Text.Trim() = "" Then
            Value = Nothing
        ElseIf Decimal.TryParse(Text, Globalization.NumberStyles.Currency, Nothing, parsed) Then
            If parsed > Convert.ToDecimal(Maximum) Then parsed = Convert.ToDecimal(Maximum)
            If parsed < Convert.ToDecimal(Minimum) Then parsed = Convert.ToDecimal(Minimum)
            Value = CType(Convert.ChangeType(parsed, GetType(T)), T)
        End If
        ShowValue()
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        Select Case e.Key
            Case Key.Up
                [Step](1)
                e.Handled = True
            Case Key.Down
                [Step](-1)
                e.Handled = True
            Case Key.Enter
                CommitText()
        End Select
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
        If IsKeyboardFocusWithin Then
            [Step](Math.Sign(e.Delta))
            e.Handled = True
        End If
        MyBase.OnMouseWheel(e)
    End Sub

    Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        CommitText()
        MyBase.OnLostKeyboardFocus(e)
    End Sub
End Class

Public Class IntegerUpDown
    Inherits CommonNumericUpDown(Of Integer)
End Class

Public Class DecimalUpDown
    Inherits CommonNumericUpDown(Of Decimal)
End Class

Public Class DoubleUpDown
    Inherits CommonNumericUpDown(Of Double)
End Class

''' <summary>A colour picker: a list of the named colours; SelectedColor is the chosen one.</summary>
Public Class ColorPicker
    Inherits ComboBox

    Public Shared ReadOnly SelectedColorProperty As DependencyProperty =
        DependencyProperty.Register("SelectedColor", GetType(Color), GetType(ColorPicker),
                                    New FrameworkPropertyMetadata(Colors.Black, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnSelectedColorChanged))

    Public Sub New()
        For Each p In GetType(Colors).GetProperties()
            Dim c = DirectCast(p.GetValue(Nothing, Nothing), Color)
            Items.Add(New ComboBoxItem With {.Content = p.Name, .Tag = c, .Background = New SolidColorBrush(c)})
        Next
    End Sub

    Public Property SelectedColor As Color
        Get
            Return DirectCast(GetValue(SelectedColorProperty), Color)
        End Get
        Set(value As Color)
            SetValue(SelectedColorProperty, value)
        End Set
    End Property

    Private Shared Sub OnSelectedColorChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim p = DirectCast(d, ColorPicker)
        p.Background = New SolidColorBrush(p.SelectedColor)
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        If SelectedItem IsNot Nothing Then SelectedColor = DirectCast(DirectCast(SelectedItem, ComboBoxItem).Tag, Color)
    End Sub
End Class
