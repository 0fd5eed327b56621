Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmColors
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmColors))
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
        Me.Frame10 = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Numeric13 = New System.Windows.Forms.NumericUpDown()
        Me.Label211 = New System.Windows.Forms.Label()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Frame12 = New System.Windows.Forms.GroupBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Numeric11 = New System.Windows.Forms.NumericUpDown()
        Me.Frame13 = New System.Windows.Forms.GroupBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label210 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label212 = New System.Windows.Forms.Label()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.Numeric10 = New System.Windows.Forms.NumericUpDown()
        Me.Numeric12 = New System.Windows.Forms.NumericUpDown()
        Me.lblColors = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.Frame10.SuspendLayout()
        Me.Frame11.SuspendLayout()
        CType(Me.Numeric13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame12.SuspendLayout()
        CType(Me.Numeric11, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame13.SuspendLayout()
        CType(Me.Numeric10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Numeric12, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Location = New System.Drawing.Point(575, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 371)
        Me.ToolStrip1.TabIndex = 90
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
        'Frame10
        '
        Me.Frame10.Controls.Add(Me.Label20)
        Me.Frame10.Controls.Add(Me.Label10)
        Me.Frame10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame10.Location = New System.Drawing.Point(12, 26)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.Size = New System.Drawing.Size(264, 81)
        Me.Frame10.TabIndex = 91
        Me.Frame10.TabStop = False
        Me.Frame10.Text = "Working area"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(91, 28)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(65, 13)
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Background"
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label10.Location = New System.Drawing.Point(25, 28)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 18)
        Me.Label10.TabIndex = 0
        '
        'Frame11
        '
        Me.Frame11.Controls.Add(Me.Label33)
        Me.Frame11.Controls.Add(Me.Numeric13)
        Me.Frame11.Controls.Add(Me.Label211)
        Me.Frame11.Controls.Add(Me.Label111)
        Me.Frame11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame11.Location = New System.Drawing.Point(293, 26)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.Size = New System.Drawing.Size(264, 81)
        Me.Frame11.TabIndex = 92
        Me.Frame11.TabStop = False
        Me.Frame11.Text = "Comments"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(91, 56)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(49, 13)
        Me.Label33.TabIndex = 5
        Me.Label33.Text = "Font size"
        '
        'Numeric13
        '
        Me.Numeric13.Location = New System.Drawing.Point(29, 54)
        Me.Numeric13.Name = "Numeric13"
        Me.Numeric13.Size = New System.Drawing.Size(38, 20)
        Me.Numeric13.TabIndex = 4
        '
        'Label211
        '
        Me.Label211.AutoSize = True
        Me.Label211.Location = New System.Drawing.Point(91, 28)
        Me.Label211.Name = "Label211"
        Me.Label211.Size = New System.Drawing.Size(31, 13)
        Me.Label211.TabIndex = 3
        Me.Label211.Text = "Color"
        '
        'Label111
        '
        Me.Label111.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label111.Location = New System.Drawing.Point(29, 28)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(38, 18)
        Me.Label111.TabIndex = 2
        '
        'Frame12
        '
        Me.Frame12.Controls.Add(Me.Label31)
        Me.Frame12.Controls.Add(Me.Label22)
        Me.Frame12.Controls.Add(Me.Label12)
        Me.Frame12.Controls.Add(Me.Label26)
        Me.Frame12.Controls.Add(Me.Label16)
        Me.Frame12.Controls.Add(Me.Label25)
        Me.Frame12.Controls.Add(Me.Label15)
        Me.Frame12.Controls.Add(Me.Label24)
        Me.Frame12.Controls.Add(Me.Label14)
        Me.Frame12.Controls.Add(Me.Label23)
        Me.Frame12.Controls.Add(Me.Label13)
        Me.Frame12.Controls.Add(Me.Label21)
        Me.Frame12.Controls.Add(Me.Label11)
        Me.Frame12.Controls.Add(Me.Numeric11)
        Me.Frame12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame12.Location = New System.Drawing.Point(12, 116)
        Me.Frame12.Name = "Frame12"
        Me.Frame12.Size = New System.Drawing.Size(264, 240)
        Me.Frame12.TabIndex = 92
        Me.Frame12.TabStop = False
        Me.Frame12.Text = "Node/exchangers"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(92, 195)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(49, 13)
        Me.Label31.TabIndex = 18
        Me.Label31.Text = "Font size"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(91, 164)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(147, 13)
        Me.Label22.TabIndex = 17
        Me.Label22.Text = "Unbalanced node/exchanger"
        '
        'Label12
        '
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label12.Location = New System.Drawing.Point(25, 164)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(29, 18)
        Me.Label12.TabIndex = 16
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(91, 139)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(83, 13)
        Me.Label26.TabIndex = 15
        Me.Label26.Text = "Heat exchanger"
        '
        'Label16
        '
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label16.Location = New System.Drawing.Point(25, 139)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(29, 18)
        Me.Label16.TabIndex = 14
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(91, 112)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(78, 13)
        Me.Label25.TabIndex = 13
        Me.Label25.Text = "Hydraulic node"
        '
        'Label15
        '
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label15.Location = New System.Drawing.Point(25, 112)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(29, 18)
        Me.Label15.TabIndex = 12
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(92, 85)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(57, 13)
        Me.Label24.TabIndex = 11
        Me.Label24.Text = "Heat node"
        '
        'Label14
        '
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label14.Location = New System.Drawing.Point(26, 85)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 18)
        Me.Label14.TabIndex = 10
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(92, 57)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(45, 13)
        Me.Label23.TabIndex = 9
        Me.Label23.Text = "Reactor"
        '
        'Label13
        '
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label13.Location = New System.Drawing.Point(26, 57)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(29, 18)
        Me.Label13.TabIndex = 8
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(91, 30)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(81, 13)
        Me.Label21.TabIndex = 7
        Me.Label21.Text = "(Common) node"
        '
        'Label11
        '
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label11.Location = New System.Drawing.Point(25, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(29, 18)
        Me.Label11.TabIndex = 6
        '
        'Numeric11
        '
        Me.Numeric11.Location = New System.Drawing.Point(25, 193)
        Me.Numeric11.Name = "Numeric11"
        Me.Numeric11.Size = New System.Drawing.Size(38, 20)
        Me.Numeric11.TabIndex = 5
        '
        'Frame13
        '
        Me.Frame13.Controls.Add(Me.Label30)
        Me.Frame13.Controls.Add(Me.Label32)
        Me.Frame13.Controls.Add(Me.Label210)
        Me.Frame13.Controls.Add(Me.Label110)
        Me.Frame13.Controls.Add(Me.Label29)
        Me.Frame13.Controls.Add(Me.Label19)
        Me.Frame13.Controls.Add(Me.Label28)
        Me.Frame13.Controls.Add(Me.Label18)
        Me.Frame13.Controls.Add(Me.Label27)
        Me.Frame13.Controls.Add(Me.Label17)
        Me.Frame13.Controls.Add(Me.Label212)
        Me.Frame13.Controls.Add(Me.Label112)
        Me.Frame13.Controls.Add(Me.Numeric10)
        Me.Frame13.Controls.Add(Me.Numeric12)
        Me.Frame13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame13.Location = New System.Drawing.Point(293, 116)
        Me.Frame13.Name = "Frame13"
        Me.Frame13.Size = New System.Drawing.Size(264, 240)
        Me.Frame13.TabIndex = 92
        Me.Frame13.TabStop = False
        Me.Frame13.Text = "Strems"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(97, 205)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(75, 13)
        Me.Label30.TabIndex = 29
        Me.Label30.Text = "Line thickness"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(96, 178)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(49, 13)
        Me.Label32.TabIndex = 27
        Me.Label32.Text = "Font size"
        '
        'Label210
        '
        Me.Label210.AutoSize = True
        Me.Label210.Location = New System.Drawing.Point(95, 138)
        Me.Label210.Name = "Label210"
        Me.Label210.Size = New System.Drawing.Size(85, 13)
        Me.Label210.TabIndex = 26
        Me.Label210.Text = "Hydraulic stream"
        '
        'Label110
        '
        Me.Label110.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label110.Location = New System.Drawing.Point(29, 138)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(29, 18)
        Me.Label110.TabIndex = 25
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(95, 111)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(105, 13)
        Me.Label29.TabIndex = 24
        Me.Label29.Text = "Heat (energy) stream"
        '
        'Label19
        '
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label19.Location = New System.Drawing.Point(29, 111)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(29, 18)
        Me.Label19.TabIndex = 23
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(96, 84)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(94, 13)
        Me.Label28.TabIndex = 22
        Me.Label28.Text = "Dependent stream"
        '
        'Label18
        '
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label18.Location = New System.Drawing.Point(30, 84)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 18)
        Me.Label18.TabIndex = 21
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(96, 56)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(79, 13)
        Me.Label27.TabIndex = 20
        Me.Label27.Text = "(Master) stream"
        '
        'Label17
        '
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label17.Location = New System.Drawing.Point(30, 56)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(29, 18)
        Me.Label17.TabIndex = 19
        '
        'Label212
        '
        Me.Label212.AutoSize = True
        Me.Label212.Location = New System.Drawing.Point(95, 29)
        Me.Label212.Name = "Label212"
        Me.Label212.Size = New System.Drawing.Size(65, 13)
        Me.Label212.TabIndex = 18
        Me.Label212.Text = "Stream label"
        '
        'Label112
        '
        Me.Label112.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label112.Location = New System.Drawing.Point(29, 29)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(29, 18)
        Me.Label112.TabIndex = 17
        '
        'Numeric10
        '
        Me.Numeric10.Location = New System.Drawing.Point(29, 203)
        Me.Numeric10.Name = "Numeric10"
        Me.Numeric10.Size = New System.Drawing.Size(38, 20)
        Me.Numeric10.TabIndex = 6
        '
        'Numeric12
        '
        Me.Numeric12.Location = New System.Drawing.Point(29, 176)
        Me.Numeric12.Name = "Numeric12"
        Me.Numeric12.Size = New System.Drawing.Size(38, 20)
        Me.Numeric12.TabIndex = 5
        '
        'lblColors
        '
        Me.lblColors.AutoSize = True
        Me.lblColors.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColors.ForeColor = System.Drawing.Color.Blue
        Me.lblColors.Location = New System.Drawing.Point(12, 6)
        Me.lblColors.Name = "lblColors"
        Me.lblColors.Size = New System.Drawing.Size(55, 16)
        Me.lblColors.TabIndex = 93
        Me.lblColors.Text = "Label1"
        '
        'frmColors
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(651, 368)
        Me.Controls.Add(Me.lblColors)
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.Frame12)
        Me.Controls.Add(Me.Frame13)
        Me.Controls.Add(Me.Frame10)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MaximizeBox = False
        Me.Name = "frmColors"
        Me.ShowInTaskbar = False
        Me.Text = "frmColors"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Frame10.ResumeLayout(False)
        Me.Frame10.PerformLayout()
        Me.Frame11.ResumeLayout(False)
        Me.Frame11.PerformLayout()
        CType(Me.Numeric13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame12.ResumeLayout(False)
        Me.Frame12.PerformLayout()
        CType(Me.Numeric11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame13.ResumeLayout(False)
        Me.Frame13.PerformLayout()
        CType(Me.Numeric10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Numeric12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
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
    Friend WithEvents Frame10 As System.Windows.Forms.GroupBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Frame11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Numeric13 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label211 As System.Windows.Forms.Label
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents Frame12 As System.Windows.Forms.GroupBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Numeric11 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Frame13 As System.Windows.Forms.GroupBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label210 As System.Windows.Forms.Label
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label212 As System.Windows.Forms.Label
    Friend WithEvents Label112 As System.Windows.Forms.Label
    Friend WithEvents Numeric10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Numeric12 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblColors As System.Windows.Forms.Label
End Class
End Namespace
