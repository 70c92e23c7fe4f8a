Imports System.Data.Odbc

''' <summary>
''' The calls from the order terminal to the staff (table spezialnachricht). The callers send only
''' with an open connection.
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
End Class
