Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFonts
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFonts))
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
        Me.fraThick = New System.Windows.Forms.GroupBox()
        Me.lblThick0 = New System.Windows.Forms.Label()
        Me.vsbThick0 = New System.Windows.Forms.NumericUpDown()
        Me.fraFonts = New System.Windows.Forms.GroupBox()
        Me.lblFont2 = New System.Windows.Forms.Label()
        Me.lblFont1 = New System.Windows.Forms.Label()
        Me.vsbFont0 = New System.Windows.Forms.NumericUpDown()
        Me.vsbFont1 = New System.Windows.Forms.NumericUpDown()
        Me.vsbFont2 = New System.Windows.Forms.NumericUpDown()
        Me.lblFont0 = New System.Windows.Forms.Label()
        Me.lblFonts = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.fraThick.SuspendLayout()
        CType(Me.vsbThick0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraFonts.SuspendLayout()
        CType(Me.vsbFont0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vsbFont1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vsbFont2, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(508, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 217)
        Me.ToolStrip1.TabIndex = 89
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(75, 14)
        Me.lblOK.Text = "Accept:"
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
        'fraThick
        '
        Me.fraThick.Controls.Add(Me.lblThick0)
        Me.fraThick.Controls.Add(Me.vsbThick0)
        Me.fraThick.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraThick.Location = New System.Drawing.Point(258, 31)
        Me.fraThick.Margin = New System.Windows.Forms.Padding(4)
        Me.fraThick.Name = "fraThick"
        Me.fraThick.Padding = New System.Windows.Forms.Padding(4)
        Me.fraThick.Size = New System.Drawing.Size(237, 168)
        Me.fraThick.TabIndex = 93
        Me.fraThick.TabStop = False
        Me.fraThick.Text = "Line thickness:"
        '
        'lblThick0
        '
        Me.lblThick0.AutoSize = True
        Me.lblThick0.Location = New System.Drawing.Point(91, 53)
        Me.lblThick0.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblThick0.Name = "lblThick0"
        Me.lblThick0.Size = New System.Drawing.Size(58, 16)
        Me.lblThick0.TabIndex = 5
        Me.lblThick0.Text = "Streams"
        '
        'vsbThick0
        '
        Me.vsbThick0.Location = New System.Drawing.Point(25, 49)
        Me.vsbThick0.Margin = New System.Windows.Forms.Padding(4)
        Me.vsbThick0.Name = "vsbThick0"
        Me.vsbThick0.Size = New System.Drawing.Size(58, 22)
        Me.vsbThick0.TabIndex = 4
        '
        'fraFonts
        '
        Me.fraFonts.Controls.Add(Me.lblFont2)
        Me.fraFonts.Controls.Add(Me.lblFont1)
        Me.fraFonts.Controls.Add(Me.vsbFont0)
        Me.fraFonts.Controls.Add(Me.vsbFont1)
        Me.fraFonts.Controls.Add(Me.vsbFont2)
        Me.fraFonts.Controls.Add(Me.lblFont0)
        Me.fraFonts.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraFonts.Location = New System.Drawing.Point(13, 31)
        Me.fraFonts.Margin = New System.Windows.Forms.Padding(4)
        Me.fraFonts.Name = "fraFonts"
        Me.fraFonts.Padding = New System.Windows.Forms.Padding(4)
        Me.fraFonts.Size = New System.Drawing.Size(237, 168)
        Me.fraFonts.TabIndex = 94
        Me.fraFonts.TabStop = False
        Me.fraFonts.Text = "Font sizes"
        '
        'lblFont2
        '
        Me.lblFont2.AutoSize = True
        Me.lblFont2.Location = New System.Drawing.Point(91, 113)
        Me.lblFont2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFont2.Name = "lblFont2"
        Me.lblFont2.Size = New System.Drawing.Size(72, 16)
        Me.lblFont2.TabIndex = 9
        Me.lblFont2.Text = "Comments"
        '
        'lblFont1
        '
        Me.lblFont1.AutoSize = True
        Me.lblFont1.Location = New System.Drawing.Point(91, 83)
        Me.lblFont1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFont1.Name = "lblFont1"
        Me.lblFont1.Size = New System.Drawing.Size(124, 16)
        Me.lblFont1.TabIndex = 8
        Me.lblFont1.Text = "Nodes/Exchangers"
        '
        'vsbFont0
        '
        Me.vsbFont0.Location = New System.Drawing.Point(25, 47)
        Me.vsbFont0.Margin = New System.Windows.Forms.Padding(4)
        Me.vsbFont0.Name = "vsbFont0"
        Me.vsbFont0.Size = New System.Drawing.Size(58, 22)
        Me.vsbFont0.TabIndex = 7
        '
        'vsbFont1
        '
        Me.vsbFont1.Location = New System.Drawing.Point(25, 77)
        Me.vsbFont1.Margin = New System.Windows.Forms.Padding(4)
        Me.vsbFont1.Name = "vsbFont1"
        Me.vsbFont1.Size = New System.Drawing.Size(58, 22)
        Me.vsbFont1.TabIndex = 6
        '
        'vsbFont2
        '
        Me.vsbFont2.Location = New System.Drawing.Point(25, 107)
        Me.vsbFont2.Margin = New System.Windows.Forms.Padding(4)
        Me.vsbFont2.Name = "vsbFont2"
        Me.vsbFont2.Size = New System.Drawing.Size(58, 22)
        Me.vsbFont2.TabIndex = 5
        '
        'lblFont0
        '
        Me.lblFont0.AutoSize = True
        Me.lblFont0.Location = New System.Drawing.Point(91, 49)
        Me.lblFont0.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFont0.Name = "lblFont0"
        Me.lblFont0.Size = New System.Drawing.Size(58, 16)
        Me.lblFont0.TabIndex = 1
        Me.lblFont0.Text = "Streams"
        '
        'lblFonts
        '
        Me.lblFonts.AutoSize = True
        Me.lblFonts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFonts.ForeColor = System.Drawing.Color.Blue
        Me.lblFonts.Location = New System.Drawing.Point(16, 11)
        Me.lblFonts.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFonts.Name = "lblFonts"
        Me.lblFonts.Size = New System.Drawing.Size(80, 16)
        Me.lblFonts.TabIndex = 95
        Me.lblFonts.Text = "Task fonts"
        '
        'frmFonts
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(584, 216)
        Me.Controls.Add(Me.lblFonts)
        Me.Controls.Add(Me.fraFonts)
        Me.Controls.Add(Me.fraThick)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmFonts"
        Me.ShowInTaskbar = False
        Me.Text = "frmFonts"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraThick.ResumeLayout(False)
        Me.fraThick.PerformLayout()
        CType(Me.vsbThick0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraFonts.ResumeLayout(False)
        Me.fraFonts.PerformLayout()
        CType(Me.vsbFont0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vsbFont1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vsbFont2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents lblOK As ToolStripLabel
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents Separator105 As ToolStripSeparator
    Friend WithEvents lblHelp As ToolStripLabel
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lblCancel As ToolStripLabel
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents fraThick As GroupBox
    Friend WithEvents lblThick0 As Label
    Friend WithEvents vsbThick0 As NumericUpDown
    Friend WithEvents fraFonts As GroupBox
    Friend WithEvents vsbFont0 As NumericUpDown
    Friend WithEvents vsbFont1 As NumericUpDown
    Friend WithEvents vsbFont2 As NumericUpDown
    Friend WithEvents lblFont0 As Label
    Friend WithEvents lblFonts As Label
    Friend WithEvents lblFont2 As Label
    Friend WithEvents lblFont1 As Label
End Class
End Namespace
