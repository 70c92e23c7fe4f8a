''' <summary>
''' Changes the price and the VAT rate of one bill line in place; the caller recalculates and stores
''' the bill when this returns True.
''' </summary>
Public Class MwStEdit
    Private _p As Produkt

    Public Sub New(ByVal p As Produkt)
        InitializeComponent()
        _p = p
        TextBlock_Name.Text = p.Name
        DUD_Price.Value = CDec(p.Preis)
        ' The rates set up in the settings, then the line's own.
        For Each satz As Double In {My.Settings.MwSt_A, My.Settings.MwSt_B, My.Settings.MwSt_C, My.Settings.MwSt_D}.Distinct
            cb_mwst.Items.Add(satz.ToString)
        Next
        cb_mwst.Text = p.MwSt
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        _p.Preis = Convert.ToDouble(DUD_Price.Value)
        _p.MwSt = cb_mwst.Text
        DialogResult = True
    End Sub
End Class
