Public Class FrmTipoPorta
    ''' <summary>
    ''' 0 normal, 1 tilting, 2 drawer front. Closing without a button keeps the previous value,
    ''' which is 0 (normal) on first use. Each button sets OK before Hide: under Mono a dialog
    ''' ended by Hide alone leaves the form below it disabled.
    ''' </summary>
    Public ptt As Integer
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ptt = 0
        Me.Hide()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ptt = 1
        Me.Hide()
    End Sub

    Private Sub FrmTipoPorta_FormClosing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
    End Sub

    Private Sub btnFrenteGV_Click(sender As Object, e As EventArgs) Handles btnFrenteGV.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ptt = 2
        Me.Hide()
    End Sub
End Class
