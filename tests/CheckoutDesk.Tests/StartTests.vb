''' <summary>The program's start, as far as it runs below the windows.</summary>
Public Class StartTests
    <Fact>
    Public Sub SettingsDefaults_BuildTheReceiptFontAndTheDsnConnectionString()
        ' MainWindow_Loaded builds the receipt font from these two settings; a size of 0 throws.
        Using f As New System.Drawing.Font(CheckoutDesk.My.Settings.Bon_FontFamily, CSng(CheckoutDesk.My.Settings.Bon_FontSize))
            Assert.True(f.Size > 0)
        End Using
        Assert.Equal("CheckoutDesk", CheckoutDesk.My.Settings.Network_DSN)
        Assert.False(CheckoutDesk.My.Settings.storage_method_db)
    End Sub
End Class
