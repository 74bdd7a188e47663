<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTipoGv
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
        Me.btnTotal = New System.Windows.Forms.Button()
        Me.btnInterna = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnTotal
        '
        Me.btnTotal.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTotal.Location = New System.Drawing.Point(12, 12)
        Me.btnTotal.Name = "btnTotal"
        Me.btnTotal.Size = New System.Drawing.Size(211, 40)
        Me.btnTotal.TabIndex = 0
        Me.btnTotal.Text = "Gaveta Total"
        Me.btnTotal.UseVisualStyleBackColor = True
        '
        'btnInterna
        '
        Me.btnInterna.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInterna.Location = New System.Drawing.Point(12, 58)
        Me.btnInterna.Name = "btnInterna"
        Me.btnInterna.Size = New System.Drawing.Size(211, 40)
        Me.btnInterna.TabIndex = 1
        Me.btnInterna.Text = "Gaveta Interna"
        Me.btnInterna.UseVisualStyleBackColor = True
        '
        'FrmTipoGv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(235, 104)
        Me.Controls.Add(Me.btnTotal)
        Me.Controls.Add(Me.btnInterna)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTipoGv"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Tipo da Gaveta"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnTotal As System.Windows.Forms.Button
    Friend WithEvents btnInterna As System.Windows.Forms.Button
End Class
