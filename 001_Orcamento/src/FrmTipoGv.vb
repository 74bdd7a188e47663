Public Class FrmTipoGv
    ''' <summary>
    ''' 0 TOT, 1 INT.
    ''' </summary>
    Public tgv As Integer

    Private Sub btnTotal_Click(sender As Object, e As EventArgs) Handles btnTotal.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        tgv = 0
        Me.Hide()
    End Sub

    Private Sub btnInterna_Click(sender As Object, e As EventArgs) Handles btnInterna.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        tgv = 1
        Me.Hide()
    End Sub
End Class
