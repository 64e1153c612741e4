<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class f_ConectorLog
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
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.LblHora = New System.Windows.Forms.Label()
        Me.LblVersao = New System.Windows.Forms.Label()
        Me.lblCNPJ = New System.Windows.Forms.Label()
        Me.LblParado = New System.Windows.Forms.Label()
        Me.lblClipboard = New System.Windows.Forms.Label()
        Me.lblLog = New System.Windows.Forms.Label()
        Me.cmdPausa = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLog.Location = New System.Drawing.Point(12, 12)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(560, 300)
        Me.txtLog.TabIndex = 0
        '
        'LblHora
        '
        Me.LblHora.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblHora.AutoSize = True
        Me.LblHora.Location = New System.Drawing.Point(12, 325)
        Me.LblHora.Name = "LblHora"
        Me.LblHora.TabIndex = 1
        '
        'LblVersao
        '
        Me.LblVersao.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblVersao.AutoSize = True
        Me.LblVersao.Location = New System.Drawing.Point(110, 325)
        Me.LblVersao.Name = "LblVersao"
        Me.LblVersao.TabIndex = 2
        '
        'lblCNPJ
        '
        Me.lblCNPJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCNPJ.AutoSize = True
        Me.lblCNPJ.Location = New System.Drawing.Point(200, 325)
        Me.lblCNPJ.Name = "lblCNPJ"
        Me.lblCNPJ.TabIndex = 3
        '
        'LblParado
        '
        Me.LblParado.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblParado.AutoSize = True
        Me.LblParado.ForeColor = System.Drawing.Color.Red
        Me.LblParado.Location = New System.Drawing.Point(340, 325)
        Me.LblParado.Name = "LblParado"
        Me.LblParado.TabIndex = 4
        Me.LblParado.Text = "PAUSADO"
        Me.LblParado.Visible = False
        '
        'lblClipboard
        '
        Me.lblClipboard.Name = "lblClipboard"
        Me.lblClipboard.Visible = False
        '
        'lblLog
        '
        Me.lblLog.Name = "lblLog"
        Me.lblLog.Visible = False
        '
        'cmdPausa
        '
        Me.cmdPausa.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPausa.Location = New System.Drawing.Point(472, 320)
        Me.cmdPausa.Name = "cmdPausa"
        Me.cmdPausa.Size = New System.Drawing.Size(100, 24)
        Me.cmdPausa.TabIndex = 5
        Me.cmdPausa.Text = "Pausar"
        '
        'f_ConectorLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 356)
        Me.Controls.Add(Me.cmdPausa)
        Me.Controls.Add(Me.lblLog)
        Me.Controls.Add(Me.lblClipboard)
        Me.Controls.Add(Me.LblParado)
        Me.Controls.Add(Me.lblCNPJ)
        Me.Controls.Add(Me.LblVersao)
        Me.Controls.Add(Me.LblHora)
        Me.Controls.Add(Me.txtLog)
        Me.Name = "f_ConectorLog"
        Me.Text = "Conector"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents LblHora As System.Windows.Forms.Label
    Friend WithEvents LblVersao As System.Windows.Forms.Label
    Friend WithEvents lblCNPJ As System.Windows.Forms.Label
    Friend WithEvents LblParado As System.Windows.Forms.Label
    Friend WithEvents lblClipboard As System.Windows.Forms.Label
    Friend WithEvents lblLog As System.Windows.Forms.Label
    Friend WithEvents cmdPausa As System.Windows.Forms.Button

End Class
