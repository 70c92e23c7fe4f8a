Imports System.Data.Odbc

''' <summary>
''' The open bills with their lines in list order: the tables rechnung and rechnung_produkt with an
''' open connection, else LoadAndSaveDatabases.Rechnungen. A bill is stored whole each time, so a
''' store under a name that is missing adds the bill and a store under an existing one replaces it.
''' </summary>
Public Class BillControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = DbConnection
    End Sub

    ''' <summary>
    ''' All open bills in the order they were made. In file mode this is the list Rechnungen itself:
    ''' the main window shows it and refreshes it after adding to Rechnungen directly (a loaded
    ''' .cdr bill, a restored or a split bill).
    ''' </summary>
    ''' <param name="filter">The callers pass "" only, for all bills.</param>
    Public Function getBills(filter As String) As List(Of Rechnung)
        If IsOpen(conn) Then Return ReadBills(conn, "rechnung", Nothing)
        Return Rechnungen
    End Function

    ''' <returns>The bill with exactly this name (in file mode the stored object), or Nothing.</returns>
    Public Function getBill(rid As String) As Rechnung
        If IsOpen(conn) Then Return ReadBills(conn, "rechnung", rid).FirstOrDefault()
        Return Rechnungen.Find(Function(b) b.RID = rid)
    End Function

    ''' <summary>
    ''' Stores r, header and lines, in place of the bill named oldRid, under the name r.RID (a new
    ''' name renames the bill). With no bill of that name r is added.
    ''' </summary>
    Public Sub updateBill(oldRid As String, r As Rechnung)
        If IsOpen(conn) Then
            InTransaction(conn, Sub(tx)
                                    Run(conn, tx, "UPDATE rechnung SET rid = ? WHERE rid = ?", r.RID, oldRid)
                                    Run(conn, tx, "INSERT INTO rechnung (rid, rnr, kunde, clear_after_pay) VALUES (?, ?, ?, ?) ON DUPLICATE KEY UPDATE rnr = VALUES(rnr), kunde = VALUES(kunde), clear_after_pay = VALUES(clear_after_pay)",
                                        r.RID, r.RNr, r.Kunde, r.ClearAfterPay)
                                    Run(conn, tx, "DELETE FROM rechnung_produkt WHERE rid = ? OR rid = ?", oldRid, r.RID)
                                    InsertLines(conn, tx, "rechnung_produkt", "rid", r.RID, 0, r.Products)
                                End Sub)
        Else
            ' After a rename the stored object may already carry the new name, so it is found as
            ' the same object too.
            Dim index As Integer = Rechnungen.FindIndex(Function(b) b Is r OrElse b.RID = oldRid)
            If index < 0 Then
                Rechnungen.Add(r)
            Else
                Rechnungen(index) = r
            End If
        End If
    End Sub

    ''' <summary>Stores r under its name, replacing a bill of that name.</summary>
    Public Sub insertBill(r As Rechnung)
        updateBill(r.RID, r)
    End Sub

    ''' <returns>False if there is no bill of this name.</returns>
    Public Function dropBill(rid As String) As Boolean
        If IsOpen(conn) Then Return DeleteBill(conn, "rechnung", rid)
        Return Rechnungen.RemoveAll(Function(b) b.RID = rid) > 0
    End Function
End Class
