Public Class FrmGaveta
    ''' <summary>
    ''' 1 frente, 2 contra-frente, 3 laterais, 4 traseira; 0 until a part is picked.
    ''' </summary>
    Public gv As Integer

    Private Sub btnFrenteGV_Click(sender As Object, e As EventArgs) Handles btnFrenteGV.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        gv = 1
        Me.Hide()
    End Sub

    Private Sub btnContraFrente_Click(sender As Object, e As EventArgs) Handles btnContraFrente.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        gv = 2
        Me.Hide()
    End Sub

    Private Sub btnLaterais_Click(sender As Object, e As EventArgs) Handles btnLaterais.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        gv = 3
        Me.Hide()
    End Sub

    Private Sub btnTraseira_Click(sender As Object, e As EventArgs) Handles btnTraseira.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        gv = 4
        Me.Hide()
    End Sub
End Class
