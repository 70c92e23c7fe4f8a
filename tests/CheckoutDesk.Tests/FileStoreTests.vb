Imports System.Globalization
Imports System.Threading

''' <summary>File mode: the files under WorkingDirectory, the import/export files and the GlobalModule helpers.</summary>
Public Class FileStoreTests
    Implements IDisposable

    ' Separator, quotes, every kind of line break, escape character, symbols, umlauts and edge spaces.
    Private Const H As String = " a;b""c" & vbCrLf & "d" & vbLf & vbCr & "\n;∞ € äöüß "
    ''' <summary>
    ''' A fresh folder for each test instance, so saved files never meet another test's; Dispose
    ''' deletes it with all its contents.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "cd_files_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Field initializers run before the constructor body, so these keep the process-wide values
    ''' from before the test changes them, for Dispose to restore.
    ''' </summary>
    Private ReadOnly oldDir As String = CheckoutDesk.My.Settings.WorkingDirectory
    Private ReadOnly oldUsers As String = CheckoutDesk.My.Settings.Benutzer
    Private ReadOnly oldCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

    ''' <summary>
    ''' Sets the German culture so the CSV code writes and reads decimal commas such as "-1,5" and
    ''' "2,5", and empties the shared lists that an earlier test may have filled.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        CheckoutDesk.My.Settings.WorkingDirectory = dir
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Leeren()
    End Sub

    ''' <summary>
    ''' Restores the settings and the culture, then clears the shared lists and the DatabasesLoaded
    ''' flag that AutoLoadDatabases sets, and last deletes the folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CheckoutDesk.My.Settings.WorkingDirectory = oldDir
        CheckoutDesk.My.Settings.Benutzer = oldUsers
        Thread.CurrentThread.CurrentCulture = oldCulture
        Leeren()
        DatabasesLoaded = False
        Directory.Delete(dir, True)
    End Sub

    Private Shared Sub Leeren()
        For Each l As IList In Listen()
            l.Clear()
        Next
    End Sub

    ''' <summary>
    ''' The shared lists in a fixed order; the autosave test dumps this array before and after, so
    ''' the two dumps line up list by list, and any list added here is also cleared by Leeren.
    ''' </summary>
    Private Shared Function Listen() As IList()
        Return {ProductDatabase, CustomerDatabase, TicketDatabase, VoucherDatabase, BenutzerList, Rechnungen, CollectBills, Verkaufslist, GesamtVerkauf,
                SchnellzugriffInfo, TischuebersichtInfo, _myAppointmentsList}
    End Function

    ''' <summary>Every public property, recursively, with Doubles to the bit and dates to the tick.</summary>
    Private Shared Function Dump(o As Object) As String
        ' Comparing the 64-bit pattern catches any rounding, so 1/3 or 1.0E+20 must come back with
        ' identical bits, not just the same printed text.
        If TypeOf o Is Double Then Return BitConverter.DoubleToInt64Bits(CDbl(o)).ToString
        ' The "o" format prints all fractional digits and the kind, so a lost tick or a Utc date
        ' read back as Local gives a different string.
        If TypeOf o Is Date Then Return CDate(o).ToString("o")
        ' Strings are tested before IEnumerable because a String also enumerates its Chars;
        ' Nothing and an empty String look the same in the dump.
        If o Is Nothing OrElse TypeOf o Is String OrElse o.GetType.IsValueType Then Return CStr(o)
        If TypeOf o Is IEnumerable Then Return "[" & String.Join(",", CType(o, IEnumerable).Cast(Of Object).Select(AddressOf Dump)) & "]"
        ' Any other object is the dump of each public property, joined by "|", recursing into
        ' nested objects.
        Return "{" & String.Join("|", o.GetType.GetProperties.Select(Function(p) Dump(p.GetValue(o)))) & "}"
    End Function

    ''' <summary>
    ''' A bill line with H in the free-text fields, a purchase price of preis / 3 and OverAllPrice =
    ''' preis * amount; ("0002", "x", -0.1, -2) gives about 0.2, so negative prices and amounts are
    ''' covered.
    ''' </summary>
    Private Shared Function Zeile(id As String, name As String, preis As Double, amount As Double, erledigt As Boolean) As Produkt
        Return New Produkt(id, name, preis, H, "∞", "19", H, erledigt, preis / 3) With {.Amount = amount, .OverAllPrice = preis * amount}
    End Function

    ''' <summary>
    ''' Runs once per format: the .cdp2 file must hold the price with a point, the .csv file with a
    ''' German comma, and each database must read back field for field.
    ''' </summary>
    <Theory>
    <InlineData("export.cdp2", """-1.5""")>
    <InlineData("export.csv", """-1,5""")>
    Public Sub ExportThenImport_GivesBackEveryFieldOfTheFourDatabases(name As String, preis As String)
        Dim f As String = Path.Combine(dir, name)
        Dim p As New List(Of Produkt) From {New Produkt("0001", H, -1.5, H & 1, "∞", "19", H & 2, True, 1 / 3), New Produkt("0002", "", 1.0E+20, "", "", "", "", False, 0.1)}
        SaveProductDatabase(f, p)
        Assert.Contains(preis, File.ReadAllText(f))
        ' True replaces the list's contents, so each load leaves exactly what was saved.
        LoadProductDatabase(f, True, ProductDatabase)
        Assert.Equal(Dump(p), Dump(ProductDatabase))
        Dim k As New List(Of Kunde) From {New Kunde("K1", H & 1, H & 2, H & 3, H & 4, H & 5, H & 6, H & 7, H & 8, H & 9, H & 10, H & 11, H & 12, H & 13, H & 14)}
        SaveCustomerDatabase(f, k)
        LoadCustomerDatabase(f, True, CustomerDatabase)
        Assert.Equal(Dump(k), Dump(CustomerDatabase))
        Dim t As New List(Of Ticket) From {New Ticket(H, H & 1, H & 2)}
        SaveTicketDatabase(f, t)
        LoadTicketDatabase(f, True, TicketDatabase)
        Assert.Equal(Dump(t), Dump(TicketDatabase))
        Dim v As New List(Of Gutschein) From {New Gutschein(H, -2.75, H & 1, H & 2, H & 3, H & 4, True), New Gutschein("V2", 0.3, "", "", "", "", False)}
        SaveVoucherDatabase(f, v)
        LoadVoucherDatabase(f, True, VoucherDatabase)
        Assert.Equal(Dump(v), Dump(VoucherDatabase))
    End Sub

    <Fact>
    Public Sub FileWindow_ProductAndCustomerFilesOpenedAlone_AreChangedAndSavedWithoutTheProgramsData()
        ProductDatabase.Add(New Produkt("0001", "Kasse", 1, "", "∞", "19", "", False, 0))
        Dim f As String = Path.Combine(dir, "fremd.cdp2")
        SaveProductDatabase(f, {New Produkt("0001", "Datei", 2, "", "5", "19", "", False, 0)}.ToList)
        ' As MW.3 opens a .cdp2 given on the command line: its own list, the window's ProductControl on it.
        Dim products As New List(Of Produkt)
        LoadProductDatabase(f, True, products)
        ' With Nothing as the connection, the control edits the given list; the stock of "0001"
        ' rises by 2, from 5 to the 7 the reloaded file shows.
        Dim pc As New ProductControl(Nothing, products)
        pc.insertProduct(New Produkt("0002", "Neu", 3, "", "1", "19", "", False, 0))
        Assert.True(pc.updateProductStock("0001", 2))
        Assert.True(pc.dropProduct("0002"))
        SaveProductDatabase(f, pc.getProducts(""))
        Dim gespeichert As New List(Of Produkt)
        LoadProductDatabase(f, True, gespeichert)
        Assert.Equal({"0001 Datei 7"}, gespeichert.Select(Function(p) p.ID & " " & p.Name & " " & p.Lager))
        Assert.Equal({"0001 Kasse ∞"}, ProductDatabase.Select(Function(p) p.ID & " " & p.Name & " " & p.Lager))
        Dim customers As New List(Of Kunde)
        Dim cc As New CustomerControl(Nothing, customers)
        cc.insertCustomer(New Kunde("K1", "Datei", "", "", "", "", "", "", "", "", "", "", "", "", ""))
        Assert.Single(customers)
        Assert.Empty(CustomerDatabase)
    End Sub

    <Fact>
    Public Sub ImportOfAnExcelCsv_YesMergesById_NoReplaces()
        ProductDatabase.Add(New Produkt("0001", "alt", 1, "", "", "", "", False, 0))
        ProductDatabase.Add(New Produkt("0002", "bleibt", 1, "", "", "", "", False, 0))
        Dim f As String = Path.Combine(dir, "excel.csv")
        ' Written as Excel saves it in German: a header row, semicolons, a decimal comma, empty
        ' fields, and a quoted name holding the separator and doubled quotes.
        File.WriteAllText(f, "ID;Name;Preis;Beschreibung;Lager;MwSt;Bild;Erledigt;EK-Preis" & vbCrLf & "0001;neu;2,5;;10;7;;False;1" & vbCrLf &
                          "0003;""Tee; """"grün"""""";3;;;;;False;0" & vbCrLf)
        ' False merges by ID: the file's row overwrites 0001, 0002 stays, and 0003 is appended.
        LoadProductDatabase(f, False, ProductDatabase)
        Assert.Equal({"0001 neu 2,5", "0002 bleibt 1", "0003 Tee; ""grün"" 3"}, ProductDatabase.Select(Function(p) p.ID & " " & p.Name & " " & p.Preis))
        ' True replaces, so only the file's two rows remain.
        LoadProductDatabase(f, True, ProductDatabase)
        Assert.Equal({"0001", "0003"}, ProductDatabase.Select(Function(p) p.ID))
    End Sub

    <Fact>
    Public Sub BillFiles_CdrJoinsTheOpenBills_ArchivedBillsAreFoundAsRetoureAndKundenRechnungenReadThem()
        Dim lines As New List(Of Produkt) From {Zeile("0001", H, 2.5, 3, True), Zeile("0002", "x", -0.1, -2, False)}
        ' The table name comes from the file name, "Tisch 5.cdr" giving RID "Tisch 5", while the
        ' bill number is stored inside the file.
        SaveRechnung(lines, dir & "\Tisch 5.cdr", "R-17")
        LoadRechnung(dir & "\Tisch 5.cdr")
        Dim r As Rechnung = Assert.Single(Rechnungen)
        Assert.Equal({"Tisch 5", "R-17"}, {r.RID, r.RNr})
        Assert.Equal(Dump(lines), Dump(r.Products))

        Dim paid As New Rechnung("Tisch 5", lines, False, "R-18", "K1")
        Directory.CreateDirectory(Path.Combine(dir, "OldBills"))
        SaveSpecialRechnung2(dir & "\OldBills\1", New Rechnung("x", New List(Of Produkt), True, "R-1"))
        SaveSpecialRechnung2(dir & "\OldBills\2", paid)
        ' Every file in OldBills is loaded, and the one numbered R-18 must equal the saved bill in
        ' every field.
        Assert.Equal(Dump(paid), Dump(Directory.GetFiles(dir & "\OldBills").Select(AddressOf LoadSpecialRechnung2).Single(Function(b) b.RNr = "R-18")))

        ' kundenrechnungen.xaml.vb:30 rebuilds the date from the file name.
        Directory.CreateDirectory(Path.Combine(dir, "CustomerBills", "K1"))
        SaveSpecialRechnung2(dir & "\CustomerBills\K1\" & GetDateTime(DateFormat.DateAndTime), paid)
        Dim name As String = Path.GetFileName(Directory.GetFiles(dir & "\CustomerBills\K1").Single)
        ' Colons are restored from underscores, then the first and third space-separated parts
        ' form a date and time; only the date is compared with today.
        Assert.Equal(Today, CDate(name.Replace("_", ":").Split(" ")(0) & " " & name.Replace("_", ":").Split(" ")(2)).Date)
    End Sub

    <Fact>
    Public Sub AutoSaveThenAutoLoad_GivesBackEveryListAndTheExitSnapshots_ANewFolderGivesEmptyLists()
        ProductDatabase.Add(New Produkt("0001", H, 2.5, H, "3", "7", H, False, 1.25))
        CustomerDatabase.Add(New Kunde("K1", H, "", "", "", "", "", "", "01067", "", "", "", "", "", "Frau"))
        TicketDatabase.Add(New Ticket("T1", "offen", "K1"))
        VoucherDatabase.Add(New Gutschein("V1", 10, "K1", "", "01.01.2024", "", True))
        Rechnungen.Add(New Rechnung("Tisch 1", New List(Of Produkt) From {Zeile("0001", H, 2.5, 2, False)}, True, "R-1", "K1"))
        Rechnungen.Add(New Rechnung("leer", New List(Of Produkt), False, ""))
        CollectBills.Add(New Rechnung("Firma", New List(Of Produkt) From {Zeile("0002", "y", 0.1, 7, True)}, True, "S-1"))
        Verkaufslist.Add(New VerkauftesProdukt("0001", H, 2.5, 1.5, "24.12.2023", "anna", 1.25, "Online", "7", "Kasse 2"))
        GesamtVerkauf.Add(Zeile("0001", H, 2.5, 4, False))
        BenutzerList.Add(New Benutzer("anna", H, "Chef"))
        BenutzerList.Add(New Benutzer("bob", "", "Mitarbeiter"))
        TischuebersichtInfo.Add(New TischuebersichtItem("Tisch 1", 100, 120, -5, 30))
        SchnellzugriffInfo.Add(New SchnellzugriffItem("0001", 1, 2, 3, 4))
        AutoSaveDatabases(dir)
        ' As ExitProgram and the settings window write them.
        SaveTischuebersicht(dir & "\Current_Tischuebersicht.cdtbl", TischuebersichtInfo)
        SaveSchnellzugriff(dir & "\Current_FastAccess.cdfa", SchnellzugriffInfo)
        SaveBenutzerList(BenutzerList)
        ' Dumped before clearing, so the reload is compared with exactly what was saved, in the
        ' order of Listen.
        Dim before As String = Dump(Listen())
        Leeren()
        AutoLoadDatabases(dir)
        Assert.Equal(before, Dump(Listen()))
        Assert.True(DatabasesLoaded)

        ' SaveBenutzerList takes no folder and Dispose restores the Benutzer setting; blanking it
        ' is what lets the user list load empty for the new folder.
        CheckoutDesk.My.Settings.Benutzer = ""
        ' The folder does not exist yet: loading creates it and its two subfolders, and every list
        ' comes back empty.
        AutoLoadDatabases(Path.Combine(dir, "neu"))
        Assert.True(Directory.Exists(Path.Combine(dir, "neu", "OldBills")) AndAlso Directory.Exists(Path.Combine(dir, "neu", "CustomerBills")))
        Assert.All(Listen(), Sub(l) Assert.Empty(l))
    End Sub

    <Fact>
    Public Sub SettingsLists_EmptyTextIsTheEmptyList_AnyItemRoundTrips()
        Assert.Empty(LoadList(""))
        Assert.Equal("", SaveList(New List(Of String)))
        ' One empty item and two empty items must not collapse into the empty list, and
        ' separators, backslashes and line breaks inside an item must survive.
        For Each l As String() In {New String() {""}, New String() {"", ""}, New String() {"a;b", "\;", "x\", H}}
            Assert.Equal(l, LoadList(SaveList(l.ToList)))
        Next
    End Sub

    <Fact>
    Public Sub Calendar_SaveThenLoadReplacesTheAppointments()
        ' A leap day, a Utc time with extra ticks and a Local end time; the dump compares them to
        ' the tick and by kind.
        Dim a As New List(Of Appointment) From {
            New Appointment With {.AppointmentID = 1, .Subject = H, .Location = "Ort", .Details = H, .StartTime = New Date(2024, 2, 29, 23, 59, 0), .reccreatedDate = New Date(2024, 1, 1, 1, 2, 3, DateTimeKind.Utc).AddTicks(7)},
            New Appointment With {.AppointmentID = 2, .Subject = "b", .Location = "", .Details = "", .StartTime = New Date(2024, 3, 1), .EndTime = New Date(2024, 3, 2, 8, 0, 0, DateTimeKind.Local)}}
        Dim f As String = Path.Combine(dir, "k.cdcal")
        SaveCalendar(f, a)
        ' A stray appointment that the load must remove, because True replaces the list instead of
        ' adding to it.
        _myAppointmentsList.Add(New Appointment With {.AppointmentID = 9})
        LoadCalendar(f, True, _myAppointmentsList)
        Assert.Equal(Dump(a), Dump(_myAppointmentsList))
    End Sub

    <Fact>
    Public Sub Statistics_ASaleIsKeyedByDateProductUserAndMethod()
        ' In the German culture set by the constructor, the program's date text parses back to
        ' Today.
        Dim d As String = GetDateTime(DateFormat.DateOnly)
        Assert.Equal(Today, Convert.ToDateTime(d))
        Verkaufslist.Add(New VerkauftesProdukt("0001", "Tee", 2.5, 1, d, "anna", 1, "Unbar"))
        ' AddToStatistics adds to the record with the same keys, even after a price change.
        Assert.True(ExistsDateOnStatistics(d) And ExistsProductOnDateStatistics(d, "0001") And ExistsUserOnDateStatistics(d, "0001", "anna") And ExistsMethodOnDateStatistics(d, "0001", "anna", 1))
        ' Asked with price 3.0 instead of the sold 2.5, the lookup returns the record held in
        ' Verkaufslist, so adding 2 to it gives 1 + 2 = 3.
        GetProductOnDateStatistics(d, "0001", "anna", 1, 3.0, 1.5).amount += 2
        Assert.Equal(3.0, Verkaufslist.Single.amount)
        ' Another method, user, product or day makes a new record.
        Assert.False(ExistsMethodOnDateStatistics(d, "0001", "anna", 0) Or ExistsMethodOnDateStatistics(d, "0001", "anna", 3))
        Assert.False(ExistsUserOnDateStatistics(d, "0001", "bob") Or ExistsProductOnDateStatistics(d, "0002") Or ExistsDateOnStatistics("01.01.2000"))
    End Sub

    <Fact>
    Public Sub Helpers_PendingBillLinesAndMoneyTextsAsTheCallersUseThem()
        ' Same ID twice, the first line done and the second pending, so the two lookups must
        ' return different lines.
        Dim r As New Rechnung("", New List(Of Produkt) From {Zeile("0001", "a", 1, 1, True), Zeile("0001", "b", 1, 1, False)}, True, "")
        Assert.Equal("a", GetProductOnBill("0001", r).Name)
        Assert.Equal("b", GetUnerledigtProductOnBill("0001", r).Name)
        r.Products(1).Erledigt = True
        Assert.False(ExistsUnerledigtProductOnBill("0001", r) Or ExistsProductOnBill("0002", r))
        Dim n As Double
        Assert.True(Double.TryParse(FormatBetrag(1234.5 + 0.01), n) AndAlso GlobalModule.IsNumeric(FormatBetrag(-0.1)))
        ' Two decimals with a comma and no group separator; Aufrunden rounds 11 / 5 = 2.2 up to 3
        ' but leaves the exact 10 / 5 = 2.
        Assert.Equal({"1234,51", "3", "2"}, {FormatBetrag(n), CStr(Aufrunden(11 / 5, 0)), CStr(Aufrunden(10 / 5, 0))})
    End Sub
End Class
