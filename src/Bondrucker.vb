''' <summary>
''' Kassenlade und Bondrucker: die Schrift der Belege auf dem Windows-Drucker, die Kassenlade
''' öffnen und den Bon abschneiden.
''' </summary>
Public Module Bondrucker

    ''' <summary>
    ''' Die Schrift der Belege auf dem Windows-Drucker. Sie kommt aus Bon_FontFamily und
    ''' Bon_FontSize; das Hauptfenster setzt sie beim Laden, das Einstellungsfenster speichert sie
    ''' zurück.
    ''' </summary>
    Public Printerfont As New System.Drawing.Font(My.Settings.Bon_FontFamily, CSng(My.Settings.Bon_FontSize))

    ''' <summary>
    ''' Öffnet die Kassenlade, wie My.Settings.Kassenlade sagt: 0 gar nicht; 1 das Standardsignal
    ''' (ESC p) oder die eigene Zeichenfolge auf dem seriellen Port Kassenlade_Port; 2 über den
    ''' Bondrucker, mit seinem Treiber (eine leere Seite auf Printer_Bon_Name; der Treiber öffnet die
    ''' Lade, wenn er so eingestellt ist) oder direkt mit ESC p auf Kassenlade_Bondrucker_DirectPort;
    ''' 3 das Programm KassenladeProgramm, mit KassenladePara als Parameter, wenn
    ''' KassenladeParaActive.
    ''' </summary>
    Public Sub KassenladeAuswerfen()
        Select Case My.Settings.Kassenlade
            Case 1
                Dim c As New PrintDirectReceiptController(My.Settings.Kassenlade_Port, 9600)
                If My.Settings.Kassenlade_Userstring_Active Then
                    c.PrintLine(My.Settings.Kassenlade_Userstring, 0)
                Else
                    c.OpenDrawer()
                End If
                c.CloseConnection()
            Case 2
                If My.Settings.Kassenlade_Bondrucker_Treiber Then
                    Dim b As New Beleg With {.Druckername = My.Settings.Printer_Bon_Name}
                    b.Ausgeben(New List(Of Beleg.Zeile))
                Else
                    Dim c As New PrintDirectReceiptController(My.Settings.Kassenlade_Bondrucker_DirectPort, My.Settings.Printer_Bon_Baud)
                    c.OpenDrawer()
                    c.CloseConnection()
                End If
            Case 3
                Process.Start(My.Settings.KassenladeProgramm, If(My.Settings.KassenladeParaActive, My.Settings.KassenladePara, ""))
        End Select
    End Sub

    ''' <summary>
    ''' Druckt s auf dem Bondrucker und schneidet den Bon ab: direkt mit GS V auf
    ''' Printer_Bon_PortName, auf dem Windows-Drucker Printer_Bon_Name als eigene Seite, nach der
    ''' sein Treiber schneidet. Mit s = "" wird nur geschnitten.
    ''' </summary>
    Public Sub BonAbschneiden(ByVal s As String)
        Dim b As New Beleg With {.Modus = My.Settings.Printer_Bon_Mode, .Druckername = My.Settings.Printer_Bon_Name,
                                 .Port = My.Settings.Printer_Bon_PortName, .Baud = My.Settings.Printer_Bon_Baud, .Abschneiden = True}
        Dim zeilen As New List(Of Beleg.Zeile)
        If s <> "" Then zeilen.Add(New Beleg.Zeile(Beleg.Zeilenart.Normal, s))
        b.Ausgeben(zeilen)
    End Sub

End Module
