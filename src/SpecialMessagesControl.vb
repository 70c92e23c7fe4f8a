Imports System.Data.Odbc

''' <summary>
''' The calls from the order terminal to the staff (table spezialnachricht). The callers send only
''' with an open connection; without one there are no calls to read.
''' </summary>
Public Class SpecialMessagesControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = DbConnection
    End Sub

    ''' <param name="type">1 asks for payment, 2 for staff help.</param>
    Public Sub sendMessage(sender As String, type As Integer)
        Run(conn, Nothing, "INSERT INTO spezialnachricht (sender, typ) VALUES (?, ?)", sender, type)
    End Sub

    ''' <summary>
    ''' The calls in the order they were sent, without the first count ones: a reader that holds
    ''' count calls gets the new ones, and 0 gives all. Beschr names what is asked for.
    ''' </summary>
    Public Function getMessagesSince(count As Integer) As List(Of SpecialMessage)
        If Not IsOpen(conn) Then Return New List(Of SpecialMessage)
        Return Query(conn, Nothing, "SELECT record_id, sender, typ FROM spezialnachricht ORDER BY record_id LIMIT ?, 18446744073709551615", count).ConvertAll(
            Function(r) New SpecialMessage(Convert.ToString(r(0)), Convert.ToString(r(1)), Convert.ToInt32(r(2)), If(Convert.ToInt32(r(2)) = 1, "Bezahlen", "Personal gerufen"), ""))
    End Function
End Class
