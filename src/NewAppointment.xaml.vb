' A dialog that creates or edits an appointment from two calendar dates, hour and minute spinners
' and a description, writes it into the shared _myAppointmentsList, then calls cal.SetAppointments
' and closes. The caller sets change and changeid before showing it to switch into edit mode. The
' description and date handlers keep the save button disabled until all three inputs are filled.
Imports System.Windows
Imports System.Windows.Controls

Public Class NewAppointment
    ''' <summary>
    ''' False makes the save button append a new entry; True makes it replace the entry at changeid.
    ''' </summary>
    Public change As Boolean = False
    ''' <summary>
    ''' This is an index into _myAppointmentsList, not an AppointmentID; the delete button uses it
    ''' too.
    ''' </summary>
    Public changeid As Integer = 0


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        If change = False Then
            Dim x As New Appointment

            ' The shared counter is raised before use, so if it holds 4 the new appointment gets
            ' 5.
            AppointmentID += 1
            x.AppointmentID = AppointmentID
            ' Seconds are fixed at zero, and reading SelectedDate.Value relies on LookIfItIsOK
            ' enabling the button only once both dates are chosen.
            x.StartTime = New DateTime(Calendar_Start.SelectedDate.Value.Year, Calendar_Start.SelectedDate.Value.Month, Calendar_Start.SelectedDate.Value.Day, IUD_HR_Start.Value, IUD_MIN_START.Value, 0)
            x.EndTime = New DateTime(Calendar_End.SelectedDate.Value.Year, Calendar_End.SelectedDate.Value.Month, Calendar_End.SelectedDate.Value.Day, IUD_HR_End.Value, IUD_MIN_End.Value, 0)
            x.Subject = TextBox_Description.Text

            _myAppointmentsList.Add(x)
            cal.SetAppointments()
            Me.Close()
        Else
            ' changeid is a list index. The edited entry is removed, rebuilt with its own ID and
            ' appended, so it moves to the end of the list.
            Dim id As Integer = _myAppointmentsList(changeid).AppointmentID
            _myAppointmentsList.RemoveAt(changeid)
            Dim x As New Appointment

            x.AppointmentID = id
            x.StartTime = New DateTime(Calendar_Start.SelectedDate.Value.Year, Calendar_Start.SelectedDate.Value.Month, Calendar_Start.SelectedDate.Value.Day, IUD_HR_Start.Value, IUD_MIN_START.Value, 0)
            x.EndTime = New DateTime(Calendar_End.SelectedDate.Value.Year, Calendar_End.SelectedDate.Value.Month, Calendar_End.SelectedDate.Value.Day, IUD_HR_End.Value, IUD_MIN_End.Value, 0)
            x.Subject = TextBox_Description.Text


            _myAppointmentsList.Add(x)
            cal.SetAppointments()
            Me.Close()
        End If
    End Sub

    Private Sub LookIfItIsOK()
        ' And, unlike AndAlso, evaluates all three tests, and the button is enabled only when
        ' every one holds.
        If TextBox_Description.Text <> "" And Calendar_Start.SelectedDate.HasValue = True And Calendar_End.SelectedDate.HasValue = True Then
            Button1.IsEnabled = True
        Else
            Button1.IsEnabled = False
        End If
    End Sub

    Private Sub TextBox_Description_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_Description.TextChanged
        LookIfItIsOK()
    End Sub

    Private Sub Calendar_Start_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles Calendar_Start.SelectedDatesChanged
        LookIfItIsOK()
    End Sub

    Private Sub Calendar_End_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles Calendar_End.SelectedDatesChanged
        LookIfItIsOK()
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        ' Deletes the entry at changeid without asking and closes.
        _myAppointmentsList.RemoveAt(changeid)
        Me.Close()
    End Sub


End Class
