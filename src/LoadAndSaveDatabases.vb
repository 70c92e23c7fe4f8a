Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' The program's local data: the lists that it works on when there is no database (and that some
''' windows read in either mode), and the files under My.Settings.WorkingDirectory that hold them.
''' </summary>
Partial Public Module LoadAndSaveDatabases
    Public ProductDatabase As New List(Of Produkt)
    Public CustomerDatabase As New List(Of Kunde)
    Public TicketDatabase As New List(Of Ticket)
    Public VoucherDatabase As New List(Of Gutschein)
    Public BenutzerList As New List(Of Benutzer)
    ''' <summary>The open bills.</summary>
    Public Rechnungen As New List(Of Rechnung)
    ''' <summary>The removed bills, restorable through Restore_Rechnung.</summary>
    Public Old_Rechnungen As New List(Of Rechnung)
    ''' <summary>The collective bills (Sammelrechnungen).</summary>
    Public CollectBills As New List(Of Rechnung)
    ''' <summary>The sales per date, product, user and payment method.</summary>
    Public Verkaufslist As New List(Of VerkauftesProdukt)
    ''' <summary>The sales per product over all time.</summary>
    Public GesamtVerkauf As New List(Of Produkt)
    Public SchnellzugriffInfo As New List(Of SchnellzugriffItem)
    Public TischuebersichtInfo As New List(Of TischuebersichtItem)
    Friend _myAppointmentsList As New List(Of Appointment)
    Friend AppointmentID As Integer
    ''' <summary>True once the lists were loaded from the working directory at start.</summary>
    Public DatabasesLoaded As Boolean

#Region "Dateiformat"
    ' Every file is UTF-8 text: a header row, then one row per record, each field in quotes ("" for
    ' a quote inside it), the fields separated by ";", the rows by CRLF. A *.csv file writes its
    ' numbers in the current culture, for Excel; every other extension in the invariant culture.

    Private Const KatalogKopf As String = "ID;Name;Preis;Beschreibung;Lager;MwSt;Bild;Erledigt;EK-Preis"
    Private Const ZeilenKopf As String = KatalogKopf & ";Anzahl;Gesamtpreis"

    Private Function Kultur(Datei As String) As CultureInfo
        Return If(Datei.EndsWith(".csv", StringComparison.OrdinalIgnoreCase), CultureInfo.CurrentCulture, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A text that parses back to exactly the same Double.</summary>
    Private Function Zahl(d As Double, c As CultureInfo) As String
        Dim s As String = d.ToString("R", c)
        Return If(Double.Parse(s, c) = d, s, d.ToString("G17", c))
    End Function

    Private Sub WriteRows(Datei As String, Kopf As String, Zeilen As IEnumerable(Of String()))
        Dim sb As New StringBuilder
        For Each z As String() In {Kopf.Split(";"c)}.Concat(Zeilen)
            sb.Append(String.Join(";", z.Select(Function(f) """" & (f & "").Replace("""", """""") & """"))).Append(vbCrLf)
        Next
        File.WriteAllText(Datei, sb.ToString, New UTF8Encoding(True))
    End Sub

    ''' <summary>
    ''' The rows after the header row; fields may also be unquoted, as Excel writes them. A missing
    ''' file has no rows.
    ''' </summary>
    Private Function ReadRows(Datei As String) As List(Of String())
        Dim zeilen As New List(Of String()), zeile As New List(Of String), f As New StringBuilder
        If Not File.Exists(Datei) Then Return zeilen
        Dim s As String = File.ReadAllText(Datei) & vbLf
        Dim quoted As Boolean = False
        For i As Integer = 0 To s.Length - 1
            Dim ch As Char = s(i)
            If quoted Then
                If ch <> """"c Then
                    f.Append(ch)
                ElseIf i + 1 < s.Length AndAlso s(i + 1) = """"c Then
                    f.Append(ch)
                    i += 1
                Else
                    quoted = False
                End If
            ElseIf ch = """"c Then
                quoted = True
            ElseIf ch = ";"c Then
                zeile.Add(f.ToString)
                f.Clear()
            ElseIf ch = vbLf Then
                If zeile.Count > 0 OrElse f.Length > 0 Then
                    zeile.Add(f.ToString)
                    zeilen.Add(zeile.ToArray)
                End If
                zeile.Clear()
                f.Clear()
            ElseIf ch <> vbCr Then
                f.Append(ch)
            End If
        Next
        Return zeilen.Skip(1).ToList
    End Function

    Private Sub SaveRows(Of T)(Datei As String, Kopf As String, Liste As IEnumerable(Of T), Felder As Func(Of T, CultureInfo, String()))
        Dim c As CultureInfo = Kultur(Datei)
        WriteRows(Datei, Kopf, Liste.Select(Function(x) Felder(x, c)))
    End Sub

    ''' <summary>
    ''' The file is read whole before the list changes. clear empties the list first; otherwise a
    ''' record whose key is already in the list replaces that item, and the others are appended.
    ''' </summary>
    Private Sub LoadRows(Of T)(Datei As String, clear As Boolean, Liste As List(Of T), Neu As Func(Of String(), CultureInfo, T), Optional Schluessel As Func(Of T, String) = Nothing)
        Dim c As CultureInfo = Kultur(Datei)
        Dim neue As List(Of T) = ReadRows(Datei).Select(Function(f) Neu(f, c)).ToList
        If clear Then Liste.Clear()
        For Each x As T In neue
            Dim i As Integer = If(clear, -1, Liste.FindIndex(Function(y) Schluessel(y) = Schluessel(x)))
            If i < 0 Then Liste.Add(x) Else Liste(i) = x
        Next
    End Sub

    ''' <summary>A catalog product: the constructor's fields.</summary>
    Private Function KatalogFelder(p As Produkt, c As CultureInfo) As String()
        Return {p.ID, p.Name, Zahl(p.Preis, c), p.Beschr, p.Lager, p.MwSt, p.Bild, p.Erledigt.ToString, Zahl(p.EKPreis, c)}
    End Function

    ''' <summary>A bill line: the catalog fields, Amount and OverAllPrice.</summary>
    Private Function ZeilenFelder(p As Produkt, c As CultureInfo) As String()
        Return KatalogFelder(p, c).Concat({Zahl(p.Amount, c), Zahl(p.OverAllPrice, c)}).ToArray
    End Function

    Private Function NeuesProdukt(f As String(), c As CultureInfo) As Produkt
        Dim p As New Produkt(f(0), f(1), Double.Parse(f(2), c), f(3), f(4), f(5), f(6), Boolean.Parse(f(7)), Double.Parse(f(8), c))
        If f.Length > 10 Then
            p.Amount = Double.Parse(f(9), c)
            p.OverAllPrice = Double.Parse(f(10), c)
        End If
        Return p
    End Function

    ''' <summary>A bill is a row "Rechnung", RID, RNr, Kunde, ClearAfterPay, followed by one row "Produkt" per line.</summary>
    Private Sub SaveBills(Datei As String, Liste As IEnumerable(Of Rechnung))
        Dim c As CultureInfo = CultureInfo.InvariantCulture
        WriteRows(Datei, "Satz;" & ZeilenKopf, Liste.SelectMany(Function(r) {New String() {"Rechnung", r.RID, r.RNr, r.Kunde, r.ClearAfterPay.ToString}}.Concat(
                  r.Products.Select(Function(p) {"Produkt"}.Concat(ZeilenFelder(p, c)).ToArray))))
    End Sub

    Private Function LoadBills(Datei As String) As List(Of Rechnung)
        Dim l As New List(Of Rechnung)
        For Each f As String() In ReadRows(Datei)
            If f(0) = "Rechnung" Then
                l.Add(New Rechnung(f(1), New List(Of Produkt), Boolean.Parse(f(4)), f(2), f(3)))
            Else
                l.Last.Products.Add(NeuesProdukt(f.Skip(1).ToArray, CultureInfo.InvariantCulture))
            End If
        Next
        Return l
    End Function

    Private Function VerkauftFelder(v As VerkauftesProdukt, c As CultureInfo) As String()
        Return {v.ID, v.Name, Zahl(v.Price, c), Zahl(v.amount, c), v.Datum, v.Benutzer, Zahl(v.EKPrice, c), v.method, v.mwst, v.Station}
    End Function

    Private Function NeuesVerkauft(f As String(), c As CultureInfo) As VerkauftesProdukt
        Return New VerkauftesProdukt(f(0), f(1), Double.Parse(f(2), c), Double.Parse(f(3), c), f(4), f(5), Double.Parse(f(6), c), f(7), f(8), f(9))
    End Function

    Private Function Zeitpunkt(s As String) As Date?
        If s = "" Then Return Nothing
        Return Date.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
    End Function
#End Region

#Region "Datenbanken"
    ''' <summary>Writes *.csv for Excel, any other name (.cdp2) in the program's own format.</summary>
    Public Sub SaveProductDatabase(Datei As String, Liste As List(Of Produkt))
        SaveRows(Datei, KatalogKopf, Liste, AddressOf KatalogFelder)
    End Sub

    ''' <summary>Reads what SaveProductDatabase writes; the older .cdp and .cddb are read as .cdp2.</summary>
    Public Sub LoadProductDatabase(Datei As String, clear As Boolean, Liste As List(Of Produkt))
        LoadRows(Datei, clear, Liste, AddressOf NeuesProdukt, Function(p) p.ID)
    End Sub

    Public Sub SaveCustomerDatabase(Datei As String, Liste As List(Of Kunde))
        SaveRows(Datei, "ID;Name;Vorname;E-Mail;Telefon;Mobil;Geburtsdatum;Straße;PLZ;Ort;Land;Bemerkungen;Status;Bild;Anrede", Liste,
                 Function(k, c) {k.ID, k.Name, k.Vorname, k.EMail, k.Telefon, k.Mobil, k.GebDatum, k.Adresse, k.PLZ, k.Ort, k.Land, k.Bemerkungen, k.Status, k.Bild, k.Anrede})
    End Sub

    ''' <summary>Reads what SaveCustomerDatabase writes; the older .cdc is read as .cdc2.</summary>
    Public Sub LoadCustomerDatabase(Datei As String, clear As Boolean, Liste As List(Of Kunde))
        LoadRows(Datei, clear, Liste, Function(f, c) New Kunde(f(0), f(1), f(2), f(3), f(4), f(5), f(6), f(7), f(8), f(9), f(10), f(11), f(12), f(13), f(14)), Function(k) k.ID)
    End Sub

    Public Sub SaveTicketDatabase(Datei As String, Liste As List(Of Ticket))
        SaveRows(Datei, "TID;Status;Kunde", Liste, Function(t, c) {t.TID, t.Status, t.Kunde})
    End Sub

    Public Sub LoadTicketDatabase(Datei As String, clear As Boolean, Liste As List(Of Ticket))
        LoadRows(Datei, clear, Liste, Function(f, c) New Ticket(f(0), f(1), f(2)), Function(t) t.TID)
    End Sub

    Public Sub SaveVoucherDatabase(Datei As String, Liste As List(Of Gutschein))
        SaveRows(Datei, "VID;Betrag;von Kunde;für Kunde;ausgestellt;eingelöst;unbegrenzt", Liste,
                 Function(g, c) {g.VID, Zahl(g.Betrag, c), g.vonKunde, g.fuerKunde, g.ausgestellt, g.eingeloest, g.infinitely.ToString})
    End Sub

    Public Sub LoadVoucherDatabase(Datei As String, clear As Boolean, Liste As List(Of Gutschein))
        LoadRows(Datei, clear, Liste, Function(f, c) New Gutschein(f(0), Double.Parse(f(1), c), f(2), f(3), f(4), f(5), Boolean.Parse(f(6))), Function(g) g.VID)
    End Sub
#End Region

#Region "Rechnungen"
    ''' <summary>Writes the lines and the bill number of one bill (.cdr).</summary>
    Public Sub SaveRechnung(Produkte As List(Of Produkt), Datei As String, RNr As String)
        SaveBills(Datei, {New Rechnung("", Produkte, True, RNr)})
    End Sub

    ''' <summary>Adds the bill of a .cdr file to the open bills; the file name is its RID.</summary>
    Public Sub LoadRechnung(Datei As String)
        For Each r As Rechnung In LoadBills(Datei)
            r.RID = Path.GetFileNameWithoutExtension(Datei)
            Rechnungen.Add(r)
        Next
    End Sub

    ''' <summary>Writes a paid bill to the archive (OldBills, CustomerBills\&lt;customer id&gt;).</summary>
    Public Sub SaveSpecialRechnung2(Datei As String, r As Rechnung)
        SaveBills(Datei, {r})
    End Sub

    ''' <summary>Reads a bill that SaveSpecialRechnung2 wrote.</summary>
    Public Function LoadSpecialRechnung2(Datei As String) As Rechnung
        Return LoadBills(Datei)(0)
    End Function
#End Region

#Region "Tischübersicht, Schnellzugriff, Kalender"
    ' A table and a quick-access tile are both an ID with height, width, X and Y.
    Private Function Lage(c As CultureInfo, id As String, ParamArray z As Integer()) As String()
        Return {id}.Concat(z.Select(Function(i) i.ToString(c))).ToArray
    End Function

    Private Sub LoadLagen(Of T)(Datei As String, Liste As List(Of T), Neu As Func(Of String, Integer, Integer, Integer, Integer, T))
        LoadRows(Datei, True, Liste, Function(f, c) Neu(f(0), Integer.Parse(f(1), c), Integer.Parse(f(2), c), Integer.Parse(f(3), c), Integer.Parse(f(4), c)))
    End Sub

    Public Sub SaveTischuebersicht(Datei As String, Liste As List(Of TischuebersichtItem))
        SaveRows(Datei, "TID;Höhe;Breite;X;Y", Liste, Function(t, c) Lage(c, t.TID, t.Height, t.Width, t.X, t.Y))
    End Sub

    ''' <summary>Replaces the content of Liste with the tables of the file.</summary>
    Public Sub LoadTischuebersicht(Datei As String, Liste As List(Of TischuebersichtItem))
        LoadLagen(Datei, Liste, Function(id, h, w, x, y) New TischuebersichtItem(id, h, w, x, y))
    End Sub

    ''' <summary>Writes the quick-access board (.cdfa2 export, .cdfa snapshot; one format).</summary>
    Public Sub SaveSchnellzugriff(Datei As String, Liste As List(Of SchnellzugriffItem))
        SaveRows(Datei, "PID;Höhe;Breite;X;Y", Liste, Function(s, c) Lage(c, s.PID, s.Height, s.Width, s.X, s.Y))
    End Sub

    ''' <summary>Replaces the content of Liste with the tiles of the file.</summary>
    Public Sub LoadSchnellzugriff(Datei As String, Liste As List(Of SchnellzugriffItem))
        LoadLagen(Datei, Liste, Function(id, h, w, x, y) New SchnellzugriffItem(id, h, w, x, y))
    End Sub

    ''' <summary>Writes the appointments (.cdcal); a text that is Nothing is written as "".</summary>
    Friend Sub SaveCalendar(Datei As String, Liste As List(Of Appointment))
        SaveRows(Datei, "ID;Betreff;Ort;Details;Beginn;Ende;Angelegt", Liste,
                 Function(a, c) {a.AppointmentID.ToString(c), a.Subject, a.Location, a.Details, If(a.StartTime.HasValue, a.StartTime.Value.ToString("o", c), ""),
                                 If(a.EndTime.HasValue, a.EndTime.Value.ToString("o", c), ""), a.reccreatedDate.ToString("o", c)})
    End Sub

    Friend Sub LoadCalendar(Datei As String, clear As Boolean, Liste As List(Of Appointment))
        LoadRows(Datei, clear, Liste, Function(f, c) New Appointment With {.AppointmentID = Integer.Parse(f(0), c), .Subject = f(1), .Location = f(2), .Details = f(3),
                 .StartTime = Zeitpunkt(f(4)), .EndTime = Zeitpunkt(f(5)), .reccreatedDate = Zeitpunkt(f(6)).Value}, Function(a) a.AppointmentID.ToString)
    End Sub
#End Region

#Region "Benutzer und Listen in den Einstellungen"
    ''' <summary>
    ''' Packs a list into one settings text: each item followed by ";", with "\" written "\\", ";"
    ''' "\;", CR "\r" and LF "\n". The empty list is "".
    ''' </summary>
    Public Function SaveList(l As List(Of String)) As String
        Return String.Concat(l.Select(Function(x) x.Replace("\", "\\").Replace(";", "\;").Replace(vbCr, "\r").Replace(vbLf, "\n") & ";"))
    End Function

    Public Function LoadList(s As String) As List(Of String)
        Dim l As New List(Of String), f As New StringBuilder
        For i As Integer = 0 To s.Length - 1
            If s(i) = "\"c AndAlso i + 1 < s.Length Then
                i += 1
                f.Append(If(s(i) = "r"c, vbCr, If(s(i) = "n"c, vbLf, s(i).ToString)))
            ElseIf s(i) = ";"c Then
                l.Add(f.ToString)
                f.Clear()
            Else
                f.Append(s(i))
            End If
        Next
        Return l
    End Function

    ''' <summary>The local user accounts live in My.Settings.Benutzer, which the factory reset clears.</summary>
    Public Sub SaveBenutzerList(Liste As List(Of Benutzer))
        My.Settings.Benutzer = SaveList(Liste.Select(Function(b) SaveList(New List(Of String) From {b.BenutzerName, b.BenutzerPasswort, b.BenutzerRang})).ToList)
    End Sub

    Public Sub LoadBenutzerList(Liste As List(Of Benutzer))
        Liste.Clear()
        For Each b As String In LoadList(My.Settings.Benutzer)
            Dim f As List(Of String) = LoadList(b)
            Liste.Add(New Benutzer(f(0), f(1), f(2)))
        Next
    End Sub
#End Region

#Region "Arbeitsverzeichnis"
    ''' <summary>Writes every persistent list into its fixed file in Ordner.</summary>
    Public Sub AutoSaveDatabases(Ordner As String)
        SaveProductDatabase(Path.Combine(Ordner, "ProductDatabase.cdp2"), ProductDatabase)
        SaveCustomerDatabase(Path.Combine(Ordner, "CustomerDatabase.cdc2"), CustomerDatabase)
        SaveTicketDatabase(Path.Combine(Ordner, "TicketDatabase.cdt"), TicketDatabase)
        SaveVoucherDatabase(Path.Combine(Ordner, "VoucherDatabase.cdv"), VoucherDatabase)
        SaveBills(Path.Combine(Ordner, "Rechnungen.cdd"), Rechnungen)
        SaveBills(Path.Combine(Ordner, "CollectBills.cdd"), CollectBills)
        SaveRows(Path.Combine(Ordner, "Verkaufslist.cdd"), "ID;Name;Preis;Anzahl;Datum;Benutzer;EK-Preis;Zahlungsmethode;MwSt;Station", Verkaufslist, AddressOf VerkauftFelder)
        SaveRows(Path.Combine(Ordner, "GesamtVerkauf.cdd"), ZeilenKopf, GesamtVerkauf, AddressOf ZeilenFelder)
    End Sub

    ''' <summary>
    ''' At start: creates Ordner with OldBills and CustomerBills, reads back what AutoSaveDatabases,
    ''' the exit snapshots and SaveBenutzerList wrote (a missing file gives an empty list), and sets
    ''' DatabasesLoaded.
    ''' </summary>
    Public Sub AutoLoadDatabases(Ordner As String)
        Directory.CreateDirectory(Path.Combine(Ordner, "OldBills"))
        Directory.CreateDirectory(Path.Combine(Ordner, "CustomerBills"))
        LoadProductDatabase(Path.Combine(Ordner, "ProductDatabase.cdp2"), True, ProductDatabase)
        LoadCustomerDatabase(Path.Combine(Ordner, "CustomerDatabase.cdc2"), True, CustomerDatabase)
        LoadTicketDatabase(Path.Combine(Ordner, "TicketDatabase.cdt"), True, TicketDatabase)
        LoadVoucherDatabase(Path.Combine(Ordner, "VoucherDatabase.cdv"), True, VoucherDatabase)
        Rechnungen.Clear()
        Rechnungen.AddRange(LoadBills(Path.Combine(Ordner, "Rechnungen.cdd")))
        CollectBills.Clear()
        CollectBills.AddRange(LoadBills(Path.Combine(Ordner, "CollectBills.cdd")))
        LoadRows(Path.Combine(Ordner, "Verkaufslist.cdd"), True, Verkaufslist, AddressOf NeuesVerkauft)
        LoadRows(Path.Combine(Ordner, "GesamtVerkauf.cdd"), True, GesamtVerkauf, AddressOf NeuesProdukt)
        LoadTischuebersicht(Path.Combine(Ordner, "Current_Tischuebersicht.cdtbl"), TischuebersichtInfo)
        LoadSchnellzugriff(Path.Combine(Ordner, "Current_FastAccess.cdfa"), SchnellzugriffInfo)
        LoadBenutzerList(BenutzerList)
        DatabasesLoaded = True
    End Sub
#End Region
End Module
