''' <summary>The network jobs below their windows: chat, customer calls and the copies to and from the server.</summary>
Public Class NetworkTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance and so its own empty database, closed again in Dispose.
    ''' </summary>
    Private ReadOnly conn As OdbcConnection = TestDatabase.OpenEmpty()

    Public Sub Dispose() Implements IDisposable.Dispose
        conn.Dispose()
        ' The import and export tests fill or replace these shared lists, so they are emptied for
        ' the next test.
        ProductDatabase.Clear() : CustomerDatabase.Clear() : TicketDatabase.Clear() : VoucherDatabase.Clear()
    End Sub

    <Fact>
    Public Sub Chat_ReadsBackInOrder_AndSinceACount()
        Dim mc As New MessageControl(conn)
        mc.sendMessage("KASSE1", "Hallo")
        mc.sendMessage("KASSE2", "Grüße, 5 €")
        mc.sendMessage("KASSE1", "Danke")
        Assert.Equal({"KASSE1: Hallo", "KASSE2: Grüße, 5 €", "KASSE1: Danke"}, mc.getMessagesSince(0).Select(Function(m) m.Name & ": " & m.Text))
        ' getMessagesSince(n) skips the first n messages: 2 leaves only the third, and 3 leaves
        ' none.
        Assert.Equal("Danke", mc.getMessagesSince(2).Single.Text)
        Assert.Empty(mc.getMessagesSince(3))
    End Sub

    <Fact>
    Public Sub CustomerCalls_ReadBackWithSenderAndRequest()
        Dim sc As New SpecialMessagesControl(conn)
        ' The sender may carry the table after the terminal name; the number picks the request,
        ' which comes back as its text.
        sc.sendMessage("KASSE3 - Tisch 1", 1)
        sc.sendMessage("KASSE3", 2)
        Assert.Equal({"KASSE3 - Tisch 1|1|Bezahlen", "KASSE3|2|Personal gerufen"}, sc.getMessagesSince(0).Select(Function(m) m.Sender & "|" & m.Type & "|" & m.Beschr))
        Assert.Equal("KASSE3", sc.getMessagesSince(1).Single.Sender)
        ' Without a database the help button of the order terminal still opens the empty list.
        Assert.Empty(New SpecialMessagesControl(Nothing).getMessagesSince(0))
    End Sub

    <Fact>
    Public Sub Import_AddsTheLocalEntries_AndKeepsTheServers()
        Dim pc As New ProductControl(conn)
        pc.insertProduct(New Produkt("0001", "Server", 1, "", "1", "19", "", False, 0))
        ProductDatabase.AddRange({New Produkt("0001", "Lokal", 2, "", "1", "19", "", False, 0), New Produkt("0002", "Neu", 3, "", "∞", "7", "", False, 0)})
        CustomerDatabase.Add(New Kunde("0001", "Muster", "Max", "", "", "", "", "", "", "", "", "", "", "", "Herr"))
        TicketDatabase.Add(New Ticket("T1", "offen", "0001"))
        VoucherDatabase.Add(New Gutschein("G1", 10, "0001", "", "", ""))
        ' A local product whose ID the server already has is skipped, so the server's 0001 keeps
        ' its name and only 0002 is added.
        ImportToDbServer(conn)
        Assert.Equal({"Server", "Neu"}, pc.getProducts("").Select(Function(p) p.Name))
        Assert.Equal("Max", New CustomerControl(conn).getCustomer("0001").Vorname)
        Assert.Single(New TicketControl(conn).getTickets(""))
        Assert.Single(New VoucherControl(conn).getVouchers(""))
    End Sub

    <Fact>
    Public Sub Export_ReplacesTheLocalEntriesWithTheServers()
        ' Kept to check that the export refills the same list object rather than assigning a new
        ' one.
        Dim local = ProductDatabase
        ProductDatabase.Add(New Produkt("0009", "Nur lokal", 1, "", "1", "19", "", False, 0))
        Call New ProductControl(conn).insertProduct(New Produkt("0001", "Server", 1, "", "1", "19", "", False, 0))
        Call New CustomerControl(conn).insertCustomer(New Kunde("0001", "Muster", "Max", "", "", "", "", "", "", "", "", "", "", "", "Herr"))
        ' The local-only 0009 is dropped, and the tickets end up empty because the server has
        ' none.
        ExportFromDbServer(conn)
        Assert.Same(local, ProductDatabase)
        Assert.Equal({"Server"}, ProductDatabase.Select(Function(p) p.Name))
        Assert.Equal("Max", CustomerDatabase.Single.Vorname)
        Assert.Empty(TicketDatabase)
    End Sub
End Class
