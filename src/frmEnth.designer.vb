Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnth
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnth))
    Me.lblX = New System.Windows.Forms.Label()
    Me.lblP = New System.Windows.Forms.Label()
    Me.lblT = New System.Windows.Forms.Label()
    Me.lblF = New System.Windows.Forms.Label()
    Me.lblMF = New System.Windows.Forms.Label()
    Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
    Me.lblOK = New System.Windows.Forms.ToolStripLabel()
    Me.cmdOK = New System.Windows.Forms.ToolStripButton()
    Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
    Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
    Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
    Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmdF = New System.Windows.Forms.Button()
    Me.txtF = New System.Windows.Forms.TextBox()
    Me.cmdMF = New System.Windows.Forms.Button()
    Me.txtMF = New System.Windows.Forms.TextBox()
    Me.cmdT = New System.Windows.Forms.Button()
    Me.txtT = New System.Windows.Forms.TextBox()
    Me.cmdP = New System.Windows.Forms.Button()
    Me.txtP = New System.Windows.Forms.TextBox()
    Me.cmdX = New System.Windows.Forms.Button()
    Me.txtX = New System.Windows.Forms.TextBox()
    Me.lblTitle = New System.Windows.Forms.Label()
    Me.lblRemX = New System.Windows.Forms.Label()
    Me.ToolStrip1.SuspendLayout()
    Me.SuspendLayout()
    '
    'lblX
    '
    Me.lblX.AutoSize = True
    Me.lblX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblX.Location = New System.Drawing.Point(28, 207)
    Me.lblX.Name = "lblX"
    Me.lblX.Size = New System.Drawing.Size(39, 16)
    Me.lblX.TabIndex = 96
    Me.lblX.Text = "Wetn"
    '
    'lblP
    '
    Me.lblP.AutoSize = True
    Me.lblP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblP.Location = New System.Drawing.Point(28, 170)
    Me.lblP.Name = "lblP"
    Me.lblP.Size = New System.Drawing.Size(36, 16)
    Me.lblP.TabIndex = 95
    Me.lblP.Text = "Pres"
    '
    'lblT
    '
    Me.lblT.AutoSize = True
    Me.lblT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblT.Location = New System.Drawing.Point(28, 125)
    Me.lblT.Name = "lblT"
    Me.lblT.Size = New System.Drawing.Size(44, 16)
    Me.lblT.TabIndex = 94
    Me.lblT.Text = "Temp"
    '
    'lblF
    '
    Me.lblF.AutoSize = True
    Me.lblF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblF.Location = New System.Drawing.Point(28, 51)
    Me.lblF.Name = "lblF"
    Me.lblF.Size = New System.Drawing.Size(46, 16)
    Me.lblF.TabIndex = 93
    Me.lblF.Text = "Model"
    '
    'lblMF
    '
    Me.lblMF.AutoSize = True
    Me.lblMF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblMF.Location = New System.Drawing.Point(28, 88)
    Me.lblMF.Name = "lblMF"
    Me.lblMF.Size = New System.Drawing.Size(35, 16)
    Me.lblMF.TabIndex = 97
    Me.lblMF.Text = "Strm"
    '
    'ToolStrip1
    '
    Me.ToolStrip1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ToolStrip1.AutoSize = False
    Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
    Me.ToolStrip1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
    Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
    Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
    Me.ToolStrip1.Location = New System.Drawing.Point(359, 0)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(77, 259)
    Me.ToolStrip1.TabIndex = 98
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'lblOK
    '
    Me.lblOK.Name = "lblOK"
    Me.lblOK.Size = New System.Drawing.Size(75, 14)
    Me.lblOK.Text = "OK:"
    Me.lblOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    '
    'cmdOK
    '
    Me.cmdOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
    Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.Size = New System.Drawing.Size(75, 36)
    Me.cmdOK.Text = "Run"
    Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
    '
    'Separator105
    '
    Me.Separator105.Name = "Separator105"
    Me.Separator105.Size = New System.Drawing.Size(75, 6)
    '
    'lblHelp
    '
    Me.lblHelp.Name = "lblHelp"
    Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
    Me.lblHelp.Size = New System.Drawing.Size(75, 14)
    Me.lblHelp.Text = "Help:"
    Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'cmdHelp
    '
    Me.cmdHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
    Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdHelp.Name = "cmdHelp"
    Me.cmdHelp.Size = New System.Drawing.Size(75, 36)
    Me.cmdHelp.Text = "Print table of users"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
    '
    'lblCancel
    '
    Me.lblCancel.Name = "lblCancel"
    Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
    Me.lblCancel.Size = New System.Drawing.Size(75, 14)
    Me.lblCancel.Text = "Cancel:"
    Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'cmdCancel
    '
    Me.cmdCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
    Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(75, 36)
    Me.cmdCancel.Text = "Cancel"
    Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
    '
    'cmdF
    '
    Me.cmdF.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdF.Image = CType(resources.GetObject("cmdF.Image"), System.Drawing.Image)
    Me.cmdF.Location = New System.Drawing.Point(245, 48)
    Me.cmdF.Name = "cmdF"
    Me.cmdF.Size = New System.Drawing.Size(21, 18)
    Me.cmdF.TabIndex = 100
    Me.cmdF.UseVisualStyleBackColor = False
    '
    'txtF
    '
    Me.txtF.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtF.Enabled = False
    Me.txtF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtF.Location = New System.Drawing.Point(119, 46)
    Me.txtF.Name = "txtF"
    Me.txtF.Size = New System.Drawing.Size(126, 22)
    Me.txtF.TabIndex = 99
    '
    'cmdMF
    '
    Me.cmdMF.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdMF.Image = CType(resources.GetObject("cmdMF.Image"), System.Drawing.Image)
    Me.cmdMF.Location = New System.Drawing.Point(245, 90)
    Me.cmdMF.Name = "cmdMF"
    Me.cmdMF.Size = New System.Drawing.Size(21, 18)
    Me.cmdMF.TabIndex = 102
    Me.cmdMF.UseVisualStyleBackColor = False
    '
    'txtMF
    '
    Me.txtMF.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtMF.Enabled = False
    Me.txtMF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtMF.Location = New System.Drawing.Point(119, 88)
    Me.txtMF.Name = "txtMF"
    Me.txtMF.Size = New System.Drawing.Size(126, 22)
    Me.txtMF.TabIndex = 101
    '
    'cmdT
    '
    Me.cmdT.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdT.Image = CType(resources.GetObject("cmdT.Image"), System.Drawing.Image)
    Me.cmdT.Location = New System.Drawing.Point(245, 127)
    Me.cmdT.Name = "cmdT"
    Me.cmdT.Size = New System.Drawing.Size(21, 18)
    Me.cmdT.TabIndex = 104
    Me.cmdT.UseVisualStyleBackColor = False
    '
    'txtT
    '
    Me.txtT.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtT.Enabled = False
    Me.txtT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtT.Location = New System.Drawing.Point(119, 125)
    Me.txtT.Name = "txtT"
    Me.txtT.Size = New System.Drawing.Size(126, 22)
    Me.txtT.TabIndex = 103
    '
    'cmdP
    '
    Me.cmdP.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdP.Image = CType(resources.GetObject("cmdP.Image"), System.Drawing.Image)
    Me.cmdP.Location = New System.Drawing.Point(245, 172)
    Me.cmdP.Name = "cmdP"
    Me.cmdP.Size = New System.Drawing.Size(21, 18)
    Me.cmdP.TabIndex = 106
    Me.cmdP.UseVisualStyleBackColor = False
    '
    'txtP
    '
    Me.txtP.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtP.Enabled = False
    Me.txtP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtP.Location = New System.Drawing.Point(119, 170)
    Me.txtP.Name = "txtP"
    Me.txtP.Size = New System.Drawing.Size(126, 22)
    Me.txtP.TabIndex = 105
    '
    'cmdX
    '
    Me.cmdX.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdX.Image = CType(resources.GetObject("cmdX.Image"), System.Drawing.Image)
    Me.cmdX.Location = New System.Drawing.Point(245, 209)
    Me.cmdX.Name = "cmdX"
    Me.cmdX.Size = New System.Drawing.Size(21, 18)
    Me.cmdX.TabIndex = 108
    Me.cmdX.UseVisualStyleBackColor = False
    '
    'txtX
    '
    Me.txtX.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtX.Enabled = False
    Me.txtX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtX.Location = New System.Drawing.Point(119, 207)
    Me.txtX.Name = "txtX"
    Me.txtX.Size = New System.Drawing.Size(126, 22)
    Me.txtX.TabIndex = 107
    '
    'lblTitle
    '
    Me.lblTitle.AutoSize = True
    Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblTitle.ForeColor = System.Drawing.Color.Blue
    Me.lblTitle.Location = New System.Drawing.Point(28, 9)
    Me.lblTitle.Name = "lblTitle"
    Me.lblTitle.Size = New System.Drawing.Size(115, 16)
    Me.lblTitle.TabIndex = 109
    Me.lblTitle.Text = "Enthalpy model"
    Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblRemX
    '
    Me.lblRemX.AutoSize = True
    Me.lblRemX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblRemX.Location = New System.Drawing.Point(282, 211)
    Me.lblRemX.Name = "lblRemX"
    Me.lblRemX.Size = New System.Drawing.Size(58, 16)
    Me.lblRemX.TabIndex = 110
    Me.lblRemX.Text = "Optional"
    '
    'frmEnth
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(440, 262)
    Me.Controls.Add(Me.lblRemX)
    Me.Controls.Add(Me.lblTitle)
    Me.Controls.Add(Me.cmdX)
    Me.Controls.Add(Me.txtX)
    Me.Controls.Add(Me.cmdP)
    Me.Controls.Add(Me.txtP)
    Me.Controls.Add(Me.cmdT)
    Me.Controls.Add(Me.txtT)
    Me.Controls.Add(Me.cmdMF)
    Me.Controls.Add(Me.txtMF)
    Me.Controls.Add(Me.cmdF)
    Me.Controls.Add(Me.txtF)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Controls.Add(Me.lblMF)
    Me.Controls.Add(Me.lblX)
    Me.Controls.Add(Me.lblP)
    Me.Controls.Add(Me.lblT)
    Me.Controls.Add(Me.lblF)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmEnth"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "frmEnth"
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblX As System.Windows.Forms.Label
  Friend WithEvents lblP As System.Windows.Forms.Label
  Friend WithEvents lblT As System.Windows.Forms.Label
  Friend WithEvents lblF As System.Windows.Forms.Label
  Friend WithEvents lblMF As System.Windows.Forms.Label
  Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
  Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
  Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
  Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
  Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
  Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmdF As System.Windows.Forms.Button
  Friend WithEvents txtF As System.Windows.Forms.TextBox
  Friend WithEvents cmdMF As System.Windows.Forms.Button
  Friend WithEvents txtMF As System.Windows.Forms.TextBox
  Friend WithEvents cmdT As System.Windows.Forms.Button
  Friend WithEvents txtT As System.Windows.Forms.TextBox
  Friend WithEvents cmdP As System.Windows.Forms.Button
  Friend WithEvents txtP As System.Windows.Forms.TextBox
  Friend WithEvents cmdX As System.Windows.Forms.Button
  Friend WithEvents txtX As System.Windows.Forms.TextBox
  Friend WithEvents lblTitle As System.Windows.Forms.Label
  Friend WithEvents lblRemX As System.Windows.Forms.Label
End Class
End Namespace
