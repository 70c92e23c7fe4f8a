Imports System.Data.Odbc

''' <summary>
''' Ein Preisschild auf dem Gutscheindrucker (Printer_Voucher_*).
''' </summary>
Public Class PrintPriceTag
    Inherits Beleg

    Private ReadOnly _p As Produkt

    ''' <summary>
    ''' conn is taken as the other print classes take it; a price tag needs nothing from the
    ''' database.
    ''' </summary>
    Public Sub New(ByVal p As Produkt, ByVal conn As OdbcConnection)
        _p = p
        Gutscheindrucker()
    End Sub

    Friend Function Zeilen() As List(Of Zeile)
        Dim z As New List(Of Zeile)
        Hinzu(z, Zeilenart.Gross, _p.Name)
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintPricetagTextBefore)
        z.Add(New Zeile(Zeilenart.Gross, Betrag(_p.Preis)))
        Hinzu(z, Zeilenart.Mitte, _p.Beschr)
        If My.Settings.BarcodeProduct Then z.Add(New Zeile(Zeilenart.Barcode, _p.ID))
        Hinzu(z, Zeilenart.Mitte, My.Settings.PrintPricetagTextAfter)
        Return z
    End Function

    ''' <summary>
    ''' Druckt das Preisschild.
    ''' </summary>
    Public Sub PrintVoucher()
        Ausgeben(Zeilen())
    End Sub

    Public Sub ShowPreview()
        Vorschau(Zeilen())
    End Sub

End Class
