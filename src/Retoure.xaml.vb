' Looks up a past invoice by its number, lets the user enter a return quantity per product, and
' turns those quantities into a negative invoice. The lookup reads from the database through
' OldBillControl when the setting and an open connection allow it, otherwise it scans the OldBills
' files. In both cases each product's Lager is reset to "0" and then serves as the return
' quantity. RefreshRetoureSumme totals Preis times Lager and enables the payout and voucher
' buttons. Both buttons build negated return products, draw a new invoice number, store the
' invoice and make it the main window's current bill. The voucher button also opens NewGutschein
' for the returned value.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Odbc
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Partial Public Class Retoure
    Inherits System.Windows.Window

    ''' <summary>
    ''' This is the connection passed to the constructor. OldBillControl, InvoiceCounterControl,
    ''' BillControl and NewGutschein all receive it.
    ''' </summary>
    Private GlobalDbConnection As Odbc.OdbcConnection

    Private obc As OldBillControl

    Sub New(DbConnection As Odbc.OdbcConnection)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        GlobalDbConnection = DbConnection
        obc = New OldBillControl(GlobalDbConnection)

    End Sub

    ''' <summary>
    ''' Sucht nach der im Suchfeld angegebenen Rechnungsnummer und lädt die Produkte in die ListView.
    ''' </summary>
    Private Sub SearchForRechnungsnummer()
        ' The database is used only when the setting is on and the connection exists and is open.
        ' Otherwise the file system is searched, even if the setting asks for the database.
        If My.Settings.storage_method_db = True AndAlso GlobalDbConnection IsNot Nothing AndAlso GlobalDbConnection.State = ConnectionState.Open Then
            'DB
            Dim rch As Rechnung = obc.getBill(Me.TextBox_SearchKeyword.Text)

            If rch IsNot Nothing Then
                For Each pvar2 As Produkt In rch.Products
                    ' Lager is zeroed because this window reuses it as the return quantity, so
                    ' every product starts with nothing returned.
                    pvar2.Lager = "0"
                Next
                Me.ListViewRechnung.ItemsSource = rch.Products
            Else
                ' Rechnungsnummer nicht gefunden
                Me.ListViewRechnung.ItemsSource = Nothing
                System.Windows.MessageBox.Show("Es konnte keine Rechnung mit dieser Rechnungsnummer gefunden werden.", "Rechnungsnummer nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        Else
            'Dateisystem
            Dim counter As Integer = 0
            ' Each file is loaded in turn and compared by exact RNr text, and the loop stops at
            ' the first match.
            For Each filepath As String In My.Computer.FileSystem.GetFiles(My.Settings.WorkingDirectory & "\OldBills")
                Dim rch As Rechnung = LoadSpecialRechnung2(filepath)
                If rch.RNr = Me.TextBox_SearchKeyword.Text Then
                    For Each pvar As Produkt In rch.Products
                        pvar.Lager = "0"
                    Next
                    Me.ListViewRechnung.ItemsSource = rch.Products
                    counter += 1
                    Exit For
                End If
            Next

            ' Doppelte Rechnungsnummer checken, Fehlermeldungen
            If counter = 0 Then
                ' With no match, the list is cleared before the warning so no earlier invoice
                ' stays visible.
                Me.ListViewRechnung.ItemsSource = Nothing
                System.Windows.MessageBox.Show("Es konnte keine Rechnung mit dieser Rechnungsnummer gefunden werden.", "Rechnungsnummer nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Warning)
            ElseIf counter > 1 Then
                System.Windows.MessageBox.Show("Es wurden mehrere Rechnungen mit der Rechnungsnummer '" & Me.TextBox_SearchKeyword.Text & "' gefunden!", "Fehler im Datenbestand", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If

        End If

        ' Redraws the list after the Lager values or the ItemsSource changed.
        Me.ListViewRechnung.Items.Refresh()
    End Sub


    Private Sub buttonSearch_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles buttonSearch.Click
        SearchForRechnungsnummer()
    End Sub

    Private Sub TextBox_SearchKeyword_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox_SearchKeyword.KeyDown
        If e.Key = Key.Enter Then
            SearchForRechnungsnummer()
        End If
    End Sub

    Private Sub RefreshRetoureSumme()
        'Retourereingabe checken
        Dim retoureSumme As Double = 0
        Dim anyProduct As Boolean = False
        For Each p As Produkt In Me.ListViewRechnung.Items
            retoureSumme += p.Preis * Convert.ToDouble(p.Lager)
            If Convert.ToDouble(p.Lager) <> 0 Then
                anyProduct = True
            End If
        Next
        Me.TextBlock_Summe.Text = "Retoure-Summe: " & FormatBetrag(retoureSumme) & " " & My.Settings.Waehrung

        ' Auszahlen- und Gutscheinbutton anpassen
        Me.Button_Auszahlen.IsEnabled = anyProduct
        Me.Button_Gutschein.IsEnabled = anyProduct
    End Sub

    Private Sub Button_Abbrechen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Abbrechen.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub RetoureInfo()
        ShowBalloon("Retoure-Vorgang abschließen", "Führen Sie den Bezahlvorgang durch, um den Umtausch-/Rückgabevorgang abzuschließen.", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Only products with a nonzero quantity become return lines. Each line gets the "Retoure: "
    ''' prefix, Lager "0", Amount equal to the negated quantity and OverAllPrice equal to Amount ×
    ''' Preis. Returning 2 at 2.50 gives Amount -2 and OverAllPrice -5.00.
    ''' </summary>
    Private Sub Button_Auszahlen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Auszahlen.Click
        'Retoure  
        Dim prds As New System.Collections.Generic.List(Of Produkt)
        For Each p As Produkt In Me.ListViewRechnung.Items
            If Convert.ToDouble(p.Lager) <> 0 Then
                Dim ret_p As New Produkt(p.ID, "Retoure: " & p.Name, p.Preis, "", "0", p.MwSt, p.Bild, True, p.EKPreis)
                ret_p.Amount = -Convert.ToDouble(p.Lager) 'Achtung: Hier global Lager mit Amount tauschen, für die Rechnungsklasse
                ret_p.OverAllPrice = ret_p.Amount * ret_p.Preis
                prds.Add(ret_p)
            End If
        Next

        ' Neue Rechnung einfügen
        Dim newRnr = (New InvoiceCounterControl(GlobalDbConnection)).getNextNumber
        Dim neu_rch As New Rechnung("Retoure", prds, True, newRnr, "")
        ' The negative receipt becomes the current bill; the return is complete only once it is
        ' paid, as the balloon tells the user. It is stored first, in place of an earlier bill
        ' "Retoure", which RechnungWechseln would otherwise keep.
        Call New BillControl(GlobalDbConnection).insertBill(neu_rch)
        MainInstance.RechnungWechseln(neu_rch)

        ' The dialog result is set before closing, and the info balloon appears only after the
        ' window is gone.
        Me.DialogResult = True
        Me.Close()
        RetoureInfo()
    End Sub

    Private Sub Button_Gutschein_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Gutschein.Click
        'Retoure  
        Dim prds As New System.Collections.Generic.List(Of Produkt)
        ' This total is built from negated amounts, so it comes out negative, for example -5.00.
        ' The voucher therefore receives the positive value 5.00 through -retoureSumme.
        Dim retoureSumme As Double = 0.0
        For Each p As Produkt In Me.ListViewRechnung.Items
            If Convert.ToDouble(p.Lager) <> 0 Then
                Dim ret_p As New Produkt(p.ID, "Retoure: " & p.Name, p.Preis, "", "0", p.MwSt, p.Bild, True, p.EKPreis)
                ret_p.Amount = -Convert.ToDouble(p.Lager) 'Achtung: Hier global Lager mit Amount tauschen, für die Rechnungsklasse
                ret_p.OverAllPrice = ret_p.Amount * ret_p.Preis
                prds.Add(ret_p)
                retoureSumme += ret_p.Amount * ret_p.Preis
            End If
        Next

        ' Neue Rechnung einfügen

        Dim newRnr = (New InvoiceCounterControl(GlobalDbConnection)).getNextNumber
        Dim neu_rch As New Rechnung("Retoure", prds, True, newRnr, "")
        ' The invoice is stored and made current before the voucher dialog opens, in the same
        ' steps as the payout path.
        Call New BillControl(GlobalDbConnection).insertBill(neu_rch)
        MainInstance.RechnungWechseln(neu_rch)

        'Gutschein
        Dim gs As New NewGutschein(GlobalDbConnection, -retoureSumme)
        ' Because the voucher dialog is modal and owned by this window, this window closes only
        ' after the voucher dialog is finished.
        gs.Owner = Me
        gs.ShowDialog()

        Me.DialogResult = True
        Me.Close()
        RetoureInfo()
    End Sub

End Class
