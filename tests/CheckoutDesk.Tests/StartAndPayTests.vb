''' <summary>
''' The program's start and the end of a payment, as far as they run below the windows: the
''' loading and the connection that Splash gets, and the archive that BezahlenFertig writes.
''' </summary>
Public Class StartAndPayTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "checkoutdesk-start-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly settings As CheckoutDesk.My.MySettings = CheckoutDesk.My.Settings
    Private ReadOnly saved As Object() = {settings.WorkingDirectory, settings.storage_method_db, settings.Network_DSN}
    Private conn As OdbcConnection

    Public Sub New()
        settings.WorkingDirectory = dir
        ProductDatabase.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        conn?.Dispose()
        settings.WorkingDirectory = CStr(saved(0))
        settings.storage_method_db = CBool(saved(1))
        settings.Network_DSN = CStr(saved(2))
        ProductDatabase.Clear()
        DatabasesLoaded = False
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub SettingsDefaults_BuildTheReceiptFontAndTheDsnConnectionString()
        ' MainWindow_Loaded builds the receipt font from these two settings; a size of 0 throws.
        Using f As New System.Drawing.Font(settings.Bon_FontFamily, CSng(settings.Bon_FontSize))
            Assert.True(f.Size > 0)
        End Using
        Assert.Equal("CheckoutDesk", settings.Network_DSN)
        Assert.False(settings.storage_method_db)
    End Sub

    <Fact>
    Public Sub Start_LoadsTheWorkingDirectoryWithoutAConnectionInFileMode()
        Directory.CreateDirectory(dir)
        ProductDatabase.Add(New Produkt("A1", "Apfel", 0.5, "", "10", "7", "", False, 0.2))
        AutoSaveDatabases(dir)
        ProductDatabase.Clear()
        settings.storage_method_db = False

        Assert.Null(LadeDatenUndVerbinde())
        Assert.Equal("Apfel", ProductDatabase.Single().Name)
        Assert.True(DatabasesLoaded)
    End Sub

    <Theory, InlineData("CheckoutDesk", ConnectionState.Open), InlineData("NoSuchDsn", ConnectionState.Closed)>
    Public Sub Start_ConnectsToTheDsnOfTheSettingsAndKeepsAFailedConnectionToRetry(dsn As String, state As ConnectionState)
        settings.storage_method_db = True
        settings.Network_DSN = dsn

        conn = LadeDatenUndVerbinde()
        Assert.Equal("DSN=" & dsn, conn.ConnectionString)
        Assert.Equal(state, conn.State)
    End Sub

    <Fact>
    Public Sub Pay_FileMode_ArchivesForReturnsAndForTheCustomersBills()
        settings.storage_method_db = False
        ArchiviereRechnung(Nothing, Bill("K7"), "Anna", 0)

        ' Retoure reads every file of OldBills; the customer's bills list CustomerBills\<id>.
        Dim paid As Rechnung = LoadSpecialRechnung2(Directory.GetFiles(dir & "\OldBills").Single())
        Assert.Equal("R-0001", paid.RNr)
        Assert.Equal(3.0, paid.Products.Single().Amount)
        Dim name As String = Path.GetFileName(Directory.GetFiles(dir & "\CustomerBills\K7").Single()).Replace("_", ":")
        ' kundenrechnungen takes the date and time from the first and third part of the name.
        Dim paidAt As Date = CDate(name.Split(" "c)(0) & " " & name.Split(" "c)(2))
        Assert.InRange((Date.Now - paidAt).TotalMinutes, -1, 1)
    End Sub

    <Fact>
    Public Sub Pay_DatabaseMode_ArchivesIntoOldBillsAndTheSales()
        conn = TestDatabase.OpenEmpty()
        settings.storage_method_db = True
        ArchiviereRechnung(conn, Bill(""), "Anna", 1)

        Dim obc As New OldBillControl(conn)
        Assert.Equal(3.0, obc.getBill("R-0001").Products.Single().Amount)
        Dim sale As VerkauftesProdukt = obc.getSelledProducts(Nothing, "Anna", 3, "").Single()
        Assert.Equal("Unbar", sale.method)
        Assert.Equal(3.0, sale.amount)
        Assert.False(Directory.Exists(dir & "\OldBills") AndAlso Directory.GetFiles(dir & "\OldBills").Any())
    End Sub

    Private Shared Function Bill(kunde As String) As Rechnung
        Dim p As New Produkt("A1", "Apfel", 0.5, "", "10", "7", "", False, 0.2)
        p.Amount = 3
        p.OverAllPrice = 1.5
        Return New Rechnung("Tisch 1", New List(Of Produkt) From {p}, True, "R-0001", kunde)
    End Function
End Class
