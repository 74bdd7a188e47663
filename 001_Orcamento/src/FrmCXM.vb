Public Class FrmCXM
    ''' <summary>
    ''' 0 laterais, 1 prateleiras.
    ''' </summary>
    Public peca As Integer

    Private Sub btnLaterais_Click(sender As Object, e As EventArgs) Handles btnLaterais.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        peca = 0
        Me.Hide()
    End Sub

    Private Sub btnPrateleiras_Click(sender As Object, e As EventArgs) Handles btnPrateleiras.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        peca = 1
        Me.Hide()
    End Sub
End Class
