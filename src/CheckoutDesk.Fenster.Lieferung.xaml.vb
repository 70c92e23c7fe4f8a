' Books a delivery by adding the spinner amount to a product's stock. Typing a name looks the
' product up through the ProductControl, switches between the not-found and info grids, shows
' current and projected stock, and enables OK only when the stock parses as a number. OK or Enter
' in the amount box looks the product up again, adds the amount, writes it back and closes the
' window. Amount changes refresh the projection only once the window has loaded.
Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Lieferung
    Dim GlobalDbConnection As OdbcConnection
    ''' <summary>The product window's own, so a delivery into an opened product file books there.</summary>
    Friend pc As ProductControl
    ''' <summary>
    ''' Set only in Window_Loaded, so amount changes raised before the window has loaded do no
    ''' product lookup.
    ''' </summary>
    Dim geladen As Boolean = False

    Public Sub New(DbConnection As OdbcConnection)
        InitializeComponent()
        GlobalDbConnection = DbConnection
        pc = New ProductControl(GlobalDbConnection)
    End Sub

    Private Sub AktualisiereVorhersage(p As Produkt)
        Dim lager As Double = 0
        ' A non-numeric stock counts as unlimited. Example: stock "12" and amount 5 give "Lager
        ' aktuell: 12; Lager nachher: 17".
        If Double.TryParse(p.Lager, lager) Then
            TextBlock_Info.Text = "Lager aktuell: " & lager.ToString & "; Lager nachher: " & (lager + DUD_Amount.Value).ToString
        Else
            TextBlock_Info.Text = "Produktbestand unendlich!"
        End If
    End Sub

    Private Sub TextBox_Name_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBox_Name.TextChanged
        Dim p As Produkt = pc.getProduct(Me.TextBox_Name.Text)
        If p IsNot Nothing Then
            Me.Grid_DoesntExist.Visibility = Windows.Visibility.Hidden
            Me.Grid_Info.Visibility = Windows.Visibility.Visible
            AktualisiereVorhersage(p)
            Dim lager As Double
            ' Booking needs a numeric stock, so an unlimited product keeps OK disabled.
            If Double.TryParse(p.Lager, lager) Then
                Me.ButtonOK.IsEnabled = True
            Else
                Me.ButtonOK.IsEnabled = False
            End If
        Else
            Me.Grid_DoesntExist.Visibility = Windows.Visibility.Visible
            Me.Grid_Info.Visibility = Windows.Visibility.Hidden
            Me.ButtonOK.IsEnabled = False
        End If
    End Sub

    Private Sub execute()
        ' The product is looked up again here, so the booking uses the stock as stored at this
        ' moment rather than when the name was typed.
        Dim p As Produkt = pc.getProduct(Me.TextBox_Name.Text)
        If p IsNot Nothing Then
            With p
                Dim lager As Double
                If Double.TryParse(p.Lager, lager) Then
                    ' The stock is parsed again and the sum is stored back as a string.
                    p.Lager = (Convert.ToDouble(p.Lager) + Convert.ToDouble(CObj(DUD_Amount.Value))).ToString
                    pc.updateProduct(p.ID, p)
                    Me.Close()
                Else
                    MessageBox.Show("Ungültiges Format der Lagerinformationen. Der Lagerbestand muss eine Zahl sein.", "Format ungültig", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End With
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As RoutedEventArgs) Handles ButtonOK.Click
        execute()
    End Sub

    Private Sub DUD_Amount_KeyDown(sender As Object, e As KeyEventArgs) Handles DUD_Amount.KeyDown
        If e.Key = Key.Enter Then
            execute()
        End If
    End Sub

    Private Sub DUD_Amount_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles DUD_Amount.ValueChanged
        If geladen Then
            Dim p As Produkt = pc.getProduct(Me.TextBox_Name.Text)
            If p IsNot Nothing Then
                AktualisiereVorhersage(p)
            End If
        End If

    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        geladen = True
    End Sub
End Class
