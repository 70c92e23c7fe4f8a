Imports System.Drawing

''' <summary>
''' Zeichensätze von Code 128: A hat die Steuerzeichen 0-31 und 32-95, B hat 32-127.
''' </summary>
Public Enum CodeSet
    CodeA
    CodeB
End Enum

''' <summary>
''' In welchem Zeichensatz ein Zeichen steht: nur A, nur B oder in beiden.
''' </summary>
Public Enum CodeSetAllowed
    CodeA
    CodeB
    CodeAB
End Enum

''' <summary>
''' Code 128 (Zeichensätze A und B): die Codes eines Zeichens für Code128Content und das Zeichnen
''' der Balken.
''' </summary>
Public Module Code128Code

    Public Const StopCode As Integer = 106

    ''' <summary>
    ''' Breiten von Balken und Lücke im Wechsel, in Modulen, für die Codes 0 bis 106. Jeder Code
    ''' ist 11 Module breit, der Stop-Code 13.
    ''' </summary>
    Private ReadOnly Muster() As String = {
        "212222", "222122", "222221", "121223", "121322", "131222", "122213", "122312", "132212", "221213",
        "221312", "231212", "112232", "122132", "122231", "113222", "123122", "123221", "223211", "221132",
        "221231", "213212", "223112", "312131", "311222", "321122", "321221", "312212", "322112", "322211",
        "212123", "212321", "232121", "111323", "131123", "131321", "112313", "132113", "132311", "211313",
        "231113", "231311", "112133", "112331", "132131", "113123", "113321", "133121", "313121", "211331",
        "231131", "213113", "213311", "213131", "311123", "311321", "331121", "312113", "312311", "332111",
        "314111", "221411", "431111", "111224", "111422", "121124", "121421", "141122", "141221", "112214",
        "112412", "122114", "122411", "142112", "142211", "241211", "221114", "413111", "241112", "134111",
        "111242", "121142", "121241", "114212", "124112", "124211", "411212", "421112", "421211", "212141",
        "214121", "412121", "111143", "111341", "131141", "114113", "114311", "411113", "411311", "113141",
        "114131", "311141", "411131", "211412", "211214", "211232", "2331112"}

    Public Function CodesetAllowedForChar(ByVal CharAscii As Integer) As CodeSetAllowed
        If CharAscii < 32 Then
            Return CodeSetAllowed.CodeA
        ElseIf CharAscii < 96 Then
            Return CodeSetAllowed.CodeAB
        Else
            Return CodeSetAllowed.CodeB
        End If
    End Function

    ''' <summary>
    ''' Start A ist 103, Start B 104.
    ''' </summary>
    Public Function StartCodeForCodeSet(ByVal cs As CodeSet) As Integer
        Return If(cs = CodeSet.CodeA, 103, 104)
    End Function

    ''' <summary>
    ''' Die Codes für CharAscii im Zeichensatz CurrCodeSet. Fehlt das Zeichen dort, wird der
    ''' Zeichensatz gewechselt (100 nach B, 101 nach A, CurrCodeSet ändert sich), wenn auch das
    ''' nächste Zeichen nur im anderen steht; sonst gilt Shift (98) nur für dieses Zeichen.
    ''' LookAheadAscii ist -1 nach dem letzten Zeichen.
    ''' </summary>
    Public Function CodesForChar(ByVal CharAscii As Integer, ByVal LookAheadAscii As Integer, ByRef CurrCodeSet As CodeSet) As Integer()
        Dim wert As Integer = If(CharAscii >= 32, CharAscii - 32, CharAscii + 64)
        Dim erlaubt As CodeSetAllowed = CodesetAllowedForChar(CharAscii)
        Dim aktuell As CodeSetAllowed = If(CurrCodeSet = CodeSet.CodeA, CodeSetAllowed.CodeA, CodeSetAllowed.CodeB)
        If erlaubt = CodeSetAllowed.CodeAB OrElse erlaubt = aktuell Then
            Return {wert}
        End If
        If LookAheadAscii <> -1 AndAlso CodesetAllowedForChar(LookAheadAscii) = erlaubt Then
            CurrCodeSet = If(CurrCodeSet = CodeSet.CodeA, CodeSet.CodeB, CodeSet.CodeA)
            Return {If(CurrCodeSet = CodeSet.CodeB, 100, 101), wert}
        End If
        Return {98, wert}
    End Function

    ''' <summary>
    ''' Breite des Barcodes von Inhalt in Modulen, mit 10 Modulen Ruhezone auf jeder Seite.
    ''' </summary>
    Public Function Modulzahl(ByVal Inhalt As String) As Integer
        Return New Code128Content(Inhalt).Codes.Length * 11 + 2 + 20
    End Function

    ''' <summary>
    ''' Zeichnet die Balken des Barcodes von Inhalt ab (x, y), jedes Modul modul breit und hoehe
    ''' hoch. Der Hintergrund bleibt, wie er ist.
    ''' </summary>
    Public Sub Zeichnen(ByVal g As Graphics, ByVal Inhalt As String, ByVal x As Single, ByVal y As Single, ByVal modul As Single, ByVal hoehe As Single)
        x += 10 * modul
        For Each code As Integer In New Code128Content(Inhalt).Codes
            For i As Integer = 0 To Muster(code).Length - 1
                Dim breite As Single = Val(Muster(code)(i)) * modul
                ' Even positions are bars, odd ones spaces.
                If i Mod 2 = 0 Then g.FillRectangle(Brushes.Black, x, y, breite, hoehe)
                x += breite
            Next
        Next
    End Sub

End Module
