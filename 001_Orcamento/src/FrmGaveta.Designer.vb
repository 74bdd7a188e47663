<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGaveta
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
        Me.btnFrenteGV = New System.Windows.Forms.Button()
        Me.btnContraFrente = New System.Windows.Forms.Button()
        Me.btnLaterais = New System.Windows.Forms.Button()
        Me.btnTraseira = New System.Windows.Forms.Button()
        Me.btnSair = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnFrenteGV
        '
        Me.btnFrenteGV.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFrenteGV.Location = New System.Drawing.Point(12, 12)
        Me.btnFrenteGV.Name = "btnFrenteGV"
        Me.btnFrenteGV.Size = New System.Drawing.Size(211, 40)
        Me.btnFrenteGV.TabIndex = 0
        Me.btnFrenteGV.Text = "Frente da Gaveta"
        Me.btnFrenteGV.UseVisualStyleBackColor = True
        '
        'btnContraFrente
        '
        Me.btnContraFrente.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnContraFrente.Location = New System.Drawing.Point(12, 58)
        Me.btnContraFrente.Name = "btnContraFrente"
        Me.btnContraFrente.Size = New System.Drawing.Size(211, 40)
        Me.btnContraFrente.TabIndex = 1
        Me.btnContraFrente.Text = "Contra-Frente"
        Me.btnContraFrente.UseVisualStyleBackColor = True
        '
        'btnLaterais
        '
        Me.btnLaterais.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLaterais.Location = New System.Drawing.Point(12, 104)
        Me.btnLaterais.Name = "btnLaterais"
        Me.btnLaterais.Size = New System.Drawing.Size(211, 40)
        Me.btnLaterais.TabIndex = 2
        Me.btnLaterais.Text = "Laterais"
        Me.btnLaterais.UseVisualStyleBackColor = True
        '
        'btnTraseira
        '
        Me.btnTraseira.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTraseira.Location = New System.Drawing.Point(12, 150)
        Me.btnTraseira.Name = "btnTraseira"
        Me.btnTraseira.Size = New System.Drawing.Size(211, 40)
        Me.btnTraseira.TabIndex = 3
        Me.btnTraseira.Text = "Traseira"
        Me.btnTraseira.UseVisualStyleBackColor = True
        '
        'btnSair
        '
        Me.btnSair.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSair.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSair.Location = New System.Drawing.Point(12, 196)
        Me.btnSair.Name = "btnSair"
        Me.btnSair.Size = New System.Drawing.Size(211, 40)
        Me.btnSair.TabIndex = 4
        Me.btnSair.Text = "Cancelar"
        Me.btnSair.UseVisualStyleBackColor = True
        '
        'FrmGaveta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(235, 242)
        Me.Controls.Add(Me.btnFrenteGV)
        Me.Controls.Add(Me.btnContraFrente)
        Me.Controls.Add(Me.btnLaterais)
        Me.Controls.Add(Me.btnTraseira)
        Me.Controls.Add(Me.btnSair)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmGaveta"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Peça da Gaveta"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnFrenteGV As System.Windows.Forms.Button
    Friend WithEvents btnContraFrente As System.Windows.Forms.Button
    Friend WithEvents btnLaterais As System.Windows.Forms.Button
    Friend WithEvents btnTraseira As System.Windows.Forms.Button
    Friend WithEvents btnSair As System.Windows.Forms.Button
End Class
