''' <summary>The day that was double-clicked in a MonthView, for a new appointment on it.</summary>
Public Class NewAppointmentEventArgs
    Inherits EventArgs
    Public Property StartDate As Date?
End Class

''' <summary>Raised once a MonthView shows another month; its DisplayStartDate holds the new one.</summary>
Public Class MonthChangedEventArgs
    Inherits EventArgs
End Class

''' <summary>
''' A month of day boxes, Monday first, each listing the appointments that start on its day. An
''' appointment can be dragged onto another day of the month.
''' </summary>
Partial Public Class MonthView
    Inherits System.Windows.Controls.UserControl

    Public Event DayBoxDoubleClicked(ByVal e As NewAppointmentEventArgs)
    Public Event AppointmentDblClicked(ByVal Appointment_Id As Integer)
    Public Event AppointmentMoved(ByVal Appointment_Id As Integer, ByVal OldDayOfMonth As Integer, ByVal NewDayOfMonth As Integer)
    Public Event DisplayMonthChanged(ByVal e As MonthChangedEventArgs)

    Private _DisplayStartDate As Date = New Date(Today.Year, Today.Month, 1)
    Private _MonthAppointments As New List(Of Appointment)
    ''' <summary>Where the mouse went down on an appointment; a drag starts only once it moved away.</summary>
    Private dragStart As Point

    Public Sub New()
        InitializeComponent()
        ZeigeMonat()
    End Sub

    ''' <summary>The first day of the month shown; any day of a month shows that month.</summary>
    Public Property DisplayStartDate As Date
        Get
            Return _DisplayStartDate
        End Get
        Set(value As Date)
            _DisplayStartDate = New Date(value.Year, value.Month, 1)
            ZeigeMonat()
        End Set
    End Property

    ''' <summary>The appointments to show; each appears in the box of its start day, if that lies in the month shown.</summary>
    Friend Property MonthAppointments As List(Of Appointment)
        Get
            Return _MonthAppointments
        End Get
        Set(value As List(Of Appointment))
            _MonthAppointments = value
            ZeigeMonat()
        End Set
    End Property

    Private Sub ZeigeMonat()
        TextBlock_Monat.Text = _DisplayStartDate.ToString("MMMM yyyy", New Globalization.CultureInfo("de-DE"))
        Grid_Tage.Children.Clear()
        ' The boxes before the 1st stay empty, so each day sits under its weekday.
        For i As Integer = 1 To (_DisplayStartDate.DayOfWeek + 6) Mod 7
            Grid_Tage.Children.Add(New Border With {.Background = Brushes.WhiteSmoke, .BorderBrush = Brushes.LightGray, .BorderThickness = New Thickness(0.5)})
        Next
        For tag As Integer = 0 To Date.DaysInMonth(_DisplayStartDate.Year, _DisplayStartDate.Month) - 1
            Grid_Tage.Children.Add(Tagesfeld(_DisplayStartDate.AddDays(tag)))
        Next
    End Sub

    Private Function Tagesfeld(datum As Date) As Border
        Dim liste As New StackPanel
        liste.Children.Add(New TextBlock With {.Text = datum.Day.ToString, .FontWeight = FontWeights.Bold, .Margin = New Thickness(2, 0, 0, 0)})
        For Each apt As Appointment In _MonthAppointments.Where(Function(a) a.StartTime.HasValue AndAlso a.StartTime.Value.Date = datum).OrderBy(Function(a) a.StartTime.Value)
            Dim eintrag As New TextBlock With {.Text = apt.StartTime.Value.ToString("HH:mm") & " " & apt.Subject, .ToolTip = apt.Subject, .Tag = apt,
                                               .Background = Brushes.LightSteelBlue, .Margin = New Thickness(1), .TextTrimming = TextTrimming.CharacterEllipsis}
            AddHandler eintrag.MouseLeftButtonDown, AddressOf Termin_MouseLeftButtonDown
            AddHandler eintrag.MouseMove, AddressOf Termin_MouseMove
            liste.Children.Add(eintrag)
        Next
        Dim feld As New Border With {.Child = liste, .Tag = datum, .AllowDrop = True, .ClipToBounds = True,
                                     .Background = If(datum = Today, Brushes.LightYellow, Brushes.White), .BorderBrush = Brushes.LightGray, .BorderThickness = New Thickness(0.5)}
        AddHandler feld.MouseLeftButtonDown, AddressOf Tag_MouseLeftButtonDown
        AddHandler feld.Drop, AddressOf Tag_Drop
        Return feld
    End Function

    ''' <summary>
    ''' CalendarWindow reads the id as the 1-based position in _myAppointmentsList. NewAppointment
    ''' numbers appointments that way, but editing or deleting one moves the others, so the
    ''' position is passed.
    ''' </summary>
    Private Shared Function Id(apt As Appointment) As Integer
        Return _myAppointmentsList.IndexOf(apt) + 1
    End Function

    Private Sub Tag_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        If e.ClickCount = 2 Then
            RaiseEvent DayBoxDoubleClicked(New NewAppointmentEventArgs With {.StartDate = CType(CType(sender, Border).Tag, Date)})
        End If
    End Sub

    Private Sub Termin_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        dragStart = e.GetPosition(Me)
        If e.ClickCount = 2 Then
            ' Handled, so the day box below does not take it as a double-click on the day.
            e.Handled = True
            RaiseEvent AppointmentDblClicked(Id(CType(CType(sender, TextBlock).Tag, Appointment)))
        End If
    End Sub

    Private Sub Termin_MouseMove(sender As Object, e As MouseEventArgs)
        Dim weg As Vector = e.GetPosition(Me) - dragStart
        If e.LeftButton = MouseButtonState.Pressed AndAlso (Math.Abs(weg.X) > SystemParameters.MinimumHorizontalDragDistance OrElse Math.Abs(weg.Y) > SystemParameters.MinimumVerticalDragDistance) Then
            DragDrop.DoDragDrop(CType(sender, TextBlock), CType(sender, TextBlock).Tag, DragDropEffects.Move)
        End If
    End Sub

    ''' <summary>Moves start and end by the same number of days, so the appointment keeps its times and length.</summary>
    Private Sub Tag_Drop(sender As Object, e As DragEventArgs)
        Dim apt As Appointment = CType(e.Data.GetData(GetType(Appointment)), Appointment)
        Dim neuerTag As Date = CType(CType(sender, Border).Tag, Date)
        If apt Is Nothing OrElse apt.StartTime.Value.Date = neuerTag Then Return
        Dim alterTag As Integer = apt.StartTime.Value.Day
        Dim verschiebung As TimeSpan = neuerTag - apt.StartTime.Value.Date
        apt.StartTime = apt.StartTime.Value + verschiebung
        If apt.EndTime.HasValue Then apt.EndTime = apt.EndTime.Value + verschiebung
        ZeigeMonat()
        RaiseEvent AppointmentMoved(Id(apt), alterTag, neuerTag.Day)
    End Sub

    Private Sub Button_Zurueck_Click(sender As Object, e As RoutedEventArgs) Handles Button_Zurueck.Click
        DisplayStartDate = _DisplayStartDate.AddMonths(-1)
        RaiseEvent DisplayMonthChanged(New MonthChangedEventArgs)
    End Sub

    Private Sub Button_Vor_Click(sender As Object, e As RoutedEventArgs) Handles Button_Vor.Click
        DisplayStartDate = _DisplayStartDate.AddMonths(1)
        RaiseEvent DisplayMonthChanged(New MonthChangedEventArgs)
    End Sub
End Class
