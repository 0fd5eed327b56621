Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLimits
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLimits))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblNEmax = New System.Windows.Forms.Label()
        Me.lblNNmax = New System.Windows.Forms.Label()
        Me.lblQEB = New System.Windows.Forms.Label()
        Me.lblQXB = New System.Windows.Forms.Label()
        Me.Label02 = New System.Windows.Forms.Label()
        Me.lblNAmax = New System.Windows.Forms.Label()
        Me.Label01 = New System.Windows.Forms.Label()
        Me.Label00 = New System.Windows.Forms.Label()
        Me.lblLimits = New System.Windows.Forms.Label()
        Me.VScroll00 = New System.Windows.Forms.NumericUpDown()
        Me.VScroll02 = New System.Windows.Forms.NumericUpDown()
        Me.VScroll01 = New System.Windows.Forms.NumericUpDown()
        Me.lblNUEmax = New System.Windows.Forms.Label()
        Me.VScroll03 = New System.Windows.Forms.NumericUpDown()
        Me.VScroll05 = New System.Windows.Forms.NumericUpDown()
        Me.VScroll04 = New System.Windows.Forms.NumericUpDown()
        Me.chkSQP = New System.Windows.Forms.CheckBox()
        Me.Label03 = New System.Windows.Forms.Label()
        Me.Label04 = New System.Windows.Forms.Label()
        Me.Label05 = New System.Windows.Forms.Label()
        Me.lblNNmax1 = New System.Windows.Forms.Label()
        Me.lblNEmax1 = New System.Windows.Forms.Label()
        Me.lblNAmax1 = New System.Windows.Forms.Label()
        Me.lblNUEmax1 = New System.Windows.Forms.Label()
        Me.cboQXB = New System.Windows.Forms.ComboBox()
        Me.cboQEB = New System.Windows.Forms.ComboBox()
        Me.Label04E = New System.Windows.Forms.Label()
        Me.Label05E = New System.Windows.Forms.Label()
        Me.lblHistorian = New System.Windows.Forms.Label()
        Me.lblHistorian2 = New System.Windows.Forms.Label()
        Me.cmdHistorian = New System.Windows.Forms.Button()
        Me.lblError = New System.Windows.Forms.Label()
        Me.lblExport = New System.Windows.Forms.Label()
        Me.txtExport = New System.Windows.Forms.TextBox()
        Me.lblTrgError = New System.Windows.Forms.Label()
        Me.cmdTarget = New System.Windows.Forms.Button()
        Me.lblTarget2 = New System.Windows.Forms.Label()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.cboFLimit = New System.Windows.Forms.ComboBox()
        Me.lblFLimit = New System.Windows.Forms.Label()
        Me.txtStatusMax = New System.Windows.Forms.TextBox()
        Me.lblStatusMax = New System.Windows.Forms.Label()
        Me.lblHistTp = New System.Windows.Forms.Label()
        Me.lblTargTp = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.VScroll00, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VScroll02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VScroll01, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VScroll03, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VScroll05, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VScroll04, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.Separator105, Me.cmdHelp, Me.ToolStripSeparator1, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(585, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(91, 523)
        Me.ToolStrip1.TabIndex = 88
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(89, 50)
        Me.cmdOK.Text = "Accept"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(89, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(89, 50)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(89, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(89, 50)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(89, 6)
        '
        'lblNEmax
        '
        Me.lblNEmax.AutoSize = True
        Me.lblNEmax.Location = New System.Drawing.Point(121, 227)
        Me.lblNEmax.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNEmax.Name = "lblNEmax"
        Me.lblNEmax.Size = New System.Drawing.Size(66, 16)
        Me.lblNEmax.TabIndex = 101
        Me.lblNEmax.Text = "lblNEmax"
        '
        'lblNNmax
        '
        Me.lblNNmax.AutoSize = True
        Me.lblNNmax.Location = New System.Drawing.Point(121, 200)
        Me.lblNNmax.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNNmax.Name = "lblNNmax"
        Me.lblNNmax.Size = New System.Drawing.Size(67, 16)
        Me.lblNNmax.TabIndex = 100
        Me.lblNNmax.Text = "lblNNmax"
        '
        'lblQEB
        '
        Me.lblQEB.AutoSize = True
        Me.lblQEB.Location = New System.Drawing.Point(123, 160)
        Me.lblQEB.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblQEB.Name = "lblQEB"
        Me.lblQEB.Size = New System.Drawing.Size(36, 16)
        Me.lblQEB.TabIndex = 99
        Me.lblQEB.Text = "QEB"
        '
        'lblQXB
        '
        Me.lblQXB.AutoSize = True
        Me.lblQXB.Location = New System.Drawing.Point(123, 135)
        Me.lblQXB.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblQXB.Name = "lblQXB"
        Me.lblQXB.Size = New System.Drawing.Size(35, 16)
        Me.lblQXB.TabIndex = 98
        Me.lblQXB.Text = "QXB"
        '
        'Label02
        '
        Me.Label02.AutoSize = True
        Me.Label02.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label02.Location = New System.Drawing.Point(121, 96)
        Me.Label02.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label02.Name = "Label02"
        Me.Label02.Size = New System.Drawing.Size(90, 16)
        Me.Label02.TabIndex = 97
        Me.Label02.Text = "Max number..."
        '
        'lblNAmax
        '
        Me.lblNAmax.AutoSize = True
        Me.lblNAmax.Location = New System.Drawing.Point(121, 254)
        Me.lblNAmax.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNAmax.Name = "lblNAmax"
        Me.lblNAmax.Size = New System.Drawing.Size(66, 16)
        Me.lblNAmax.TabIndex = 94
        Me.lblNAmax.Text = "lblNAmax"
        '
        'Label01
        '
        Me.Label01.AutoSize = True
        Me.Label01.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label01.Location = New System.Drawing.Point(122, 68)
        Me.Label01.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label01.Name = "Label01"
        Me.Label01.Size = New System.Drawing.Size(90, 16)
        Me.Label01.TabIndex = 96
        Me.Label01.Text = "Max number..."
        '
        'Label00
        '
        Me.Label00.AutoSize = True
        Me.Label00.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label00.Location = New System.Drawing.Point(121, 41)
        Me.Label00.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label00.Name = "Label00"
        Me.Label00.Size = New System.Drawing.Size(90, 16)
        Me.Label00.TabIndex = 95
        Me.Label00.Text = "Max number..."
        '
        'lblLimits
        '
        Me.lblLimits.AutoSize = True
        Me.lblLimits.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLimits.ForeColor = System.Drawing.Color.Blue
        Me.lblLimits.Location = New System.Drawing.Point(16, 11)
        Me.lblLimits.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLimits.Name = "lblLimits"
        Me.lblLimits.Size = New System.Drawing.Size(55, 16)
        Me.lblLimits.TabIndex = 103
        Me.lblLimits.Text = "Label1"
        '
        'VScroll00
        '
        Me.VScroll00.Location = New System.Drawing.Point(20, 38)
        Me.VScroll00.Margin = New System.Windows.Forms.Padding(4)
        Me.VScroll00.Name = "VScroll00"
        Me.VScroll00.Size = New System.Drawing.Size(80, 22)
        Me.VScroll00.TabIndex = 106
        '
        'VScroll02
        '
        Me.VScroll02.Location = New System.Drawing.Point(20, 94)
        Me.VScroll02.Margin = New System.Windows.Forms.Padding(4)
        Me.VScroll02.Name = "VScroll02"
        Me.VScroll02.Size = New System.Drawing.Size(80, 22)
        Me.VScroll02.TabIndex = 107
        '
        'VScroll01
        '
        Me.VScroll01.Location = New System.Drawing.Point(20, 66)
        Me.VScroll01.Margin = New System.Windows.Forms.Padding(4)
        Me.VScroll01.Name = "VScroll01"
        Me.VScroll01.Size = New System.Drawing.Size(80, 22)
        Me.VScroll01.TabIndex = 108
        '
        'lblNUEmax
        '
        Me.lblNUEmax.AutoSize = True
        Me.lblNUEmax.Location = New System.Drawing.Point(121, 282)
        Me.lblNUEmax.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNUEmax.Name = "lblNUEmax"
        Me.lblNUEmax.Size = New System.Drawing.Size(76, 16)
        Me.lblNUEmax.TabIndex = 109
        Me.lblNUEmax.Text = "lblNUEmax"
        '
        'VScroll03
        '
        Me.VScroll03.Location = New System.Drawing.Point(20, 343)
        Me.VScroll03.Margin = New System.Windows.Forms.Padding(4)
        Me.VScroll03.Name = "VScroll03"
        Me.VScroll03.Size = New System.Drawing.Size(78, 22)
        Me.VScroll03.TabIndex = 110
        '
        'VScroll05
        '
        Me.VScroll05.Location = New System.Drawing.Point(405, 345)
        Me.VScroll05.Margin = New System.Windows.Forms.Padding(4)
        Me.VScroll05.Name = "VScroll05"
        Me.VScroll05.Size = New System.Drawing.Size(80, 22)
        Me.VScroll05.TabIndex = 111
        '
        'VScroll04
        '
        Me.VScroll04.Location = New System.Drawing.Point(405, 321)
        Me.VScroll04.Margin = New System.Windows.Forms.Padding(4)
        Me.VScroll04.Name = "VScroll04"
        Me.VScroll04.Size = New System.Drawing.Size(80, 22)
        Me.VScroll04.TabIndex = 112
        '
        'chkSQP
        '
        Me.chkSQP.AutoSize = True
        Me.chkSQP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkSQP.Location = New System.Drawing.Point(20, 320)
        Me.chkSQP.Margin = New System.Windows.Forms.Padding(4)
        Me.chkSQP.Name = "chkSQP"
        Me.chkSQP.Size = New System.Drawing.Size(116, 20)
        Me.chkSQP.TabIndex = 113
        Me.chkSQP.Text = "SQP as default"
        Me.chkSQP.UseVisualStyleBackColor = True
        '
        'Label03
        '
        Me.Label03.AutoSize = True
        Me.Label03.Location = New System.Drawing.Point(121, 348)
        Me.Label03.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label03.Name = "Label03"
        Me.Label03.Size = New System.Drawing.Size(106, 16)
        Me.Label03.TabIndex = 116
        Me.Label03.Text = "Number of steps"
        '
        'Label04
        '
        Me.Label04.AutoSize = True
        Me.Label04.Location = New System.Drawing.Point(494, 322)
        Me.Label04.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label04.Name = "Label04"
        Me.Label04.Size = New System.Drawing.Size(41, 16)
        Me.Label04.TabIndex = 115
        Me.Label04.Text = "EpsA"
        '
        'Label05
        '
        Me.Label05.AutoSize = True
        Me.Label05.Location = New System.Drawing.Point(493, 347)
        Me.Label05.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label05.Name = "Label05"
        Me.Label05.Size = New System.Drawing.Size(42, 16)
        Me.Label05.TabIndex = 114
        Me.Label05.Text = "EpsR"
        '
        'lblNNmax1
        '
        Me.lblNNmax1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblNNmax1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNNmax1.Location = New System.Drawing.Point(21, 200)
        Me.lblNNmax1.Name = "lblNNmax1"
        Me.lblNNmax1.Size = New System.Drawing.Size(80, 20)
        Me.lblNNmax1.TabIndex = 117
        '
        'lblNEmax1
        '
        Me.lblNEmax1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblNEmax1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNEmax1.Location = New System.Drawing.Point(21, 227)
        Me.lblNEmax1.Name = "lblNEmax1"
        Me.lblNEmax1.Size = New System.Drawing.Size(80, 20)
        Me.lblNEmax1.TabIndex = 118
        '
        'lblNAmax1
        '
        Me.lblNAmax1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblNAmax1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNAmax1.Location = New System.Drawing.Point(21, 254)
        Me.lblNAmax1.Name = "lblNAmax1"
        Me.lblNAmax1.Size = New System.Drawing.Size(80, 20)
        Me.lblNAmax1.TabIndex = 119
        '
        'lblNUEmax1
        '
        Me.lblNUEmax1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblNUEmax1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNUEmax1.Location = New System.Drawing.Point(21, 282)
        Me.lblNUEmax1.Name = "lblNUEmax1"
        Me.lblNUEmax1.Size = New System.Drawing.Size(80, 20)
        Me.lblNUEmax1.TabIndex = 120
        '
        'cboQXB
        '
        Me.cboQXB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboQXB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboQXB.FormattingEnabled = True
        Me.cboQXB.Location = New System.Drawing.Point(21, 132)
        Me.cboQXB.Name = "cboQXB"
        Me.cboQXB.Size = New System.Drawing.Size(80, 21)
        Me.cboQXB.TabIndex = 121
        '
        'cboQEB
        '
        Me.cboQEB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboQEB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboQEB.FormattingEnabled = True
        Me.cboQEB.Location = New System.Drawing.Point(21, 159)
        Me.cboQEB.Name = "cboQEB"
        Me.cboQEB.Size = New System.Drawing.Size(80, 21)
        Me.cboQEB.TabIndex = 122
        '
        'Label04E
        '
        Me.Label04E.BackColor = System.Drawing.Color.White
        Me.Label04E.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label04E.Location = New System.Drawing.Point(405, 321)
        Me.Label04E.Name = "Label04E"
        Me.Label04E.Size = New System.Drawing.Size(61, 19)
        Me.Label04E.TabIndex = 123
        Me.Label04E.Text = "1E-"
        Me.Label04E.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label05E
        '
        Me.Label05E.BackColor = System.Drawing.Color.White
        Me.Label05E.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label05E.Location = New System.Drawing.Point(405, 346)
        Me.Label05E.Name = "Label05E"
        Me.Label05E.Size = New System.Drawing.Size(61, 19)
        Me.Label05E.TabIndex = 124
        Me.Label05E.Text = "1E-"
        Me.Label05E.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'lblHistorian
        '
        Me.lblHistorian.AutoSize = True
        Me.lblHistorian.Location = New System.Drawing.Point(18, 408)
        Me.lblHistorian.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHistorian.Name = "lblHistorian"
        Me.lblHistorian.Size = New System.Drawing.Size(146, 16)
        Me.lblHistorian.TabIndex = 125
        Me.lblHistorian.Text = "History of tasks save to"
        Me.lblHistorian.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHistorian2
        '
        Me.lblHistorian2.BackColor = System.Drawing.SystemColors.Window
        Me.lblHistorian2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHistorian2.Location = New System.Drawing.Point(322, 408)
        Me.lblHistorian2.Name = "lblHistorian2"
        Me.lblHistorian2.Size = New System.Drawing.Size(144, 18)
        Me.lblHistorian2.TabIndex = 126
        Me.lblHistorian2.Text = "SGL Server xyz"
        Me.lblHistorian2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdHistorian
        '
        Me.cmdHistorian.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdHistorian.Image = CType(resources.GetObject("cmdHistorian.Image"), System.Drawing.Image)
        Me.cmdHistorian.Location = New System.Drawing.Point(465, 407)
        Me.cmdHistorian.Name = "cmdHistorian"
        Me.cmdHistorian.Size = New System.Drawing.Size(20, 19)
        Me.cmdHistorian.TabIndex = 127
        Me.cmdHistorian.UseVisualStyleBackColor = False
        '
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(494, 408)
        Me.lblError.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(40, 16)
        Me.lblError.TabIndex = 128
        Me.lblError.Text = "Error "
        '
        'lblExport
        '
        Me.lblExport.AutoSize = True
        Me.lblExport.Location = New System.Drawing.Point(18, 462)
        Me.lblExport.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblExport.Name = "lblExport"
        Me.lblExport.Size = New System.Drawing.Size(232, 16)
        Me.lblExport.TabIndex = 129
        Me.lblExport.Text = "Task-specific prefix for automatic tags"
        Me.lblExport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtExport
        '
        Me.txtExport.Location = New System.Drawing.Point(406, 462)
        Me.txtExport.MaxLength = 10
        Me.txtExport.Name = "txtExport"
        Me.txtExport.Size = New System.Drawing.Size(79, 22)
        Me.txtExport.TabIndex = 130
        Me.txtExport.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTrgError
        '
        Me.lblTrgError.AutoSize = True
        Me.lblTrgError.ForeColor = System.Drawing.Color.Red
        Me.lblTrgError.Location = New System.Drawing.Point(494, 434)
        Me.lblTrgError.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTrgError.Name = "lblTrgError"
        Me.lblTrgError.Size = New System.Drawing.Size(40, 16)
        Me.lblTrgError.TabIndex = 134
        Me.lblTrgError.Text = "Error "
        '
        'cmdTarget
        '
        Me.cmdTarget.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTarget.Image = CType(resources.GetObject("cmdTarget.Image"), System.Drawing.Image)
        Me.cmdTarget.Location = New System.Drawing.Point(465, 434)
        Me.cmdTarget.Name = "cmdTarget"
        Me.cmdTarget.Size = New System.Drawing.Size(20, 19)
        Me.cmdTarget.TabIndex = 133
        Me.cmdTarget.UseVisualStyleBackColor = False
        '
        'lblTarget2
        '
        Me.lblTarget2.BackColor = System.Drawing.SystemColors.Window
        Me.lblTarget2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTarget2.Location = New System.Drawing.Point(322, 434)
        Me.lblTarget2.Name = "lblTarget2"
        Me.lblTarget2.Size = New System.Drawing.Size(144, 18)
        Me.lblTarget2.TabIndex = 132
        Me.lblTarget2.Text = "Server xyz"
        Me.lblTarget2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTarget
        '
        Me.lblTarget.AutoSize = True
        Me.lblTarget.Location = New System.Drawing.Point(18, 432)
        Me.lblTarget.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(145, 16)
        Me.lblTarget.TabIndex = 131
        Me.lblTarget.Text = "Task 2 (export backup)"
        Me.lblTarget.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFLimit
        '
        Me.cboFLimit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFLimit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboFLimit.FormattingEnabled = True
        Me.cboFLimit.Location = New System.Drawing.Point(405, 376)
        Me.cboFLimit.Name = "cboFLimit"
        Me.cboFLimit.Size = New System.Drawing.Size(80, 21)
        Me.cboFLimit.TabIndex = 135
        '
        'lblFLimit
        '
        Me.lblFLimit.AutoSize = True
        Me.lblFLimit.Location = New System.Drawing.Point(18, 381)
        Me.lblFLimit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFLimit.Name = "lblFLimit"
        Me.lblFLimit.Size = New System.Drawing.Size(353, 16)
        Me.lblFLimit.TabIndex = 136
        Me.lblFLimit.Text = "The value below which the flows are considered to be zero"
        Me.lblFLimit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStatusMax
        '
        Me.txtStatusMax.Location = New System.Drawing.Point(406, 487)
        Me.txtStatusMax.MaxLength = 10
        Me.txtStatusMax.Name = "txtStatusMax"
        Me.txtStatusMax.Size = New System.Drawing.Size(79, 22)
        Me.txtStatusMax.TabIndex = 138
        Me.txtStatusMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblStatusMax
        '
        Me.lblStatusMax.AutoSize = True
        Me.lblStatusMax.Location = New System.Drawing.Point(18, 487)
        Me.lblStatusMax.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStatusMax.Name = "lblStatusMax"
        Me.lblStatusMax.Size = New System.Drawing.Size(289, 16)
        Me.lblStatusMax.TabIndex = 137
        Me.lblStatusMax.Text = "Task-specific max status for export to any target"
        Me.lblStatusMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHistTp
        '
        Me.lblHistTp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHistTp.Location = New System.Drawing.Point(238, 410)
        Me.lblHistTp.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHistTp.Name = "lblHistTp"
        Me.lblHistTp.Size = New System.Drawing.Size(77, 16)
        Me.lblHistTp.TabIndex = 140
        Me.lblHistTp.Text = "Type "
        Me.lblHistTp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTargTp
        '
        Me.lblTargTp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTargTp.Location = New System.Drawing.Point(238, 435)
        Me.lblTargTp.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTargTp.Name = "lblTargTp"
        Me.lblTargTp.Size = New System.Drawing.Size(77, 16)
        Me.lblTargTp.TabIndex = 141
        Me.lblTargTp.Text = "Type "
        Me.lblTargTp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmLimits
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(676, 524)
        Me.Controls.Add(Me.lblTargTp)
        Me.Controls.Add(Me.lblHistTp)
        Me.Controls.Add(Me.txtStatusMax)
        Me.Controls.Add(Me.lblStatusMax)
        Me.Controls.Add(Me.lblFLimit)
        Me.Controls.Add(Me.cboFLimit)
        Me.Controls.Add(Me.lblTrgError)
        Me.Controls.Add(Me.cmdTarget)
        Me.Controls.Add(Me.lblTarget2)
        Me.Controls.Add(Me.lblTarget)
        Me.Controls.Add(Me.txtExport)
        Me.Controls.Add(Me.lblExport)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.cmdHistorian)
        Me.Controls.Add(Me.lblHistorian2)
        Me.Controls.Add(Me.lblHistorian)
        Me.Controls.Add(Me.Label05E)
        Me.Controls.Add(Me.Label04E)
        Me.Controls.Add(Me.cboQEB)
        Me.Controls.Add(Me.cboQXB)
        Me.Controls.Add(Me.lblNUEmax1)
        Me.Controls.Add(Me.lblNAmax1)
        Me.Controls.Add(Me.lblNEmax1)
        Me.Controls.Add(Me.lblNNmax1)
        Me.Controls.Add(Me.Label03)
        Me.Controls.Add(Me.Label04)
        Me.Controls.Add(Me.Label05)
        Me.Controls.Add(Me.chkSQP)
        Me.Controls.Add(Me.VScroll04)
        Me.Controls.Add(Me.VScroll05)
        Me.Controls.Add(Me.VScroll03)
        Me.Controls.Add(Me.lblNUEmax)
        Me.Controls.Add(Me.VScroll01)
        Me.Controls.Add(Me.VScroll02)
        Me.Controls.Add(Me.VScroll00)
        Me.Controls.Add(Me.lblNEmax)
        Me.Controls.Add(Me.lblNNmax)
        Me.Controls.Add(Me.lblQEB)
        Me.Controls.Add(Me.lblQXB)
        Me.Controls.Add(Me.Label02)
        Me.Controls.Add(Me.lblNAmax)
        Me.Controls.Add(Me.Label01)
        Me.Controls.Add(Me.Label00)
        Me.Controls.Add(Me.lblLimits)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmLimits"
        Me.ShowInTaskbar = False
        Me.Text = "frmLimits"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.VScroll00, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VScroll02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VScroll01, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VScroll03, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VScroll05, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VScroll04, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblNEmax As System.Windows.Forms.Label
    Friend WithEvents lblNNmax As System.Windows.Forms.Label
    Friend WithEvents lblQEB As System.Windows.Forms.Label
    Friend WithEvents lblQXB As System.Windows.Forms.Label
    Friend WithEvents Label02 As System.Windows.Forms.Label
    Friend WithEvents lblNAmax As System.Windows.Forms.Label
    Friend WithEvents Label01 As System.Windows.Forms.Label
    Friend WithEvents Label00 As System.Windows.Forms.Label
    Friend WithEvents lblLimits As System.Windows.Forms.Label
    Friend WithEvents VScroll00 As System.Windows.Forms.NumericUpDown
    Friend WithEvents VScroll02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents VScroll01 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNUEmax As System.Windows.Forms.Label
    Friend WithEvents VScroll03 As System.Windows.Forms.NumericUpDown
    Friend WithEvents VScroll05 As System.Windows.Forms.NumericUpDown
    Friend WithEvents VScroll04 As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkSQP As System.Windows.Forms.CheckBox
    Friend WithEvents Label03 As System.Windows.Forms.Label
    Friend WithEvents Label04 As System.Windows.Forms.Label
    Friend WithEvents Label05 As System.Windows.Forms.Label
    Friend WithEvents lblNNmax1 As System.Windows.Forms.Label
    Friend WithEvents lblNEmax1 As System.Windows.Forms.Label
    Friend WithEvents lblNAmax1 As System.Windows.Forms.Label
    Friend WithEvents lblNUEmax1 As System.Windows.Forms.Label
    Friend WithEvents cboQXB As System.Windows.Forms.ComboBox
    Friend WithEvents cboQEB As System.Windows.Forms.ComboBox
    Friend WithEvents Label04E As System.Windows.Forms.Label
    Friend WithEvents Label05E As System.Windows.Forms.Label
    Friend WithEvents lblHistorian As System.Windows.Forms.Label
    Friend WithEvents lblHistorian2 As System.Windows.Forms.Label
    Friend WithEvents cmdHistorian As System.Windows.Forms.Button
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents lblExport As System.Windows.Forms.Label
    Friend WithEvents txtExport As System.Windows.Forms.TextBox
    Friend WithEvents lblTrgError As System.Windows.Forms.Label
    Friend WithEvents cmdTarget As System.Windows.Forms.Button
    Friend WithEvents lblTarget2 As System.Windows.Forms.Label
    Friend WithEvents lblTarget As System.Windows.Forms.Label
    Friend WithEvents cboFLimit As System.Windows.Forms.ComboBox
    Friend WithEvents lblFLimit As System.Windows.Forms.Label
    Friend WithEvents txtStatusMax As System.Windows.Forms.TextBox
    Friend WithEvents lblStatusMax As System.Windows.Forms.Label
    Friend WithEvents lblHistTp As System.Windows.Forms.Label
    Friend WithEvents lblTargTp As System.Windows.Forms.Label
End Class
End Namespace
