''' <summary>What the settings window reaches below it: the user accounts, the database server and the file types.</summary>
Public Class SettingsTests
    Implements IDisposable

    Private conn As OdbcConnection

    Public Sub Dispose() Implements IDisposable.Dispose
        conn?.Dispose()
        BenutzerList.Clear()
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub Users_AreRenamedAndGetANewPassword_InTheirPlace(db As Boolean)
        If db Then conn = TestDatabase.OpenEmpty()
        Dim uc As New UserControl(conn)
        uc.insertUser(New Benutzer("Anna", "1", "Mitarbeiter"))
        uc.insertUser(New Benutzer("Chefin", "2", "Chef"))
        ' The window finds the user in any case and gives the new user whole.
        Assert.True(uc.updateUser("ANNA", New Benutzer("Zoe", "1", "Mitarbeiter")))
        Assert.True(uc.updateUser("zoe", New Benutzer("Zoe", "neu", "Mitarbeiter")))
        Assert.False(uc.updateUser("Anna", New Benutzer("Anna", "x", "Chef")))
        Assert.Null(uc.getUser("Anna"))
        ' The database lists by name; the local list keeps Zoe in Anna's place.
        Assert.Equal(If(db, {"Chefin|2|Chef", "Zoe|neu|Mitarbeiter"}, {"Zoe|neu|Mitarbeiter", "Chefin|2|Chef"}),
                     uc.getUsers().Select(Function(b) b.BenutzerName & "|" & b.BenutzerPasswort & "|" & b.BenutzerRang))
    End Sub

    <Fact>
    Public Sub ConfigureSQLServer_CreatesEveryTableOnAnEmptyDatabase()
        conn = New OdbcConnection("DSN=CheckoutDesk")
        conn.Open()
        Dim tables As Func(Of List(Of String)) = Function() Query(conn, Nothing, "SELECT table_name FROM information_schema.tables WHERE table_schema = DATABASE()").Select(Function(r) CStr(r(0))).ToList()
        For Each t As String In tables()
            TestDatabase.Execute(conn, "DROP TABLE " & t)
        Next
        Dim number As Integer = CheckoutDesk.My.Settings.RechnungsNr
        Try
            CheckoutDesk.My.Settings.RechnungsNr = 7
            DatabaseSchema.CreateTables(conn)
        Finally
            CheckoutDesk.My.Settings.RechnungsNr = number
        End Try
        Assert.Equal(16, tables().Count)
        Assert.Equal(6, Convert.ToInt32(TestDatabase.Execute(conn, "SELECT letzte_nummer FROM rechnungsnummer")))
    End Sub

    <Fact>
    Public Sub SavingTheSettingsAfterSales_GivesNoRepeatedInvoiceNumber()
        Dim number As Integer = CheckoutDesk.My.Settings.RechnungsNr
        Try
            CheckoutDesk.My.Settings.RechnungsNr = 41
            ' The window's number box is loaded with 41, then two bills are sold in file mode.
            Dim shown As Integer = CheckoutDesk.My.Settings.RechnungsNr
            Dim counter As New InvoiceCounterControl(Nothing)
            counter.getNextNumber()
            counter.getNextNumber()
            ' OK with the box untouched, then with a number typed in.
            shown = InvoiceCounterControl.setNextNumber(shown, shown)
            Assert.EndsWith("43", counter.getNextNumber())
            shown = InvoiceCounterControl.setNextNumber(shown, 100)
            InvoiceCounterControl.setNextNumber(shown, 100)
            Assert.EndsWith("100", counter.getNextNumber())
            Assert.EndsWith("101", counter.getNextNumber())
        Finally
            CheckoutDesk.My.Settings.RechnungsNr = number
        End Try
    End Sub

    <Fact>
    Public Sub Filetypes_AreRegisteredAndRemoved()
        Try
            RegisterFiletypes(True)
            Assert.True(IsFileRegisted(".cdp"))
            Assert.True(IsFileRegisted(".cdv"))
        Finally
            RegisterFiletypes(False)
        End Try
        Assert.False(IsFileRegisted(".cdp"))
        Assert.False(IsFileRegisted(".cdc2"))
    End Sub
End Class
