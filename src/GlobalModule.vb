Imports System.Globalization

''' <summary>The formats of GetDateTime.</summary>
Public Enum DateFormat
    ''' <summary>"yyyy-MM-dd - HH_mm_ss": usable as a file name; with "_" read as ":" it parses with CDate.</summary>
    DateAndTime
    ''' <summary>The short date of the current culture, e.g. VerkauftesProdukt.Datum.</summary>
    DateOnly
End Enum

''' <summary>The program's helpers that need no window; the window-bound part is in another file.</summary>
Partial Public Module GlobalModule
    ''' <summary>Money as text: two decimals in the current culture, e.g. 2.5 gives "2,50" in German.</summary>
    Public Function FormatBetrag(Betrag As Double) As String
        Return Format(Betrag, "0.00")
    End Function

    ''' <summary>True if the text is a number in the current culture.</summary>
    Public Function IsNumeric(s As String) As Boolean
        Dim d As Double
        Return Double.TryParse(s, d)
    End Function

    Public Function GetDateTime(f As DateFormat) As String
        If f = DateFormat.DateOnly Then Return Now.ToShortDateString
        Return Now.ToString("yyyy-MM-dd - HH_mm_ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Rounds up to the given number of decimals, e.g. 2.1 with 0 gives 3.</summary>
    Public Function Aufrunden(x As Double, digits As Integer) As Double
        Return Math.Ceiling(x * 10 ^ digits) / 10 ^ digits
    End Function

#Region "Rechnungspositionen"
    ''' <summary>The first line with this ID, or Nothing.</summary>
    Public Function GetProductInRechnung(id As String, Produkte As List(Of Produkt)) As Produkt
        Return Produkte.Find(Function(p) p.ID = id)
    End Function

    Public Function ExistsProductInRechnung(id As String, Produkte As List(Of Produkt)) As Boolean
        Return GetProductInRechnung(id, Produkte) IsNot Nothing
    End Function

    Public Function GetProductOnBill(id As String, r As Rechnung) As Produkt
        Return GetProductInRechnung(id, r.Products)
    End Function

    Public Function ExistsProductOnBill(id As String, r As Rechnung) As Boolean
        Return GetProductOnBill(id, r) IsNot Nothing
    End Function

    ''' <summary>The first line with this ID that is not done, or Nothing.</summary>
    Public Function GetUnerledigtProductOnBill(id As String, r As Rechnung) As Produkt
        Return r.Products.Find(Function(p) p.ID = id AndAlso Not p.Erledigt)
    End Function

    Public Function ExistsUnerledigtProductOnBill(id As String, r As Rechnung) As Boolean
        Return GetUnerledigtProductOnBill(id, r) IsNot Nothing
    End Function
#End Region

#Region "Statistik"
    ' A sale in Verkaufslist is keyed by date, product ID, user and payment method. The method comes
    ' as MainWindow.Bezahlmethode (Bar 0, Unbar 1, Online 2), stored as the text AddToStatistics
    ' writes.

    Public Function ExistsDateOnStatistics(Datum As String) As Boolean
        Return Verkaufslist.Exists(Function(v) v.Datum = Datum)
    End Function

    Public Function ExistsProductOnDateStatistics(Datum As String, id As String) As Boolean
        Return Verkaufslist.Exists(Function(v) v.Datum = Datum AndAlso v.ID = id)
    End Function

    Public Function ExistsUserOnDateStatistics(Datum As String, id As String, user As String) As Boolean
        Return Verkaufslist.Exists(Function(v) v.Datum = Datum AndAlso v.ID = id AndAlso v.Benutzer = user)
    End Function

    Public Function ExistsMethodOnDateStatistics(Datum As String, id As String, user As String, method As Integer) As Boolean
        Return GetProductOnDateStatistics(Datum, id, user, method, 0, 0) IsNot Nothing
    End Function

    ''' <summary>The sale with these four keys, or Nothing; the prices do not take part.</summary>
    Public Function GetProductOnDateStatistics(Datum As String, id As String, user As String, method As Integer, preis As Double, ekpreis As Double) As VerkauftesProdukt
        Dim methodText As String = Zahlungsart(method)
        Return Verkaufslist.Find(Function(v) v.Datum = Datum AndAlso v.ID = id AndAlso v.Benutzer = user AndAlso v.method = methodText)
    End Function
#End Region
End Module
