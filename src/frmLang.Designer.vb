Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLang
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLang))
        Me.lblChSet = New System.Windows.Forms.Label()
        Me.lblChSet2 = New System.Windows.Forms.Label()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.lblFont2 = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCharset = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.optLang0 = New System.Windows.Forms.RadioButton()
        Me.optLang4 = New System.Windows.Forms.RadioButton()
        Me.optLang1 = New System.Windows.Forms.RadioButton()
        Me.optLang3 = New System.Windows.Forms.RadioButton()
        Me.optLang2 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboCode = New System.Windows.Forms.ComboBox()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblChSet
        '
        Me.lblChSet.AutoSize = True
        Me.lblChSet.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblChSet.Location = New System.Drawing.Point(191, 117)
        Me.lblChSet.Name = "lblChSet"
        Me.lblChSet.Size = New System.Drawing.Size(61, 17)
        Me.lblChSet.TabIndex = 17
        Me.lblChSet.Text = "Charset:"
        Me.lblChSet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblChSet2
        '
        Me.lblChSet2.AutoSize = True
        Me.lblChSet2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblChSet2.Location = New System.Drawing.Point(191, 140)
        Me.lblChSet2.Name = "lblChSet2"
        Me.lblChSet2.Size = New System.Drawing.Size(32, 17)
        Me.lblChSet2.TabIndex = 19
        Me.lblChSet2.Text = "238"
        '
        'lblFont
        '
        Me.lblFont.AutoSize = True
        Me.lblFont.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFont.Location = New System.Drawing.Point(191, 53)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(40, 17)
        Me.lblFont.TabIndex = 20
        Me.lblFont.Text = "Font:"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFont2
        '
        Me.lblFont2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFont2.Location = New System.Drawing.Point(191, 76)
        Me.lblFont2.Name = "lblFont2"
        Me.lblFont2.Size = New System.Drawing.Size(149, 41)
        Me.lblFont2.TabIndex = 21
        Me.lblFont2.Text = "Arial"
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.Separator105, Me.cmdCharset, Me.ToolStripSeparator5, Me.cmdHelp, Me.ToolStripSeparator6, Me.cmdCancel, Me.ToolStripSeparator7})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(353, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 266)
        Me.ToolStrip1.TabIndex = 92
        Me.ToolStrip1.Text = "ToolStrip2"
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 50)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'cmdCharset
        '
        Me.cmdCharset.AutoSize = False
        Me.cmdCharset.Image = CType(resources.GetObject("cmdCharset.Image"), System.Drawing.Image)
        Me.cmdCharset.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCharset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCharset.Name = "cmdCharset"
        Me.cmdCharset.Size = New System.Drawing.Size(50, 50)
        Me.cmdCharset.Text = "Charset"
        Me.cmdCharset.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(75, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(75, 50)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 50)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(75, 6)
        '
        'optLang0
        '
        Me.optLang0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optLang0.Image = CType(resources.GetObject("optLang0.Image"), System.Drawing.Image)
        Me.optLang0.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.optLang0.Location = New System.Drawing.Point(23, 53)
        Me.optLang0.Name = "optLang0"
        Me.optLang0.Size = New System.Drawing.Size(138, 23)
        Me.optLang0.TabIndex = 93
        Me.optLang0.TabStop = True
        Me.optLang0.Text = "English"
        Me.optLang0.UseVisualStyleBackColor = True
        '
        'optLang4
        '
        Me.optLang4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optLang4.Image = CType(resources.GetObject("optLang4.Image"), System.Drawing.Image)
        Me.optLang4.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.optLang4.Location = New System.Drawing.Point(23, 169)
        Me.optLang4.Name = "optLang4"
        Me.optLang4.Size = New System.Drawing.Size(138, 23)
        Me.optLang4.TabIndex = 94
        Me.optLang4.TabStop = True
        Me.optLang4.Text = "Russian"
        Me.optLang4.UseVisualStyleBackColor = True
        Me.optLang4.Visible = False
        '
        'optLang1
        '
        Me.optLang1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optLang1.Image = CType(resources.GetObject("optLang1.Image"), System.Drawing.Image)
        Me.optLang1.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.optLang1.Location = New System.Drawing.Point(23, 140)
        Me.optLang1.Name = "optLang1"
        Me.optLang1.Size = New System.Drawing.Size(138, 23)
        Me.optLang1.TabIndex = 95
        Me.optLang1.TabStop = True
        Me.optLang1.Text = "Czech"
        Me.optLang1.UseVisualStyleBackColor = True
        '
        'optLang3
        '
        Me.optLang3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optLang3.Image = CType(resources.GetObject("optLang3.Image"), System.Drawing.Image)
        Me.optLang3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.optLang3.Location = New System.Drawing.Point(23, 111)
        Me.optLang3.Name = "optLang3"
        Me.optLang3.Size = New System.Drawing.Size(138, 23)
        Me.optLang3.TabIndex = 96
        Me.optLang3.TabStop = True
        Me.optLang3.Text = "Spanish"
        Me.optLang3.UseVisualStyleBackColor = True
        '
        'optLang2
        '
        Me.optLang2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optLang2.Image = CType(resources.GetObject("optLang2.Image"), System.Drawing.Image)
        Me.optLang2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.optLang2.Location = New System.Drawing.Point(23, 82)
        Me.optLang2.Name = "optLang2"
        Me.optLang2.Size = New System.Drawing.Size(138, 23)
        Me.optLang2.TabIndex = 97
        Me.optLang2.TabStop = True
        Me.optLang2.Text = "German"
        Me.optLang2.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(191, 172)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 17)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Code page:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCode
        '
        Me.cboCode.FormattingEnabled = True
        Me.cboCode.Location = New System.Drawing.Point(194, 192)
        Me.cboCode.Name = "cboCode"
        Me.cboCode.Size = New System.Drawing.Size(146, 21)
        Me.cboCode.TabIndex = 99
        '
        'frmLang
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(430, 263)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboCode)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.optLang2)
        Me.Controls.Add(Me.optLang3)
        Me.Controls.Add(Me.optLang1)
        Me.Controls.Add(Me.optLang4)
        Me.Controls.Add(Me.optLang0)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.lblFont2)
        Me.Controls.Add(Me.lblFont)
        Me.Controls.Add(Me.lblChSet2)
        Me.Controls.Add(Me.lblChSet)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmLang"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Language and charset"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblChSet As System.Windows.Forms.Label
    Friend WithEvents lblChSet2 As System.Windows.Forms.Label
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents lblFont2 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCharset As System.Windows.Forms.ToolStripButton
    Friend WithEvents optLang0 As System.Windows.Forms.RadioButton
    Friend WithEvents optLang4 As System.Windows.Forms.RadioButton
    Friend WithEvents optLang1 As System.Windows.Forms.RadioButton
    Friend WithEvents optLang3 As System.Windows.Forms.RadioButton
    Friend WithEvents optLang2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboCode As System.Windows.Forms.ComboBox
End Class
End Namespace
