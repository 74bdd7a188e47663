Public Class FrmTampo
    ''' <summary>
    ''' 0 tampo, 1 espelho.
    ''' </summary>
    Public tp As Integer

    Private Sub btnTampo_Click(sender As Object, e As EventArgs) Handles btnTampo.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        tp = 0
        Me.Hide()
    End Sub

    Private Sub btnEspelho_Click(sender As Object, e As EventArgs) Handles btnEspelho.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        tp = 1
        Me.Hide()
    End Sub
End Class
