Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports CheckoutDesk.My

''' <summary>Receipts, barcodes, the receipt printer and the cash drawer.</summary>
Public Class PrintingTests
    Implements IDisposable

    ''' <summary>
    ''' Kept for Dispose; the German culture makes prices read "2,50 €".
    ''' </summary>
    Private ReadOnly kultur As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = kultur
        ' Reload drops every setting a test changed, since none of them is saved.
        MySettings.Default.Reload()
    End Sub

    <Fact>
    Public Sub Code128_StartSetShiftAndSwitch()
        ' Start B is 104 and stop 106; the checksum before the stop is the start value plus each
        ' symbol value times its position, mod 103, so the empty text gives 104 mod 103 = 1.
        Assert.Equal({104, 1, 106}, New Code128Content("").Codes)
        ' In set B a character's value is its code minus 32, so A is 33 and B 34; the checksum is
        ' (104 + 33 + 2 × 34) mod 103 = 205 mod 103 = 102.
        Assert.Equal({104, 33, 34, 102, 106}, New Code128Content("AB").Codes)
        ' Two control characters first: start in set A.
        Assert.Equal({103, 73, 74, 33, 11, 106}, New Code128Content(vbTab & vbLf & "A").Codes)
        ' One control character between lower case letters: shift (98) for it alone.
        Assert.Equal({104, 65, 98, 77, 66, 36, 106}, New Code128Content("a" & vbCr & "b").Codes)
        ' Two control characters at the end: switch to set A (101).
        Assert.Equal({104, 65, 66, 101, 77, 74, 46, 106}, New Code128Content("ab" & vbCrLf).Codes)
    End Sub

    <Fact>
    Public Sub BarcodeErstellen_DrawsTheBarsOfTheText()
        ' Drives the window as a user would: show it, type the text, press the button and read the
        ' drawn picture.
        Using f As New Barcode_erstellen
            f.Show()
            f.txtstring.Text = "AB"
            f.Button2.PerformClick()
            Dim bild = DirectCast(f.PictureBox1.Image, System.Drawing.Bitmap)
            ' Run lengths along one row, two pixels per module: quiet zone, start B, "A", "B",
            ' checksum 102, stop, quiet zone.
            Dim laengen As New List(Of Integer)
            Dim vorher As Boolean
            For x As Integer = 0 To bild.Width - 1
                ' Row 50 crosses the bars; a red value below 128 counts as black.
                Dim schwarz As Boolean = bild.GetPixel(x, 50).R < 128
                ' The first pixel and every colour change open a new run at zero, which the next
                ' line counts up.
                If x = 0 OrElse schwarz <> vorher Then laengen.Add(0)
                laengen(laengen.Count - 1) += 1
                vorher = schwarz
            Next
            ' Each halved run is a single digit, so the widths compare as one string; the stop is
            ' the only pattern with seven elements.
            Assert.Equal("10" & "211214" & "111323" & "131123" & "411131" & "2331112" & "10",
                         String.Concat(laengen.Select(Function(l) (l \ 2).ToString())))
        End Using
    End Sub

    <Fact>
    Public Sub Bon_LinesOfABillWithDiscountAndCustomer()
        MySettings.Default.PrintOwnAddress1 = "Musterladen"
        MySettings.Default.Bon_Angestellter = True
        MySettings.Default.Bon_PrintBarcode = True
        ' Kaffee has Amount 2; the others keep one, which gets no quantity line on the receipt.
        Dim produkte As New List(Of Produkt) From {
            New Produkt("1", "Kaffee", 2.5, "", "10", "A", "", False, 1) With {.Amount = 2},
            New Produkt("2", "Kuchen", 3.2, "", "5", "A", "", False, 1),
            New Produkt("/2024", "Rabatt", -1, " ", "0", " ", "Images\Other\rab.png", True, -1)}
        Dim k As New Kunde("0001", "Mustermann", "Max", "", "", "", "", "Hauptstr. 5", "12345", "Berlin", "", "", "", "", "Herr")
        ' The total 7.2 matches 2 × 2.50 + 3.20 − 1.00, and payment method 0 prints "Bezahlt:
        ' Bar".
        Dim p As New PrintBill(New Rechnung("Tisch 1", produkte, False, "RE-7", "0001"), k, 7.2, "Danke!",
                               PrintBill.BillType.Rechnung, 0, #3/5/2024 2:30:00 PM#, PrintBill.ForcePrintType.UseDefaults)
        Dim zeilen = p.Zeilen("Anna")
        ' Product lines are 40 characters wide: "Kaffee" 6 + 28 spaces + "5,00 €" 6 = 40, and the
        ' longer "-1,00 €" gets one space less.
        Assert.Equal({"Rechnung", "Musterladen", StrDup(40, "="), "Rechnungsnummer: RE-7", "Datum: 05.03.2024 14:30",
                      "Kunde: 0001", "Herr Max Mustermann", "Hauptstr. 5", "12345 Berlin", StrDup(40, "-"),
                      "Kaffee" & Space(28) & "5,00 €", "  2 x 2,50 €", "Kuchen" & Space(28) & "3,20 €", "Rabatt" & Space(27) & "-1,00 €",
                      StrDup(40, "-"), "Summe" & Space(29) & "7,20 €", "Bezahlt: Bar", StrDup(40, "="),
                      "Danke!", "Es bediente Sie: Anna", "RE-7"}, zeilen.Select(Function(z) z.Text))
        Assert.Equal(Beleg.Zeilenart.Gross, zeilen(0).Art)
        Assert.Equal(Beleg.Zeilenart.Barcode, zeilen.Last.Art)
        ' The delivery note: amounts without prices, no total.
        Dim l As New PrintBill(New Rechnung("Tisch 1", produkte, False, "RE-7"), Nothing, 7.2, "",
                               PrintBill.BillType.Lieferschein, 0, #3/5/2024#, PrintBill.ForcePrintType.UseDefaults)
        ' Without a customer or extra text, the delivery note shows no address, prices, total,
        ' payment line or closing = rule, and midnight prints as 00:00.
        Assert.Equal({"Lieferschein", "Musterladen", StrDup(40, "="), "Rechnungsnummer: RE-7", "Datum: 05.03.2024 00:00", StrDup(40, "-"),
                      "2 x Kaffee", "1 x Kuchen", "1 x Rabatt", StrDup(40, "-"), "Es bediente Sie: Anna", "RE-7"},
                     l.Zeilen("Anna").Select(Function(z) z.Text))
    End Sub

    <Fact>
    Public Sub Preisschild_NameTextsPriceAndBarcode()
        ' BarcodeProduct adds the ID's barcode last, and the text set here comes between name and
        ' price.
        MySettings.Default.BarcodeProduct = True
        MySettings.Default.PrintPricetagTextBefore = "Angebot"
        Dim zeilen = New PrintPriceTag(New Produkt("0042", "Kaffee", 2.5, "Frisch gemahlen", "10", "A", "", False, 1), Nothing).Zeilen()
        Assert.Equal({"Gross Kaffee", "Mitte Angebot", "Gross 2,50 €", "Mitte Frisch gemahlen", "Barcode 0042"},
                     zeilen.Select(Function(z) z.Art.ToString() & " " & z.Text))
    End Sub

    <Fact>
    Public Sub Gutschein_NamesAKnownCustomerAndKeepsAFreeName()
        ' The voucher's customer ID 0004 is looked up in this shared list, which Finally empties
        ' again for the other tests.
        CustomerDatabase.Add(New Kunde("0004", "Müller", "Jörg", "", "", "", "", "", "", "", "", "", "", "", "Herr"))
        Try
            Dim g As New Gutschein("0007", 25, "0004", "Oma Erna", "01.03.2024 10:00:00", "")
            Assert.Equal({"Gross Geschenk", "Gross 25,00 €", "Normal Gutschein-Nr.: 0007", "Normal Für: Oma Erna", "Normal Von: Jörg Müller",
                          "Normal Ausgestellt: 01.03.2024 10:00:00", "Barcode 0007"},
                         New PrintVoucher(g, "Geschenk", Nothing).Zeilen().Select(Function(z) z.Art.ToString() & " " & z.Text))
        Finally
            CustomerDatabase.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub Kuechenbon_GoesToTheKitchenPrinterAndIsCut()
        Dim produkte As New List(Of Produkt) From {New Produkt("1", "Kaffee", 2.5, "", "10", "A", "", False, 1) With {.Amount = 2}}
        Dim bytes = Gesendet(Sub(port)
                                 ' Set inside the callback, where the pseudo-terminal's path is
                                 ' known.
                                 MySettings.Default.Printer_Kitchen_Mode = 1
                                 MySettings.Default.Printer_Kitchen_PortName = port
                                 MySettings.Default.Printer_Kitchen_CutBon = True
                                 Dim p As New PrintBill(New Rechnung("Tisch 1", produkte, False, "RE-7"), Nothing, 0, "",
                                                        PrintBill.BillType.Kuechenbon, 3, Now, PrintBill.ForcePrintType.UseDefaults)
                                 p.Ausgeben(p.Zeilen(""))
                             End Sub)
        Assert.StartsWith(Init, bytes)
        Assert.Contains(Esc & "a" & ChrW(0) & Esc & "!" & ChrW(0) & "2 x Kaffee" & Esc & "d" & ChrW(1), bytes)
        ' GS V B 0 is the ESC/POS cut, sent last because CutBon is on.
        Assert.EndsWith(ChrW(29) & "VB" & ChrW(0) & vbLf, bytes)
    End Sub

    <Fact>
    Public Sub CutAndDrawer_BytesOnTheDirectPrinter()
        ' Mode 1 writes straight to the port, so the cut alone yields the opening bytes and GS V B
        ' 0.
        MySettings.Default.Printer_Bon_Mode = 1
        Assert.Equal(Init & ChrW(29) & "VB" & ChrW(0) & vbLf, Gesendet(Sub(port)
                                                                          MySettings.Default.Printer_Bon_PortName = port
                                                                          BonAbschneiden("")
                                                                      End Sub))
        ' Mode 2, directly on the receipt printer's port: the pulse ESC p.
        MySettings.Default.Kassenlade = 2
        MySettings.Default.Kassenlade_Bondrucker_Treiber = False
        ' ESC p 0 pulses drawer pin 0, with both timing bytes "d".
        Assert.Equal(Init & Esc & "p" & ChrW(0) & "dd" & vbLf, Gesendet(Sub(port)
                                                                          MySettings.Default.Kassenlade_Bondrucker_DirectPort = port
                                                                          KassenladeAuswerfen()
                                                                      End Sub))
        ' Mode 1 with the user's own string on the drawer's port.
        MySettings.Default.Kassenlade = 1
        MySettings.Default.Kassenlade_Userstring_Active = True
        MySettings.Default.Kassenlade_Userstring = "OPEN"
        ' The user's string is sent as it is, with no line feed after it.
        Assert.Equal(Init & "OPEN", Gesendet(Sub(port)
                                                 MySettings.Default.Kassenlade_Port = port
                                                 KassenladeAuswerfen()
                                             End Sub))
    End Sub

    Private Shared ReadOnly Esc As String = ChrW(27)
    ''' <summary>What PrintDirectReceiptController sends when it opens: ESC @ and code page 16.</summary>
    Private Shared ReadOnly Init As String = Esc & "@" & Esc & "t" & ChrW(16)

    ''' <summary>
    ''' libc calls that Gesendet uses to create a pseudo-terminal, put it into raw mode and read
    ''' from it.
    ''' </summary>
    Private Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Private Declare Ansi Function OpenFd Lib "libc" Alias "open" (ByVal path As String, ByVal flags As Integer) As Integer
    Private Declare Function ReadFd Lib "libc" Alias "read" (ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    Private Declare Function CloseFd Lib "libc" Alias "close" (ByVal fd As Integer) As Integer
    Private Declare Function tcgetattr Lib "libc" (ByVal fd As Integer, ByVal termios As Byte()) As Integer
    Private Declare Sub cfmakeraw Lib "libc" (ByVal termios As Byte())
    Private Declare Function tcsetattr Lib "libc" (ByVal fd As Integer, ByVal wann As Integer, ByVal termios As Byte()) As Integer

    ''' <summary>
    ''' Runs senden with the slave side of a new pseudo-terminal (in raw mode) as the printer's port
    ''' and returns the bytes that reached the master side, one character per byte. Mono's
    ''' SerialPort cannot open a terminal, so the controller writes to it as to a file; there
    ''' Mono's Encoding.Default (UTF-8) puts a byte order mark first, which Windows' ANSI code page
    ''' does not, and that mark is left off here.
    ''' </summary>
    Friend Shared Function Gesendet(ByVal senden As Action(Of String)) As String
        ' Linux values of the open flags; O_NONBLOCK makes a read on the master return at once
        ' when nothing waits, which the read loop relies on.
        Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
        Dim master As Integer = posix_openpt(O_RDWR Or O_NOCTTY Or O_NONBLOCK)
        ' grantpt and unlockpt must succeed before the slave side can be opened.
        Assert.True(master >= 0 AndAlso grantpt(master) = 0 AndAlso unlockpt(master) = 0)
        Dim slavePfad As String = Marshal.PtrToStringAnsi(ptsname(master))
        ' Holding the slave open keeps the terminal from hanging up when the port closes.
        Dim slave As Integer = OpenFd(slavePfad, O_RDWR Or O_NOCTTY)
        ' Larger than the termios struct, and filled and changed only by the C calls.
        Dim termios(255) As Byte
        Assert.True(tcgetattr(slave, termios) = 0)
        ' Raw mode turns off echo and newline translation, so each vbLf reaches the master as one
        ' unchanged byte.
        cfmakeraw(termios)
        ' 0 is TCSANOW, so raw mode applies before senden writes.
        Assert.True(tcsetattr(slave, 0, termios) = 0)
        Try
            senden(slavePfad)
            ' The terminal may hand the bytes over in several pieces: read until none follow.
            Dim puffer(4095) As Byte, text As String = ""
            ' Five empty reads at the start, or four after the latest data, each 20 ms apart, end
            ' the loop; setting leer to 0 restarts the count because Next adds one.
            For leer As Integer = 0 To 4
                Dim n As Integer = ReadFd(master, puffer, New IntPtr(puffer.Length)).ToInt32()
                If n > 0 Then
                    ' Code page 28591 maps each byte to the character of the same value, so
                    ' control bytes such as ESC compare as they were sent.
                    text &= System.Text.Encoding.GetEncoding(28591).GetString(puffer, 0, n)
                    leer = 0
                Else
                    Threading.Thread.Sleep(20)
                End If
            Next
            Return If(text.StartsWith(ChrW(&HEF) & ChrW(&HBB) & ChrW(&HBF)), text.Substring(3), text)
        Finally
            ' The slave stays open until all bytes are read; the master is closed last.
            CloseFd(slave)
            CloseFd(master)
        End Try
    End Function
End Class
