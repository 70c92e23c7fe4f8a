Imports System.Data.Odbc

''' <summary>
''' The paid bills and the sales drawn from them. In the database (tables alte_rechnung and
''' alte_rechnung_produkt) the payment writes each paid bill with insertBill. Without a connection
''' the payment keeps its files under OldBills itself and the sales in
''' LoadAndSaveDatabases.Verkaufslist; getBills and getBill then find nothing.
''' </summary>
Public Class OldBillControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = DbConnection
    End Sub

    ''' <summary>Archives the paid bill r with its lines; nothing happens without a connection.</summary>
    ''' <param name="methode">The payment method as MainWindow.Bezahlmethode: 0 Bar, 1 Unbar, 2 Online.</param>
    ''' <param name="station">The till, e.g. Environment.MachineName.</param>
    Public Sub insertBill(r As Rechnung, datum As Date, benutzer As String, methode As Integer, station As String)
        If Not IsOpen(conn) Then Return
        InTransaction(conn, Sub(tx)
                                Run(conn, tx, "INSERT INTO alte_rechnung (rnr, rid, kunde, datum, benutzer, methode, station) VALUES (?, ?, ?, ?, ?, ?, ?)",
                                    r.RNr, r.RID, r.Kunde, datum, benutzer, Zahlungsart(methode), station)
                                Dim id As Object = Query(conn, tx, "SELECT LAST_INSERT_ID()")(0)(0)
                                InsertLines(conn, tx, "alte_rechnung_produkt", "alte_rechnung_id", id, 0, r.Products)
                            End Sub)
    End Sub

    ''' <summary>The paid bills of a customer, oldest first; Datum is a date and time text of the current culture.</summary>
    ''' <param name="customerId">A customer ID; "" gives the bills of all customers.</param>
    ''' <param name="filter">The callers pass "" only, for no further filter.</param>
    Public Function getBills(customerId As String, filter As String) As List(Of AlteRechnung)
        If Not IsOpen(conn) Then Return New List(Of AlteRechnung)
        Return Query(conn, Nothing, "SELECT rnr, kunde, datum FROM alte_rechnung WHERE ? = '' OR kunde = ? ORDER BY datum, id", customerId, customerId).ConvertAll(
            Function(row) New AlteRechnung(Convert.ToString(row(0)), Convert.ToString(row(1)), Convert.ToDateTime(row(2)).ToString()))
    End Function

    ''' <returns>
    ''' A new object of the paid bill with this number and its lines (the latest if the number was
    ''' given out twice), or Nothing.
    ''' </returns>
    Public Function getBill(rnr As String) As Rechnung
        If Not IsOpen(conn) Then Return Nothing
        Dim headers = Query(conn, Nothing, "SELECT id, rid, rnr, kunde FROM alte_rechnung WHERE rnr = ? ORDER BY id DESC LIMIT 1", rnr)
        If headers.Count = 0 Then Return Nothing
        Dim h As Object() = headers(0)
        Dim lines = Query(conn, Nothing, "SELECT " & LineColumns & " FROM alte_rechnung_produkt WHERE alte_rechnung_id = ? ORDER BY pos", h(0)).ConvertAll(Function(row) ReadProdukt(row))
        Return New Rechnung(Convert.ToString(h(1)), lines, False, Convert.ToString(h(2)), Convert.ToString(h(3)))
    End Function

    ''' <summary>
    ''' The sales, one entry per day, product, price, user, payment method, VAT rate and till with
    ''' the amounts added up: from the paid bills in the database, else from Verkaufslist.
    ''' Datum is a date text of the current culture.
    ''' </summary>
    ''' <param name="dates">The Datum values to keep (the statistics' date filter); Nothing or an empty list keeps all.</param>
    ''' <param name="benutzer">The user to keep; "" keeps all.</param>
    ''' <param name="method">The payment method as MainWindow.Bezahlmethode; 3 (Uknown) keeps all.</param>
    ''' <param name="station">The till to keep; "" keeps all.</param>
    Public Function getSelledProducts(dates As List(Of String), benutzer As String, method As Integer, station As String) As List(Of VerkauftesProdukt)
        Dim sales As List(Of VerkauftesProdukt)
        If IsOpen(conn) Then
            sales = Query(conn, Nothing, "SELECT DATE(a.datum), l.produkt_id, l.name, l.preis, SUM(l.amount), a.benutzer, l.ek_preis, a.methode, l.mwst, a.station " &
                                         "FROM alte_rechnung a JOIN alte_rechnung_produkt l ON l.alte_rechnung_id = a.id " &
                                         "GROUP BY DATE(a.datum), l.produkt_id, l.name, l.preis, a.benutzer, l.ek_preis, a.methode, l.mwst, a.station " &
                                         "ORDER BY DATE(a.datum), l.produkt_id").ConvertAll(
                Function(row) New VerkauftesProdukt(Convert.ToString(row(1)), Convert.ToString(row(2)), Convert.ToDouble(row(3)), Convert.ToDouble(row(4)), Convert.ToDateTime(row(0)).ToShortDateString(),
                                                    Convert.ToString(row(5)), Convert.ToDouble(row(6)), Convert.ToString(row(7)), Convert.ToString(row(8)), Convert.ToString(row(9))))
        Else
            sales = Verkaufslist
        End If
        Return sales.FindAll(Function(v) (dates Is Nothing OrElse dates.Count = 0 OrElse dates.Contains(v.Datum)) AndAlso
                                         (benutzer = "" OrElse v.Benutzer = benutzer) AndAlso
                                         (method = MainWindow.Bezahlmethode.Uknown OrElse v.method = Zahlungsart(method)) AndAlso
                                         (station = "" OrElse v.Station = station))
    End Function
End Class
