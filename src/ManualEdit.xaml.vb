' Dialog that adds a manual surcharge or discount line to MainInstance.currentRechnung and writes
' the bill back through the ODBC connection it was given. DoShowDialog checks one radio button
' before showing, and that button's Checked handler fills ComboBox_Name from a stored list. The
' button click or Enter in the name box then runs Execute, which builds the Produkt, refreshes and
' stores the bill, and closes the dialog with DialogResult True.
Imports System.Data.Odbc
Imports System.Windows

Public Class ManualEdit

    Private GlobalDbConnection As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        MyBase.New
        Me.InitializeComponent
        Me.GlobalDbConnection = DbConnection
    End Sub

    Public Function DoShowDialog(addorsub As Boolean) As Boolean
        'Sonst funkti das umanagen von neuen Entrys bei TYPE nicht, da sonst RadioButton_Aufpreis_Checked  Event nicht ausgelöst wird!!!
        If addorsub Then
            RadioButton_Aufpreis.IsChecked = True
        Else
            RadioButton_Nachlass.IsChecked = True
        End If
        Return ShowDialog()
    End Function

    Private Sub Execute()
        ' An empty name keeps the dialog open with a warning and adds nothing.
        If Me.ComboBox_Name.Text <> "" Then
            Dim newItem As Produkt

            Dim NewID As String = ""
            Dim Price As Double = 0
            Dim ImageURL As String = ""

            If Me.RadioButton_Aufpreis.IsChecked = True Then
                ' The ID is a sign followed by the current date and time, so the first character
                ' tells surcharge and discount entries apart.
                NewID = "+" & GetDateTime(DateFormat.DateAndTime)
                Price = Me.DUD_Price.Value
                ImageURL = "Images\Other\add.png"

            ElseIf Me.RadioButton_Nachlass.IsChecked = True Then
                NewID = "-" & GetDateTime(DateFormat.DateAndTime)
                ' Discounts are built with a negated price, so a value of 5 is passed as -5 to the
                ' Produkt constructor.
                Price = - Me.DUD_Price.Value
                ImageURL = "Images\Other\sub.png"
            End If

            newItem = New Produkt(NewID, Me.ComboBox_Name.Text, Price, "", "0", Me.cb_mwst.Text, ImageURL,
                                  False, Price)


            newItem.Amount = Me.DUD_Amount.Value
            ' The overall price is computed here, after Amount is assigned, because the
            ' constructor receives no amount.
            newItem.OverAllPrice = newItem.Amount * newItem.Preis
            MainInstance.currentRechnung.Products.Add(newItem)

            MainInstance.AktualisiereRechnung()
            ' Der sacht geiles scrolling iwie zum aktuellsten Produkt Entry
            MainInstance.ListViewRechnung.ScrollIntoView(newItem)

            ' A new BillControl on the dialog's connection stores the bill under its RID after the
            ' product list has changed.
            Dim bc As BillControl = New BillControl(GlobalDbConnection)
            bc.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung) 'damit am ende jez doch die rechnung in der gesamtsumme stimmt!!!
            Me.DialogResult = True
            Me.Close()
        Else
            MessageBox.Show("Bitte geben Sie eine Bezeichnung ein.", "Ungültige Eingabe", MessageBoxButton.OK,
                            MessageBoxImage.Warning)
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Execute()
    End Sub

    Private Sub RadioButton_Aufpreis_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Aufpreis.Checked
        Me.ComboBox_Name.Items.Clear()
        ' Clearing first keeps names from the other list out when the mode changes. Preselecting
        ' the first entry fills the name whenever the list has items.
        For Each entryName In LoadAndSaveDatabases.LoadList(My.Settings.MAPStndText)
            Me.ComboBox_Name.Items.Add(entryName)
        Next

        If Me.ComboBox_Name.Items.Count > 0 Then
            Me.ComboBox_Name.SelectedIndex = 0
        End If
    End Sub

    Private Sub RadioButton_Nachlass_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButton_Nachlass.Checked
        Me.ComboBox_Name.Items.Clear()

        For Each entryName In LoadAndSaveDatabases.LoadList(My.Settings.MPNStndText)
            Me.ComboBox_Name.Items.Add(entryName)
        Next

        If Me.ComboBox_Name.Items.Count > 0 Then
            Me.ComboBox_Name.SelectedIndex = 0
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Sets the default tax selection and focuses the name box, so the user can type and press
        ' Enter straight away.
        cb_mwst.SelectedIndex = 0
        ComboBox_Name.Focus()
    End Sub

    Private Sub ComboBox_Name_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles ComboBox_Name.KeyDown
        If e.Key = Input.Key.Enter Then
            Execute()
        End If
    End Sub

End Class
