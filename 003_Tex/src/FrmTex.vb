Namespace Global.DC_NTex
    ' Picks the new texture image of the selected material: dr = 1 and dirtx = its path on OK.
    Public Class FrmTex
        Public dr As Integer
        Public dirtx As String

        Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Label1.Text = OpenFileDialog1.FileName
                PictureBox1.Image = Bitmap.FromFile(OpenFileDialog1.FileName)
                Button2.Enabled = True
            End If
        End Sub

        Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
            dr = 1
            dirtx = OpenFileDialog1.FileName
            Me.Close()
        End Sub
    End Class
End Namespace
