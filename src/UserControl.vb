Imports System.Data.Odbc

''' <summary>
''' The user accounts: the table benutzer with an open connection, else
''' LoadAndSaveDatabases.BenutzerList, which the settings window saves. Names count the same in any
''' case, as the login compares them; password and rank are kept exactly.
''' </summary>
Public Class UserControl
    Private ReadOnly store As KeyedTable(Of Benutzer)

    Public Sub New(DbConnection As OdbcConnection)
        store = New KeyedTable(Of Benutzer)(DbConnection, "benutzer", "name, passwort, rang", BenutzerList,
                                            Function(b) b.BenutzerName,
                                            Function(b) New Object() {b.BenutzerName, b.BenutzerPasswort, b.BenutzerRang},
                                            Function(r) New Benutzer(Convert.ToString(r(0)), Convert.ToString(r(1)), Convert.ToString(r(2))),
                                            True)
    End Sub

    Public Function getUsers() As List(Of Benutzer)
        Return store.All()
    End Function

    ''' <returns>The user of this name in any case, or Nothing.</returns>
    Public Function getUser(name As String) As Benutzer
        Return store.Find(name)
    End Function

    ''' <summary>Adds the user; a user of the same name stays as it is.</summary>
    Public Sub insertUser(b As Benutzer)
        store.Insert(b)
    End Sub

    ''' <summary>Replaces the user of this name with b, whose name may be a new one.</summary>
    ''' <returns>False if there is no user of this name.</returns>
    Public Function updateUser(name As String, b As Benutzer) As Boolean
        Return store.Update(name, b)
    End Function

    ''' <returns>False if there is no user of this name.</returns>
    Public Function dropUser(name As String) As Boolean
        Return store.Drop(name)
    End Function
End Class
