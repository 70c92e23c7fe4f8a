Imports System.Data.Odbc

''' <summary>
''' The chat between the tills (NetworkChat, table nachricht). The callers use it only with an
''' open connection.
''' </summary>
Public Class MessageControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = DbConnection
    End Sub

    ''' <summary>Stores a message of the till Clientname with the current time.</summary>
    Public Sub sendMessage(Clientname As String, Message As String)
        Run(conn, Nothing, "INSERT INTO nachricht (clientname, text, zeitpunkt) VALUES (?, ?, ?)", Clientname, Message, DateTime.Now.ToString)
    End Sub

    ''' <summary>
    ''' The messages in the order they were sent, without the first count ones: a reader that holds
    ''' count messages gets the new ones, and 0 gives all.
    ''' </summary>
    Public Function getMessagesSince(count As Integer) As List(Of Message)
        Return Query(conn, Nothing, "SELECT clientname, text, zeitpunkt FROM nachricht ORDER BY id LIMIT ?, 18446744073709551615", count).ConvertAll(
            Function(r) New Message(Convert.ToString(r(0)), Convert.ToString(r(1)), Convert.ToString(r(2))))
    End Function
End Class
