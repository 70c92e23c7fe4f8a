Imports System.Data.Odbc
Imports System.IO

''' <summary>
''' Creates the program's tables on the database server that the connection's DSN names. The
''' statements are in Database\CheckoutDesk.sql, which is embedded in the program.
''' </summary>
Public Module DatabaseSchema
    ''' <summary>
    ''' Creates every table that is missing and leaves existing tables and rows alone, so it can be
    ''' called again. The bill counter starts at My.Settings.RechnungsNr, so a till that moves from
    ''' its local files to the database goes on with its own numbers.
    ''' </summary>
    Public Sub CreateTables(conn As OdbcConnection)
        Dim script As String
        Using reader As New StreamReader(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("CheckoutDesk.sql"))
            script = reader.ReadToEnd()
        End Using
        For Each statement As String In script.Split(";"c)
            If statement.Trim() <> "" Then Run(conn, Nothing, statement)
        Next
        Run(conn, Nothing, "INSERT INTO rechnungsnummer (id, letzte_nummer) VALUES (1, ?) ON DUPLICATE KEY UPDATE id = id", My.Settings.RechnungsNr - 1)
    End Sub
End Module
