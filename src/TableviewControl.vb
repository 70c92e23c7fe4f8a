Imports System.Data.Odbc

''' <summary>
''' The table plan: the table tischuebersicht with an open connection when
''' My.Settings.Use_TableShortcuts_From_DB is set, else LoadAndSaveDatabases.TischuebersichtInfo,
''' which the exit snapshot keeps. Tables keep the order they were added in.
''' </summary>
Public Class TableviewControl
    Private conn As OdbcConnection

    Public Sub New(DbConnection As OdbcConnection)
        conn = If(My.Settings.Use_TableShortcuts_From_DB, DbConnection, Nothing)
    End Sub

    Public Function getTables() As List(Of TischuebersichtItem)
        If IsOpen(conn) Then
            Return Query(conn, Nothing, "SELECT tid, height, width, x, y FROM tischuebersicht ORDER BY id").ConvertAll(
                Function(r) New TischuebersichtItem(Convert.ToString(r(0)), Convert.ToInt32(r(1)), Convert.ToInt32(r(2)), Convert.ToInt32(r(3)), Convert.ToInt32(r(4))))
        End If
        Return New List(Of TischuebersichtItem)(TischuebersichtInfo)
    End Function

    Public Sub insertTable(item As TischuebersichtItem)
        If IsOpen(conn) Then
            Run(conn, Nothing, "INSERT INTO tischuebersicht (tid, height, width, x, y) VALUES (?, ?, ?, ?, ?)", item.TID, item.Height, item.Width, item.X, item.Y)
        Else
            TischuebersichtInfo.Add(item)
        End If
    End Sub

    Public Sub dropAll()
        If IsOpen(conn) Then
            Run(conn, Nothing, "DELETE FROM tischuebersicht")
        Else
            TischuebersichtInfo.Clear()
        End If
    End Sub
End Class
