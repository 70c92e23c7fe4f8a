Imports System.Data.Odbc

''' <summary>
''' The part of GlobalModule that the start and the payment run below the windows.
''' </summary>
Partial Public Module GlobalModule
    ''' <summary>
    ''' Die Arbeit des Programmstarts unter den Fenstern: lädt die lokalen Daten aus dem
    ''' Arbeitsverzeichnis (ohne Einstellung der Ordner CheckoutDesk unter den Anwendungsdaten) und
    ''' erstellt, wenn storage_method_db gesetzt ist, die Verbindung zur DSN Network_DSN.
    ''' </summary>
    ''' <returns>Die Verbindung im Datenbankmodus, sonst Nothing. Lässt sie sich nicht öffnen, bleibt
    ''' sie geschlossen, damit "Neu verbinden" es wieder versuchen kann.</returns>
    Public Function LadeDatenUndVerbinde() As OdbcConnection
        If My.Settings.WorkingDirectory = "" Then
            My.Settings.WorkingDirectory = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CheckoutDesk")
            My.Settings.Save()
        End If
        AutoLoadDatabases(My.Settings.WorkingDirectory)

        If Not My.Settings.storage_method_db Then Return Nothing
        Dim conn As New OdbcConnection("DSN=" & My.Settings.Network_DSN)
        Try
            conn.Open()
        Catch ex As OdbcException
        End Try
        Return conn
    End Function

    ''' <summary>
    ''' Legt eine bezahlte Rechnung dort ab, wo Retoure und die Kundenrechnungen sie lesen: in der
    ''' Datenbank (OldBillControl), wenn storage_method_db gesetzt und die Verbindung offen ist,
    ''' sonst als Datei in WorkingDirectory\OldBills und, mit Kunde, auch in
    ''' WorkingDirectory\CustomerBills\[Kunden-ID], benannt nach Datum und Uhrzeit.
    ''' </summary>
    ''' <param name="Methode">Die Bezahlmethode (MainWindow.Bezahlmethode).</param>
    Public Sub ArchiviereRechnung(ByVal DbConnection As OdbcConnection, ByVal Rechnung As Rechnung, ByVal Benutzer As String, ByVal Methode As Integer)
        If My.Settings.storage_method_db AndAlso DbConnection IsNot Nothing AndAlso DbConnection.State = ConnectionState.Open Then
            Dim obc As New OldBillControl(DbConnection)
            obc.insertBill(Rechnung, Date.Now, Benutzer, Methode, Environment.MachineName)
        Else
            Dim dateiname As String = GetDateTime(DateFormat.DateAndTime)
            Dim ordner As New List(Of String) From {My.Settings.WorkingDirectory & "\OldBills"}
            If Rechnung.Kunde <> "" Then ordner.Add(My.Settings.WorkingDirectory & "\CustomerBills\" & Rechnung.Kunde)
            For Each o As String In ordner
                IO.Directory.CreateDirectory(o)
                SaveSpecialRechnung2(o & "\" & dateiname, Rechnung)
            Next
        End If
    End Sub
End Module
