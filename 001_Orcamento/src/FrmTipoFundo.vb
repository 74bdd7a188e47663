Public Class FrmTipoFundo
    ''' <summary>
    ''' 0 TOT, 1 INT; shfrm is True once one is picked.
    ''' </summary>
    Public tfgv As Integer
    Public shfrm As Boolean

    Private Sub btnTotal_Click(sender As Object, e As EventArgs) Handles btnTotal.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        tfgv = 0
        shfrm = True
        Me.Hide()
    End Sub

    Private Sub btnInterna_Click(sender As Object, e As EventArgs) Handles btnInterna.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        tfgv = 1
        shfrm = True
        Me.Hide()
    End Sub
End Class
