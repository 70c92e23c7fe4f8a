Imports CheckoutDesk.My

''' <summary>The payment tab below the window: the receipt that its print buttons build.</summary>
Public Class PayTests
    Implements IDisposable

    ''' <summary>
    ''' The logged-in user before the test, restored in Dispose, where Reload also throws away the
    ''' unsaved settings changed here.
    ''' </summary>
    Private ReadOnly benutzer As Benutzer = Eingeloggter_Benutzer

    Public Sub Dispose() Implements IDisposable.Dispose
        Eingeloggter_Benutzer = benutzer
        MySettings.Default.Reload()
    End Sub

    <Fact>
    Public Sub BonDrucken_TheMenuChoiceOverridesThePrinterModeOfTheSettings()
        Dim esc As String = ChrW(27)
        ' One printed line as ESC/POS bytes: ESC a sets the alignment, ESC ! the print mode, then
        ' the text and ESC d 1 to feed one line.
        Dim zeile = Function(ausrichtung As Integer, schrift As Integer, text As String) esc & "a" & ChrW(ausrichtung) & esc & "!" & ChrW(schrift) & text & esc & "d" & ChrW(1)
        Dim r As New Rechnung("Tisch 1", New List(Of Produkt) From {New Produkt("1", "Kaffee", 2.5, "", "10", "A", "", False, 1)}, False, "RE-7")
        Eingeloggter_Benutzer = New Benutzer("Anna", "", "Chef")
        MySettings.Default.Printer_Bon_Mode = 0
        MySettings.Default.PrintDirectHeader = True
        MySettings.Default.Printer_Bon_DirectHeader = "Musterladen"
        MySettings.Default.Bon_Angestellter = True
        ' "Direktdruck" with the Windows printer set, and AdditionalBonText's padded extra text.
        Dim bytes = PrintingTests.Gesendet(Sub(port)
                                               MySettings.Default.Printer_Bon_PortName = port
                                               ' Payment method 2 gives the "Bezahlt: Online" line,
                                               ' and the extra text's line breaks give two empty
                                               ' centred lines before and after "Danke!".
                                               Call New PrintBill(r, Nothing, 2.5, vbCrLf & vbCrLf & "Danke!" & vbCrLf & vbCrLf, PrintBill.BillType.Rechnung, 2, Now,
                                                                  PrintBill.ForcePrintType.DirectPrinter).PrintBon()
                                           End Sub)
        Assert.Contains(zeile(1, 30, "Musterladen") & zeile(1, 30, "Rechnung"), bytes)
        Assert.Contains(zeile(0, 0, "Bezahlt: Online"), bytes)
        Assert.Contains(zeile(1, 0, "") & zeile(1, 0, "") & zeile(1, 0, "Danke!") & zeile(1, 0, "") & zeile(1, 0, "") & zeile(1, 0, "Es bediente Sie: Anna"), bytes)
        ' "Windows-Drucker" with the direct printer set.
        MySettings.Default.Printer_Bon_Mode = 1
        ' The forced Windows printer beats mode 1 of the settings, so Modus is 0.
        Assert.Equal(0, New PrintBill(r, Nothing, 2.5, "", PrintBill.BillType.Rechnung, 0, Now, PrintBill.ForcePrintType.WindowsPrinter).Modus)
    End Sub
End Class
