Imports System.IO.Ports

''' <summary>
''' Dieses Modul ermöglicht die Ansteuerung des Bondruckers
''' </summary>

Public Class PrintDirectReceiptController

    ''' <summary>
    ''' A SerialPort, or a StreamWriter where Port is no serial port; both take Write and WriteLine.
    ''' </summary>
    Dim sp As Object

    ''' <summary>
    ''' A Port that SerialPort.GetPortNames does not list is opened as a file and gets the same
    ''' bytes; Baud does not apply to it. Under Mono this takes a terminal device, which its
    ''' SerialPort cannot open (the tests use a pseudo-terminal).
    ''' </summary>
    Public Sub New(Port As String, Baud As Integer)
        ' Default is the system ANSI code page, so each umlaut goes out as one byte instead of the
        ' two bytes UTF-8 would send.
        If SerialPort.GetPortNames().Contains(Port) Then
            ' Serielle Verbindung öffnen
            Dim serial As New SerialPort(Port, Baud)
            serial.Encoding = System.Text.Encoding.Default
            serial.Open()
            sp = serial
        Else
            ' NewLine is LF, as on a SerialPort.
            sp = New IO.StreamWriter(New IO.FileStream(Port, IO.FileMode.Open, IO.FileAccess.Write), System.Text.Encoding.Default) With {.AutoFlush = True, .NewLine = vbLf}
        End If

        ' Bondrucker initialisieren
        sp.Write(ChrW(27) & "@")
        ' Sent after ESC @, because the reset also restores the default code page.
        sp.Write(ChrW(27) & "t" & ChrW(16)) 'Codepage
    End Sub

    ''' <summary>
    ''' Eine Textzeile drucken. Text kann Sonderzeichen wie äöüÄÖÜß enthalten.
    ''' </summary>
    ''' <param name="Text">zu druckender text</param>
    ''' <param name="FeedLines">gibt an wie viele Zeilen nach dem Text vorgeschoben werden</param>
    Public Sub PrintLine(Text As String, Optional FeedLines As Integer = 1)
        sp.Write(ReplaceUmlaute(Text))
        ' With zero, no ESC d command is sent at all.
        If FeedLines = 0 Then Exit Sub
        Feed(FeedLines)
    End Sub

    ''' <summary>
    ''' Einen Barcode drucken. Hier Soll eine INT-Zahl Übergeben werden, 
    ''' da der Inhalt durch den Thermodrucker nicht interpriertiert wandelt.
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <param name="FeedLines"></param>
    Public Sub PrintBarcode(Text As String, Optional FeedLines As Integer = 1)

        ' Max 9 Zeichen (Slimtext)
        If Text.Length > 9 Then
            Text = Text.Substring(0, 9)
        End If

        ' UPPER Letter
        Text = Text.ToUpper

        ' Height
        sp.Write(ChrW(29) & "h" & ChrW(100))

        ' Print
        sp.Write(ChrW(29) & "k" & ChrW(4))
        ' The NUL byte ends the barcode data, and is required for GS k with format 4.
        sp.Write(Text & ChrW(0))
        ' If text end char (00) is transmitted, or Max jhas been reached:
        sp.Write(ChrW(10))

        If FeedLines = 0 Then Exit Sub
        Feed(FeedLines)
    End Sub

    ''' <summary>
    ''' Druckt das im Drucker gespeicherte Logo (NV-Bild 1, FS p)
    ''' </summary>
    Public Sub PrintLogo()
        sp.Write(ChrW(28) & "p" & ChrW(1) & ChrW(0))
    End Sub

    ''' <summary>
    ''' Write Chr(30) for Enlarged Font, Chr(1) for small Font
    ''' </summary>
    ''' <param name="value"></param>
    Public Sub SelectFont(value As Integer)
        sp.Write(ChrW(27) & "!" & Chr(value))
    End Sub

    ''' <summary>
    ''' Write Chr(0) left aligned, Chr(1) center aligned
    ''' </summary>
    ''' <param name="value"></param>
    Public Sub SelectTextAlign(value As Integer)
        sp.Write(ChrW(27) & "a" & Chr(value))
    End Sub

    ''' <summary>
    ''' x Linien in den Drucker ziehen
    ''' </summary>
    ''' <param name="lines"></param>
    Public Sub Feed(Optional lines As Integer = 1)
        ' ESC d takes one byte, so lines must stay within 0 to 255.
        sp.Write(ChrW(27) & "d" & Chr(lines))
    End Sub

    ''' <summary>
    ''' Ersetzt Umlaute im Text
    ''' </summary>
    ''' <param name="input"></param>
    ''' <returns></returns>
    Public Function ReplaceUmlaute(input As String) As String
        ReplaceUmlaute = input
        ' Chr maps through the ANSI code page, so the printer code page chosen in New has to match
        ' it.
        ReplaceUmlaute = ReplaceUmlaute.Replace("Ä", Chr(196))
        ReplaceUmlaute = ReplaceUmlaute.Replace("ä", Chr(228))
        ReplaceUmlaute = ReplaceUmlaute.Replace("Ö", Chr(214))
        ReplaceUmlaute = ReplaceUmlaute.Replace("ö", Chr(246))
        ReplaceUmlaute = ReplaceUmlaute.Replace("Ü", Chr(220))
        ReplaceUmlaute = ReplaceUmlaute.Replace("ü", Chr(252))
        ReplaceUmlaute = ReplaceUmlaute.Replace("ß", Chr(223))
    End Function

    ''' <summary>
    ''' Schneidet den Papierbon von der Rolle ab
    ''' </summary>
    Public Sub Cut()
        ' WriteLine also sends NewLine after the cut command.
        sp.WriteLine(Chr(29) & "VB" & Chr(0))
    End Sub

    ''' <summary>
    ''' Oeffnet die Kasse
    ''' </summary>
    Public Sub OpenDrawer()
        ' Pulses drawer pin 0, and each "d" is byte 100, used as the pulse on and off times.
        sp.WriteLine(Chr(27) & "p" & Chr(0) & "dd")
    End Sub

    ''' <summary>
    ''' Serielle Verbindung schliessen
    ''' </summary>
    Public Sub CloseConnection()
        sp.Close()
        sp.Dispose()

        MyBase.Finalize()
    End Sub

End Class
