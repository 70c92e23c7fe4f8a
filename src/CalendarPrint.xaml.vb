' Prints appointments from the shared _myAppointmentsList, either all of them or only those
' starting on the day picked in ComboBox1, through one PrintDocument whose events this window
' handles. Loading the window fills the combobox with each distinct start day, so the day filter
' always has entries to match. BeginPrint resets the row counter gedruckt, and PrintPage draws one
' page after skipping the rows counted so far. Both buttons end in a print dialog and
' caldoc.Print, but Button1 first needs the PrintPreview dialog to return True.
Imports System.Drawing
Imports System.Drawing.Printing
Public Class CalendarPrint
    ''' <summary>
    ''' Shared by the preview and both print paths, so PrinterSettings chosen in a dialog stay on it
    ''' for later jobs.
    ''' </summary>
    WithEvents caldoc As New PrintDocument

    ''' <summary>
    ''' Compares against every item in turn, so the combobox keeps each day only once.
    ''' </summary>
    Private Function ExistsDateInComboBox(ByVal d As String) As Boolean
        For Each s As String In ComboBox1.Items
            If s = d Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds the day key in dd.MM.yyyy form; day 5 and month 3 give "05.03." followed by the full
    ''' year, the same text ComboBox1.Text holds.
    ''' </summary>
    Private Function extractdate(ByVal d As DateTime) As String
        Return Format(d.Day, "00") + "." + Format(d.Month, "00") + "." + d.Year.ToString
    End Function
    ''' <summary>
    ''' Days are added in list order, not sorted; an empty list leaves no selection, so a
    ''' day-filtered print then matches no rows.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Add date to combobox
        For Each apt As Appointment In _myAppointmentsList
            If Not ExistsDateInComboBox(extractdate(apt.StartTime)) Then
                ComboBox1.Items.Add(extractdate(apt.StartTime))
            End If
        Next
        'Select the first Item in the combobox
        If Not ComboBox1.Items.Count = 0 Then
            ComboBox1.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' A cancelled dialog prints nothing and leaves the earlier settings on caldoc.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Dim p As New Windows.Forms.PrintDialog

        If p.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Get the User's chosen Print Settings
            caldoc.PrinterSettings = p.PrinterSettings

            'Begin Printing 
            caldoc.Print()
        End If


    End Sub
    ''' <summary>
    ''' The rows that the earlier pages of this print job hold; every job starts again at 0.
    ''' </summary>
    Private gedruckt As Integer

    ''' <summary>
    ''' Without this reset, a second run of caldoc would skip all rows counted by the run before.
    ''' </summary>
    Private Sub caldoc_BeginPrint(sender As Object, e As PrintEventArgs) Handles caldoc.BeginPrint
        gedruckt = 0
    End Sub

    ''' <summary>
    ''' Each page takes the rows after those of the earlier pages, until the next would pass the
    ''' bottom margin; then another page is asked for.
    ''' </summary>
    Private Sub caldoc_PrintPage(sender As Object, e As PrintPageEventArgs) Handles caldoc.PrintPage

        ' The header and column titles are drawn on every page, so the first row starts at y = 70
        ' (20 + 30 + 20).
        Dim y As Integer = 20
        e.Graphics.DrawString("CheckoutDesk - " & If(RadioButton2.IsChecked = True, "Termine am " & ComboBox1.Text, "Alle Termine") & " - " & GetDateTime(DateFormat.DateAndTime).Replace("_", ":"), New Font("Segoe UI", 12), Brushes.Black, New Point(20, y))
        y += 30
        e.Graphics.DrawString("Beginn", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(20, y))
        e.Graphics.DrawString("Bezeichnung", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(300, y))
        e.Graphics.DrawString("Ende", New Font("Segoe UI", 12, System.Drawing.FontStyle.Bold), Brushes.Black, New Point(600, y))
        y += 20
        ' zeile counts only the rows that pass the current filter, so gedruckt is counted the same
        ' way.
        Dim zeile As Integer = 0
        If RadioButton1.IsChecked = True Then
            For Each apt As Appointment In _myAppointmentsList
                zeile += 1
                If zeile <= gedruckt Then Continue For
                ' With MarginBounds.Bottom at 1000, rows are drawn at y = 70 to 970 (46 rows); at
                ' 990, 990 + 20 passes the bottom, so the page stops and the next one skips those
                ' 46.
                If y + 20 > e.MarginBounds.Bottom Then e.HasMorePages = True : Exit For
                e.Graphics.DrawString(apt.StartTime.ToString, New Font("Segoe UI", 12), Brushes.Black, New Point(20, y))
                e.Graphics.DrawString(apt.Subject, New Font("Segoe UI", 12), Brushes.Black, New Point(300, y))
                e.Graphics.DrawString(apt.EndTime.ToString, New Font("Segoe UI", 12), Brushes.Black, New Point(600, y))
                y += 20
                ' Set only after a row is drawn, so the row that did not fit becomes the first row
                ' of the next page.
                gedruckt = zeile
            Next
        ElseIf RadioButton2.IsChecked = True Then
            For Each apt As Appointment In _myAppointmentsList
                ' Matches the text form of the start day against the combobox text.
                If extractdate(apt.StartTime) = ComboBox1.Text Then
                    zeile += 1
                    If zeile <= gedruckt Then Continue For
                    If y + 20 > e.MarginBounds.Bottom Then e.HasMorePages = True : Exit For
                    e.Graphics.DrawString(apt.StartTime.ToString, New Font("Segoe UI", 12), Brushes.Black, New Point(20, y))
                    e.Graphics.DrawString(apt.Subject, New Font("Segoe UI", 12), Brushes.Black, New Point(300, y))
                    e.Graphics.DrawString(apt.EndTime.ToString, New Font("Segoe UI", 12), Brushes.Black, New Point(600, y))
                    y += 20
                    gedruckt = zeile
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' The print dialog appears only when the PrintPreview dialog returns True.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Dim pp As New PrintPreview(Me, caldoc, 0)
        If pp.ShowDialog = True Then
            ' Display the dialog. This returns DialogResult.OK when the user selects a printer.
            Dim p As New Windows.Forms.PrintDialog

            If p.ShowDialog = Windows.Forms.DialogResult.OK Then
                'Get the User's chosen Print Settings
                caldoc.PrinterSettings = p.PrinterSettings

                'Begin Printing 
                caldoc.Print()
            End If
        End If

    End Sub
End Class
