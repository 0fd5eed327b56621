Namespace Torlafen.Net
Partial Class frmFchC
    Inherits System.Windows.Forms.Form

    'This method is requred by the Windows Forms Designer.
    'It can be modified using the Windows Forms Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFchC))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.sepClose = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdNew = New System.Windows.Forms.ToolStripButton()
        Me.sepNew = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdSave = New System.Windows.Forms.ToolStripButton()
        Me.sepSave = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton()
        Me.sepDelete = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.sepExcel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblHelpBar = New System.Windows.Forms.Label()
        Me.lblSumaUnit = New System.Windows.Forms.Label()
        Me.Command17 = New System.Windows.Forms.Button()
        Me.lblSumaVal = New System.Windows.Forms.Label()
        Me.lblSuma = New System.Windows.Forms.Label()
        Me.Text18 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Text17 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Text16 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Combo14 = New System.Windows.Forms.ComboBox()
        Me.Text15 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Text14 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Text13 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Text12 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Text11 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Text10 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblTitle1 = New System.Windows.Forms.Label()
        Me.Grid2 = New System.Windows.Forms.DataGridView()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.optCalculateB5 = New System.Windows.Forms.RadioButton()
        Me.optCalculateA5 = New System.Windows.Forms.RadioButton()
        Me.lblUnitsB5 = New System.Windows.Forms.Label()
        Me.CommandB52 = New System.Windows.Forms.Button()
        Me.TextB51 = New System.Windows.Forms.TextBox()
        Me.LabelB50 = New System.Windows.Forms.Label()
        Me.Text25 = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Text24 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Text22 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Text21 = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.lblUnits34B = New System.Windows.Forms.Label()
        Me.lblUnits33B = New System.Windows.Forms.Label()
        Me.lblUnits32B = New System.Windows.Forms.Label()
        Me.lblUnits30 = New System.Windows.Forms.Label()
        Me.lblUnits62 = New System.Windows.Forms.Label()
        Me.lblUnits63 = New System.Windows.Forms.Label()
        Me.lblUnits61 = New System.Windows.Forms.Label()
        Me.lblUnits34 = New System.Windows.Forms.Label()
        Me.lblUnits33 = New System.Windows.Forms.Label()
        Me.lblUnits32 = New System.Windows.Forms.Label()
        Me.lblUnits31 = New System.Windows.Forms.Label()
        Me.lblUnits41 = New System.Windows.Forms.Label()
        Me.lblUnits40 = New System.Windows.Forms.Label()
        Me.lblUnits5 = New System.Windows.Forms.Label()
        Me.lblUnits3 = New System.Windows.Forms.Label()
        Me.lblUnitsA5 = New System.Windows.Forms.Label()
        Me.CommandA52 = New System.Windows.Forms.Button()
        Me.TextA51 = New System.Windows.Forms.TextBox()
        Me.LabelA50 = New System.Windows.Forms.Label()
        Me.Text51 = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Text63 = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Text62 = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Text61 = New System.Windows.Forms.TextBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Text60 = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Text43 = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Text42 = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Text41 = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Text40 = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Text34 = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Text33 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Text32 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Text31 = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Text30 = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.lblTitle6 = New System.Windows.Forms.Label()
        Me.lblTitle4 = New System.Windows.Forms.Label()
        Me.lblTitle5 = New System.Windows.Forms.Label()
        Me.lblTitle3 = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.Grid2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdClose, Me.sepClose, Me.cmdNew, Me.sepNew, Me.cmdSave, Me.sepSave, Me.cmdDelete, Me.sepDelete, Me.cmdExcel, Me.sepExcel, Me.cmdHelp, Me.sepHelp})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(810, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 491)
        Me.ToolStrip1.TabIndex = 23
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdClose
        '
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 50)
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClose.ToolTipText = "Exit"
        '
        'sepClose
        '
        Me.sepClose.Name = "sepClose"
        Me.sepClose.Size = New System.Drawing.Size(75, 6)
        '
        'cmdNew
        '
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(75, 47)
        Me.cmdNew.Text = "New"
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdNew.ToolTipText = "New"
        '
        'sepNew
        '
        Me.sepNew.Name = "sepNew"
        Me.sepNew.Size = New System.Drawing.Size(75, 6)
        '
        'cmdSave
        '
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 50)
        Me.cmdSave.Text = "Save"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdSave.ToolTipText = "Save"
        '
        'sepSave
        '
        Me.sepSave.Name = "sepSave"
        Me.sepSave.Size = New System.Drawing.Size(75, 6)
        '
        'cmdDelete
        '
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 50)
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdDelete.ToolTipText = "Delete"
        '
        'sepDelete
        '
        Me.sepDelete.Name = "sepDelete"
        Me.sepDelete.Size = New System.Drawing.Size(75, 6)
        '
        'cmdExcel
        '
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(75, 50)
        Me.cmdExcel.Text = "Excel"
        Me.cmdExcel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdExcel.ToolTipText = "Excel"
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdHelp.ToolTipText = "Help"
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(75, 6)
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(807, 491)
        Me.TabControl1.TabIndex = 24
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage1.Controls.Add(Me.lblHelpBar)
        Me.TabPage1.Controls.Add(Me.lblSumaUnit)
        Me.TabPage1.Controls.Add(Me.Command17)
        Me.TabPage1.Controls.Add(Me.lblSumaVal)
        Me.TabPage1.Controls.Add(Me.lblSuma)
        Me.TabPage1.Controls.Add(Me.Text18)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.Text17)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.Text16)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.Combo14)
        Me.TabPage1.Controls.Add(Me.Text15)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.Text14)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.Text13)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.Text12)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Text11)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.Text10)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.lblTitle1)
        Me.TabPage1.Controls.Add(Me.Grid2)
        Me.TabPage1.Controls.Add(Me.lblTitle)
        Me.TabPage1.Controls.Add(Me.Grid)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(799, 462)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1: Compounds"
        '
        'lblHelpBar
        '
        Me.lblHelpBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHelpBar.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblHelpBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHelpBar.Location = New System.Drawing.Point(0, 424)
        Me.lblHelpBar.Name = "lblHelpBar"
        Me.lblHelpBar.Size = New System.Drawing.Size(799, 20)
        Me.lblHelpBar.TabIndex = 102
        Me.lblHelpBar.Text = "F1 - Help"
        Me.lblHelpBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSumaUnit
        '
        Me.lblSumaUnit.AutoSize = True
        Me.lblSumaUnit.Location = New System.Drawing.Point(465, 314)
        Me.lblSumaUnit.Name = "lblSumaUnit"
        Me.lblSumaUnit.Size = New System.Drawing.Size(37, 16)
        Me.lblSumaUnit.TabIndex = 101
        Me.lblSumaUnit.Text = "Units"
        '
        'Command17
        '
        Me.Command17.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Command17.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Command17.Image = CType(resources.GetObject("Command17.Image"), System.Drawing.Image)
        Me.Command17.Location = New System.Drawing.Point(561, 2)
        Me.Command17.Name = "Command17"
        Me.Command17.Size = New System.Drawing.Size(17, 17)
        Me.Command17.TabIndex = 91
        Me.Command17.UseVisualStyleBackColor = False
        '
        'lblSumaVal
        '
        Me.lblSumaVal.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSumaVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblSumaVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSumaVal.Location = New System.Drawing.Point(518, 324)
        Me.lblSumaVal.Name = "lblSumaVal"
        Me.lblSumaVal.Size = New System.Drawing.Size(60, 17)
        Me.lblSumaVal.TabIndex = 86
        Me.lblSumaVal.Text = "X"
        '
        'lblSuma
        '
        Me.lblSuma.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSuma.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblSuma.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSuma.Location = New System.Drawing.Point(461, 324)
        Me.lblSuma.Name = "lblSuma"
        Me.lblSuma.Size = New System.Drawing.Size(57, 17)
        Me.lblSuma.TabIndex = 85
        Me.lblSuma.Text = "Suma"
        '
        'Text18
        '
        Me.Text18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Text18.Location = New System.Drawing.Point(653, 45)
        Me.Text18.Name = "Text18"
        Me.Text18.Size = New System.Drawing.Size(60, 22)
        Me.Text18.TabIndex = 82
        '
        'Label18
        '
        Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label18.Location = New System.Drawing.Point(653, 30)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(60, 17)
        Me.Label18.TabIndex = 81
        Me.Label18.Text = "X"
        '
        'Text17
        '
        Me.Text17.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text17.Location = New System.Drawing.Point(518, 45)
        Me.Text17.Name = "Text17"
        Me.Text17.Size = New System.Drawing.Size(60, 22)
        Me.Text17.TabIndex = 80
        '
        'Label17
        '
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label17.Location = New System.Drawing.Point(518, 30)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(60, 17)
        Me.Label17.TabIndex = 79
        Me.Label17.Text = "Name"
        '
        'Text16
        '
        Me.Text16.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text16.Location = New System.Drawing.Point(461, 45)
        Me.Text16.Name = "Text16"
        Me.Text16.Size = New System.Drawing.Size(57, 22)
        Me.Text16.TabIndex = 78
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label16.Location = New System.Drawing.Point(461, 30)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(57, 17)
        Me.Label16.TabIndex = 77
        Me.Label16.Text = "Idx"
        '
        'Combo14
        '
        Me.Combo14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Combo14.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo14.FormattingEnabled = True
        Me.Combo14.Location = New System.Drawing.Point(260, 8)
        Me.Combo14.Name = "Combo14"
        Me.Combo14.Size = New System.Drawing.Size(60, 24)
        Me.Combo14.TabIndex = 76
        '
        'Text15
        '
        Me.Text15.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text15.Location = New System.Drawing.Point(381, 45)
        Me.Text15.Name = "Text15"
        Me.Text15.Size = New System.Drawing.Size(64, 22)
        Me.Text15.TabIndex = 75
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label15.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label15.Location = New System.Drawing.Point(381, 30)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(64, 17)
        Me.Label15.TabIndex = 74
        Me.Label15.Text = "MW"
        '
        'Text14
        '
        Me.Text14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text14.Location = New System.Drawing.Point(320, 45)
        Me.Text14.Name = "Text14"
        Me.Text14.Size = New System.Drawing.Size(60, 22)
        Me.Text14.TabIndex = 73
        '
        'Label14
        '
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label14.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label14.Location = New System.Drawing.Point(320, 30)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 17)
        Me.Label14.TabIndex = 72
        Me.Label14.Text = "Type"
        '
        'Text13
        '
        Me.Text13.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text13.Location = New System.Drawing.Point(260, 45)
        Me.Text13.Name = "Text13"
        Me.Text13.Size = New System.Drawing.Size(59, 22)
        Me.Text13.TabIndex = 71
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label13.Location = New System.Drawing.Point(260, 30)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(59, 17)
        Me.Label13.TabIndex = 70
        Me.Label13.Text = "Type"
        '
        'Text12
        '
        Me.Text12.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text12.Location = New System.Drawing.Point(199, 45)
        Me.Text12.Name = "Text12"
        Me.Text12.Size = New System.Drawing.Size(60, 22)
        Me.Text12.TabIndex = 69
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label12.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label12.Location = New System.Drawing.Point(199, 30)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 17)
        Me.Label12.TabIndex = 68
        Me.Label12.Text = "CAS"
        '
        'Text11
        '
        Me.Text11.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text11.Location = New System.Drawing.Point(139, 45)
        Me.Text11.Name = "Text11"
        Me.Text11.Size = New System.Drawing.Size(60, 22)
        Me.Text11.TabIndex = 67
        '
        'Label11
        '
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label11.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label11.Location = New System.Drawing.Point(139, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 17)
        Me.Label11.TabIndex = 66
        Me.Label11.Text = "Name"
        '
        'Text10
        '
        Me.Text10.Location = New System.Drawing.Point(7, 45)
        Me.Text10.Name = "Text10"
        Me.Text10.Size = New System.Drawing.Size(57, 22)
        Me.Text10.TabIndex = 65
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.Info
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label10.Location = New System.Drawing.Point(7, 30)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(57, 17)
        Me.Label10.TabIndex = 64
        Me.Label10.Text = "Count"
        '
        'lblTitle1
        '
        Me.lblTitle1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle1.AutoSize = True
        Me.lblTitle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle1.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle1.Location = New System.Drawing.Point(460, 8)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(87, 15)
        Me.lblTitle1.TabIndex = 63
        Me.lblTitle1.Text = "Components"
        '
        'Grid2
        '
        Me.Grid2.AllowUserToAddRows = False
        Me.Grid2.AllowUserToDeleteRows = False
        Me.Grid2.AllowUserToResizeRows = False
        Me.Grid2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid2.Location = New System.Drawing.Point(535, 76)
        Me.Grid2.Name = "Grid2"
        Me.Grid2.Size = New System.Drawing.Size(177, 226)
        Me.Grid2.TabIndex = 62
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(4, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(92, 17)
        Me.lblTitle.TabIndex = 61
        Me.lblTitle.Text = "Compounds"
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToResizeRows = False
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Location = New System.Drawing.Point(7, 76)
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(362, 307)
        Me.Grid.TabIndex = 60
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage2.Controls.Add(Me.optCalculateB5)
        Me.TabPage2.Controls.Add(Me.optCalculateA5)
        Me.TabPage2.Controls.Add(Me.lblUnitsB5)
        Me.TabPage2.Controls.Add(Me.CommandB52)
        Me.TabPage2.Controls.Add(Me.TextB51)
        Me.TabPage2.Controls.Add(Me.LabelB50)
        Me.TabPage2.Controls.Add(Me.Text25)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.Text24)
        Me.TabPage2.Controls.Add(Me.Label24)
        Me.TabPage2.Controls.Add(Me.Text22)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.Text21)
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.VScrollBar1)
        Me.TabPage2.Controls.Add(Me.lblUnits34B)
        Me.TabPage2.Controls.Add(Me.lblUnits33B)
        Me.TabPage2.Controls.Add(Me.lblUnits32B)
        Me.TabPage2.Controls.Add(Me.lblUnits30)
        Me.TabPage2.Controls.Add(Me.lblUnits62)
        Me.TabPage2.Controls.Add(Me.lblUnits63)
        Me.TabPage2.Controls.Add(Me.lblUnits61)
        Me.TabPage2.Controls.Add(Me.lblUnits34)
        Me.TabPage2.Controls.Add(Me.lblUnits33)
        Me.TabPage2.Controls.Add(Me.lblUnits32)
        Me.TabPage2.Controls.Add(Me.lblUnits31)
        Me.TabPage2.Controls.Add(Me.lblUnits41)
        Me.TabPage2.Controls.Add(Me.lblUnits40)
        Me.TabPage2.Controls.Add(Me.lblUnits5)
        Me.TabPage2.Controls.Add(Me.lblUnits3)
        Me.TabPage2.Controls.Add(Me.lblUnitsA5)
        Me.TabPage2.Controls.Add(Me.CommandA52)
        Me.TabPage2.Controls.Add(Me.TextA51)
        Me.TabPage2.Controls.Add(Me.LabelA50)
        Me.TabPage2.Controls.Add(Me.Text51)
        Me.TabPage2.Controls.Add(Me.Label50)
        Me.TabPage2.Controls.Add(Me.Text63)
        Me.TabPage2.Controls.Add(Me.Label63)
        Me.TabPage2.Controls.Add(Me.Text62)
        Me.TabPage2.Controls.Add(Me.Label62)
        Me.TabPage2.Controls.Add(Me.Text61)
        Me.TabPage2.Controls.Add(Me.Label61)
        Me.TabPage2.Controls.Add(Me.Text60)
        Me.TabPage2.Controls.Add(Me.Label60)
        Me.TabPage2.Controls.Add(Me.Text43)
        Me.TabPage2.Controls.Add(Me.Label43)
        Me.TabPage2.Controls.Add(Me.Text42)
        Me.TabPage2.Controls.Add(Me.Label42)
        Me.TabPage2.Controls.Add(Me.Text41)
        Me.TabPage2.Controls.Add(Me.Label41)
        Me.TabPage2.Controls.Add(Me.Text40)
        Me.TabPage2.Controls.Add(Me.Label40)
        Me.TabPage2.Controls.Add(Me.Text34)
        Me.TabPage2.Controls.Add(Me.Label34)
        Me.TabPage2.Controls.Add(Me.Text33)
        Me.TabPage2.Controls.Add(Me.Label33)
        Me.TabPage2.Controls.Add(Me.Text32)
        Me.TabPage2.Controls.Add(Me.Label32)
        Me.TabPage2.Controls.Add(Me.Text31)
        Me.TabPage2.Controls.Add(Me.Label31)
        Me.TabPage2.Controls.Add(Me.Text30)
        Me.TabPage2.Controls.Add(Me.Label30)
        Me.TabPage2.Controls.Add(Me.lblTitle6)
        Me.TabPage2.Controls.Add(Me.lblTitle4)
        Me.TabPage2.Controls.Add(Me.lblTitle5)
        Me.TabPage2.Controls.Add(Me.lblTitle3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(799, 462)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2: Properties"
        '
        'optCalculateB5
        '
        Me.optCalculateB5.AutoSize = True
        Me.optCalculateB5.Location = New System.Drawing.Point(336, 195)
        Me.optCalculateB5.Name = "optCalculateB5"
        Me.optCalculateB5.Size = New System.Drawing.Size(101, 20)
        Me.optCalculateB5.TabIndex = 133
        Me.optCalculateB5.TabStop = True
        Me.optCalculateB5.Text = "... or from this"
        Me.optCalculateB5.UseVisualStyleBackColor = True
        '
        'optCalculateA5
        '
        Me.optCalculateA5.AutoSize = True
        Me.optCalculateA5.Location = New System.Drawing.Point(336, 144)
        Me.optCalculateA5.Name = "optCalculateA5"
        Me.optCalculateA5.Size = New System.Drawing.Size(171, 20)
        Me.optCalculateA5.TabIndex = 132
        Me.optCalculateA5.TabStop = True
        Me.optCalculateA5.Text = "Derive it from this value..."
        Me.optCalculateA5.UseVisualStyleBackColor = True
        '
        'lblUnitsB5
        '
        Me.lblUnitsB5.AutoSize = True
        Me.lblUnitsB5.Location = New System.Drawing.Point(523, 217)
        Me.lblUnitsB5.Name = "lblUnitsB5"
        Me.lblUnitsB5.Size = New System.Drawing.Size(40, 16)
        Me.lblUnitsB5.TabIndex = 131
        Me.lblUnitsB5.Text = "kJ/kg"
        '
        'CommandB52
        '
        Me.CommandB52.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CommandB52.Image = CType(resources.GetObject("CommandB52.Image"), System.Drawing.Image)
        Me.CommandB52.Location = New System.Drawing.Point(505, 217)
        Me.CommandB52.Name = "CommandB52"
        Me.CommandB52.Size = New System.Drawing.Size(17, 20)
        Me.CommandB52.TabIndex = 130
        Me.CommandB52.UseVisualStyleBackColor = False
        '
        'TextB51
        '
        Me.TextB51.Location = New System.Drawing.Point(422, 217)
        Me.TextB51.Name = "TextB51"
        Me.TextB51.Size = New System.Drawing.Size(86, 22)
        Me.TextB51.TabIndex = 128
        '
        'LabelB50
        '
        Me.LabelB50.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelB50.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelB50.Location = New System.Drawing.Point(327, 217)
        Me.LabelB50.Name = "LabelB50"
        Me.LabelB50.Size = New System.Drawing.Size(100, 22)
        Me.LabelB50.TabIndex = 129
        Me.LabelB50.Text = "Heat"
        '
        'Text25
        '
        Me.Text25.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text25.Location = New System.Drawing.Point(195, 31)
        Me.Text25.Name = "Text25"
        Me.Text25.Size = New System.Drawing.Size(64, 22)
        Me.Text25.TabIndex = 126
        '
        'Label25
        '
        Me.Label25.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label25.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label25.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label25.Location = New System.Drawing.Point(195, 16)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(64, 17)
        Me.Label25.TabIndex = 125
        Me.Label25.Text = "MW"
        '
        'Text24
        '
        Me.Text24.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text24.Location = New System.Drawing.Point(134, 31)
        Me.Text24.Name = "Text24"
        Me.Text24.Size = New System.Drawing.Size(60, 22)
        Me.Text24.TabIndex = 124
        '
        'Label24
        '
        Me.Label24.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label24.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label24.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label24.Location = New System.Drawing.Point(134, 16)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(60, 17)
        Me.Label24.TabIndex = 123
        Me.Label24.Text = "Type"
        '
        'Text22
        '
        Me.Text22.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text22.Location = New System.Drawing.Point(68, 31)
        Me.Text22.Name = "Text22"
        Me.Text22.Size = New System.Drawing.Size(69, 22)
        Me.Text22.TabIndex = 122
        '
        'Label22
        '
        Me.Label22.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label22.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label22.Location = New System.Drawing.Point(68, 16)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(69, 17)
        Me.Label22.TabIndex = 121
        Me.Label22.Text = "CAS"
        '
        'Text21
        '
        Me.Text21.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text21.Location = New System.Drawing.Point(8, 31)
        Me.Text21.Name = "Text21"
        Me.Text21.Size = New System.Drawing.Size(60, 22)
        Me.Text21.TabIndex = 120
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label21.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label21.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label21.ForeColor = System.Drawing.Color.Blue
        Me.Label21.Location = New System.Drawing.Point(8, 16)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(60, 17)
        Me.Label21.TabIndex = 119
        Me.Label21.Text = "Name"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(619, 80)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 328)
        Me.VScrollBar1.TabIndex = 118
        '
        'lblUnits34B
        '
        Me.lblUnits34B.AutoSize = True
        Me.lblUnits34B.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lblUnits34B.Location = New System.Drawing.Point(230, 216)
        Me.lblUnits34B.Name = "lblUnits34B"
        Me.lblUnits34B.Size = New System.Drawing.Size(13, 13)
        Me.lblUnits34B.TabIndex = 117
        Me.lblUnits34B.Text = "4"
        '
        'lblUnits33B
        '
        Me.lblUnits33B.AutoSize = True
        Me.lblUnits33B.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lblUnits33B.Location = New System.Drawing.Point(230, 192)
        Me.lblUnits33B.Name = "lblUnits33B"
        Me.lblUnits33B.Size = New System.Drawing.Size(13, 13)
        Me.lblUnits33B.TabIndex = 116
        Me.lblUnits33B.Text = "3"
        '
        'lblUnits32B
        '
        Me.lblUnits32B.AutoSize = True
        Me.lblUnits32B.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lblUnits32B.Location = New System.Drawing.Point(230, 169)
        Me.lblUnits32B.Name = "lblUnits32B"
        Me.lblUnits32B.Size = New System.Drawing.Size(13, 13)
        Me.lblUnits32B.TabIndex = 115
        Me.lblUnits32B.Text = "2"
        '
        'lblUnits30
        '
        Me.lblUnits30.AutoSize = True
        Me.lblUnits30.Location = New System.Drawing.Point(212, 117)
        Me.lblUnits30.Name = "lblUnits30"
        Me.lblUnits30.Size = New System.Drawing.Size(47, 16)
        Me.lblUnits30.TabIndex = 114
        Me.lblUnits30.Text = "J/kmol"
        '
        'lblUnits62
        '
        Me.lblUnits62.AutoSize = True
        Me.lblUnits62.Location = New System.Drawing.Point(528, 362)
        Me.lblUnits62.Name = "lblUnits62"
        Me.lblUnits62.Size = New System.Drawing.Size(26, 16)
        Me.lblUnits62.TabIndex = 113
        Me.lblUnits62.Text = "cSt"
        '
        'lblUnits63
        '
        Me.lblUnits63.AutoSize = True
        Me.lblUnits63.Location = New System.Drawing.Point(528, 386)
        Me.lblUnits63.Name = "lblUnits63"
        Me.lblUnits63.Size = New System.Drawing.Size(26, 16)
        Me.lblUnits63.TabIndex = 112
        Me.lblUnits63.Text = "cSt"
        '
        'lblUnits61
        '
        Me.lblUnits61.AutoSize = True
        Me.lblUnits61.Location = New System.Drawing.Point(528, 339)
        Me.lblUnits61.Name = "lblUnits61"
        Me.lblUnits61.Size = New System.Drawing.Size(15, 16)
        Me.lblUnits61.TabIndex = 111
        Me.lblUnits61.Text = "K"
        '
        'lblUnits34
        '
        Me.lblUnits34.AutoSize = True
        Me.lblUnits34.Location = New System.Drawing.Point(212, 219)
        Me.lblUnits34.Name = "lblUnits34"
        Me.lblUnits34.Size = New System.Drawing.Size(24, 16)
        Me.lblUnits34.TabIndex = 110
        Me.lblUnits34.Text = "* T"
        '
        'lblUnits33
        '
        Me.lblUnits33.AutoSize = True
        Me.lblUnits33.Location = New System.Drawing.Point(212, 195)
        Me.lblUnits33.Name = "lblUnits33"
        Me.lblUnits33.Size = New System.Drawing.Size(24, 16)
        Me.lblUnits33.TabIndex = 109
        Me.lblUnits33.Text = "* T"
        '
        'lblUnits32
        '
        Me.lblUnits32.AutoSize = True
        Me.lblUnits32.Location = New System.Drawing.Point(212, 172)
        Me.lblUnits32.Name = "lblUnits32"
        Me.lblUnits32.Size = New System.Drawing.Size(24, 16)
        Me.lblUnits32.TabIndex = 108
        Me.lblUnits32.Text = "* T"
        '
        'lblUnits31
        '
        Me.lblUnits31.AutoSize = True
        Me.lblUnits31.Location = New System.Drawing.Point(212, 144)
        Me.lblUnits31.Name = "lblUnits31"
        Me.lblUnits31.Size = New System.Drawing.Size(24, 16)
        Me.lblUnits31.TabIndex = 107
        Me.lblUnits31.Text = "* T"
        '
        'lblUnits41
        '
        Me.lblUnits41.AutoSize = True
        Me.lblUnits41.Location = New System.Drawing.Point(212, 342)
        Me.lblUnits41.Name = "lblUnits41"
        Me.lblUnits41.Size = New System.Drawing.Size(35, 16)
        Me.lblUnits41.TabIndex = 106
        Me.lblUnits41.Text = "MPa"
        '
        'lblUnits40
        '
        Me.lblUnits40.AutoSize = True
        Me.lblUnits40.Location = New System.Drawing.Point(212, 317)
        Me.lblUnits40.Name = "lblUnits40"
        Me.lblUnits40.Size = New System.Drawing.Size(15, 16)
        Me.lblUnits40.TabIndex = 105
        Me.lblUnits40.Text = "K"
        '
        'lblUnits5
        '
        Me.lblUnits5.AutoSize = True
        Me.lblUnits5.Location = New System.Drawing.Point(523, 115)
        Me.lblUnits5.Name = "lblUnits5"
        Me.lblUnits5.Size = New System.Drawing.Size(54, 16)
        Me.lblUnits5.TabIndex = 104
        Me.lblUnits5.Text = "kJ/kmol"
        '
        'lblUnits3
        '
        Me.lblUnits3.AutoSize = True
        Me.lblUnits3.Location = New System.Drawing.Point(8, 97)
        Me.lblUnits3.Name = "lblUnits3"
        Me.lblUnits3.Size = New System.Drawing.Size(47, 16)
        Me.lblUnits3.TabIndex = 101
        Me.lblUnits3.Text = "J/kmol"
        '
        'lblUnitsA5
        '
        Me.lblUnitsA5.AutoSize = True
        Me.lblUnitsA5.Location = New System.Drawing.Point(523, 166)
        Me.lblUnitsA5.Name = "lblUnitsA5"
        Me.lblUnitsA5.Size = New System.Drawing.Size(40, 16)
        Me.lblUnitsA5.TabIndex = 100
        Me.lblUnitsA5.Text = "kJ/kg"
        '
        'CommandA52
        '
        Me.CommandA52.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.CommandA52.Image = CType(resources.GetObject("CommandA52.Image"), System.Drawing.Image)
        Me.CommandA52.Location = New System.Drawing.Point(505, 166)
        Me.CommandA52.Name = "CommandA52"
        Me.CommandA52.Size = New System.Drawing.Size(17, 20)
        Me.CommandA52.TabIndex = 98
        Me.CommandA52.UseVisualStyleBackColor = False
        '
        'TextA51
        '
        Me.TextA51.Location = New System.Drawing.Point(422, 166)
        Me.TextA51.Name = "TextA51"
        Me.TextA51.Size = New System.Drawing.Size(86, 22)
        Me.TextA51.TabIndex = 13
        '
        'LabelA50
        '
        Me.LabelA50.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelA50.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelA50.Location = New System.Drawing.Point(327, 166)
        Me.LabelA50.Name = "LabelA50"
        Me.LabelA50.Size = New System.Drawing.Size(100, 22)
        Me.LabelA50.TabIndex = 96
        Me.LabelA50.Text = "Heat"
        '
        'Text51
        '
        Me.Text51.Location = New System.Drawing.Point(422, 114)
        Me.Text51.Name = "Text51"
        Me.Text51.Size = New System.Drawing.Size(100, 22)
        Me.Text51.TabIndex = 11
        '
        'Label50
        '
        Me.Label50.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label50.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label50.Location = New System.Drawing.Point(327, 114)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(100, 22)
        Me.Label50.TabIndex = 94
        Me.Label50.Text = "Heat"
        '
        'Text63
        '
        Me.Text63.Location = New System.Drawing.Point(422, 382)
        Me.Text63.Name = "Text63"
        Me.Text63.Size = New System.Drawing.Size(100, 22)
        Me.Text63.TabIndex = 17
        '
        'Label63
        '
        Me.Label63.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label63.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label63.Location = New System.Drawing.Point(327, 384)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(100, 22)
        Me.Label63.TabIndex = 92
        Me.Label63.Text = "KV210"
        '
        'Text62
        '
        Me.Text62.Location = New System.Drawing.Point(422, 359)
        Me.Text62.Name = "Text62"
        Me.Text62.Size = New System.Drawing.Size(100, 22)
        Me.Text62.TabIndex = 16
        '
        'Label62
        '
        Me.Label62.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label62.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label62.Location = New System.Drawing.Point(327, 359)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(100, 22)
        Me.Label62.TabIndex = 90
        Me.Label62.Text = "KV100"
        '
        'Text61
        '
        Me.Text61.Location = New System.Drawing.Point(422, 334)
        Me.Text61.Name = "Text61"
        Me.Text61.Size = New System.Drawing.Size(100, 22)
        Me.Text61.TabIndex = 15
        '
        'Label61
        '
        Me.Label61.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label61.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label61.Location = New System.Drawing.Point(327, 334)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(100, 22)
        Me.Label61.TabIndex = 88
        Me.Label61.Text = "MeABP"
        '
        'Text60
        '
        Me.Text60.Location = New System.Drawing.Point(422, 309)
        Me.Text60.Name = "Text60"
        Me.Text60.Size = New System.Drawing.Size(100, 22)
        Me.Text60.TabIndex = 14
        '
        'Label60
        '
        Me.Label60.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label60.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label60.Location = New System.Drawing.Point(327, 309)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(100, 22)
        Me.Label60.TabIndex = 86
        Me.Label60.Text = "Sp.gravity"
        '
        'Text43
        '
        Me.Text43.Location = New System.Drawing.Point(106, 386)
        Me.Text43.Name = "Text43"
        Me.Text43.Size = New System.Drawing.Size(100, 22)
        Me.Text43.TabIndex = 10
        '
        'Label43
        '
        Me.Label43.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label43.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label43.Location = New System.Drawing.Point(11, 386)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(100, 22)
        Me.Label43.TabIndex = 84
        Me.Label43.Text = "Omega"
        '
        'Text42
        '
        Me.Text42.Location = New System.Drawing.Point(106, 361)
        Me.Text42.Name = "Text42"
        Me.Text42.Size = New System.Drawing.Size(100, 22)
        Me.Text42.TabIndex = 9
        '
        'Label42
        '
        Me.Label42.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label42.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label42.Location = New System.Drawing.Point(11, 361)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(100, 22)
        Me.Label42.TabIndex = 82
        Me.Label42.Text = "ZC"
        '
        'Text41
        '
        Me.Text41.Location = New System.Drawing.Point(106, 336)
        Me.Text41.Name = "Text41"
        Me.Text41.Size = New System.Drawing.Size(100, 22)
        Me.Text41.TabIndex = 8
        '
        'Label41
        '
        Me.Label41.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label41.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label41.Location = New System.Drawing.Point(11, 336)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(100, 22)
        Me.Label41.TabIndex = 80
        Me.Label41.Text = "PC"
        '
        'Text40
        '
        Me.Text40.Location = New System.Drawing.Point(106, 311)
        Me.Text40.Name = "Text40"
        Me.Text40.Size = New System.Drawing.Size(100, 22)
        Me.Text40.TabIndex = 7
        '
        'Label40
        '
        Me.Label40.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label40.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label40.Location = New System.Drawing.Point(11, 311)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(100, 22)
        Me.Label40.TabIndex = 78
        Me.Label40.Text = "TC"
        '
        'Text34
        '
        Me.Text34.Location = New System.Drawing.Point(106, 216)
        Me.Text34.Name = "Text34"
        Me.Text34.Size = New System.Drawing.Size(100, 22)
        Me.Text34.TabIndex = 6
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label34.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label34.Location = New System.Drawing.Point(11, 216)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(100, 22)
        Me.Label34.TabIndex = 76
        Me.Label34.Text = "E"
        '
        'Text33
        '
        Me.Text33.Location = New System.Drawing.Point(106, 191)
        Me.Text33.Name = "Text33"
        Me.Text33.Size = New System.Drawing.Size(100, 22)
        Me.Text33.TabIndex = 5
        '
        'Label33
        '
        Me.Label33.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label33.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label33.Location = New System.Drawing.Point(11, 191)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(100, 22)
        Me.Label33.TabIndex = 74
        Me.Label33.Text = "D"
        '
        'Text32
        '
        Me.Text32.Location = New System.Drawing.Point(106, 166)
        Me.Text32.Name = "Text32"
        Me.Text32.Size = New System.Drawing.Size(100, 22)
        Me.Text32.TabIndex = 4
        '
        'Label32
        '
        Me.Label32.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label32.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label32.Location = New System.Drawing.Point(11, 166)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(100, 22)
        Me.Label32.TabIndex = 72
        Me.Label32.Text = "C"
        '
        'Text31
        '
        Me.Text31.Location = New System.Drawing.Point(106, 141)
        Me.Text31.Name = "Text31"
        Me.Text31.Size = New System.Drawing.Size(100, 22)
        Me.Text31.TabIndex = 3
        '
        'Label31
        '
        Me.Label31.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label31.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label31.Location = New System.Drawing.Point(11, 141)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(100, 22)
        Me.Label31.TabIndex = 70
        Me.Label31.Text = "B"
        '
        'Text30
        '
        Me.Text30.Location = New System.Drawing.Point(106, 116)
        Me.Text30.Name = "Text30"
        Me.Text30.Size = New System.Drawing.Size(100, 22)
        Me.Text30.TabIndex = 2
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label30.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label30.Location = New System.Drawing.Point(11, 116)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(100, 22)
        Me.Label30.TabIndex = 68
        Me.Label30.Text = "A"
        '
        'lblTitle6
        '
        Me.lblTitle6.AutoSize = True
        Me.lblTitle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle6.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle6.Location = New System.Drawing.Point(324, 273)
        Me.lblTitle6.Name = "lblTitle6"
        Me.lblTitle6.Size = New System.Drawing.Size(88, 17)
        Me.lblTitle6.TabIndex = 67
        Me.lblTitle6.Text = "HC && Petro"
        '
        'lblTitle4
        '
        Me.lblTitle4.AutoSize = True
        Me.lblTitle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle4.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle4.Location = New System.Drawing.Point(8, 273)
        Me.lblTitle4.Name = "lblTitle4"
        Me.lblTitle4.Size = New System.Drawing.Size(145, 17)
        Me.lblTitle4.TabIndex = 66
        Me.lblTitle4.Text = "Critical parameters"
        '
        'lblTitle5
        '
        Me.lblTitle5.AutoSize = True
        Me.lblTitle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle5.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle5.Location = New System.Drawing.Point(324, 80)
        Me.lblTitle5.Name = "lblTitle5"
        Me.lblTitle5.Size = New System.Drawing.Size(117, 17)
        Me.lblTitle5.TabIndex = 65
        Me.lblTitle5.Text = "Formation heat"
        '
        'lblTitle3
        '
        Me.lblTitle3.AutoSize = True
        Me.lblTitle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle3.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle3.Location = New System.Drawing.Point(8, 80)
        Me.lblTitle3.Name = "lblTitle3"
        Me.lblTitle3.Size = New System.Drawing.Size(87, 17)
        Me.lblTitle3.TabIndex = 64
        Me.lblTitle3.Text = "CP - Vapor"
        '
        'frmFchC
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 488)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmFchC"
        Me.ShowInTaskbar = False
        Me.Text = "Administration of compounds"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.Grid2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
