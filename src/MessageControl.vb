Imports System.Data.Odbc

''' <summary>
''' The chat between the tills (NetworkChat): the messages in the table nachricht of the database.
''' Only used with an open connection; the callers check it.
''' </summary>
Public Class MessageControl
    Private GlobalDbConnection As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        GlobalDbConnection = DbConnection
    End Sub

    ''' <summary>Stores a message of the till Clientname, stamped with the current time.</summary>
    Public Sub sendMessage(Clientname As String, Message As String)
        Using cmd As New OdbcCommand("INSERT INTO nachricht (clientname, text, zeitpunkt) VALUES (?, ?, ?)", GlobalDbConnection)
            cmd.Parameters.AddWithValue("clientname", Clientname)
            cmd.Parameters.AddWithValue("text", Message)
            cmd.Parameters.AddWithValue("zeitpunkt", DateTime.Now.ToString)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The messages in the order they were sent, without the first count ones: a reader that
    ''' holds count messages gets only the new ones, and 0 gives all.
    ''' </summary>
    Public Function getMessagesSince(count As Integer) As List(Of Message)
        Dim list As New List(Of Message)
        Using cmd As New OdbcCommand("SELECT clientname, text, zeitpunkt FROM nachricht ORDER BY id LIMIT ?, 18446744073709551615", GlobalDbConnection)
            cmd.Parameters.AddWithValue("count", count)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    list.Add(New Message(r.GetString(0), r.GetString(1), r.GetString(2)))
                End While
            End Using
        End Using
        Return list
    End Function
End Class
