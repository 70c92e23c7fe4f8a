Imports System.Data.Odbc

''' <summary>
''' One kind of item with a text key: a table with an open connection, else a list of
''' LoadAndSaveDatabases. The first of the columns is the key. In file mode Find gives the stored
''' object itself; All always gives a new list.
''' </summary>
Friend Class KeyedTable(Of T As Class)
    Private ReadOnly conn As OdbcConnection
    Private ReadOnly table, columns, keyColumn As String
    Private ReadOnly list As List(Of T)
    Private ReadOnly key As Func(Of T, String)
    Private ReadOnly values As Func(Of T, Object())
    Private ReadOnly read As Func(Of Object(), T)
    Private ReadOnly ignoreCase As Boolean

    Public Sub New(conn As OdbcConnection, table As String, columns As String, list As List(Of T), key As Func(Of T, String), values As Func(Of T, Object()), read As Func(Of Object(), T), Optional ignoreCase As Boolean = False)
        Me.conn = conn
        Me.table = table
        Me.columns = columns
        Me.keyColumn = columns.Split(","c)(0)
        Me.list = list
        Me.key = key
        Me.values = values
        Me.read = read
        Me.ignoreCase = ignoreCase
    End Sub

    Private Function KeyCondition() As String
        Return If(ignoreCase, " WHERE UPPER(" & keyColumn & ") = UPPER(?)", " WHERE " & keyColumn & " = ?")
    End Function

    Private Function Matches(item As T, k As String) As Boolean
        Return String.Equals(key(item), k, If(ignoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal))
    End Function

    ''' <returns>The item with this key, or Nothing.</returns>
    Public Function Find(k As String) As T
        If IsOpen(conn) Then
            Return Query(conn, Nothing, "SELECT " & columns & " FROM " & table & KeyCondition(), k).ConvertAll(Function(r) read(r)).FirstOrDefault()
        End If
        Return list.Find(Function(item) Matches(item, k))
    End Function

    ''' <returns>All items, ordered by key in the database, in list order in file mode.</returns>
    Public Function All() As List(Of T)
        If IsOpen(conn) Then Return Query(conn, Nothing, "SELECT " & columns & " FROM " & table & " ORDER BY " & keyColumn).ConvertAll(Function(r) read(r))
        Return New List(Of T)(list)
    End Function

    ''' <summary>Adds the item unless one with its key exists, which then stays as it is.</summary>
    Public Sub Insert(item As T)
        If Find(key(item)) IsNot Nothing Then Return
        If IsOpen(conn) Then
            Run(conn, Nothing, "INSERT INTO " & table & " (" & columns & ") VALUES (" & Marks(columns) & ")", values(item))
        Else
            list.Add(item)
        End If
    End Sub

    ''' <summary>Replaces the item stored under k with item, whose key may be a new one.</summary>
    ''' <returns>False if there is no item with this key.</returns>
    Public Function Update(k As String, item As T) As Boolean
        If Find(k) Is Nothing Then Return False
        If IsOpen(conn) Then
            Run(conn, Nothing, "UPDATE " & table & " SET " & Assignments(columns) & KeyCondition(), values(item).Concat({k}).ToArray())
        Else
            list(list.FindIndex(Function(x) Matches(x, k))) = item
        End If
        Return True
    End Function

    ''' <returns>False if there is no item with this key.</returns>
    Public Function Drop(k As String) As Boolean
        If IsOpen(conn) Then Return Run(conn, Nothing, "DELETE FROM " & table & KeyCondition(), k) > 0
        Return list.RemoveAll(Function(item) Matches(item, k)) > 0
    End Function

    Public Sub DropAll()
        If IsOpen(conn) Then
            Run(conn, Nothing, "DELETE FROM " & table)
        Else
            list.Clear()
        End If
    End Sub
End Class
