' Stand-in for updateSystem.NET's updateController. An update server can't be had here: this
' controller keeps the settings that the program gives it, contacts no server, and reports that no
' update is available.

''' <summary>Which kinds of release an update search accepts.</summary>
Public Class releaseFilterType
    Public Property checkForFinal As Boolean = True
    Public Property checkForBeta As Boolean
    Public Property checkForAlpha As Boolean
End Class

''' <summary>The update controller that the program configures and calls.</summary>
Public Class updateController
    Public Property updateUrl As String = ""
    Public Property projectId As String = ""
    Public Property publicKey As String = ""
    Public Property restartApplication As Boolean
    Public ReadOnly Property releaseFilter As New releaseFilterType

    ''' <summary>Searches for updates with a dialog: tells that none is available and answers Cancel.</summary>
    Public Function checkForUpdatesDialog() As DialogResult
        MessageBox.Show("Es ist kein Update verfügbar.", "Update", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return DialogResult.Cancel
    End Function

    ''' <summary>Shows the found updates: there are none, so it answers Cancel.</summary>
    Public Function showUpdateDialog() As DialogResult
        Return DialogResult.Cancel
    End Function

    ''' <summary>Downloads the found updates: there are none, so it answers Cancel.</summary>
    Public Function downloadUpdatesDialog() As DialogResult
        Return DialogResult.Cancel
    End Function

    ''' <summary>Installs downloaded updates: there are none.</summary>
    Public Sub applyUpdate()
    End Sub

    ''' <summary>Searches for updates in the background: finds none and raises nothing.</summary>
    Public Sub checkForUpdatesAsync()
    End Sub
End Class
