''' <summary>
''' Modal picker for an interior piece type: each piece button sets OK, stores its code in intpeca
''' and hides the form, while the exit button returns Cancel and leaves intpeca unchanged.
''' </summary>
Public Class FrmTipoInterno
    ''' <summary>
    ''' Stays 0 until a piece button is pressed, and a Cancel keeps any earlier choice.
    ''' </summary>
    Public intpeca As Integer

    'intpeca = 1    ---    Lateral
    'intpeca = 2    ---    Prateleira
    'intpeca = 3    ---    Sapateira
    Private Sub FrmTipoInterno_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnSair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSair.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnLaterais_Click(sender As Object, e As EventArgs) Handles btnLaterais.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        intpeca = 1
        ' Hiding instead of closing keeps this instance so the caller can still read intpeca.
        Me.Hide()
    End Sub

    Private Sub btnPrateleiras_Click(sender As Object, e As EventArgs) Handles btnPrateleiras.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        intpeca = 2
        Me.Hide()
    End Sub

    Private Sub btnSapateira_Click(sender As Object, e As EventArgs) Handles btnSapateira.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        intpeca = 3
        Me.Hide()
    End Sub

    Private Sub FrmTipoInterno_Closing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
    End Sub
End Class
