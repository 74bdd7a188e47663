Namespace Global.DC_NTex
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FrmTex
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.PictureBox1 = New System.Windows.Forms.PictureBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.Button1 = New System.Windows.Forms.Button()
            Me.Button2 = New System.Windows.Forms.Button()
            Me.Button3 = New System.Windows.Forms.Button()
            Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
            CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.PictureBox1.Location = New System.Drawing.Point(5, 5)
            Me.PictureBox1.Size = New System.Drawing.Size(153, 133)
            Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.Label1.Location = New System.Drawing.Point(5, 143)
            Me.Label1.Size = New System.Drawing.Size(320, 13)
            Me.Label1.Text = ""
            Me.Button1.Location = New System.Drawing.Point(172, 5)
            Me.Button1.Size = New System.Drawing.Size(153, 38)
            Me.Button1.Text = "Procurar Textura"
            Me.Button2.Enabled = False
            Me.Button2.Location = New System.Drawing.Point(172, 52)
            Me.Button2.Size = New System.Drawing.Size(153, 38)
            Me.Button2.Text = "OK"
            Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Button3.Location = New System.Drawing.Point(172, 99)
            Me.Button3.Size = New System.Drawing.Size(153, 38)
            Me.Button3.Text = "Cancelar"
            Me.OpenFileDialog1.Filter = "Imagens|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos os arquivos|*.*"
            Me.OpenFileDialog1.Title = "Nova textura"
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.Button3
            Me.ClientSize = New System.Drawing.Size(336, 162)
            Me.Controls.Add(Me.PictureBox1)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.Button1)
            Me.Controls.Add(Me.Button2)
            Me.Controls.Add(Me.Button3)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Escolha a nova textura"
            CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
        End Sub
        Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents Button1 As System.Windows.Forms.Button
        Friend WithEvents Button2 As System.Windows.Forms.Button
        Friend WithEvents Button3 As System.Windows.Forms.Button
        Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    End Class
End Namespace
