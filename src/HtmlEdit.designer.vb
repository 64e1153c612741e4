<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HtmlEdit
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdNormal = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdBold = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCorBlack = New System.Windows.Forms.ToolStripButton()
        Me.cmdCorR = New System.Windows.Forms.ToolStripButton()
        Me.cmdCorG = New System.Windows.Forms.ToolStripButton()
        Me.cmdCorB = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdTamN = New System.Windows.Forms.ToolStripButton()
        Me.cmdTamG = New System.Windows.Forms.ToolStripButton()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdNormal, Me.ToolStripSeparator1, Me.cmdBold, Me.ToolStripSeparator3, Me.cmdCorBlack, Me.cmdCorR, Me.cmdCorG, Me.cmdCorB, Me.ToolStripSeparator2, Me.cmdTamN, Me.cmdTamG})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(504, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdNormal
        '
        Me.cmdNormal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNormal.Image = Global.ZendaRia.My.Resources.Resources.btClear
        Me.cmdNormal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNormal.Name = "cmdNormal"
        Me.cmdNormal.Size = New System.Drawing.Size(23, 22)
        Me.cmdNormal.Text = "cmdNormal"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cmdBold
        '
        Me.cmdBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdBold.Image = Global.ZendaRia.My.Resources.Resources.btbold
        Me.cmdBold.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdBold.Name = "cmdBold"
        Me.cmdBold.Size = New System.Drawing.Size(23, 22)
        Me.cmdBold.Text = "ToolStripButton1"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'cmdCorBlack
        '
        Me.cmdCorBlack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCorBlack.Image = Global.ZendaRia.My.Resources.Resources.colorBlack
        Me.cmdCorBlack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCorBlack.Name = "cmdCorBlack"
        Me.cmdCorBlack.Size = New System.Drawing.Size(23, 22)
        Me.cmdCorBlack.Text = "cmdCorBlack"
        '
        'cmdCorR
        '
        Me.cmdCorR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCorR.Image = Global.ZendaRia.My.Resources.Resources.color
        Me.cmdCorR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCorR.Name = "cmdCorR"
        Me.cmdCorR.Size = New System.Drawing.Size(23, 22)
        Me.cmdCorR.Text = "cmdCorR"
        '
        'cmdCorG
        '
        Me.cmdCorG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCorG.Image = Global.ZendaRia.My.Resources.Resources.colorG
        Me.cmdCorG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCorG.Name = "cmdCorG"
        Me.cmdCorG.Size = New System.Drawing.Size(23, 22)
        Me.cmdCorG.Text = "cmdCorG"
        '
        'cmdCorB
        '
        Me.cmdCorB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCorB.Image = Global.ZendaRia.My.Resources.Resources.colorB
        Me.cmdCorB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCorB.Name = "cmdCorB"
        Me.cmdCorB.Size = New System.Drawing.Size(23, 22)
        Me.cmdCorB.Text = "cmdCorB"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'cmdTamN
        '
        Me.cmdTamN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdTamN.Image = Global.ZendaRia.My.Resources.Resources.btTam1
        Me.cmdTamN.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdTamN.Name = "cmdTamN"
        Me.cmdTamN.Size = New System.Drawing.Size(23, 22)
        Me.cmdTamN.Text = "cmdTamN"
        '
        'cmdTamG
        '
        Me.cmdTamG.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdTamG.Image = Global.ZendaRia.My.Resources.Resources.btTam2
        Me.cmdTamG.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdTamG.Name = "cmdTamG"
        Me.cmdTamG.Size = New System.Drawing.Size(23, 22)
        Me.cmdTamG.Text = "cmdTamG"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 25)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(504, 397)
        Me.WebBrowser1.TabIndex = 3
        '
        'HtmlEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "HtmlEdit"
        Me.Size = New System.Drawing.Size(504, 422)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdCorR As System.Windows.Forms.ToolStripButton
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents cmdNormal As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCorBlack As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdCorG As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdCorB As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdTamN As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdTamG As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdBold As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator

End Class
