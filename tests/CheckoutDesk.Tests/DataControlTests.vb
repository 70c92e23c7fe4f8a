''' <summary>
''' The data classes, each with an open connection (True: the test database) and without one
''' (False: the lists of LoadAndSaveDatabases).
''' </summary>
Public Class DataControlTests
    Implements IDisposable

    ''' <summary>
    ''' Set only when a theory runs with True. xUnit builds a new instance for each test, so in the
    ''' False case it stays Nothing and Dispose skips it through the null-conditional call.
    ''' </summary>
    Private conn As OdbcConnection
    ''' <summary>
    ''' Saved before the constructor switches to de-DE, where the expected texts use a comma
    ''' ("9,5"). Dispose puts it back.
    ''' </summary>
    Private ReadOnly culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' The module lists are shared by every test, and the tests run one at a time. Clearing
        ' them here and in Dispose starts and leaves each test with empty lists, whatever the one
        ' before it left behind.
        ClearLists()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        conn?.Dispose()
        ClearLists()
        ' ShortcutsAndTables_AreReplacedWhole turns both settings on. Resetting them here restores
        ' False even when that test stops at a failed assertion.
        CheckoutDesk.My.Settings.Use_ProductShortcuts_From_DB = False
        CheckoutDesk.My.Settings.Use_TableShortcuts_From_DB = False
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub

    Private Shared Sub ClearLists()
        ProductDatabase.Clear() : CustomerDatabase.Clear() : TicketDatabase.Clear() : VoucherDatabase.Clear() : BenutzerList.Clear()
        Rechnungen.Clear() : CollectBills.Clear() : Verkaufslist.Clear() : SchnellzugriffInfo.Clear() : TischuebersichtInfo.Clear()
    End Sub

    ''' <summary>
    ''' With False this hands back the field, which is still Nothing, so the control under test gets
    ''' no connection and works on the lists.
    ''' </summary>
    Private Function Connect(db As Boolean) As OdbcConnection
        If db Then conn = TestDatabase.OpenEmpty()
        Return conn
    End Function

    ''' <summary>A bill line whose total is not Preis * Amount, so a recomputed total shows.</summary>
    Private Shared Function Line(id As String, preis As Double, amount As Double, erledigt As Boolean) As Produkt
        ' Stock "∞", tax "19" and purchase price 0.5 are fixed, since no test here reads them for
        ' a bill line.
        Dim p As New Produkt(id, "Artikel " & id, preis, "", "∞", "19", "", erledigt, 0.5)
        p.Amount = amount
        ' For example Line("A", 2.5, 3, …) gives 7.501 rather than 7.5. An assertion on
        ' OverAllPrice therefore fails if the code under test recalculates Preis * Amount instead
        ' of keeping the stored total.
        p.OverAllPrice = preis * amount + 0.001
        Return p
    End Function

    <Theory, InlineData(True), InlineData(False)>
    Public Sub Products_KeepTheirTextRenameAndCountStock(db As Boolean)
        Dim pc As New ProductControl(Connect(db))
        ' Umlauts, ß, € and a backslash in the texts check that they come back unchanged (see the
        ' next assertion).
        pc.insertProduct(New Produkt("0001", "Müsli ß", 2.5, "!Nüsse 5 €", "12", "7", "Images\Daten\none.png", False, 1.25))
        ' A second insert under ID "0001" is expected to be ignored: getProduct still returns the
        ' Müsli values.
        pc.insertProduct(New Produkt("0001", "Doppelt", 9, "", "1", "19", "", False, 0))
        pc.insertProduct(New Produkt("0002", "Kaffee", 1.8, "", "∞", "19", "", False, 0.9))

        Dim p As Produkt = pc.getProduct("0001")
        Assert.Equal({"Müsli ß", "!Nüsse 5 €", "12", "7", "Images\Daten\none.png"}, {p.Name, p.Beschr, p.Lager, p.MwSt, p.Bild})
        Assert.Equal({2.5, 1.25}, {p.Preis, p.EKPreis})
        Assert.Null(pc.getProduct("0003"))
        ' The lower-case "kaff" matches "Kaffee", so the test expects a search that ignores case
        ' and returns only that product.
        Assert.Equal({"0002"}, pc.getProducts("kaff").Select(Function(x) x.ID))

        ' Stock "12" − 2.5 gives 9.5, shown as "9,5" in de-DE. The "∞" stock of 0002 is expected
        ' to stay "∞" after −1.
        Assert.True(pc.updateProductStock("0001", -2.5))
        Assert.True(pc.updateProductStock("0002", -1))
        Assert.Equal({"9,5", "∞"}, pc.getProducts("").Select(Function(x) x.Lager))

        ' Storing unchanged values is a success too; a rename moves the product.
        Assert.True(pc.updateProduct("0001", pc.getProduct("0001")))
        ' The update under the old ID carries the new ID "0009", so the product moves: 0001 is
        ' gone afterwards and 0009 keeps the name.
        Assert.True(pc.updateProduct("0001", New Produkt("0009", p.Name, p.Preis, p.Beschr, "9,5", p.MwSt, p.Bild, False, p.EKPreis)))
        Assert.Null(pc.getProduct("0001"))
        Assert.Equal("Müsli ß", pc.getProduct("0009").Name)

        ' With 0001 gone, update, stock change and drop are all expected to report False, not to
        ' add anything.
        Assert.False(pc.updateProduct("0001", p))
        Assert.False(pc.updateProductStock("0001", 1))
        Assert.False(pc.dropProduct("0001"))
        Assert.True(pc.dropProduct("0009"))
        Assert.Equal({"0002"}, pc.getProducts("").Select(Function(x) x.ID))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub CustomersTicketsAndVouchers_KeepEveryField(db As Boolean)
        ' One connection, or Nothing in the False case, serves all three controls in turn.
        Dim c As OdbcConnection = Connect(db)
        Dim cc As New CustomerControl(c)
        cc.insertCustomer(New Kunde("0004", "Müller", "Jörg", "j@m.de", "030 1", "0171 2", "1.2.1970", "Hauptstr. 1", "01067", "Dresden", "Deutschland", "Bemerkung", "Stammkunde", "kunde.png", "Herr"))
        Dim k As Kunde = cc.getCustomer("0004")
        Assert.Equal({"0004", "Müller", "Jörg", "j@m.de", "030 1", "0171 2", "1.2.1970", "Hauptstr. 1", "01067", "Dresden", "Deutschland", "Bemerkung", "Stammkunde", "kunde.png", "Herr"},
                     {k.ID, k.Name, k.Vorname, k.EMail, k.Telefon, k.Mobil, k.GebDatum, k.Adresse, k.PLZ, k.Ort, k.Land, k.Bemerkungen, k.Status, k.Bild, k.Anrede})
        ' An empty ID finds no customer.
        Assert.Null(cc.getCustomer(""))
        k.Status = "Neu"
        Assert.True(cc.updateCustomer("0004", k))
        Assert.Equal("Neu", cc.getCustomers("").Single().Status)

        Dim tc As New TicketControl(c)
        tc.insertTicket(New Ticket("0001", "Offen", "0004"))
        Assert.True(tc.updateTicket("0001", New Ticket("0001", "In Bearbeitung", "0004")))
        Dim t As Ticket = tc.getTickets("").Single()
        Assert.Equal({"0001", "In Bearbeitung", "0004"}, {t.TID, t.Status, t.Kunde})
        Assert.True(tc.dropTicket("0001"))
        Assert.Null(tc.getTicket("0001"))

        Dim vc As New VoucherControl(c)
        ' The seven-argument constructor sets infinitely to True. The update below uses the
        ' six-argument one, and the test expects infinitely to come back False and a Betrag of 0
        ' to come back as 0.0.
        vc.insertVoucher(New Gutschein("0007", 12.34, "0004", "", "1.3.2024", "", True))
        Dim g As Gutschein = vc.getVoucher("0007")
        Assert.Equal({"0007", "0004", "", "1.3.2024", ""}, {g.VID, g.vonKunde, g.fuerKunde, g.ausgestellt, g.eingeloest})
        Assert.True(g.infinitely)
        Assert.True(vc.updateVoucher("0007", New Gutschein("0007", 0, "0004", "", "1.3.2024", "2.3.2024")))
        g = vc.getVouchers("").Single()
        Assert.Equal(0.0, g.Betrag)
        Assert.False(g.infinitely)
        Assert.True(vc.dropVoucher("0007"))
        ' After the drop, updating the same ID reports False.
        Assert.False(vc.updateVoucher("0007", g))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub Users_CountTheSameInAnyCase(db As Boolean)
        Dim uc As New UserControl(Connect(db))
        ' The second user differs only in case ("JÜRGEN"). It is expected to be rejected: the
        ' lookup in lower case returns the first one's rank "Chef", and only one user exists.
        uc.insertUser(New Benutzer("Jürgen", "", "Chef"))
        uc.insertUser(New Benutzer("JÜRGEN", "geheim", "Mitarbeiter"))
        Assert.Equal("Chef", uc.getUser("jürgen").BenutzerRang)
        Assert.Single(uc.getUsers())
        ' The settings window saves BenutzerList itself after these calls.
        Assert.Equal(If(db, 0, 1), BenutzerList.Count)
        ' The drop is given the upper-case name and still removes the user stored as "Jürgen".
        Assert.True(uc.dropUser("JÜRGEN"))
        Assert.Empty(uc.getUsers())
        Assert.Null(uc.getUser("Jürgen"))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub Bills_KeepTheirLinesThroughUpdateRenameAndInsert(db As Boolean)
        Dim bc As New BillControl(Connect(db))
        ' The lines include the ID "A" twice and a negative price. The assertions below expect
        ' order, duplicates, amounts, stored totals and Erledigt to survive the round trip.
        Dim r As New Rechnung("Tisch 1", New List(Of Produkt) From {Line("A", 2.5, 3, True), Line("/1", -1.99, 1, False), Line("A", 2.5, 0.5, False)}, True, "R-7", "0004")
        ' No bill "Tisch 1" exists yet. The later assertions only pass if this update adds it,
        ' because the rename under "Tisch 1" needs it.
        bc.updateBill("Tisch 1", r)
        bc.insertBill(New Rechnung("Tisch 2", New List(Of Produkt), False, "R-8"))
        r.RID = "Tisch 3"
        ' The update is still called with the old name "Tisch 1" while r now carries "Tisch 3", so
        ' the bill is renamed.
        bc.updateBill("Tisch 1", r)

        Assert.Null(bc.getBill("Tisch 1"))
        Dim b As Rechnung = bc.getBill("Tisch 3")
        Assert.Equal({"R-7", "0004"}, {b.RNr, b.Kunde})
        Assert.True(b.ClearAfterPay)
        Assert.Equal({"A", "/1", "A"}, b.Products.Select(Function(p) p.ID))
        Assert.Equal({3, 1, 0.5}, b.Products.Select(Function(p) p.Amount))
        ' Each total is Preis * Amount + 0.001, e.g. 2.5 * 0.5 + 0.001 = 1.251, so a recalculated
        ' total would fail here.
        Assert.Equal({2.5 * 3 + 0.001, -1.99 + 0.001, 2.5 * 0.5 + 0.001}, b.Products.Select(Function(p) p.OverAllPrice))
        Assert.Equal({True, False, False}, b.Products.Select(Function(p) p.Erledigt))

        ' An insert under an existing name replaces that bill in its place.
        bc.insertBill(New Rechnung("Tisch 3", New List(Of Produkt), False, "R-9"))
        ' The renamed bill keeps its first place ahead of "Tisch 2", and the insert under its name
        ' replaces it there instead of adding a second entry.
        Assert.Equal({"Tisch 3", "Tisch 2"}, bc.getBills("").Select(Function(x) x.RID))
        Assert.Empty(bc.getBill("Tisch 3").Products)
        ' Without a connection getBills is expected to hand back the Rechnungen list itself, not a
        ' copy.
        If Not db Then Assert.Same(Rechnungen, bc.getBills(""))

        Assert.True(bc.dropBill("Tisch 2"))
        ' The second drop of the same name reports False.
        Assert.False(bc.dropBill("Tisch 2"))
        Assert.Single(bc.getBills(""))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub InvoiceCounter_GoesOnFromTheSettingAndNeverRepeats(db As Boolean)
        ' The prefix and number are saved here and restored in Finally, so the changed settings do
        ' not reach other tests.
        Dim prefix As String = CheckoutDesk.My.Settings.BillPrefix
        Dim number As Integer = CheckoutDesk.My.Settings.RechnungsNr
        Try
            CheckoutDesk.My.Settings.BillPrefix = "K1-"
            CheckoutDesk.My.Settings.RechnungsNr = 41
            Dim c As OdbcConnection = Connect(db)
            If db Then
                ' Emptying the counter table and creating the tables again makes the database
                ' counter start from the setting (41) rather than from an earlier run.
                TestDatabase.Execute(c, "DELETE FROM rechnungsnummer")
                DatabaseSchema.CreateTables(c)
            End If
            ' Two separate controls give 41 and then 42, so the counter is expected to live
            ' outside the control instance.
            Dim numbers As New List(Of String) From {New InvoiceCounterControl(c).getNextNumber(), New InvoiceCounterControl(c).getNextNumber()}
            ' Creating the tables again keeps the counter.
            If db Then DatabaseSchema.CreateTables(c)
            ' A third control after CreateTables continues with 43: "K1-" + 43.
            numbers.Add(New InvoiceCounterControl(c).getNextNumber())
            Assert.Equal({"K1-41", "K1-42", "K1-43"}, numbers)
        Finally
            CheckoutDesk.My.Settings.BillPrefix = prefix
            CheckoutDesk.My.Settings.RechnungsNr = number
        End Try
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub CollectBills_AddCopiesOfEachSaleAfterTheEarlierOnes(db As Boolean)
        Dim cbc As New CollectBillControl(Connect(db))
        cbc.insertNewCollectBill(New Rechnung("Firma X", New List(Of Produkt), True, "R-1"))
        ' A second new collective bill under the same name is expected to be ignored. The bill
        ' keeps "R-1", not "R-5".
        cbc.insertNewCollectBill(New Rechnung("Firma X", New List(Of Produkt), True, "R-5"))
        Dim sale As New List(Of Produkt) From {Line("A", 2, 1, False), Line("B", 3, 2, True)}
        cbc.insertCollectBill(New Rechnung("Firma X", sale, True, "R-2"))
        ' Changing the caller's line after the insert must not change the stored one: the test
        ' expects amount 1.0 for "A", not 9. The stored line is therefore a copy.
        sale(0).Amount = 9
        ' The lines of a later sale are appended after the earlier ones: A, B, then C.
        cbc.insertCollectBill(New Rechnung("Firma X", New List(Of Produkt) From {Line("C", 4, 1, False)}, True, "R-3"))

        Dim b As Rechnung = cbc.getCollectBill("Firma X")
        Assert.Equal("R-1", b.RNr)
        Assert.Equal({"A", "B", "C"}, b.Products.Select(Function(p) p.ID))
        Assert.Equal({1.0, 2.0, 1.0}, b.Products.Select(Function(p) p.Amount))
        ' The caller makes it the current bill; emptying that leaves the collective bill.
        b.Products.Clear()
        ' The bill returned by getCollectBill is expected to be separate from the stored one.
        ' Clearing its products leaves 3 lines stored.
        Assert.Equal(3, cbc.getCollectBill("Firma X").Products.Count)
        Assert.Equal({"Firma X"}, cbc.getCollectBills().Select(Function(x) x.RID))

        Assert.True(cbc.dropCollectBill("Firma X"))
        Assert.False(cbc.dropCollectBill("Firma X"))
        Assert.Null(cbc.getCollectBill("Firma X"))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub ShortcutsAndTables_AreReplacedWhole(db As Boolean)
        Dim c As OdbcConnection = Connect(db)
        ' Both settings on: the shortcut and table controls below are expected to work through the
        ' connection where there is one.
        CheckoutDesk.My.Settings.Use_ProductShortcuts_From_DB = True
        CheckoutDesk.My.Settings.Use_TableShortcuts_From_DB = True
        Dim psc As New ProductShortcutControl(c)
        psc.insertProductShortcut(New SchnellzugriffItem("0001", 100, 120, 5, 6))
        ' A second shortcut with the same PID is ignored, as the next assertion's 100, 120, 5, 6
        ' shows.
        psc.insertProductShortcut(New SchnellzugriffItem("0001", 1, 1, 1, 1))
        Dim itm As SchnellzugriffItem = psc.GetProductShortcut("0001")
        Assert.Equal({100, 120, 5, 6}, {itm.Height, itm.Width, itm.X, itm.Y})
        itm.X = 50
        Assert.True(psc.updateProductShortcut("0001", itm))
        Assert.Equal(50, psc.getProductShortcuts().Single().X)
        ' Dropping takes the item itself rather than its PID.
        Assert.True(psc.dropProductShortcut(itm))
        Assert.False(psc.ExistsProductShortcut("0001"))
        psc.insertProductShortcut(itm)
        psc.dropAll()
        Assert.Empty(psc.getProductShortcuts())

        Dim tc As New TableviewControl(c)
        tc.insertTable(New TischuebersichtItem("Tisch 2", 80, 90, 10, 20))
        tc.insertTable(New TischuebersichtItem("Tisch 1", 80, 90, 30, 20))
        ' Tables keep the order of insertion, "Tisch 2" before "Tisch 1", not the order of their
        ' names. The second one's X is 30.
        Assert.Equal({"Tisch 2", "Tisch 1"}, tc.getTables().Select(Function(t) t.TID))
        Assert.Equal(30, tc.getTables()(1).X)
        tc.dropAll()
        Assert.Empty(tc.getTables())

        ' Without these settings the tiles and tables stay in this till's lists, which the exit
        ' snapshots keep, even with an open connection.
        CheckoutDesk.My.Settings.Use_ProductShortcuts_From_DB = False
        CheckoutDesk.My.Settings.Use_TableShortcuts_From_DB = False
        ' Call lets the statement use a method on a new instance without a variable. Both inserts
        ' are expected in the module lists even when c is open.
        Call New ProductShortcutControl(c).insertProductShortcut(itm)
        Call New TableviewControl(c).insertTable(New TischuebersichtItem("Tisch 3", 80, 90, 0, 0))
        Assert.Equal({"0001"}, SchnellzugriffInfo.Select(Function(s) s.PID))
        Assert.Equal({"Tisch 3"}, TischuebersichtInfo.Select(Function(t) t.TID))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub OldBills_GiveTheCustomersBillsAndTheSales(db As Boolean)
        Dim obc As New OldBillControl(Connect(db))
        ' Two bills fall on day1, one hour apart, and a third on day2 in another month, with
        ' another user and station.
        Dim day1 As New Date(2024, 3, 1, 18, 30, 0)
        Dim day2 As New Date(2024, 4, 2, 9, 0, 0)
        obc.insertBill(New Rechnung("Tisch 1", New List(Of Produkt) From {Line("A", 2, 3, True), Line("B", 1.5, 1, False)}, True, "R-1", "0004"), day1, "Anna", 0, "Kasse 1")
        obc.insertBill(New Rechnung("Tisch 2", New List(Of Produkt) From {Line("A", 2, 2, True)}, True, "R-2", "0004"), day1.AddHours(1), "Anna", 0, "Kasse 1")
        obc.insertBill(New Rechnung("Tisch 3", New List(Of Produkt) From {Line("A", 2, 1, False)}, True, "R-3"), day2, "Ben", 1, "Kasse 2")
        If db Then
            ' Filtering by customer "0004" gives only R-1 and R-2, the third bill having no
            ' customer.
            Dim bills As List(Of AlteRechnung) = obc.getBills("0004", "")
            Assert.Equal({"R-1", "R-2"}, bills.Select(Function(x) x.RNr))
            ' Datum is expected back with its time (18:30), not just the day.
            Assert.Equal(day1, CDate(bills(0).Datum))
            Assert.Equal(3, obc.getBills("", "").Count)
            Dim r As Rechnung = obc.getBill("R-1")
            Assert.Equal({"Tisch 1", "0004"}, {r.RID, r.Kunde})
            Assert.Equal({"A", "B"}, r.Products.Select(Function(p) p.ID))
            Assert.Equal({2 * 3 + 0.001, 1.5 + 0.001}, r.Products.Select(Function(p) p.OverAllPrice))
            Assert.Null(obc.getBill("R-9"))
        Else
            ' Without a connection the payment records its sales in Verkaufslist.
            Assert.Empty(obc.getBills("", ""))
            Assert.Null(obc.getBill("R-1"))
            ' Filled by hand with the same sales the database case builds from the bills: "A" on
            ' day1 is 3 + 2 = 5 from the first two bills, "B" is 1, and "A" on day2 is 1.
            Verkaufslist.AddRange({New VerkauftesProdukt("A", "Artikel A", 2, 5, day1.ToShortDateString, "Anna", 0.5, "Bar", "19", "Kasse 1"),
                                   New VerkauftesProdukt("B", "Artikel B", 1.5, 1, day1.ToShortDateString, "Anna", 0.5, "Bar", "19", "Kasse 1"),
                                   New VerkauftesProdukt("A", "Artikel A", 2, 1, day2.ToShortDateString, "Ben", 0.5, "Unbar", "19", "Kasse 2")})
        End If

        ' Nothing for the days and empty user and station put no limit on those. Both branches
        ' must give the same three sales, with A on day1 summed to 5.
        Dim sales As List(Of VerkauftesProdukt) = obc.getSelledProducts(Nothing, "", 3, "")
        Assert.Equal({"A", "B", "A"}, sales.Select(Function(v) v.ID))
        Assert.Equal({5.0, 1.0, 1.0}, sales.Select(Function(v) v.amount))
        ' Only the date part is compared: the sales hold the day (ToShortDateString in the list
        ' case), not the time.
        Assert.Equal(day1.Date, Convert.ToDateTime(sales(0).Datum))
        Assert.Equal({"Bar", "Anna", "Kasse 1", "19"}, {sales(0).method, sales(0).Benutzer, sales(0).Station, sales(0).mwst})
        Assert.Equal({"A", "B"}, obc.getSelledProducts(New List(Of String) From {day1.ToShortDateString}, "Anna", 0, "Kasse 1").Select(Function(v) v.ID))
        ' Day2 with "Ben" and 0 gives nothing, while the next call with 1 and "Kasse 2" finds that
        ' sale. The third argument thus narrows the result together with the user and the station.
        Assert.Empty(obc.getSelledProducts(New List(Of String) From {day2.ToShortDateString}, "Ben", 0, ""))
        Assert.Single(obc.getSelledProducts(Nothing, "", 1, "Kasse 2"))
    End Sub

    <Fact>
    Public Sub SpecialMessages_ReachTheDatabase()
        Dim c As OdbcConnection = Connect(True)
        ' CONCAT with "|" joins the sender and the type into one value, so a single comparison
        ' checks both stored columns.
        Call New SpecialMessagesControl(c).sendMessage("Kasse 3 - Tisch 1", 1)
        Assert.Equal("Kasse 3 - Tisch 1|1", TestDatabase.Execute(c, "SELECT CONCAT(sender, '|', typ) FROM spezialnachricht"))
    End Sub
End Class
