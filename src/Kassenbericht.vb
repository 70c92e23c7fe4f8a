''' <summary>
''' The sums behind the statistics window, the daily closing and the money counter. Nothing here
''' touches a window.
''' </summary>
Public Module Kassenbericht
    ''' <summary>The notes and coins that the money counter lists, largest first, as BezahlDetails pays out.</summary>
    Public ReadOnly Geldwerte As Double() = {500, 200, 100, 50, 20, 10, 5, 2, 1, 0.5, 0.2, 0.1, 0.05, 0.02, 0.01}

    ''' <summary>The payment methods as AddToStatistics writes them into VerkauftesProdukt.method.</summary>
    Public ReadOnly Zahlungsarten As String() = {"Bar", "Unbar", "Online"}

    ''' <summary>The text of a payment method (MainWindow.Bezahlmethode: 0 Bar, 1 Unbar, 2 Online); "" for any other.</summary>
    Public Function Zahlungsart(methode As Integer) As String
        Return If(methode >= 0 AndAlso methode < Zahlungsarten.Length, Zahlungsarten(methode), "")
    End Function

    ''' <summary>
    ''' The value of anzahl(i) pieces of Geldwerte(i), rounded to cents: 3 x 0,10 gives 0,3 and not
    ''' 0,30000000000000004.
    ''' </summary>
    Public Function Geldsumme(anzahl As Integer()) As Double
        Dim summe As Double = 0
        For i As Integer = 0 To anzahl.Length - 1
            summe += anzahl(i) * Geldwerte(i)
        Next
        Return Math.Round(summe, 2)
    End Function

    ''' <summary>
    ''' True when the sale lies on one of the dates (no dates: any date) and has the user, product
    ''' name and payment method given ("": any).
    ''' </summary>
    Public Function PasstZumFilter(v As VerkauftesProdukt, daten As IList, benutzer As String, produkt As String, methode As String) As Boolean
        Return (daten.Count = 0 OrElse daten.Contains(v.Datum)) AndAlso
            (benutzer = "" OrElse v.Benutzer = benutzer) AndAlso
            (produkt = "" OrElse v.Name = produkt) AndAlso
            (methode = "" OrElse v.method = methode)
    End Function

    ''' <summary>Price times amount over all the sales, in cents.</summary>
    Public Function Umsatz(verkauf As IEnumerable(Of VerkauftesProdukt)) As Double
        Return Math.Round(verkauf.Sum(Function(v) v.Price * v.amount), 2)
    End Function

    ''' <summary>What the sales earned above their purchase prices.</summary>
    Public Function Reingewinn(verkauf As IEnumerable(Of VerkauftesProdukt)) As Double
        Return Math.Round(verkauf.Sum(Function(v) (v.Price - v.EKPrice) * v.amount), 2)
    End Function

    ''' <summary>
    ''' The sales summed per product ID as GesamtVerkauf holds them: name and prices of the first
    ''' sale, Amount the total.
    ''' </summary>
    Public Function Produktsummen(verkauf As IEnumerable(Of VerkauftesProdukt)) As List(Of Produkt)
        Dim gesamt As New List(Of Produkt)
        For Each v As VerkauftesProdukt In verkauf
            Dim p As Produkt = gesamt.Find(Function(x) x.ID = v.ID)
            If p Is Nothing Then
                p = New Produkt(v.ID, v.Name, v.Price, "", "0", v.mwst, "", False, v.EKPrice)
                p.Amount = 0
                gesamt.Add(p)
            End If
            p.Amount += v.amount
        Next
        Return gesamt
    End Function

    ''' <summary>
    ''' The takings of datum per payment method (in the order of Zahlungsarten) that no daily
    ''' closing has taken yet. stand is what the last closing left (AbschlussStand); a closing of
    ''' another date has taken nothing of datum.
    ''' </summary>
    Public Function Tageseinnahmen(verkauf As List(Of VerkauftesProdukt), datum As String, stand As List(Of String)) As Double()
        Dim summen(Zahlungsarten.Length - 1) As Double
        For i As Integer = 0 To Zahlungsarten.Length - 1
            Dim methode As String = Zahlungsarten(i)
            summen(i) = Umsatz(verkauf.Where(Function(v) v.Datum = datum AndAlso v.method = methode))
            If stand.Count = Zahlungsarten.Length + 1 AndAlso stand(0) = datum Then
                summen(i) = Math.Round(summen(i) - Double.Parse(stand(i + 1), Globalization.CultureInfo.InvariantCulture), 2)
            End If
        Next
        Return summen
    End Function

    ''' <summary>
    ''' What a daily closing on datum leaves: the date and, per payment method, everything taken on
    ''' it so far. The next closing of the same day counts only what came after.
    ''' </summary>
    Public Function AbschlussStand(verkauf As List(Of VerkauftesProdukt), datum As String) As List(Of String)
        Dim stand As New List(Of String) From {datum}
        For Each summe As Double In Tageseinnahmen(verkauf, datum, New List(Of String))
            stand.Add(summe.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return stand
    End Function
End Module
