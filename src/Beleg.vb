Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>
''' Ein Ausdruck als Zeilen. PrintBill, PrintVoucher, PrintTicket und PrintPriceTag stellen die
''' Zeilen zusammen, Beleg gibt sie aus: Modus 0 auf dem Windows-Drucker Druckername (Seiten über
''' System.Drawing.Printing, die Vorschau im Fenster PrintPreview), Modus 1 direkt auf dem
''' seriellen Bondrucker an Port über PrintDirectReceiptController.
''' </summary>
Public Class Beleg

    ''' <summary>
    ''' Zeichen je Zeile. Ein Bondrucker mit 80 mm Papier druckt 42 Zeichen in Schrift A.
    ''' </summary>
    Public Const Breite As Integer = 40

    Public Enum Zeilenart
        ''' <summary>Linksbündig.</summary>
        Normal
        ''' <summary>Zentriert.</summary>
        Mitte
        ''' <summary>Zentriert und fett, direkt in doppelter Höhe.</summary>
        Gross
        ''' <summary>Der Text als Barcode: Code 128 auf dem Windows-Drucker, direkt der des Druckers.</summary>
        Barcode
        ''' <summary>Windows-Drucker: das Bild aus der Datei Text; direkt: das im Drucker gespeicherte Logo.</summary>
        Logo
    End Enum

    Public Class Zeile
        Public ReadOnly Art As Zeilenart
        Public ReadOnly Text As String
        Public Sub New(ByVal Art As Zeilenart, ByVal Text As String)
            Me.Art = Art
            Me.Text = Text
        End Sub
    End Class

    ''' <summary>0 Windows-Drucker, 1 Direktdruck.</summary>
    Public Modus As Integer
    Public Druckername As String
    Public Port As String
    Public Baud As Integer
    ''' <summary>
    ''' Direktdruck: nach dem Beleg abschneiden. Ein Windows-Drucker schneidet, wie sein Treiber
    ''' es einstellt.
    ''' </summary>
    Public Abschneiden As Boolean
    ''' <summary>
    ''' Windows-Drucker: 0 Bonrolle (kleiner Rand, eine Seite so lang wie das Papier), 1 Seiten mit
    ''' Rand und höchstens PrintEntryLimitPerPage Zeilen.
    ''' </summary>
    Public Seitenformat As Integer

    Private _zeilen As List(Of Zeile)
    Private _naechste As Integer

    ''' <summary>
    ''' Druckt die Zeilen, wie Modus sagt. Ohne Zeilen druckt der Windows-Drucker eine leere Seite
    ''' und der Direktdruck nur, was Abschneiden sagt.
    ''' </summary>
    Friend Sub Ausgeben(ByVal zeilen As List(Of Zeile))
        If Modus = 1 Then
            Dim c As New PrintDirectReceiptController(Port, Baud)
            For Each z As Zeile In zeilen
                c.SelectTextAlign(If(z.Art = Zeilenart.Normal, 0, 1))
                c.SelectFont(If(z.Art = Zeilenart.Gross, 30, 0))
                Select Case z.Art
                    Case Zeilenart.Logo
                        c.PrintLogo()
                    Case Zeilenart.Barcode
                        c.PrintBarcode(z.Text)
                    Case Else
                        c.PrintLine(z.Text)
                End Select
            Next
            If Abschneiden Then c.Cut()
            c.CloseConnection()
        Else
            Dim doc As PrintDocument = Dokument(zeilen)
            If DruckerDa(doc) Then doc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Zeigt die Seiten im Fenster PrintPreview. Dessen Knopf "Drucken" druckt, wie Modus sagt.
    ''' </summary>
    Friend Sub Vorschau(ByVal zeilen As List(Of Zeile))
        Dim doc As PrintDocument = Dokument(zeilen)
        If Not DruckerDa(doc) Then Exit Sub
        ' A first run into a PreviewPrintController counts the pages for the window's page list.
        Dim zaehler As New PreviewPrintController
        doc.PrintController = zaehler
        doc.Print()
        Dim pp As New PrintPreview(System.Windows.Application.Current.MainWindow, doc, zaehler.GetPreviewPageInfo().Length)
        If pp.ShowDialog() = True Then Ausgeben(zeilen)
    End Sub

    Private Function Dokument(ByVal zeilen As List(Of Zeile)) As PrintDocument
        Dim doc As New PrintDocument
        doc.PrinterSettings.PrinterName = Druckername
        _zeilen = zeilen
        AddHandler doc.BeginPrint, Sub() _naechste = 0
        AddHandler doc.PrintPage, AddressOf Seite
        Return doc
    End Function

    Private Function DruckerDa(ByVal doc As PrintDocument) As Boolean
        If Not doc.PrinterSettings.IsValid Then
            MessageBox.Show("Der eingestellte Drucker """ & Druckername & """ existiert nicht! Bitte überprüfen Sie die Druckereinstellungen.", "Drucker nicht gefunden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
        Return doc.PrinterSettings.IsValid
    End Function

    ''' <summary>
    ''' Zeichnet die Zeilen ab _naechste, bis die Seite voll ist. Jede Seite nimmt mindestens eine
    ''' Zeile, auch wenn diese höher als die Seite ist.
    ''' </summary>
    Private Sub Seite(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim fett As New Font(Printerfont, FontStyle.Bold)
        Dim spalte As Single = g.MeasureString(New String("0"c, Breite), Printerfont).Width
        Dim rand As RectangleF = e.MarginBounds
        If Seitenformat = 0 Then rand = New RectangleF(10, 10, spalte, e.PageBounds.Height - 20)
        Dim y As Single = rand.Top
        Dim n As Integer = 0
        Do While _naechste < _zeilen.Count
            Dim z As Zeile = _zeilen(_naechste)
            Dim f As Font = If(z.Art = Zeilenart.Gross, fett, Printerfont)
            Dim bild As Image = Nothing
            Dim groesse As SizeF
            Select Case z.Art
                Case Zeilenart.Logo
                    bild = Image.FromFile(z.Text)
                    groesse = New SizeF(bild.Width * 100 / bild.HorizontalResolution, bild.Height * 100 / bild.VerticalResolution)
                    If groesse.Width > spalte Then groesse = New SizeF(spalte, groesse.Height * spalte / groesse.Width)
                Case Zeilenart.Barcode
                    ' One module is 1/100 inch (0.25 mm); the bars are 0.4 inch high.
                    groesse = New SizeF(Code128Code.Modulzahl(z.Text), 50)
                Case Else
                    groesse = New SizeF(g.MeasureString(z.Text, f).Width, f.GetHeight(g))
            End Select
            If n > 0 AndAlso (y + groesse.Height > rand.Bottom OrElse (Seitenformat = 1 AndAlso n >= My.Settings.PrintEntryLimitPerPage)) Then Exit Do
            Dim x As Single = rand.Left + If(z.Art = Zeilenart.Normal, 0, (spalte - groesse.Width) / 2)
            Select Case z.Art
                Case Zeilenart.Logo
                    g.DrawImage(bild, x, y, groesse.Width, groesse.Height)
                    bild.Dispose()
                Case Zeilenart.Barcode
                    Code128Code.Zeichnen(g, z.Text, x, y, 1, 40)
                Case Else
                    g.DrawString(z.Text, f, Brushes.Black, x, y)
            End Select
            y += groesse.Height
            n += 1
            _naechste += 1
        Loop
        e.HasMorePages = _naechste < _zeilen.Count
    End Sub

    ''' <summary>
    ''' Fügt Text als Zeilen der Art art an, eine je Zeilenumbruch. Ein leerer Text fügt nichts an.
    ''' </summary>
    Protected Shared Sub Hinzu(ByVal zeilen As List(Of Zeile), ByVal art As Zeilenart, ByVal text As String)
        If text = "" Then Exit Sub
        For Each t As String In text.Replace(vbCr, "").Split(CChar(vbLf))
            zeilen.Add(New Zeile(art, t))
        Next
    End Sub

    ''' <summary>
    ''' links und rechts in einer Zeile von Breite Zeichen; passt beides nicht, wird links gekürzt.
    ''' </summary>
    Protected Shared Function Spalten(ByVal links As String, ByVal rechts As String) As String
        If links.Length > Breite - rechts.Length - 1 Then links = links.Substring(0, Breite - rechts.Length - 1)
        Return links.PadRight(Breite - rechts.Length) & rechts
    End Function

    ''' <summary>
    ''' Eine Zeile aus Bon_BoldSeparator oder Bon_NormSeparator, so oft wiederholt, wie Breite es
    ''' erlaubt.
    ''' </summary>
    Protected Shared Function Trennlinie(ByVal fett As Boolean) As Zeile
        Dim s As String = If(fett, My.Settings.Bon_BoldSeparator, My.Settings.Bon_NormSeparator)
        Return New Zeile(Zeilenart.Normal, Left(String.Concat(Enumerable.Repeat(s, Breite)), Breite))
    End Function

    ''' <summary>
    ''' Ein Geldbetrag mit zwei Nachkommastellen und der Währung, z.B. "2,50 €".
    ''' </summary>
    Protected Shared Function Betrag(ByVal wert As Double) As String
        Return FormatBetrag(wert) & " " & My.Settings.Waehrung
    End Function

    ''' <summary>
    ''' Der Gutscheindrucker (Printer_Voucher_*), für Gutscheine, Tickets und Preisschilder.
    ''' </summary>
    Protected Sub Gutscheindrucker()
        Modus = My.Settings.Printer_Voucher_Mode
        Druckername = My.Settings.Printer_Voucher_Name
        Port = My.Settings.Printer_Voucher_PortName
        Baud = My.Settings.Printer_Voucher_Baud
        Abschneiden = My.Settings.Printer_Voucher_Cut
    End Sub

End Class
