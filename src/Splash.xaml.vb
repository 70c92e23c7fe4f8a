Imports System.Data.Odbc

''' <summary>
''' Das Startfenster: Lizenz, Daten und Datenbankverbindung, die Kundenfenster und dann das
''' Hauptfenster.
''' </summary>
Public Class Splash

    ''' <summary>
    ''' Runs once the splash is drawn, so it stays visible while the data load.
    ''' </summary>
    Private Sub Splash_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' Without an accepted licence the program does not start; Welcome sets read_license.
        If Not My.Settings.read_license Then
            Topmost = False
            Dim w As New Welcome
            w.ShowDialog()
            If Not My.Settings.read_license Then
                End
            End If
        End If

        Dim conn As OdbcConnection = LadeDatenUndVerbinde()

        ' MainWindow uses these three windows from its first bill on.
        km = New Kundenmonitor
        ru = New Rechnungsuebersicht
        kb = New Kundenbestellung(conn)

        Dim mw As New MainWindow
        mw.GlobalDbConnection = conn
        mw.Show()
        Close()
    End Sub
End Class
