''' <summary>
''' Der Kundenbeleg (Bon), der Lieferschein und der Küchenbon einer Rechnung. Bon und Lieferschein
''' gehen an den Bondrucker (Printer_Bon_*), der Küchenbon an den Küchendrucker
''' (Printer_Kitchen_*).
''' </summary>
Partial Public Class PrintBill
    Inherits Beleg

    Public Enum BillType
        Rechnung
        Lieferschein
        ''' <summary>Die neu hinzugefügten Produkte für die Küche, ohne Preise.</summary>
        Kuechenbon
    End Enum

    ''' <summary>
    ''' UseDefaults druckt, wie Printer_Bon_Mode (beim Küchenbon Printer_Kitchen_Mode) sagt; die
    ''' beiden anderen erzwingen den Windows-Drucker oder den Direktdruck.
    ''' </summary>
    Public Enum ForcePrintType
        UseDefaults
        WindowsPrinter
        DirectPrinter
    End Enum

    Private ReadOnly _r As Rechnung
    Private ReadOnly _k As Kunde
    Private ReadOnly _summe As Double
    Private ReadOnly _text As String
    Private ReadOnly _typ As BillType
    Private ReadOnly _methode As Integer
    Private ReadOnly _datum As Date

    ''' <summary>
    ''' k may be Nothing (no customer). text is the extra receipt text. method is a
    ''' MainWindow.Bezahlmethode (0 Bar, 1 Unbar, 2 Online, 3 Uknown); the enum widens to Integer,
    ''' which keeps this class free of the window.
    ''' </summary>
    Public Sub New(ByVal r As Rechnung, ByVal k As Kunde, ByVal summe As Double, ByVal text As String, ByVal type As BillType, ByVal method As Integer, ByVal datum As Date, ByVal force As ForcePrintType)
        _r = r
        _k = k
        _summe = summe
        _text = text
        _typ = type
        _methode = method
        _datum = datum
        If type = BillType.Kuechenbon Then
            Modus = My.Settings.Printer_Kitchen_Mode
            Druckername = My.Settings.Printer_Kitchen_Name
            Port = My.Settings.Printer_Kitchen_PortName
            Baud = My.Settings.Printer_Kitchen_Baud
            Abschneiden = My.Settings.Printer_Kitchen_CutBon
        Else
            Modus = My.Settings.Printer_Bon_Mode
            Druckername = My.Settings.Printer_Bon_Name
            Port = My.Settings.Printer_Bon_PortName
            Baud = My.Settings.Printer_Bon_Baud
            Abschneiden = My.Settings.CutBon
        End If
        ' WindowsPrinter gives mode 0, DirectPrinter mode 1.
        If force <> ForcePrintType.UseDefaults Then Modus = force - 1
        Seitenformat = My.Settings.PrintBonFormat
    End Sub

    ''' <summary>
    ''' Die Zeilen des Belegs; angestellter ist der Name des angemeldeten Benutzers für
    ''' Bon_Angestellter.
    ''' </summary>
    Friend Function Zeilen(ByVal angestellter As String) As List(Of Zeile)
        Dim z As New List(Of Zeile)
        Dim datum As String = _datum.ToString("dd.MM.yyyy HH:mm")
        If _typ = BillType.Kuechenbon Then
            z.Add(New Zeile(Zeilenart.Gross, "Küche"))
            z.Add(New Zeile(Zeilenart.Mitte, _r.RID & " - " & datum))
            z.Add(Trennlinie(False))
            For Each p As Produkt In _r.Products
                z.Add(New Zeile(Zeilenart.Normal, p.Amount & " x " & p.Name))
            Next
            Hinzu(z, Zeilenart.Mitte, _text)
            Return z
        End If

        Dim direkt As Boolean = Modus = 1
        Dim lieferschein As Boolean = _typ = BillType.Lieferschein
        If If(direkt, My.Settings.PrintDirectLogo, My.Settings.Bon_Logo_Active) Then z.Add(New Zeile(Zeilenart.Logo, My.Settings.Bon_Logo))
        If direkt AndAlso My.Settings.PrintDirectHeader Then
            Hinzu(z, Zeilenart.Gross, My.Settings.Printer_Bon_DirectHeader)
            Hinzu(z, Zeilenart.Mitte, My.Settings.Printer_Bon_DirectSubtitle)
        End If
        Hinzu(z, Zeilenart.Gross, If(lieferschein, "Lieferschein", If(direkt, My.Settings.Bill_Headline_Direct, My.Settings.Bill_Headline)))
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintOwnAddress1)
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintOwnAddress2)
        Hinzu(z, Zeilenart.Mitte, My.Settings.Bon_Before)
        z.Add(Trennlinie(True))
        z.Add(New Zeile(Zeilenart.Normal, "Rechnungsnummer: " & _r.RNr))
        z.Add(New Zeile(Zeilenart.Normal, "Datum: " & datum))
        If _k IsNot Nothing Then
            z.Add(New Zeile(Zeilenart.Normal, "Kunde: " & _k.ID))
            Hinzu(z, Zeilenart.Normal, Trim(_k.Anrede & " " & _k.Vorname & " " & _k.Name))
            Hinzu(z, Zeilenart.Normal, _k.Adresse)
            Hinzu(z, Zeilenart.Normal, Trim(_k.PLZ & " " & _k.Ort))
        End If
        z.Add(Trennlinie(False))
        For Each p As Produkt In _r.Products
            If lieferschein Then
                z.Add(New Zeile(Zeilenart.Normal, p.Amount & " x " & p.Name))
            Else
                z.Add(New Zeile(Zeilenart.Normal, Spalten(p.Name, Betrag(p.Preis * p.Amount))))
                If p.Amount <> 1 Then z.Add(New Zeile(Zeilenart.Normal, "  " & p.Amount & " x " & Betrag(p.Preis)))
            End If
        Next
        z.Add(Trennlinie(False))
        If Not lieferschein Then
            z.Add(New Zeile(Zeilenart.Gross, Spalten("Summe", Betrag(_summe))))
            If _methode < 3 Then z.Add(New Zeile(Zeilenart.Normal, "Bezahlt: " & Zahlungsart(_methode)))
            z.Add(Trennlinie(True))
        End If
        Hinzu(z, Zeilenart.Mitte, _text)
        Hinzu(z, Zeilenart.Mitte, My.Settings.Bon_After)
        If My.Settings.Bon_Angestellter Then z.Add(New Zeile(Zeilenart.Mitte, "Es bediente Sie: " & angestellter))
        If My.Settings.Bon_PrintBarcode Then z.Add(New Zeile(Zeilenart.Barcode, _r.RNr))
        Return z
    End Function

End Class
