Partial Public Class PrintBill

    ''' <summary>
    ''' Druckt den Beleg auf seinem Drucker.
    ''' </summary>
    Public Sub PrintBon()
        Ausgeben(Zeilen(Eingeloggter_Benutzer.BenutzerName))
    End Sub

    Public Sub ShowPreview()
        Vorschau(Zeilen(Eingeloggter_Benutzer.BenutzerName))
    End Sub

End Class
