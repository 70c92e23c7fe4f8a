''' <summary>The test database that the DSN CheckoutDesk names, with the program's tables.</summary>
Friend Module TestDatabase
    ' Every table but rechnungsnummer, whose one row CreateTables makes.
    Private ReadOnly Tables As String() = {"produkt", "kunde", "ticket", "gutschein", "benutzer", "rechnung", "rechnung_produkt", "alte_rechnung",
                                           "alte_rechnung_produkt", "sammelrechnung", "sammelrechnung_produkt", "schnellzugriff", "tischuebersicht", "spezialnachricht", "nachricht"}

    ''' <summary>Opens the database, creates the tables as the settings window does and empties them.</summary>
    Function OpenEmpty() As OdbcConnection
        Dim conn As New OdbcConnection("DSN=CheckoutDesk")
        conn.Open()
        DatabaseSchema.CreateTables(conn)
        For Each table In Tables
            Execute(conn, "DELETE FROM " & table)
        Next
        Return conn
    End Function

    Function Execute(conn As OdbcConnection, sql As String) As Object
        Using cmd As New OdbcCommand(sql, conn)
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Module
