''' <summary>
''' Shows the appointments of the displayed month in AptCalendar, taken from the shared
''' _myAppointmentsList. Each handler that can change the list or the displayed month ends by
''' calling SetAppointments, which refilters the list and hands the result to the calendar. New and
''' changed appointments go through the modal NewAppointment dialog, so the refresh runs only after
''' that dialog closes. The menu can also clear, load, save and print the list, and window_closed
''' becomes True once the window starts closing.
''' </summary>
Public Class CalendarWindow
    Public window_closed As Boolean = False
    Private Sub CalendarWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        window_closed = True
    End Sub
    Private Sub CalendarWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetAppointments()
    End Sub

    ''' <summary>
    ''' Start and end both default to the double-clicked day.
    ''' </summary>
    Private Sub DayBoxDoubleClicked_event(ByVal e As NewAppointmentEventArgs) Handles AptCalendar.DayBoxDoubleClicked
        Dim NewApts As New NewAppointment
        NewApts.Owner = Me
        NewApts.Calendar_Start.SelectedDate = e.StartDate
        NewApts.Calendar_End.SelectedDate = e.StartDate
        NewApts.ShowDialog()
        SetAppointments()
    End Sub
    ''' <summary>
    ''' Appointment_Id is used as a 1-based position in the list: an Id of 3 reads item 2, and
    ''' changeid is given that same 0-based index.
    ''' </summary>
    Private Sub AppointmentDblClicked(ByVal Appointment_Id As Integer) Handles AptCalendar.AppointmentDblClicked

        Dim NewApts As New NewAppointment
        NewApts.Owner = Me
        NewApts.change = True
        NewApts.changeid = Appointment_Id - 1

        NewApts.TextBox_Description.Text = _myAppointmentsList.Item(Appointment_Id - 1).Subject
        NewApts.Calendar_Start.SelectedDate = _myAppointmentsList.Item(Appointment_Id - 1).StartTime
        NewApts.Calendar_End.SelectedDate = _myAppointmentsList.Item(Appointment_Id - 1).EndTime
        NewApts.IUD_HR_Start.Value = _myAppointmentsList.Item(Appointment_Id - 1).StartTime.Value.Hour
        NewApts.IUD_MIN_START.Value = _myAppointmentsList.Item(Appointment_Id - 1).StartTime.Value.Minute
        NewApts.IUD_HR_End.Value = _myAppointmentsList.Item(Appointment_Id - 1).EndTime.Value.Hour
        NewApts.IUD_MIN_End.Value = _myAppointmentsList.Item(Appointment_Id - 1).EndTime.Value.Minute
        ' Button2 of the dialog is made visible only on this edit path.
        NewApts.Button2.Visibility = Windows.Visibility.Visible
        NewApts.ShowDialog()
        SetAppointments()

    End Sub
    Private Sub AppointmentMoved_event(ByVal Appointment_Id As Integer, ByVal OldDayOfMonth As Integer, ByVal NewDayOfMonth As Integer) Handles AptCalendar.AppointmentMoved

    End Sub
    Private Sub DisplayMonthChanged(ByVal e As MonthChangedEventArgs) Handles AptCalendar.DisplayMonthChanged
        SetAppointments()
    End Sub
    Public Sub SetAppointments()


        ' Keeps only appointments whose start time is set and falls in both the month and the year
        ' of DisplayStartDate, so the same month in another year is left out. An appointment that
        ' starts in an earlier month is not shown, even if it runs into this month.
        AptCalendar.MonthAppointments = _myAppointmentsList.FindAll(Function(apt As Appointment) (apt.StartTime.HasValue AndAlso apt.StartTime.Value.Month = AptCalendar.DisplayStartDate.Month AndAlso apt.StartTime.Value.Year = AptCalendar.DisplayStartDate.Year))

    End Sub


    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuItem1.Click
        Dim NewApts As New NewAppointment
        NewApts.Owner = Me
        ' A new appointment starts and ends today at the current hour and minute.
        NewApts.Calendar_Start.SelectedDate = Today()
        NewApts.Calendar_End.SelectedDate = Today()
        NewApts.IUD_HR_Start.Value = My.Computer.Clock.LocalTime.Hour
        NewApts.IUD_HR_End.Value = My.Computer.Clock.LocalTime.Hour
        NewApts.IUD_MIN_START.Value = My.Computer.Clock.LocalTime.Minute
        NewApts.IUD_MIN_End.Value = My.Computer.Clock.LocalTime.Minute
        NewApts.ShowDialog()
        SetAppointments()
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuItem2.Click
        ' Only a Yes answer clears the list, and only in memory; nothing is saved here.
        If MessageBox.Show("Sind Sie sicher, dass Sie den gesamten Kalender löschen möchten?", "Kalender löschen", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.Yes Then
            _myAppointmentsList.Clear()
            SetAppointments()
        End If
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuItem3.Click
        Dim o As New Windows.Forms.OpenFileDialog
        o.Filter = "CheckoutDesk-Kalender|*.cdcal"
        If o.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Loads into the shared list itself, so the refresh that follows shows the loaded
            ' data.
            LoadCalendar(o.FileName, True, _myAppointmentsList)
            SetAppointments()
        End If
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuItem4.Click
        Dim s As New Windows.Forms.SaveFileDialog
        s.Filter = "CheckoutDesk-Kalender|*.cdcal"
        If s.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Saves the whole list, not just the month on screen.
            SaveCalendar(s.FileName, _myAppointmentsList)
        End If
    End Sub

    Private Sub MenuItem_Print_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuItem_Print.Click
        ' The print window reads the shared list itself, so it prints what the list holds when the
        ' window opens.
        Dim NewPrnt As New CalendarPrint
        NewPrnt.Owner = Me
        NewPrnt.ShowDialog()
    End Sub
End Class
