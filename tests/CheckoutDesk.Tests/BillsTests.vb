Imports System.Globalization
Imports System.Threading
Imports CheckoutDesk.My

''' <summary>What the bill, table and extras handlers of the main window reach below it.</summary>
Public Class BillsTests
    Implements IDisposable

    Private ReadOnly kultur As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = kultur
        MySettings.Default.Reload()
    End Sub

    <Fact>
    Public Sub Teilbon_ShowsThePartsSumAndNoPayment()
        MySettings.Default.Bon_PrintBarcode = False
        Dim teil As New List(Of Produkt) From {New Produkt("1", "Kaffee", 2.5, "", "10", "A", "", False, 1) With {.Amount = 2, .OverAllPrice = 5}}
        ' As TeilbonDrucken builds it: the bill's name and number, the part's sum, not yet paid.
        Dim p As New PrintBill(New Rechnung("Tisch 1", teil, False, "RE-7"), Nothing, teil.Sum(Function(x) x.OverAllPrice), "",
                               PrintBill.BillType.Rechnung, 3, #3/5/2024 2:30:00 PM#, PrintBill.ForcePrintType.UseDefaults)
        Dim zeilen = p.Zeilen("Anna").Select(Function(z) z.Text).ToList()
        Assert.Contains("Rechnungsnummer: RE-7", zeilen)
        Assert.Equal({"Kaffee" & Space(28) & "5,00 €", "  2 x 2,50 €", StrDup(40, "-"), "Summe" & Space(29) & "5,00 €", StrDup(40, "=")},
                     zeilen.Skip(zeilen.IndexOf("Kaffee" & Space(28) & "5,00 €")).Take(5))
        Assert.DoesNotContain(zeilen, Function(z) z.StartsWith("Bezahlt"))
    End Sub

    <Fact>
    Public Sub Games_BallBreakerAndMrWormOpen()
        Using g As New Game_BallBreaker
            g.Show()
            Assert.Contains("Ver.", g.Text)
        End Using
        Using g As New Wurm
            g.Show()
            Assert.StartsWith("MrWormLite", g.Text)
            ' Before the first Enter there is no game to continue: Space keeps the start screen.
            g.Taste(Windows.Forms.Keys.Space)
            Assert.False(g.GameLoop.Enabled)
        End Using
    End Sub

    ''' <summary>Mr Worm, with a key released in its window as the window raises it.</summary>
    Private Class Wurm
        Inherits Game_MrWormLite
        Public Sub Taste(k As Windows.Forms.Keys)
            OnKeyUp(New Windows.Forms.KeyEventArgs(k))
        End Sub
    End Class

    <Fact>
    Public Sub Pong_OpensAndABallPastASideEdgeScoresForTheOtherSide()
        Using g As New Game_Pong
            g.Show()
            ' Far above the paddles, which stand in the middle: one tick takes the ball past the edge.
            g.ball_x = 2 : g.ball_y = 5 : g.speed_x = -4
            g.GameLoop_Tick(Nothing, EventArgs.Empty)
            Assert.Equal({0, 1}, {g.score_player, g.score_computer})
            g.ball_x = g.PictureBoxGameCanvas.Width - 12 : g.ball_y = 5 : g.speed_x = 4
            g.GameLoop_Tick(Nothing, EventArgs.Empty)
            Assert.Equal({1, 1}, {g.score_player, g.score_computer})
        End Using
    End Sub
End Class
