' Builds a filter dialog over the sales that the constructor loads once through OldBillControl on
' the given ODBC connection. On load, the day and month comboboxes are filled from that cached
' list. On confirm, either the chosen day or every distinct sale date in the chosen month is added
' to stat.ListBox_Date, after clearing it if overwrite is checked. Months travel as "MM.yyyy"
' strings built in RefreshComboboxes and parsed back in Button1_Click, so both places must keep
' that format.
Imports System.Data.Odbc
''' <summary>
''' Interaction logic for AddDateFilter.xaml
''' </summary>
Partial Public Class AddDateFilter
    Inherits System.Windows.Window

    Private GlobalDbConnection As OdbcConnection
    Private verkauflist As New List(Of VerkauftesProdukt)
    Public Sub New(ByVal DbConnection As OdbcConnection)

        InitializeComponent()

        GlobalDbConnection = DbConnection

        Dim cntrl As New OldBillControl(GlobalDbConnection)
        ' The list is read only here; refreshes and the month expansion work from this cached
        ' copy.
        Me.verkauflist = cntrl.getSelledProducts(Nothing, "", MainWindow.Bezahlmethode.Uknown, "")

    End Sub

    ''' <summary>
    ''' Clears the Combobox and re-fills it with new values for allowed months and dates
    ''' </summary>
    Private Sub RefreshComboboxes()
        Me.ComboBox_Date.Items.Clear()
        Me.ComboBox_Months.Items.Clear()

        Dim addedDates As New List(Of String)
        Dim addedMonths As New List(Of String)

        For Each verkauf In Me.verkauflist
            ' Dedupes by the raw date string, so several sales on one day give one entry, in
            ' sale-list order.
            If Not addedDates.Contains(verkauf.Datum) Then
                addedDates.Add(verkauf.Datum)
                Me.ComboBox_Date.Items.Add(verkauf.Datum)
            End If

            Dim timestmp As New DateTime
            timestmp = Convert.ToDateTime(verkauf.Datum)


            ' Zero-padded month plus year: a March 2023 sale gives "03.2023", the layout
            ' Button1_Click parses.
            Dim monthstr = Format(timestmp.Month, "00") & "." & timestmp.Year
            If Not addedMonths.Contains(monthstr) Then
                addedMonths.Add(monthstr)
                Me.ComboBox_Months.Items.Add(monthstr)
            End If
        Next


        ' Preselect only when an entry exists, so an empty combobox stays unselected.
        If Me.ComboBox_Date.Items.Count >= 1 Then
            Me.ComboBox_Date.SelectedIndex = 0
        End If

        If Me.ComboBox_Months.Items.Count >= 1 Then
            Me.ComboBox_Months.SelectedIndex = 0
        End If


    End Sub


    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        RefreshComboboxes()


    End Sub

    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
        If Me.CheckBox_Overwrite.IsChecked = True Then
            stat.ListBox_Date.Items.Clear()
        End If

        If Me.RadioButton_Day.IsChecked = True Then
            stat.ListBox_Date.Items.Add(Me.ComboBox_Date.Text)
        ElseIf Me.RadioButton_Month.IsChecked = True AndAlso Me.ComboBox_Months.Text <> "" Then 'Add item to listbox
            ' With no sales the month list is empty and there is no month to add.

            Dim checkMonth As Integer = Me.ComboBox_Months.Text.Substring(0, 2)
            ' For "03.2023", Substring(3) gives "2023" and the month substring "03", converted to
            ' 2023 and 3 for the comparison below.
            Dim checkYear As Integer = Me.ComboBox_Months.Text.Substring(3)
            Dim addedDates As New List(Of String)

            For Each verkauf In Me.verkauflist
                Dim timestmp As New DateTime
                timestmp = Convert.ToDateTime(verkauf.Datum)

                If timestmp.Month = checkMonth AndAlso timestmp.Year = checkYear Then
                    ' A date from several sales in the month is added once.
                    If Not addedDates.Contains(verkauf.Datum) Then
                        addedDates.Add(verkauf.Datum)
                        stat.ListBox_Date.Items.Add(verkauf.Datum)
                    End If
                End If
            Next

        End If

        ' Reports acceptance to the ShowDialog caller.
        Me.DialogResult = True
        Me.Close()


        'Close window


    End Sub
End Class
