Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFonts2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFonts2))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepDefault = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdDefault = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.sepEnd = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdFont = New System.Windows.Forms.Button()
        Me.Text4 = New System.Windows.Forms.TextBox()
        Me.lblTest4 = New System.Windows.Forms.Label()
        Me.lblFont2 = New System.Windows.Forms.Label()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.lblChSet2 = New System.Windows.Forms.Label()
        Me.lblChSet = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.sepHelp, Me.cmdHelp, Me.sepDefault, Me.cmdDefault, Me.sepCancel, Me.cmdCancel, Me.sepEnd})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(451, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 248)
        Me.ToolStrip1.TabIndex = 92
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(74, 65)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(74, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(74, 65)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepDefault
        '
        Me.sepDefault.Name = "sepDefault"
        Me.sepDefault.Size = New System.Drawing.Size(74, 6)
        '
        'cmdDefault
        '
        Me.cmdDefault.Image = CType(resources.GetObject("cmdDefault.Image"), System.Drawing.Image)
        Me.cmdDefault.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdDefault.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(93, 65)
        Me.cmdDefault.Text = "Default"
        Me.cmdDefault.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(74, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 65)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepEnd
        '
        Me.sepEnd.Name = "sepEnd"
        Me.sepEnd.Size = New System.Drawing.Size(75, 6)
        '
        'cmdFont
        '
        Me.cmdFont.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdFont.Location = New System.Drawing.Point(173, 199)
        Me.cmdFont.Name = "cmdFont"
        Me.cmdFont.Size = New System.Drawing.Size(119, 28)
        Me.cmdFont.TabIndex = 105
        Me.cmdFont.Text = "Font..."
        Me.cmdFont.UseVisualStyleBackColor = False
        '
        'Text4
        '
        Me.Text4.Location = New System.Drawing.Point(15, 43)
        Me.Text4.Multiline = True
        Me.Text4.Name = "Text4"
        Me.Text4.Size = New System.Drawing.Size(408, 119)
        Me.Text4.TabIndex = 107
        '
        'lblTest4
        '
        Me.lblTest4.AutoSize = True
        Me.lblTest4.Location = New System.Drawing.Point(12, 23)
        Me.lblTest4.Name = "lblTest4"
        Me.lblTest4.Size = New System.Drawing.Size(266, 31)
        Me.lblTest4.TabIndex = 106
        Me.lblTest4.Text = "Test text of your own"
        '
        'lblFont2
        '
        Me.lblFont2.AutoSize = True
        Me.lblFont2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFont2.Location = New System.Drawing.Point(58, 175)
        Me.lblFont2.Name = "lblFont2"
        Me.lblFont2.Size = New System.Drawing.Size(68, 31)
        Me.lblFont2.TabIndex = 111
        Me.lblFont2.Text = "Arial"
        Me.lblFont2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFont
        '
        Me.lblFont.AutoSize = True
        Me.lblFont.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFont.Location = New System.Drawing.Point(12, 175)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(77, 31)
        Me.lblFont.TabIndex = 110
        Me.lblFont.Text = "Font:"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblChSet2
        '
        Me.lblChSet2.AutoSize = True
        Me.lblChSet2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblChSet2.Location = New System.Drawing.Point(391, 175)
        Me.lblChSet2.Name = "lblChSet2"
        Me.lblChSet2.Size = New System.Drawing.Size(59, 31)
        Me.lblChSet2.TabIndex = 109
        Me.lblChSet2.Text = "238"
        '
        'lblChSet
        '
        Me.lblChSet.AutoSize = True
        Me.lblChSet.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblChSet.Location = New System.Drawing.Point(308, 175)
        Me.lblChSet.Name = "lblChSet"
        Me.lblChSet.Size = New System.Drawing.Size(118, 31)
        Me.lblChSet.TabIndex = 108
        Me.lblChSet.Text = "Charset:"
        Me.lblChSet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmFonts2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(524, 248)
        Me.Controls.Add(Me.lblFont2)
        Me.Controls.Add(Me.lblFont)
        Me.Controls.Add(Me.lblChSet2)
        Me.Controls.Add(Me.lblChSet)
        Me.Controls.Add(Me.Text4)
        Me.Controls.Add(Me.lblTest4)
        Me.Controls.Add(Me.cmdFont)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmFonts2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmFonts2"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents sepHelp As ToolStripSeparator
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents sepDefault As ToolStripSeparator
    Friend WithEvents cmdDefault As ToolStripButton
    Friend WithEvents sepCancel As ToolStripSeparator
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents sepEnd As ToolStripSeparator
    Friend WithEvents cmdFont As Button
    Friend WithEvents Text4 As TextBox
    Friend WithEvents lblTest4 As Label
    Friend WithEvents lblFont2 As Label
    Friend WithEvents lblFont As Label
    Friend WithEvents lblChSet2 As Label
    Friend WithEvents lblChSet As Label
End Class
End Namespace
