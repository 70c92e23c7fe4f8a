Imports System.Data.Odbc

''' <summary>
''' Gives out bill numbers: My.Settings.BillPrefix and a number that is never given out twice. With
''' an open connection the number comes from the one row of rechnungsnummer that all tills share,
''' else from My.Settings.RechnungsNr, the next number to give out.
''' </summary>
Public Class InvoiceCounterControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = DbConnection
    End Sub

    Public Function getNextNumber() As String
        Dim number As Long
        If IsOpen(conn) Then
            ' LAST_INSERT_ID(n) keeps the raised value for this connection alone, so two tills
            ' never read the same number.
            Run(conn, Nothing, "UPDATE rechnungsnummer SET letzte_nummer = LAST_INSERT_ID(letzte_nummer + 1) WHERE id = 1")
            number = Convert.ToInt64(Query(conn, Nothing, "SELECT LAST_INSERT_ID()")(0)(0))
        Else
            number = My.Settings.RechnungsNr
            ' Kept with the other settings, which the program saves on exit.
            My.Settings.RechnungsNr += 1
        End If
        Return My.Settings.BillPrefix & number.ToString
    End Function

    ''' <summary>
    ''' What the settings window saves of its number box: a number typed in becomes the next one;
    ''' the number the box showed is left alone, since the counter may have gone on since.
    ''' </summary>
    ''' <returns>The number the box now stands for.</returns>
    Public Shared Function setNextNumber(shown As Integer, entered As Integer) As Integer
        If entered <> shown Then My.Settings.RechnungsNr = entered
        Return entered
    End Function
End Class
