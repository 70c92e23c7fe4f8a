Imports System.Data.Odbc

''' <summary>
''' The collective bills (Sammelrechnungen), to which sales are added until the bill is paid: the
''' tables sammelrechnung and sammelrechnung_produkt with an open connection, else
''' LoadAndSaveDatabases.CollectBills.
''' </summary>
Public Class CollectBillControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = DbConnection
    End Sub

    Public Function getCollectBills() As List(Of Rechnung)
        If IsOpen(conn) Then Return ReadBills(conn, "sammelrechnung", Nothing)
        Return New List(Of Rechnung)(CollectBills)
    End Function

    ''' <returns>
    ''' A copy of the collective bill with all its lines, or Nothing. The caller makes it the
    ''' current bill; changes to that do not reach the collective bill.
    ''' </returns>
    Public Function getCollectBill(rid As String) As Rechnung
        If IsOpen(conn) Then Return ReadBills(conn, "sammelrechnung", rid).FirstOrDefault()
        Dim b As Rechnung = CollectBills.Find(Function(x) x.RID = rid)
        If b Is Nothing Then Return Nothing
        Return New Rechnung(b.RID, b.Products.ConvertAll(AddressOf CopyLine), b.ClearAfterPay, b.RNr, b.Kunde)
    End Function

    ''' <summary>Creates the collective bill r; one of that name stays as it is.</summary>
    Public Sub insertNewCollectBill(r As Rechnung)
        insertCollectBill(r)
    End Sub

    ''' <summary>
    ''' Adds copies of r.Products after the lines of the collective bill r.RID, which is created
    ''' first if it is missing. Its number stays the one it was created with.
    ''' </summary>
    Public Sub insertCollectBill(r As Rechnung)
        If IsOpen(conn) Then
            InTransaction(conn, Sub(tx)
                                    Run(conn, tx, "INSERT INTO sammelrechnung (rid, rnr, kunde, clear_after_pay) VALUES (?, ?, ?, ?) ON DUPLICATE KEY UPDATE rid = rid",
                                        r.RID, r.RNr, r.Kunde, r.ClearAfterPay)
                                    Dim first As Integer = Convert.ToInt32(Query(conn, tx, "SELECT COALESCE(MAX(pos) + 1, 0) FROM sammelrechnung_produkt WHERE rid = ?", r.RID)(0)(0))
                                    InsertLines(conn, tx, "sammelrechnung_produkt", "rid", r.RID, first, r.Products)
                                End Sub)
        Else
            Dim b As Rechnung = CollectBills.Find(Function(x) x.RID = r.RID)
            If b Is Nothing Then
                b = New Rechnung(r.RID, New List(Of Produkt), r.ClearAfterPay, r.RNr, r.Kunde)
                CollectBills.Add(b)
            End If
            b.Products.AddRange(r.Products.ConvertAll(AddressOf CopyLine))
        End If
    End Sub

    ''' <returns>False if there is no collective bill of this name.</returns>
    Public Function dropCollectBill(rid As String) As Boolean
        If IsOpen(conn) Then Return DeleteBill(conn, "sammelrechnung", rid)
        Return CollectBills.RemoveAll(Function(b) b.RID = rid) > 0
    End Function
End Class
