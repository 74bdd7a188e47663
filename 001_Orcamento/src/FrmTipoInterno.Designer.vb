<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTipoInterno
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnSair = New System.Windows.Forms.Button()
        Me.btnSapateira = New System.Windows.Forms.Button()
        Me.btnPrateleiras = New System.Windows.Forms.Button()
        Me.btnLaterais = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnSair
        '
        Me.btnSair.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSair.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSair.Location = New System.Drawing.Point(12, 146)
        Me.btnSair.Name = "btnSair"
        Me.btnSair.Size = New System.Drawing.Size(232, 37)
        Me.btnSair.TabIndex = 8
        Me.btnSair.Text = "Cancelar"
        Me.btnSair.UseVisualStyleBackColor = True
        '
        'btnSapateira
        '
        Me.btnSapateira.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSapateira.Location = New System.Drawing.Point(12, 101)
        Me.btnSapateira.Name = "btnSapateira"
        Me.btnSapateira.Size = New System.Drawing.Size(232, 37)
        Me.btnSapateira.TabIndex = 7
        Me.btnSapateira.Text = "Fundos"
        Me.btnSapateira.UseVisualStyleBackColor = True
        Me.btnSapateira.Visible = False
        '
        'btnPrateleiras
        '
        Me.btnPrateleiras.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrateleiras.Location = New System.Drawing.Point(12, 58)
        Me.btnPrateleiras.Name = "btnPrateleiras"
        Me.btnPrateleiras.Size = New System.Drawing.Size(232, 37)
        Me.btnPrateleiras.TabIndex = 6
        Me.btnPrateleiras.Text = "Prateleiras"
        Me.btnPrateleiras.UseVisualStyleBackColor = True
        '
        'btnLaterais
        '
        Me.btnLaterais.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLaterais.Location = New System.Drawing.Point(12, 15)
        Me.btnLaterais.Name = "btnLaterais"
        Me.btnLaterais.Size = New System.Drawing.Size(232, 37)
        Me.btnLaterais.TabIndex = 5
        Me.btnLaterais.Text = "Laterais"
        Me.btnLaterais.UseVisualStyleBackColor = True
        '
        'FrmTipoInterno
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(256, 202)
        Me.Controls.Add(Me.btnSair)
        Me.Controls.Add(Me.btnSapateira)
        Me.Controls.Add(Me.btnPrateleiras)
        Me.Controls.Add(Me.btnLaterais)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTipoInterno"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Peça do Interno"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSair As System.Windows.Forms.Button
    Friend WithEvents btnSapateira As System.Windows.Forms.Button
    Friend WithEvents btnPrateleiras As System.Windows.Forms.Button
    Friend WithEvents btnLaterais As System.Windows.Forms.Button
End Class
