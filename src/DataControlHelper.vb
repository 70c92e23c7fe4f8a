Imports System.Data.Odbc

''' <summary>
''' What the data classes share: the choice between the database and the local lists, SQL with
''' positional parameters, and the columns of a bill line.
''' </summary>
Friend Module DataControlHelper
    ''' <summary>The columns of a bill line; the first eight are also the catalogue's.</summary>
    Friend Const LineColumns As String = "produkt_id, name, preis, ek_preis, beschr, lager, mwst, bild, erledigt, amount, overall_price"

    ''' <summary>True when the data class works on the database, False for the local lists.</summary>
    Friend Function IsOpen(conn As OdbcConnection) As Boolean
        Return conn IsNot Nothing AndAlso conn.State = ConnectionState.Open
    End Function

    Private Function NewCommand(conn As OdbcConnection, tx As OdbcTransaction, sql As String, values() As Object) As OdbcCommand
        Dim cmd As New OdbcCommand(sql, conn, tx)
        For Each v In values
            ' A string left Nothing is stored as "".
            cmd.Parameters.AddWithValue("", If(v, ""))
        Next
        Return cmd
    End Function

    ''' <summary>Runs a statement and returns the number of rows it changed.</summary>
    Friend Function Run(conn As OdbcConnection, tx As OdbcTransaction, sql As String, ParamArray values() As Object) As Integer
        Using cmd = NewCommand(conn, tx, sql, values)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Reads every row of a query and closes the reader before it returns.</summary>
    Friend Function Query(conn As OdbcConnection, tx As OdbcTransaction, sql As String, ParamArray values() As Object) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cmd = NewCommand(conn, tx, sql, values), reader = cmd.ExecuteReader()
            While reader.Read()
                Dim row(reader.FieldCount - 1) As Object
                reader.GetValues(row)
                rows.Add(row)
            End While
        End Using
        Return rows
    End Function

    ''' <summary>"a, b" gives "a = ?, b = ?", for an UPDATE over the same columns as an INSERT.</summary>
    Friend Function Assignments(columns As String) As String
        Return String.Join(", ", columns.Split(","c).Select(Function(c) c.Trim() & " = ?"))
    End Function

    ''' <summary>One "?" for each of the columns.</summary>
    Friend Function Marks(columns As String) As String
        Return String.Join(", ", columns.Split(","c).Select(Function(c) "?"))
    End Function

    ''' <summary>Runs work in one transaction, which is rolled back when work throws.</summary>
    Friend Sub InTransaction(conn As OdbcConnection, work As Action(Of OdbcTransaction))
        Using tx = conn.BeginTransaction()
            work(tx)
            tx.Commit()
        End Using
    End Sub

    ''' <summary>A product from a row in the order of LineColumns: eight catalogue columns, or a whole bill line.</summary>
    Friend Function ReadProdukt(row As Object()) As Produkt
        Dim line As Boolean = row.Length > 8
        Dim p As New Produkt(Convert.ToString(row(0)), Convert.ToString(row(1)), Convert.ToDouble(row(2)), Convert.ToString(row(4)), Convert.ToString(row(5)), Convert.ToString(row(6)), Convert.ToString(row(7)), line AndAlso Convert.ToBoolean(row(8)), Convert.ToDouble(row(3)))
        If line Then
            p.Amount = Convert.ToDouble(row(9))
            p.OverAllPrice = Convert.ToDouble(row(10))
        End If
        Return p
    End Function

    ''' <summary>A bill line as a new object with the same fields, Amount and OverAllPrice included.</summary>
    Friend Function CopyLine(p As Produkt) As Produkt
        Return ReadProdukt({p.ID, p.Name, p.Preis, p.EKPreis, p.Beschr, p.Lager, p.MwSt, p.Bild, p.Erledigt, p.Amount, p.OverAllPrice})
    End Function

    ''' <summary>Writes lines in list order, at positions first, first + 1, …, under their owner.</summary>
    Friend Sub InsertLines(conn As OdbcConnection, tx As OdbcTransaction, table As String, ownerColumn As String, owner As Object, first As Integer, lines As List(Of Produkt))
        For i As Integer = 0 To lines.Count - 1
            Dim p As Produkt = lines(i)
            Run(conn, tx, "INSERT INTO " & table & " (" & ownerColumn & ", pos, " & LineColumns & ") VALUES (?, ?, " & Marks(LineColumns) & ")",
                owner, first + i, p.ID, p.Name, p.Preis, p.EKPreis, p.Beschr, p.Lager, p.MwSt, p.Bild, p.Erledigt, p.Amount, p.OverAllPrice)
        Next
    End Sub

    ''' <summary>
    ''' The bills of a header table (rechnung or sammelrechnung) in the order they were made, each
    ''' with its lines from table_produkt in list order; rid Nothing gives all of them.
    ''' </summary>
    Friend Function ReadBills(conn As OdbcConnection, table As String, rid As String) As List(Of Rechnung)
        Dim where As String = If(rid Is Nothing, "", " WHERE rid = ?")
        Dim args As Object() = If(rid Is Nothing, New Object() {}, New Object() {rid})
        Dim bills As New List(Of Rechnung)
        For Each row In Query(conn, Nothing, "SELECT rid, rnr, kunde, clear_after_pay FROM " & table & where & " ORDER BY seq", args)
            bills.Add(New Rechnung(Convert.ToString(row(0)), New List(Of Produkt), Convert.ToBoolean(row(3)), Convert.ToString(row(1)), Convert.ToString(row(2))))
        Next
        For Each row In Query(conn, Nothing, "SELECT " & LineColumns & ", rid FROM " & table & "_produkt" & where & " ORDER BY pos", args)
            Dim owner As String = Convert.ToString(row(11))
            Dim bill As Rechnung = bills.Find(Function(b) b.RID = owner)
            If bill IsNot Nothing Then bill.Products.Add(ReadProdukt(row))
        Next
        Return bills
    End Function

    ''' <returns>False if the header table holds no bill of this name.</returns>
    Friend Function DeleteBill(conn As OdbcConnection, table As String, rid As String) As Boolean
        Run(conn, Nothing, "DELETE FROM " & table & "_produkt WHERE rid = ?", rid)
        Return Run(conn, Nothing, "DELETE FROM " & table & " WHERE rid = ?", rid) > 0
    End Function
End Module
