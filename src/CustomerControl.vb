Imports System.Data.Odbc

''' <summary>
''' The customers: the table kunde with an open connection, else LoadAndSaveDatabases.CustomerDatabase
''' (or the list of an opened customer file, Liste).
''' </summary>
Public Class CustomerControl
    Private ReadOnly store As KeyedTable(Of Kunde)

    Public Sub New(DbConnection As OdbcConnection, Optional Liste As List(Of Kunde) = Nothing)
        ' The columns follow the order of Kunde's constructor, whose last argument is Anrede.
        store = New KeyedTable(Of Kunde)(DbConnection, "kunde", "id, name, vorname, email, telefon, mobil, gebdatum, strasse, plz, ort, land, bemerkungen, status, bild, anrede", If(Liste, CustomerDatabase),
                                         Function(k) k.ID,
                                         Function(k) New Object() {k.ID, k.Name, k.Vorname, k.EMail, k.Telefon, k.Mobil, k.GebDatum, k.Adresse, k.PLZ, k.Ort, k.Land, k.Bemerkungen, k.Status, k.Bild, k.Anrede},
                                         Function(r) New Kunde(Convert.ToString(r(0)), Convert.ToString(r(1)), Convert.ToString(r(2)), Convert.ToString(r(3)), Convert.ToString(r(4)), Convert.ToString(r(5)), Convert.ToString(r(6)), Convert.ToString(r(7)), Convert.ToString(r(8)), Convert.ToString(r(9)), Convert.ToString(r(10)), Convert.ToString(r(11)), Convert.ToString(r(12)), Convert.ToString(r(13)), Convert.ToString(r(14))))
    End Sub

    ''' <returns>The customer with exactly this ID, or Nothing (also for "").</returns>
    Public Function getCustomer(id As String) As Kunde
        Return store.Find(id)
    End Function

    ''' <param name="filter">The callers pass "" only, for all customers.</param>
    Public Function getCustomers(filter As String) As List(Of Kunde)
        Return store.All()
    End Function

    ''' <summary>Adds the customer; a customer with the same ID stays as it is.</summary>
    Public Sub insertCustomer(k As Kunde)
        store.Insert(k)
    End Sub

    ''' <returns>False if there is no customer with this ID.</returns>
    Public Function updateCustomer(id As String, k As Kunde) As Boolean
        Return store.Update(id, k)
    End Function

    ''' <returns>False if there is no customer with this ID.</returns>
    Public Function dropCustomer(id As String) As Boolean
        Return store.Drop(id)
    End Function
End Class
