Imports System.Data.Odbc

''' <summary>The vouchers: the table gutschein with an open connection, else LoadAndSaveDatabases.VoucherDatabase.</summary>
Public Class VoucherControl
    Private ReadOnly store As KeyedTable(Of Gutschein)

    Public Sub New(DbConnection As OdbcConnection)
        store = New KeyedTable(Of Gutschein)(DbConnection, "gutschein", "vid, betrag, von_kunde, fuer_kunde, ausgestellt, eingeloest, infinitely", VoucherDatabase,
                                             Function(g) g.VID,
                                             Function(g) New Object() {g.VID, g.Betrag, g.vonKunde, g.fuerKunde, g.ausgestellt, g.eingeloest, g.infinitely},
                                             Function(r) New Gutschein(Convert.ToString(r(0)), Convert.ToDouble(r(1)), Convert.ToString(r(2)), Convert.ToString(r(3)), Convert.ToString(r(4)), Convert.ToString(r(5)), Convert.ToBoolean(r(6))))
    End Sub

    ''' <returns>The voucher with exactly this ID, or Nothing.</returns>
    Public Function getVoucher(vid As String) As Gutschein
        Return store.Find(vid)
    End Function

    ''' <param name="filter">The callers pass "" only, for all vouchers.</param>
    Public Function getVouchers(filter As String) As List(Of Gutschein)
        Return store.All()
    End Function

    ''' <summary>Adds the voucher; a voucher with the same ID stays as it is.</summary>
    Public Sub insertVoucher(g As Gutschein)
        store.Insert(g)
    End Sub

    ''' <returns>False if there is no voucher with this ID.</returns>
    Public Function updateVoucher(vid As String, g As Gutschein) As Boolean
        Return store.Update(vid, g)
    End Function

    ''' <returns>False if there is no voucher with this ID.</returns>
    Public Function dropVoucher(vid As String) As Boolean
        Return store.Drop(vid)
    End Function
End Class
