Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Zeigt den Code-128-Barcode des Texts in txtstring (Button2) und speichert ihn als PNG-Bild
''' (Button1).
''' </summary>
Public Class Barcode_erstellen

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Two pixels per module and 80 pixels of bars, with 10 pixels of white above and below.
        Dim bild As New Bitmap(Code128Code.Modulzahl(txtstring.Text) * 2, 100)
        Using g As Graphics = Graphics.FromImage(bild)
            g.Clear(Color.White)
            Code128Code.Zeichnen(g, txtstring.Text, 0, 10, 2, 80)
        End Using
        PictureBox1.Image = bild
        Button1.Enabled = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim sfd As New SaveFileDialog
        sfd.Filter = "PNG-Bild (*.png)|*.png"
        sfd.FileName = "Barcode.png"
        If sfd.ShowDialog() = DialogResult.OK Then
            PictureBox1.Image.Save(sfd.FileName, Imaging.ImageFormat.Png)
        End If
    End Sub

End Class
