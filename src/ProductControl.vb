Imports System.Data.Odbc

''' <summary>
''' The product catalogue: the table produkt with an open connection, else
''' LoadAndSaveDatabases.ProductDatabase (or the list of an opened product file, Liste).
''' Amount, OverAllPrice and Erledigt are not part of it.
''' </summary>
Public Class ProductControl
    Private ReadOnly store As KeyedTable(Of Produkt)

    Public Sub New(DbConnection As OdbcConnection, Optional Liste As List(Of Produkt) = Nothing)
        store = New KeyedTable(Of Produkt)(DbConnection, "produkt", "id, name, preis, ek_preis, beschr, lager, mwst, bild", If(Liste, ProductDatabase),
                                           Function(p) p.ID,
                                           Function(p) New Object() {p.ID, p.Name, p.Preis, p.EKPreis, p.Beschr, p.Lager, p.MwSt, p.Bild},
                                           AddressOf ReadProdukt)
    End Sub

    ''' <returns>The product with exactly this ID, or Nothing.</returns>
    Public Function getProduct(id As String) As Produkt
        Return store.Find(id)
    End Function

    ''' <param name="filter">"" gives every product; any other text those whose ID, name or description holds it, in any case.</param>
    Public Function getProducts(filter As String) As List(Of Produkt)
        If filter = "" Then Return store.All()
        Return store.All().FindAll(Function(p) (p.ID & vbLf & p.Name & vbLf & p.Beschr).ToUpper.Contains(filter.ToUpper))
    End Function

    ''' <summary>Adds the product; a product with the same ID stays as it is.</summary>
    Public Sub insertProduct(p As Produkt)
        store.Insert(p)
    End Sub

    ''' <summary>Replaces the product stored under id with p, whose ID may be a new one.</summary>
    ''' <returns>False if there is no product with this ID.</returns>
    Public Function updateProduct(id As String, p As Produkt) As Boolean
        Return store.Update(id, p)
    End Function

    ''' <returns>False if there is no product with this ID.</returns>
    Public Function dropProduct(id As String) As Boolean
        Return store.Drop(id)
    End Function

    ''' <summary>
    ''' Adds delta to a numeric stock and writes it back as text; a stock that is no number, such
    ''' as "∞", stays as it is.
    ''' </summary>
    ''' <returns>False if there is no product with this ID.</returns>
    Public Function updateProductStock(id As String, delta As Double) As Boolean
        Dim p As Produkt = getProduct(id)
        If p Is Nothing Then Return False
        Dim stock As Double
        If Double.TryParse(p.Lager, stock) Then
            p.Lager = (stock + delta).ToString
            Return updateProduct(id, p)
        End If
        Return True
    End Function
End Class
