''' <summary>The network jobs below their windows: the chat between the tills.</summary>
Public Class NetworkTests
    <Fact>
    Public Sub Chat_ReadsBackInOrder_AndSinceACount()
        Using conn As New OdbcConnection("DSN=CheckoutDesk")
            conn.Open()
            For Each q In {"CREATE TABLE IF NOT EXISTS nachricht (id INT NOT NULL AUTO_INCREMENT, clientname VARCHAR(255) NOT NULL DEFAULT '', text TEXT NOT NULL DEFAULT '', zeitpunkt VARCHAR(64) NOT NULL DEFAULT '', PRIMARY KEY (id)) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4", "DELETE FROM nachricht"}
                Using cmd As New OdbcCommand(q, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            Dim mc As New MessageControl(conn)
            mc.sendMessage("KASSE1", "Hallo")
            mc.sendMessage("KASSE2", "Grüße, 5 €")
            mc.sendMessage("KASSE1", "Danke")
            Dim all = mc.getMessagesSince(0)
            Assert.Equal({"KASSE1: Hallo", "KASSE2: Grüße, 5 €", "KASSE1: Danke"}, all.Select(Function(m) m.Name & ": " & m.ec))
            Assert.Equal("Danke", mc.getMessagesSince(2).Single.ec)
            Assert.Empty(mc.getMessagesSince(3))
        End Using
    End Sub
End Class
