' A dialog that sells a voucher: it proposes the first free four-digit ID, takes a price, buyer
' and recipient, stores the voucher through VoucherControl and can print it. It then adds a
' matching line to MainInstance's current bill and saves that bill through BillControl. Every
' controller shares the connection passed to the constructor. Both the add button and Enter in the
' price field run Execute, while Escape closes without saving.
Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Input


Public Class NewGutschein

    Private GlobalDbConnection As OdbcConnection
    Private vc As VoucherControl
    Private cc As CustomerControl

    Sub New(ByVal DbConnection As OdbcConnection, Optional ByVal value As Double = 0)

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        GlobalDbConnection = DbConnection
        vc = New VoucherControl(GlobalDbConnection)
        cc = New CustomerControl(GlobalDbConnection)

        ' A nonzero value fixes the price by showing it and locking the field; with 0 the user
        ' types the price.
        DUD_Price.Value = value

        If value <> 0 Then
            DUD_Price.IsEnabled = False
        End If

    End Sub

    Function GetNextID() As String

        Dim i As Integer
        Dim gefunden As Boolean

        gefunden = False
        i = 0
        While gefunden = False
            ' IDs are probed in order, one lookup each, until getVoucher returns Nothing, so if
            ' 0000 and 0001 exist the result is "0002".
            If vc.getVoucher(Format(i, "0000")) Is Nothing Then
                gefunden = True
            Else
                i = i + 1
            End If
        End While

        Return Format(i, "0000")

    End Function

    Private Sub Execute()
        Dim s_GutscheinID As String = ""
        Dim d_GutscheinPreis As Double = 0
        Dim s_GutscheinImage As String = ""

        s_GutscheinID = TextBox_ID.Text
        d_GutscheinPreis = DUD_Price.Value
        s_GutscheinImage = "Images\Daten\voucher.png"

        ' The ID is checked again because the user may have edited TextBox_ID after it was
        ' proposed.
        If vc.getVoucher(s_GutscheinID) Is Nothing Then
            Dim neuerGutschein As New Gutschein(s_GutscheinID, d_GutscheinPreis, TextBox_VonKunde.Text, TextBox_FuerKunde.Text, Now.ToString, "", False)
            vc.insertVoucher(neuerGutschein)
            If CheckBox_Print.IsChecked = True Then
                Dim p As New PrintVoucher(neuerGutschein, TextBox_Name.Text, GlobalDbConnection)
                p.PrintVoucher()
            End If
            ' The bill line is keyed by "+" and the current date and time, its text carries the
            ' voucher ID, and the voucher price is passed for both amounts.
            Dim neueRechnungsposition As New Produkt("+" & GetDateTime(DateFormat.DateAndTime), TextBox_Name.Text & " (ID: " & s_GutscheinID & ")", d_GutscheinPreis, "", "0", "/", s_GutscheinImage, False, d_GutscheinPreis)
            MainInstance.currentRechnung.Products.Add(neueRechnungsposition)
            MainInstance.AktualisiereRechnung()
            MainInstance.ListViewRechnung.ScrollIntoView(neueRechnungsposition)
            Dim bc As New BillControl(GlobalDbConnection)
            ' The bill is saved only after the in-memory item is added, so the stored bill
            ' includes the voucher.
            bc.updateBill(MainInstance.currentRechnung.RID, MainInstance.currentRechnung)
            Me.Close()
        Else
            MessageBox.Show("Die eingegebene Gutschein-ID existiert bereits.", "ID existiert", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    Private Sub NewGutschein_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub NewGutschein_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If MainInstance.currentCustomer IsNot Nothing Then
            TextBox_VonKunde.Text = MainInstance.currentCustomer.ID
        End If
        ' The ID is proposed once when the window loads, not again before saving.
        TextBox_ID.Text = GetNextID()
        DUD_Price.Focus()
    End Sub

    Private Sub Button_Add_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Add.Click
        Execute()
    End Sub

    Private Sub DUD_Price_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles DUD_Price.KeyDown
        If e.Key = Key.Return Then
            Execute()
        End If
    End Sub

End Class
