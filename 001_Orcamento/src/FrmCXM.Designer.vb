<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCXM
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnLaterais = New System.Windows.Forms.Button()
        Me.btnPrateleiras = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnLaterais
        '
        Me.btnLaterais.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLaterais.Location = New System.Drawing.Point(12, 12)
        Me.btnLaterais.Name = "btnLaterais"
        Me.btnLaterais.Size = New System.Drawing.Size(211, 40)
        Me.btnLaterais.TabIndex = 0
        Me.btnLaterais.Text = "Laterais"
        Me.btnLaterais.UseVisualStyleBackColor = True
        '
        'btnPrateleiras
        '
        Me.btnPrateleiras.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrateleiras.Location = New System.Drawing.Point(12, 58)
        Me.btnPrateleiras.Name = "btnPrateleiras"
        Me.btnPrateleiras.Size = New System.Drawing.Size(211, 40)
        Me.btnPrateleiras.TabIndex = 1
        Me.btnPrateleiras.Text = "Prateleiras"
        Me.btnPrateleiras.UseVisualStyleBackColor = True
        '
        'FrmCXM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(235, 104)
        Me.Controls.Add(Me.btnLaterais)
        Me.Controls.Add(Me.btnPrateleiras)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCXM"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Peça da Caixa Moldura"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnLaterais As System.Windows.Forms.Button
    Friend WithEvents btnPrateleiras As System.Windows.Forms.Button
End Class
