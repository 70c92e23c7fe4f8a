Imports System.Data.Odbc

''' <summary>
''' Ein Gutschein auf dem Gutscheindrucker (Printer_Voucher_*).
''' </summary>
Public Class PrintVoucher
    Inherits Beleg

    Private ReadOnly _g As Gutschein
    Private ReadOnly _titel As String
    Private ReadOnly _conn As OdbcConnection

    ''' <summary>
    ''' conn finds the customers vonKunde and fuerKunde; Nothing uses the local customer list.
    ''' </summary>
    Public Sub New(ByVal g As Gutschein, ByVal title As String, ByVal conn As OdbcConnection)
        _g = g
        _titel = title
        _conn = conn
        Gutscheindrucker()
    End Sub

    Friend Function Zeilen() As List(Of Zeile)
        Dim z As New List(Of Zeile)
        If My.Settings.Voucher_LogoActive Then z.Add(New Zeile(Zeilenart.Logo, My.Settings.Bon_Logo))
        Hinzu(z, Zeilenart.Gross, _titel)
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintVoucherTextBefore)
        z.Add(New Zeile(Zeilenart.Gross, Betrag(_g.Betrag)))
        z.Add(New Zeile(Zeilenart.Normal, "Gutschein-Nr.: " & _g.VID))
        If _g.fuerKunde <> "" Then z.Add(New Zeile(Zeilenart.Normal, "Für: " & Kundenname(_conn, _g.fuerKunde)))
        If _g.vonKunde <> "" Then z.Add(New Zeile(Zeilenart.Normal, "Von: " & Kundenname(_conn, _g.vonKunde)))
        z.Add(New Zeile(Zeilenart.Normal, "Ausgestellt: " & _g.ausgestellt))
        If My.Settings.Voucher_Barcode Then z.Add(New Zeile(Zeilenart.Barcode, _g.VID))
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintVoucherTextAfter)
        Return z
    End Function

    ''' <summary>
    ''' Druckt den Gutschein.
    ''' </summary>
    Public Sub PrintVoucher()
        Ausgeben(Zeilen())
    End Sub

    Public Sub ShowPreview()
        Vorschau(Zeilen())
    End Sub

    ''' <summary>
    ''' Vor- und Nachname des Kunden mit der ID id, oder id selbst, wenn es keinen solchen Kunden
    ''' gibt: die Felder für Kunden nehmen auch frei eingegebene Namen.
    ''' </summary>
    Friend Shared Function Kundenname(ByVal conn As OdbcConnection, ByVal id As String) As String
        Dim k As Kunde = New CustomerControl(conn).getCustomer(id)
        Return If(k Is Nothing, id, Trim(k.Vorname & " " & k.Name))
    End Function

End Class
