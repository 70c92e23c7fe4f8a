Imports System.Data.Odbc

''' <summary>
''' The quick-access tiles, one for each product: the table schnellzugriff with an open connection
''' when My.Settings.Use_ProductShortcuts_From_DB is set, else LoadAndSaveDatabases.SchnellzugriffInfo,
''' which the exit snapshot keeps.
''' </summary>
Public Class ProductShortcutControl
    Private ReadOnly store As KeyedTable(Of SchnellzugriffItem)

    Public Sub New(DbConnection As OdbcConnection)
        store = New KeyedTable(Of SchnellzugriffItem)(If(My.Settings.Use_ProductShortcuts_From_DB, DbConnection, Nothing), "schnellzugriff", "pid, height, width, x, y", SchnellzugriffInfo,
                                                      Function(s) s.PID,
                                                      Function(s) New Object() {s.PID, s.Height, s.Width, s.X, s.Y},
                                                      Function(r) New SchnellzugriffItem(Convert.ToString(r(0)), Convert.ToInt32(r(1)), Convert.ToInt32(r(2)), Convert.ToInt32(r(3)), Convert.ToInt32(r(4))))
    End Sub

    Public Function getProductShortcuts() As List(Of SchnellzugriffItem)
        Return store.All()
    End Function

    Public Function ExistsProductShortcut(pid As String) As Boolean
        Return store.Find(pid) IsNot Nothing
    End Function

    ''' <returns>The tile of this product, or Nothing.</returns>
    Public Function GetProductShortcut(pid As String) As SchnellzugriffItem
        Return store.Find(pid)
    End Function

    ''' <summary>Adds the tile; a tile of the same product stays as it is.</summary>
    Public Sub insertProductShortcut(item As SchnellzugriffItem)
        store.Insert(item)
    End Sub

    ''' <returns>False if the product has no tile.</returns>
    Public Function updateProductShortcut(pid As String, item As SchnellzugriffItem) As Boolean
        Return store.Update(pid, item)
    End Function

    ''' <returns>False if the product has no tile.</returns>
    Public Function dropProductShortcut(item As SchnellzugriffItem) As Boolean
        Return store.Drop(item.PID)
    End Function

    Public Sub dropAll()
        store.DropAll()
    End Sub
End Class
