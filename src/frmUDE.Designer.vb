Namespace Torlafen.Net
Partial Class frmUDE
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUDE))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblUndo = New System.Windows.Forms.ToolStripLabel()
        Me.cmdUndo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblStandard = New System.Windows.Forms.Label()
        Me.lblLogical = New System.Windows.Forms.Label()
        Me.lblIndependent = New System.Windows.Forms.Label()
        Me.lblCalculated = New System.Windows.Forms.Label()
        Me.lblList = New System.Windows.Forms.Label()
        Me.lblWorking = New System.Windows.Forms.Label()
        Me.lblEquation = New System.Windows.Forms.Label()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.lblUsed = New System.Windows.Forms.Label()
        Me.lblTest = New System.Windows.Forms.Label()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.lblRHS = New System.Windows.Forms.Label()
        Me.chkInUse = New System.Windows.Forms.CheckBox()
        Me.cmdLN = New System.Windows.Forms.Button()
        Me.cmdLOG = New System.Windows.Forms.Button()
        Me.cmdSQRT = New System.Windows.Forms.Button()
        Me.cmd7 = New System.Windows.Forms.Button()
        Me.cmdEXP = New System.Windows.Forms.Button()
        Me.cmd10X = New System.Windows.Forms.Button()
        Me.cmdX2 = New System.Windows.Forms.Button()
        Me.cmdABS = New System.Windows.Forms.Button()
        Me.cmdSNG = New System.Windows.Forms.Button()
        Me.cmd8 = New System.Windows.Forms.Button()
        Me.cmd9 = New System.Windows.Forms.Button()
        Me.cmd4 = New System.Windows.Forms.Button()
        Me.cmd5 = New System.Windows.Forms.Button()
        Me.cmd6 = New System.Windows.Forms.Button()
        Me.cmd1 = New System.Windows.Forms.Button()
        Me.cmd2 = New System.Windows.Forms.Button()
        Me.cmd3 = New System.Windows.Forms.Button()
        Me.cmd0 = New System.Windows.Forms.Button()
        Me.cmdDot = New System.Windows.Forms.Button()
        Me.cmdLeft = New System.Windows.Forms.Button()
        Me.cmdDivide = New System.Windows.Forms.Button()
        Me.cmdMultiply = New System.Windows.Forms.Button()
        Me.cmdMinus = New System.Windows.Forms.Button()
        Me.cmdPlus = New System.Windows.Forms.Button()
        Me.cmdRight = New System.Windows.Forms.Button()
        Me.cmdPower = New System.Windows.Forms.Button()
        Me.cmdGE = New System.Windows.Forms.Button()
        Me.cmdLE = New System.Windows.Forms.Button()
        Me.cmdGT = New System.Windows.Forms.Button()
        Me.cmdLT = New System.Windows.Forms.Button()
        Me.cmdEQ = New System.Windows.Forms.Button()
        Me.cmdNE = New System.Windows.Forms.Button()
        Me.cmdAND = New System.Windows.Forms.Button()
        Me.cmdOR = New System.Windows.Forms.Button()
        Me.cmdRight2 = New System.Windows.Forms.Button()
        Me.cmdLeft2 = New System.Windows.Forms.Button()
        Me.cmdEps = New System.Windows.Forms.Button()
        Me.cmdHF = New System.Windows.Forms.Button()
        Me.cmdX = New System.Windows.Forms.Button()
        Me.cmdMWC = New System.Windows.Forms.Button()
        Me.cmdV = New System.Windows.Forms.Button()
        Me.cmdUE = New System.Windows.Forms.Button()
        Me.cmdC = New System.Windows.Forms.Button()
        Me.cmdP = New System.Windows.Forms.Button()
        Me.cmdT = New System.Windows.Forms.Button()
        Me.cmdMF = New System.Windows.Forms.Button()
        Me.cmdSP = New System.Windows.Forms.Button()
        Me.cmdS = New System.Windows.Forms.Button()
        Me.cmdMW = New System.Windows.Forms.Button()
        Me.cmdRE = New System.Windows.Forms.Button()
        Me.cmdD = New System.Windows.Forms.Button()
        Me.cmdHTC = New System.Windows.Forms.Button()
        Me.cmdQ = New System.Windows.Forms.Button()
        Me.cmdF = New System.Windows.Forms.Button()
        Me.cmdST = New System.Windows.Forms.Button()
        Me.cmdMDV = New System.Windows.Forms.Button()
        Me.cmdAT = New System.Windows.Forms.Button()
        Me.cmdMD = New System.Windows.Forms.Button()
        Me.cmdStrp = New System.Windows.Forms.Button()
        Me.lstEquation = New System.Windows.Forms.ListBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.cmdCheck = New System.Windows.Forms.Button()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.pctRight = New System.Windows.Forms.PictureBox()
        Me.lblRHS2 = New System.Windows.Forms.Label()
        Me.cmdCalcC = New System.Windows.Forms.Button()
        Me.cmdCalc = New System.Windows.Forms.Button()
        Me.cmdLMTD = New System.Windows.Forms.Button()
        Me.cmdC2 = New System.Windows.Forms.Button()
        Me.cmdMF2 = New System.Windows.Forms.Button()
        Me.cmdTE = New System.Windows.Forms.Button()
        Me.lblLimits = New System.Windows.Forms.Label()
        Me.lblProperties = New System.Windows.Forms.Label()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdHTC2 = New System.Windows.Forms.Button()
        Me.lblModels = New System.Windows.Forms.Label()
        Me.lstEquation2 = New System.Windows.Forms.ListBox()
        Me.cmdDry = New System.Windows.Forms.Button()
        Me.cmdPS = New System.Windows.Forms.Button()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.cmdDown = New System.Windows.Forms.Button()
        Me.cmdUp = New System.Windows.Forms.Button()
        Me.cmdClip = New System.Windows.Forms.Button()
        Me.cmdMol = New System.Windows.Forms.Button()
        Me.cmdBest = New System.Windows.Forms.Button()
        Me.cmdStod = New System.Windows.Forms.Button()
        Me.cmdBest2 = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.pctRight, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.ToolStripSeparator3, Me.lblCancel, Me.cmdCancel, Me.Separator105, Me.lblUndo, Me.cmdUndo, Me.ToolStripSeparator4, Me.lblExcel, Me.cmdExcel, Me.ToolStripSeparator5, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(914, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 546)
        Me.ToolStrip1.TabIndex = 68
        Me.ToolStrip1.TabStop = True
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblOK.Size = New System.Drawing.Size(75, 14)
        Me.lblOK.Text = "OK"
        Me.lblOK.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdOK
        '
        Me.cmdOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 36)
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdOK.ToolTipText = "New"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(75, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Size = New System.Drawing.Size(75, 14)
        Me.lblCancel.Text = "Cancel"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cmdCancel
        '
        Me.cmdCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 36)
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdCancel.ToolTipText = "Exit"
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'lblUndo
        '
        Me.lblUndo.Name = "lblUndo"
        Me.lblUndo.Size = New System.Drawing.Size(75, 14)
        Me.lblUndo.Text = "Undo"
        '
        'cmdUndo
        '
        Me.cmdUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdUndo.Image = CType(resources.GetObject("cmdUndo.Image"), System.Drawing.Image)
        Me.cmdUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdUndo.Name = "cmdUndo"
        Me.cmdUndo.Size = New System.Drawing.Size(75, 36)
        Me.cmdUndo.ToolTipText = "Undo"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(75, 6)
        '
        'lblExcel
        '
        Me.lblExcel.Name = "lblExcel"
        Me.lblExcel.Size = New System.Drawing.Size(75, 14)
        Me.lblExcel.Text = "Excel"
        '
        'cmdExcel
        '
        Me.cmdExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(75, 36)
        Me.cmdExcel.ToolTipText = "Excel"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(75, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(75, 14)
        Me.lblHelp.Text = "Help"
        '
        'cmdHelp
        '
        Me.cmdHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(75, 36)
        Me.cmdHelp.ToolTipText = "Help"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(911, 23)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStandard
        '
        Me.lblStandard.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStandard.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStandard.Location = New System.Drawing.Point(0, 23)
        Me.lblStandard.Name = "lblStandard"
        Me.lblStandard.Size = New System.Drawing.Size(164, 13)
        Me.lblStandard.TabIndex = 0
        Me.lblStandard.Text = "Standard functions"
        Me.lblStandard.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLogical
        '
        Me.lblLogical.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLogical.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLogical.Location = New System.Drawing.Point(152, 23)
        Me.lblLogical.Name = "lblLogical"
        Me.lblLogical.Size = New System.Drawing.Size(118, 13)
        Me.lblLogical.TabIndex = 0
        Me.lblLogical.Text = "Logical operations"
        Me.lblLogical.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblIndependent
        '
        Me.lblIndependent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblIndependent.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblIndependent.Location = New System.Drawing.Point(256, 23)
        Me.lblIndependent.Name = "lblIndependent"
        Me.lblIndependent.Size = New System.Drawing.Size(400, 13)
        Me.lblIndependent.TabIndex = 0
        Me.lblIndependent.Text = "Independent variables"
        Me.lblIndependent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCalculated
        '
        Me.lblCalculated.AutoSize = True
        Me.lblCalculated.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCalculated.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCalculated.Location = New System.Drawing.Point(822, 186)
        Me.lblCalculated.Name = "lblCalculated"
        Me.lblCalculated.Size = New System.Drawing.Size(75, 13)
        Me.lblCalculated.TabIndex = 0
        Me.lblCalculated.Text = "Sensitivities"
        Me.lblCalculated.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblList
        '
        Me.lblList.AutoSize = True
        Me.lblList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblList.Location = New System.Drawing.Point(4, 275)
        Me.lblList.Name = "lblList"
        Me.lblList.Size = New System.Drawing.Size(63, 13)
        Me.lblList.TabIndex = 0
        Me.lblList.Text = "Equations"
        '
        'lblWorking
        '
        Me.lblWorking.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWorking.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblWorking.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblWorking.ForeColor = System.Drawing.Color.Blue
        Me.lblWorking.Location = New System.Drawing.Point(1, 246)
        Me.lblWorking.Name = "lblWorking"
        Me.lblWorking.Size = New System.Drawing.Size(910, 20)
        Me.lblWorking.TabIndex = 0
        Me.lblWorking.Text = "Working area"
        Me.lblWorking.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEquation
        '
        Me.lblEquation.AutoSize = True
        Me.lblEquation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblEquation.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblEquation.Location = New System.Drawing.Point(172, 275)
        Me.lblEquation.Name = "lblEquation"
        Me.lblEquation.Size = New System.Drawing.Size(57, 13)
        Me.lblEquation.TabIndex = 0
        Me.lblEquation.Text = "Equation"
        '
        'lblDesc
        '
        Me.lblDesc.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblDesc.AutoSize = True
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDesc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDesc.Location = New System.Drawing.Point(393, 275)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(71, 13)
        Me.lblDesc.TabIndex = 0
        Me.lblDesc.Text = "Description"
        '
        'lblUsed
        '
        Me.lblUsed.AutoSize = True
        Me.lblUsed.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUsed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblUsed.ForeColor = System.Drawing.Color.Red
        Me.lblUsed.Location = New System.Drawing.Point(385, 246)
        Me.lblUsed.Name = "lblUsed"
        Me.lblUsed.Size = New System.Drawing.Size(36, 13)
        Me.lblUsed.TabIndex = 0
        Me.lblUsed.Text = "Used"
        '
        'lblTest
        '
        Me.lblTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTest.AutoEllipsis = True
        Me.lblTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTest.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTest.Location = New System.Drawing.Point(828, 271)
        Me.lblTest.Name = "lblTest"
        Me.lblTest.Size = New System.Drawing.Size(83, 13)
        Me.lblTest.TabIndex = 0
        Me.lblTest.Text = "Checking"
        Me.lblTest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCode
        '
        Me.lblCode.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblCode.AutoSize = True
        Me.lblCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCode.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCode.Location = New System.Drawing.Point(258, 322)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(36, 13)
        Me.lblCode.TabIndex = 0
        Me.lblCode.Text = "Code"
        '
        'lblRHS
        '
        Me.lblRHS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRHS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRHS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblRHS.Location = New System.Drawing.Point(784, 322)
        Me.lblRHS.Name = "lblRHS"
        Me.lblRHS.Size = New System.Drawing.Size(121, 13)
        Me.lblRHS.TabIndex = 0
        Me.lblRHS.Text = "Result"
        Me.lblRHS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkInUse
        '
        Me.chkInUse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkInUse.AutoEllipsis = True
        Me.chkInUse.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkInUse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkInUse.ForeColor = System.Drawing.Color.Fuchsia
        Me.chkInUse.Location = New System.Drawing.Point(739, 249)
        Me.chkInUse.Name = "chkInUse"
        Me.chkInUse.Size = New System.Drawing.Size(172, 17)
        Me.chkInUse.TabIndex = 4
        Me.chkInUse.Text = "Use in model?"
        Me.chkInUse.UseVisualStyleBackColor = False
        '
        'cmdLN
        '
        Me.cmdLN.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdLN.Location = New System.Drawing.Point(3, 39)
        Me.cmdLN.Name = "cmdLN"
        Me.cmdLN.Size = New System.Drawing.Size(32, 32)
        Me.cmdLN.TabIndex = 8
        Me.cmdLN.Text = "ln"
        Me.cmdLN.UseVisualStyleBackColor = False
        '
        'cmdLOG
        '
        Me.cmdLOG.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdLOG.Location = New System.Drawing.Point(35, 39)
        Me.cmdLOG.Name = "cmdLOG"
        Me.cmdLOG.Size = New System.Drawing.Size(32, 32)
        Me.cmdLOG.TabIndex = 9
        Me.cmdLOG.Text = "log"
        Me.cmdLOG.UseVisualStyleBackColor = False
        '
        'cmdSQRT
        '
        Me.cmdSQRT.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdSQRT.Location = New System.Drawing.Point(67, 39)
        Me.cmdSQRT.Name = "cmdSQRT"
        Me.cmdSQRT.Size = New System.Drawing.Size(32, 32)
        Me.cmdSQRT.TabIndex = 10
        Me.cmdSQRT.Text = "sqr"
        Me.cmdSQRT.UseVisualStyleBackColor = False
        '
        'cmd7
        '
        Me.cmd7.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd7.Location = New System.Drawing.Point(3, 103)
        Me.cmd7.Name = "cmd7"
        Me.cmd7.Size = New System.Drawing.Size(32, 32)
        Me.cmd7.TabIndex = 30
        Me.cmd7.Text = "7"
        Me.cmd7.UseVisualStyleBackColor = False
        '
        'cmdEXP
        '
        Me.cmdEXP.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdEXP.Location = New System.Drawing.Point(3, 71)
        Me.cmdEXP.Name = "cmdEXP"
        Me.cmdEXP.Size = New System.Drawing.Size(32, 32)
        Me.cmdEXP.TabIndex = 11
        Me.cmdEXP.Text = "exp"
        Me.cmdEXP.UseVisualStyleBackColor = False
        '
        'cmd10X
        '
        Me.cmd10X.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmd10X.Location = New System.Drawing.Point(35, 71)
        Me.cmd10X.Name = "cmd10X"
        Me.cmd10X.Size = New System.Drawing.Size(32, 32)
        Me.cmd10X.TabIndex = 12
        Me.cmd10X.Text = "10^"
        Me.cmd10X.UseCompatibleTextRendering = True
        Me.cmd10X.UseVisualStyleBackColor = False
        '
        'cmdX2
        '
        Me.cmdX2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdX2.Location = New System.Drawing.Point(67, 71)
        Me.cmdX2.Name = "cmdX2"
        Me.cmdX2.Size = New System.Drawing.Size(32, 32)
        Me.cmdX2.TabIndex = 13
        Me.cmdX2.Text = "^2"
        Me.cmdX2.UseVisualStyleBackColor = False
        '
        'cmdABS
        '
        Me.cmdABS.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdABS.Location = New System.Drawing.Point(99, 71)
        Me.cmdABS.Name = "cmdABS"
        Me.cmdABS.Size = New System.Drawing.Size(32, 32)
        Me.cmdABS.TabIndex = 14
        Me.cmdABS.Text = "abs"
        Me.cmdABS.UseCompatibleTextRendering = True
        Me.cmdABS.UseVisualStyleBackColor = False
        '
        'cmdSNG
        '
        Me.cmdSNG.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdSNG.Location = New System.Drawing.Point(132, 71)
        Me.cmdSNG.Name = "cmdSNG"
        Me.cmdSNG.Size = New System.Drawing.Size(32, 32)
        Me.cmdSNG.TabIndex = 15
        Me.cmdSNG.Text = "sng"
        Me.cmdSNG.UseCompatibleTextRendering = True
        Me.cmdSNG.UseVisualStyleBackColor = False
        '
        'cmd8
        '
        Me.cmd8.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd8.Location = New System.Drawing.Point(35, 103)
        Me.cmd8.Name = "cmd8"
        Me.cmd8.Size = New System.Drawing.Size(32, 32)
        Me.cmd8.TabIndex = 31
        Me.cmd8.Text = "8"
        Me.cmd8.UseVisualStyleBackColor = False
        '
        'cmd9
        '
        Me.cmd9.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd9.Location = New System.Drawing.Point(67, 103)
        Me.cmd9.Name = "cmd9"
        Me.cmd9.Size = New System.Drawing.Size(32, 32)
        Me.cmd9.TabIndex = 32
        Me.cmd9.Text = "9"
        Me.cmd9.UseVisualStyleBackColor = False
        '
        'cmd4
        '
        Me.cmd4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd4.Location = New System.Drawing.Point(3, 135)
        Me.cmd4.Name = "cmd4"
        Me.cmd4.Size = New System.Drawing.Size(32, 32)
        Me.cmd4.TabIndex = 27
        Me.cmd4.Text = "4"
        Me.cmd4.UseVisualStyleBackColor = False
        '
        'cmd5
        '
        Me.cmd5.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd5.Location = New System.Drawing.Point(35, 135)
        Me.cmd5.Name = "cmd5"
        Me.cmd5.Size = New System.Drawing.Size(32, 32)
        Me.cmd5.TabIndex = 28
        Me.cmd5.Text = "5"
        Me.cmd5.UseVisualStyleBackColor = False
        '
        'cmd6
        '
        Me.cmd6.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd6.Location = New System.Drawing.Point(67, 135)
        Me.cmd6.Name = "cmd6"
        Me.cmd6.Size = New System.Drawing.Size(32, 32)
        Me.cmd6.TabIndex = 29
        Me.cmd6.Text = "6"
        Me.cmd6.UseVisualStyleBackColor = False
        '
        'cmd1
        '
        Me.cmd1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd1.Location = New System.Drawing.Point(3, 167)
        Me.cmd1.Name = "cmd1"
        Me.cmd1.Size = New System.Drawing.Size(32, 32)
        Me.cmd1.TabIndex = 24
        Me.cmd1.Text = "1"
        Me.cmd1.UseVisualStyleBackColor = False
        '
        'cmd2
        '
        Me.cmd2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd2.Location = New System.Drawing.Point(35, 167)
        Me.cmd2.Name = "cmd2"
        Me.cmd2.Size = New System.Drawing.Size(32, 32)
        Me.cmd2.TabIndex = 25
        Me.cmd2.Text = "2"
        Me.cmd2.UseVisualStyleBackColor = False
        '
        'cmd3
        '
        Me.cmd3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd3.Location = New System.Drawing.Point(67, 167)
        Me.cmd3.Name = "cmd3"
        Me.cmd3.Size = New System.Drawing.Size(32, 32)
        Me.cmd3.TabIndex = 26
        Me.cmd3.Text = "3"
        Me.cmd3.UseVisualStyleBackColor = False
        '
        'cmd0
        '
        Me.cmd0.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmd0.Location = New System.Drawing.Point(3, 199)
        Me.cmd0.Name = "cmd0"
        Me.cmd0.Size = New System.Drawing.Size(64, 32)
        Me.cmd0.TabIndex = 23
        Me.cmd0.Text = "0"
        Me.cmd0.UseVisualStyleBackColor = False
        '
        'cmdDot
        '
        Me.cmdDot.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdDot.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdDot.Location = New System.Drawing.Point(67, 199)
        Me.cmdDot.Name = "cmdDot"
        Me.cmdDot.Size = New System.Drawing.Size(32, 32)
        Me.cmdDot.TabIndex = 33
        Me.cmdDot.Text = "."
        Me.cmdDot.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDot.UseVisualStyleBackColor = False
        '
        'cmdLeft
        '
        Me.cmdLeft.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdLeft.Location = New System.Drawing.Point(99, 103)
        Me.cmdLeft.Name = "cmdLeft"
        Me.cmdLeft.Size = New System.Drawing.Size(32, 32)
        Me.cmdLeft.TabIndex = 16
        Me.cmdLeft.Text = "("
        Me.cmdLeft.UseVisualStyleBackColor = False
        '
        'cmdDivide
        '
        Me.cmdDivide.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdDivide.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdDivide.Location = New System.Drawing.Point(132, 167)
        Me.cmdDivide.Name = "cmdDivide"
        Me.cmdDivide.Size = New System.Drawing.Size(32, 32)
        Me.cmdDivide.TabIndex = 21
        Me.cmdDivide.Text = "/"
        Me.cmdDivide.UseVisualStyleBackColor = False
        '
        'cmdMultiply
        '
        Me.cmdMultiply.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMultiply.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdMultiply.Location = New System.Drawing.Point(99, 167)
        Me.cmdMultiply.Name = "cmdMultiply"
        Me.cmdMultiply.Size = New System.Drawing.Size(32, 32)
        Me.cmdMultiply.TabIndex = 20
        Me.cmdMultiply.Text = "*"
        Me.cmdMultiply.UseVisualStyleBackColor = False
        '
        'cmdMinus
        '
        Me.cmdMinus.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMinus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdMinus.Location = New System.Drawing.Point(132, 135)
        Me.cmdMinus.Name = "cmdMinus"
        Me.cmdMinus.Size = New System.Drawing.Size(32, 32)
        Me.cmdMinus.TabIndex = 19
        Me.cmdMinus.Text = "-"
        Me.cmdMinus.UseVisualStyleBackColor = False
        '
        'cmdPlus
        '
        Me.cmdPlus.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPlus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdPlus.Location = New System.Drawing.Point(99, 135)
        Me.cmdPlus.Name = "cmdPlus"
        Me.cmdPlus.Size = New System.Drawing.Size(32, 32)
        Me.cmdPlus.TabIndex = 18
        Me.cmdPlus.Text = "+"
        Me.cmdPlus.UseVisualStyleBackColor = False
        '
        'cmdRight
        '
        Me.cmdRight.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdRight.Location = New System.Drawing.Point(132, 103)
        Me.cmdRight.Name = "cmdRight"
        Me.cmdRight.Size = New System.Drawing.Size(32, 32)
        Me.cmdRight.TabIndex = 17
        Me.cmdRight.Text = ")"
        Me.cmdRight.UseVisualStyleBackColor = False
        '
        'cmdPower
        '
        Me.cmdPower.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPower.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdPower.Location = New System.Drawing.Point(99, 199)
        Me.cmdPower.Name = "cmdPower"
        Me.cmdPower.Size = New System.Drawing.Size(32, 32)
        Me.cmdPower.TabIndex = 22
        Me.cmdPower.Text = "^"
        Me.cmdPower.UseVisualStyleBackColor = False
        '
        'cmdGE
        '
        Me.cmdGE.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdGE.Location = New System.Drawing.Point(210, 167)
        Me.cmdGE.Name = "cmdGE"
        Me.cmdGE.Size = New System.Drawing.Size(35, 32)
        Me.cmdGE.TabIndex = 41
        Me.cmdGE.Text = ".GE."
        Me.cmdGE.UseCompatibleTextRendering = True
        Me.cmdGE.UseVisualStyleBackColor = False
        '
        'cmdLE
        '
        Me.cmdLE.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdLE.Location = New System.Drawing.Point(175, 167)
        Me.cmdLE.Name = "cmdLE"
        Me.cmdLE.Size = New System.Drawing.Size(35, 32)
        Me.cmdLE.TabIndex = 40
        Me.cmdLE.Text = ".LE."
        Me.cmdLE.UseCompatibleTextRendering = True
        Me.cmdLE.UseVisualStyleBackColor = False
        '
        'cmdGT
        '
        Me.cmdGT.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdGT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdGT.Location = New System.Drawing.Point(210, 135)
        Me.cmdGT.Name = "cmdGT"
        Me.cmdGT.Size = New System.Drawing.Size(35, 32)
        Me.cmdGT.TabIndex = 39
        Me.cmdGT.Text = ".GT."
        Me.cmdGT.UseCompatibleTextRendering = True
        Me.cmdGT.UseVisualStyleBackColor = False
        '
        'cmdLT
        '
        Me.cmdLT.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdLT.Location = New System.Drawing.Point(175, 135)
        Me.cmdLT.Name = "cmdLT"
        Me.cmdLT.Size = New System.Drawing.Size(35, 32)
        Me.cmdLT.TabIndex = 38
        Me.cmdLT.Text = ".LT."
        Me.cmdLT.UseCompatibleTextRendering = True
        Me.cmdLT.UseVisualStyleBackColor = False
        '
        'cmdEQ
        '
        Me.cmdEQ.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdEQ.Location = New System.Drawing.Point(210, 199)
        Me.cmdEQ.Name = "cmdEQ"
        Me.cmdEQ.Size = New System.Drawing.Size(35, 32)
        Me.cmdEQ.TabIndex = 43
        Me.cmdEQ.Text = ".EQ."
        Me.cmdEQ.UseCompatibleTextRendering = True
        Me.cmdEQ.UseVisualStyleBackColor = False
        '
        'cmdNE
        '
        Me.cmdNE.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdNE.Location = New System.Drawing.Point(175, 199)
        Me.cmdNE.Name = "cmdNE"
        Me.cmdNE.Size = New System.Drawing.Size(35, 32)
        Me.cmdNE.TabIndex = 42
        Me.cmdNE.Text = ".NE."
        Me.cmdNE.UseCompatibleTextRendering = True
        Me.cmdNE.UseVisualStyleBackColor = False
        '
        'cmdAND
        '
        Me.cmdAND.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdAND.Location = New System.Drawing.Point(175, 71)
        Me.cmdAND.Name = "cmdAND"
        Me.cmdAND.Size = New System.Drawing.Size(70, 32)
        Me.cmdAND.TabIndex = 36
        Me.cmdAND.Text = ".AND."
        Me.cmdAND.UseVisualStyleBackColor = False
        '
        'cmdOR
        '
        Me.cmdOR.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOR.Location = New System.Drawing.Point(175, 103)
        Me.cmdOR.Name = "cmdOR"
        Me.cmdOR.Size = New System.Drawing.Size(70, 32)
        Me.cmdOR.TabIndex = 37
        Me.cmdOR.Text = ".OR."
        Me.cmdOR.UseVisualStyleBackColor = False
        '
        'cmdRight2
        '
        Me.cmdRight2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdRight2.Location = New System.Drawing.Point(210, 39)
        Me.cmdRight2.Name = "cmdRight2"
        Me.cmdRight2.Size = New System.Drawing.Size(35, 32)
        Me.cmdRight2.TabIndex = 35
        Me.cmdRight2.Text = "}"
        Me.cmdRight2.UseVisualStyleBackColor = False
        '
        'cmdLeft2
        '
        Me.cmdLeft2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdLeft2.Location = New System.Drawing.Point(175, 39)
        Me.cmdLeft2.Name = "cmdLeft2"
        Me.cmdLeft2.Size = New System.Drawing.Size(35, 32)
        Me.cmdLeft2.TabIndex = 34
        Me.cmdLeft2.Text = "{"
        Me.cmdLeft2.UseVisualStyleBackColor = False
        '
        'cmdEps
        '
        Me.cmdEps.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdEps.Location = New System.Drawing.Point(497, 39)
        Me.cmdEps.Name = "cmdEps"
        Me.cmdEps.Size = New System.Drawing.Size(80, 32)
        Me.cmdEps.TabIndex = 51
        Me.cmdEps.Text = "Roughness"
        Me.cmdEps.UseCompatibleTextRendering = True
        Me.cmdEps.UseVisualStyleBackColor = False
        '
        'cmdHF
        '
        Me.cmdHF.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdHF.Location = New System.Drawing.Point(417, 39)
        Me.cmdHF.Name = "cmdHF"
        Me.cmdHF.Size = New System.Drawing.Size(80, 32)
        Me.cmdHF.TabIndex = 50
        Me.cmdHF.Text = "Heat flow"
        Me.cmdHF.UseCompatibleTextRendering = True
        Me.cmdHF.UseVisualStyleBackColor = False
        '
        'cmdX
        '
        Me.cmdX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdX.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdX.Location = New System.Drawing.Point(417, 71)
        Me.cmdX.Name = "cmdX"
        Me.cmdX.Size = New System.Drawing.Size(80, 32)
        Me.cmdX.TabIndex = 49
        Me.cmdX.Text = "Wetness"
        Me.cmdX.UseCompatibleTextRendering = True
        Me.cmdX.UseVisualStyleBackColor = False
        '
        'cmdMWC
        '
        Me.cmdMWC.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdMWC.Location = New System.Drawing.Point(577, 119)
        Me.cmdMWC.Name = "cmdMWC"
        Me.cmdMWC.Size = New System.Drawing.Size(80, 32)
        Me.cmdMWC.TabIndex = 48
        Me.cmdMWC.Text = "Molar weight"
        Me.cmdMWC.UseCompatibleTextRendering = True
        Me.cmdMWC.UseVisualStyleBackColor = False
        '
        'cmdV
        '
        Me.cmdV.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdV.Location = New System.Drawing.Point(497, 71)
        Me.cmdV.Name = "cmdV"
        Me.cmdV.Size = New System.Drawing.Size(80, 32)
        Me.cmdV.TabIndex = 52
        Me.cmdV.Text = "Auxiliary"
        Me.cmdV.UseCompatibleTextRendering = True
        Me.cmdV.UseVisualStyleBackColor = False
        '
        'cmdUE
        '
        Me.cmdUE.BackColor = System.Drawing.Color.White
        Me.cmdUE.Location = New System.Drawing.Point(657, 186)
        Me.cmdUE.Name = "cmdUE"
        Me.cmdUE.Size = New System.Drawing.Size(80, 32)
        Me.cmdUE.TabIndex = 53
        Me.cmdUE.Text = "Code of UDE"
        Me.cmdUE.UseCompatibleTextRendering = True
        Me.cmdUE.UseVisualStyleBackColor = False
        Me.cmdUE.Visible = False
        '
        'cmdC
        '
        Me.cmdC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdC.Location = New System.Drawing.Point(337, 39)
        Me.cmdC.Name = "cmdC"
        Me.cmdC.Size = New System.Drawing.Size(80, 32)
        Me.cmdC.TabIndex = 46
        Me.cmdC.Text = "Concentration"
        Me.cmdC.UseCompatibleTextRendering = True
        Me.cmdC.UseVisualStyleBackColor = False
        '
        'cmdP
        '
        Me.cmdP.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdP.Location = New System.Drawing.Point(337, 71)
        Me.cmdP.Name = "cmdP"
        Me.cmdP.Size = New System.Drawing.Size(80, 32)
        Me.cmdP.TabIndex = 47
        Me.cmdP.Text = "Pressure"
        Me.cmdP.UseCompatibleTextRendering = True
        Me.cmdP.UseVisualStyleBackColor = False
        '
        'cmdT
        '
        Me.cmdT.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdT.Location = New System.Drawing.Point(257, 71)
        Me.cmdT.Name = "cmdT"
        Me.cmdT.Size = New System.Drawing.Size(80, 32)
        Me.cmdT.TabIndex = 45
        Me.cmdT.Text = "Temperature"
        Me.cmdT.UseCompatibleTextRendering = True
        Me.cmdT.UseVisualStyleBackColor = False
        '
        'cmdMF
        '
        Me.cmdMF.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMF.Location = New System.Drawing.Point(257, 39)
        Me.cmdMF.Name = "cmdMF"
        Me.cmdMF.Size = New System.Drawing.Size(80, 32)
        Me.cmdMF.TabIndex = 44
        Me.cmdMF.Text = "Mass flow"
        Me.cmdMF.UseCompatibleTextRendering = True
        Me.cmdMF.UseVisualStyleBackColor = False
        '
        'cmdSP
        '
        Me.cmdSP.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdSP.Location = New System.Drawing.Point(577, 151)
        Me.cmdSP.Name = "cmdSP"
        Me.cmdSP.Size = New System.Drawing.Size(80, 32)
        Me.cmdSP.TabIndex = 64
        Me.cmdSP.Text = "Sat.steam - pres."
        Me.cmdSP.UseCompatibleTextRendering = True
        Me.cmdSP.UseVisualStyleBackColor = False
        '
        'cmdS
        '
        Me.cmdS.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdS.Location = New System.Drawing.Point(417, 119)
        Me.cmdS.Name = "cmdS"
        Me.cmdS.Size = New System.Drawing.Size(80, 32)
        Me.cmdS.TabIndex = 63
        Me.cmdS.Text = "Stream: entropy"
        Me.cmdS.UseCompatibleTextRendering = True
        Me.cmdS.UseVisualStyleBackColor = False
        '
        'cmdMW
        '
        Me.cmdMW.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdMW.Location = New System.Drawing.Point(497, 119)
        Me.cmdMW.Name = "cmdMW"
        Me.cmdMW.Size = New System.Drawing.Size(80, 32)
        Me.cmdMW.TabIndex = 60
        Me.cmdMW.Text = "Stream: molar weight"
        Me.cmdMW.UseCompatibleTextRendering = True
        Me.cmdMW.UseVisualStyleBackColor = False
        '
        'cmdRE
        '
        Me.cmdRE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRE.Location = New System.Drawing.Point(577, 39)
        Me.cmdRE.Name = "cmdRE"
        Me.cmdRE.Size = New System.Drawing.Size(80, 32)
        Me.cmdRE.TabIndex = 66
        Me.cmdRE.Text = "Reaction extent"
        Me.cmdRE.UseCompatibleTextRendering = True
        Me.cmdRE.UseVisualStyleBackColor = False
        '
        'cmdD
        '
        Me.cmdD.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdD.Location = New System.Drawing.Point(337, 119)
        Me.cmdD.Name = "cmdD"
        Me.cmdD.Size = New System.Drawing.Size(80, 32)
        Me.cmdD.TabIndex = 57
        Me.cmdD.Text = "Stream: density"
        Me.cmdD.UseCompatibleTextRendering = True
        Me.cmdD.UseVisualStyleBackColor = False
        '
        'cmdHTC
        '
        Me.cmdHTC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdHTC.Location = New System.Drawing.Point(741, 199)
        Me.cmdHTC.Name = "cmdHTC"
        Me.cmdHTC.Size = New System.Drawing.Size(80, 32)
        Me.cmdHTC.TabIndex = 58
        Me.cmdHTC.Text = "Exchanger: Heat transfer"
        Me.cmdHTC.UseCompatibleTextRendering = True
        Me.cmdHTC.UseVisualStyleBackColor = False
        '
        'cmdQ
        '
        Me.cmdQ.BackColor = System.Drawing.Color.White
        Me.cmdQ.Location = New System.Drawing.Point(560, 173)
        Me.cmdQ.Name = "cmdQ"
        Me.cmdQ.Size = New System.Drawing.Size(80, 32)
        Me.cmdQ.TabIndex = 55
        Me.cmdQ.Text = "Exchanger: Heat duty"
        Me.cmdQ.UseCompatibleTextRendering = True
        Me.cmdQ.UseVisualStyleBackColor = False
        Me.cmdQ.Visible = False
        '
        'cmdF
        '
        Me.cmdF.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdF.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdF.Location = New System.Drawing.Point(257, 119)
        Me.cmdF.Name = "cmdF"
        Me.cmdF.Size = New System.Drawing.Size(80, 32)
        Me.cmdF.TabIndex = 54
        Me.cmdF.Text = "Stream: enthalpy"
        Me.cmdF.UseCompatibleTextRendering = True
        Me.cmdF.UseVisualStyleBackColor = False
        '
        'cmdST
        '
        Me.cmdST.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdST.Location = New System.Drawing.Point(657, 119)
        Me.cmdST.Name = "cmdST"
        Me.cmdST.Size = New System.Drawing.Size(80, 32)
        Me.cmdST.TabIndex = 61
        Me.cmdST.Text = "Sat.steam - temp."
        Me.cmdST.UseCompatibleTextRendering = True
        Me.cmdST.UseVisualStyleBackColor = False
        '
        'cmdMDV
        '
        Me.cmdMDV.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdMDV.Location = New System.Drawing.Point(417, 151)
        Me.cmdMDV.Name = "cmdMDV"
        Me.cmdMDV.Size = New System.Drawing.Size(80, 32)
        Me.cmdMDV.TabIndex = 62
        Me.cmdMDV.Text = "Viscosity table"
        Me.cmdMDV.UseCompatibleTextRendering = True
        Me.cmdMDV.UseVisualStyleBackColor = False
        '
        'cmdAT
        '
        Me.cmdAT.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdAT.Location = New System.Drawing.Point(497, 151)
        Me.cmdAT.Name = "cmdAT"
        Me.cmdAT.Size = New System.Drawing.Size(80, 32)
        Me.cmdAT.TabIndex = 65
        Me.cmdAT.Text = "Auxiliaries table"
        Me.cmdAT.UseCompatibleTextRendering = True
        Me.cmdAT.UseVisualStyleBackColor = False
        '
        'cmdMD
        '
        Me.cmdMD.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdMD.Location = New System.Drawing.Point(337, 151)
        Me.cmdMD.Name = "cmdMD"
        Me.cmdMD.Size = New System.Drawing.Size(80, 32)
        Me.cmdMD.TabIndex = 59
        Me.cmdMD.Text = "Density table"
        Me.cmdMD.UseCompatibleTextRendering = True
        Me.cmdMD.UseVisualStyleBackColor = False
        '
        'cmdStrp
        '
        Me.cmdStrp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdStrp.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdStrp.Location = New System.Drawing.Point(257, 151)
        Me.cmdStrp.Name = "cmdStrp"
        Me.cmdStrp.Size = New System.Drawing.Size(80, 32)
        Me.cmdStrp.TabIndex = 56
        Me.cmdStrp.Text = "Strapping table"
        Me.cmdStrp.UseCompatibleTextRendering = True
        Me.cmdStrp.UseVisualStyleBackColor = False
        '
        'lstEquation
        '
        Me.lstEquation.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstEquation.FormattingEnabled = True
        Me.lstEquation.ItemHeight = 16
        Me.lstEquation.Location = New System.Drawing.Point(4, 293)
        Me.lstEquation.Name = "lstEquation"
        Me.lstEquation.Size = New System.Drawing.Size(128, 228)
        Me.lstEquation.TabIndex = 69
        '
        'txtName
        '
        Me.txtName.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtName.Location = New System.Drawing.Point(258, 291)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(128, 22)
        Me.txtName.TabIndex = 1
        '
        'txtDesc
        '
        Me.txtDesc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtDesc.Location = New System.Drawing.Point(478, 291)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(343, 22)
        Me.txtDesc.TabIndex = 2
        '
        'cmdCheck
        '
        Me.cmdCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCheck.Image = CType(resources.GetObject("cmdCheck.Image"), System.Drawing.Image)
        Me.cmdCheck.Location = New System.Drawing.Point(828, 287)
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(27, 26)
        Me.cmdCheck.TabIndex = 5
        Me.cmdCheck.UseVisualStyleBackColor = False
        '
        'txtCode
        '
        Me.txtCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.txtCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode.Location = New System.Drawing.Point(258, 338)
        Me.txtCode.Multiline = True
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(481, 191)
        Me.txtCode.TabIndex = 3
        '
        'pctRight
        '
        Me.pctRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctRight.BackColor = System.Drawing.Color.White
        Me.pctRight.Location = New System.Drawing.Point(828, 338)
        Me.pctRight.Name = "pctRight"
        Me.pctRight.Size = New System.Drawing.Size(73, 191)
        Me.pctRight.TabIndex = 101
        Me.pctRight.TabStop = False
        '
        'lblRHS2
        '
        Me.lblRHS2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblRHS2.AutoSize = True
        Me.lblRHS2.BackColor = System.Drawing.Color.White
        Me.lblRHS2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRHS2.Location = New System.Drawing.Point(770, 420)
        Me.lblRHS2.Name = "lblRHS2"
        Me.lblRHS2.Size = New System.Drawing.Size(27, 16)
        Me.lblRHS2.TabIndex = 0
        Me.lblRHS2.Text = "= 0"
        '
        'cmdCalcC
        '
        Me.cmdCalcC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalcC.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCalcC.Image = CType(resources.GetObject("cmdCalcC.Image"), System.Drawing.Image)
        Me.cmdCalcC.Location = New System.Drawing.Point(878, 287)
        Me.cmdCalcC.Name = "cmdCalcC"
        Me.cmdCalcC.Size = New System.Drawing.Size(27, 26)
        Me.cmdCalcC.TabIndex = 7
        Me.cmdCalcC.UseVisualStyleBackColor = False
        '
        'cmdCalc
        '
        Me.cmdCalc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalc.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCalc.Image = CType(resources.GetObject("cmdCalc.Image"), System.Drawing.Image)
        Me.cmdCalc.Location = New System.Drawing.Point(855, 287)
        Me.cmdCalc.Name = "cmdCalc"
        Me.cmdCalc.Size = New System.Drawing.Size(27, 26)
        Me.cmdCalc.TabIndex = 6
        Me.cmdCalc.UseVisualStyleBackColor = False
        '
        'cmdLMTD
        '
        Me.cmdLMTD.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdLMTD.Location = New System.Drawing.Point(657, 199)
        Me.cmdLMTD.Name = "cmdLMTD"
        Me.cmdLMTD.Size = New System.Drawing.Size(80, 32)
        Me.cmdLMTD.TabIndex = 67
        Me.cmdLMTD.Text = "LMTD"
        Me.cmdLMTD.UseCompatibleTextRendering = True
        Me.cmdLMTD.UseVisualStyleBackColor = False
        '
        'cmdC2
        '
        Me.cmdC2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdC2.Location = New System.Drawing.Point(735, 71)
        Me.cmdC2.Name = "cmdC2"
        Me.cmdC2.Size = New System.Drawing.Size(80, 32)
        Me.cmdC2.TabIndex = 103
        Me.cmdC2.Text = "Concentration >= 0"
        Me.cmdC2.UseCompatibleTextRendering = True
        Me.cmdC2.UseVisualStyleBackColor = False
        '
        'cmdMF2
        '
        Me.cmdMF2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdMF2.Location = New System.Drawing.Point(735, 39)
        Me.cmdMF2.Name = "cmdMF2"
        Me.cmdMF2.Size = New System.Drawing.Size(80, 32)
        Me.cmdMF2.TabIndex = 102
        Me.cmdMF2.Text = "Mass flow >= 0"
        Me.cmdMF2.UseCompatibleTextRendering = True
        Me.cmdMF2.UseVisualStyleBackColor = False
        '
        'cmdTE
        '
        Me.cmdTE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdTE.Location = New System.Drawing.Point(497, 199)
        Me.cmdTE.Name = "cmdTE"
        Me.cmdTE.Size = New System.Drawing.Size(80, 32)
        Me.cmdTE.TabIndex = 104
        Me.cmdTE.Text = "Turbine efficiency"
        Me.cmdTE.UseCompatibleTextRendering = True
        Me.cmdTE.UseVisualStyleBackColor = False
        '
        'lblLimits
        '
        Me.lblLimits.AutoSize = True
        Me.lblLimits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLimits.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblLimits.Location = New System.Drawing.Point(735, 23)
        Me.lblLimits.Name = "lblLimits"
        Me.lblLimits.Size = New System.Drawing.Size(66, 13)
        Me.lblLimits.TabIndex = 105
        Me.lblLimits.Text = "Constrains"
        Me.lblLimits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProperties
        '
        Me.lblProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblProperties.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblProperties.Location = New System.Drawing.Point(258, 103)
        Me.lblProperties.Name = "lblProperties"
        Me.lblProperties.Size = New System.Drawing.Size(399, 13)
        Me.lblProperties.TabIndex = 106
        Me.lblProperties.Text = "Physical properties"
        Me.lblProperties.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.Location = New System.Drawing.Point(304, 338)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(31, 31)
        Me.cmdDelete.TabIndex = 108
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(304, 291)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(31, 31)
        Me.cmdAdd.TabIndex = 107
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdHTC2
        '
        Me.cmdHTC2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdHTC2.Location = New System.Drawing.Point(417, 199)
        Me.cmdHTC2.Name = "cmdHTC2"
        Me.cmdHTC2.Size = New System.Drawing.Size(80, 32)
        Me.cmdHTC2.TabIndex = 109
        Me.cmdHTC2.Text = "Heat nodes: Heat transfer"
        Me.cmdHTC2.UseCompatibleTextRendering = True
        Me.cmdHTC2.UseVisualStyleBackColor = False
        '
        'lblModels
        '
        Me.lblModels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblModels.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblModels.Location = New System.Drawing.Point(337, 186)
        Me.lblModels.Name = "lblModels"
        Me.lblModels.Size = New System.Drawing.Size(240, 13)
        Me.lblModels.TabIndex = 110
        Me.lblModels.Text = "Models"
        Me.lblModels.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lstEquation2
        '
        Me.lstEquation2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstEquation2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstEquation2.FormattingEnabled = True
        Me.lstEquation2.ItemHeight = 16
        Me.lstEquation2.Location = New System.Drawing.Point(4, 526)
        Me.lstEquation2.Name = "lstEquation2"
        Me.lstEquation2.Size = New System.Drawing.Size(128, 20)
        Me.lstEquation2.TabIndex = 111
        Me.lstEquation2.Visible = False
        '
        'cmdDry
        '
        Me.cmdDry.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdDry.Location = New System.Drawing.Point(259, 199)
        Me.cmdDry.Name = "cmdDry"
        Me.cmdDry.Size = New System.Drawing.Size(80, 32)
        Me.cmdDry.TabIndex = 112
        Me.cmdDry.Text = "Component: Mol(dry)"
        Me.cmdDry.UseCompatibleTextRendering = True
        Me.cmdDry.UseVisualStyleBackColor = False
        '
        'cmdPS
        '
        Me.cmdPS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdPS.Location = New System.Drawing.Point(825, 199)
        Me.cmdPS.Name = "cmdPS"
        Me.cmdPS.Size = New System.Drawing.Size(80, 32)
        Me.cmdPS.TabIndex = 113
        Me.cmdPS.Text = "Parametric sensitivity"
        Me.cmdPS.UseCompatibleTextRendering = True
        Me.cmdPS.UseVisualStyleBackColor = False
        '
        'cmdInfo
        '
        Me.cmdInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInfo.BackColor = System.Drawing.Color.White
        Me.cmdInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfo.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdInfo.Location = New System.Drawing.Point(303, 490)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(31, 31)
        Me.cmdInfo.TabIndex = 119
        Me.cmdInfo.Text = "?"
        Me.cmdInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'cmdDown
        '
        Me.cmdDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDown.BackColor = System.Drawing.Color.White
        Me.cmdDown.Image = CType(resources.GetObject("cmdDown.Image"), System.Drawing.Image)
        Me.cmdDown.Location = New System.Drawing.Point(304, 420)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(31, 31)
        Me.cmdDown.TabIndex = 172
        Me.cmdDown.UseVisualStyleBackColor = False
        '
        'cmdUp
        '
        Me.cmdUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUp.BackColor = System.Drawing.Color.White
        Me.cmdUp.Image = CType(resources.GetObject("cmdUp.Image"), System.Drawing.Image)
        Me.cmdUp.Location = New System.Drawing.Point(304, 388)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(31, 31)
        Me.cmdUp.TabIndex = 171
        Me.cmdUp.UseVisualStyleBackColor = False
        '
        'cmdClip
        '
        Me.cmdClip.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClip.BackColor = System.Drawing.Color.White
        Me.cmdClip.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdClip.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdClip.Image = CType(resources.GetObject("cmdClip.Image"), System.Drawing.Image)
        Me.cmdClip.Location = New System.Drawing.Point(267, 420)
        Me.cmdClip.Name = "cmdClip"
        Me.cmdClip.Size = New System.Drawing.Size(31, 31)
        Me.cmdClip.TabIndex = 173
        Me.cmdClip.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdClip.UseVisualStyleBackColor = False
        '
        'cmdMol
        '
        Me.cmdMol.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMol.Location = New System.Drawing.Point(337, 199)
        Me.cmdMol.Name = "cmdMol"
        Me.cmdMol.Size = New System.Drawing.Size(80, 32)
        Me.cmdMol.TabIndex = 174
        Me.cmdMol.Text = "Component: Mol"
        Me.cmdMol.UseCompatibleTextRendering = True
        Me.cmdMol.UseVisualStyleBackColor = False
        '
        'cmdBest
        '
        Me.cmdBest.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdBest.Location = New System.Drawing.Point(657, 39)
        Me.cmdBest.Name = "cmdBest"
        Me.cmdBest.Size = New System.Drawing.Size(80, 32)
        Me.cmdBest.TabIndex = 175
        Me.cmdBest.Text = "Averaging of variables"
        Me.cmdBest.UseCompatibleTextRendering = True
        Me.cmdBest.UseVisualStyleBackColor = False
        '
        'cmdStod
        '
        Me.cmdStod.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdStod.Location = New System.Drawing.Point(577, 199)
        Me.cmdStod.Name = "cmdStod"
        Me.cmdStod.Size = New System.Drawing.Size(80, 32)
        Me.cmdStod.TabIndex = 176
        Me.cmdStod.Text = "Stodola equation"
        Me.cmdStod.UseCompatibleTextRendering = True
        Me.cmdStod.UseVisualStyleBackColor = False
        '
        'cmdBest2
        '
        Me.cmdBest2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdBest2.Location = New System.Drawing.Point(657, 71)
        Me.cmdBest2.Name = "cmdBest2"
        Me.cmdBest2.Size = New System.Drawing.Size(80, 32)
        Me.cmdBest2.TabIndex = 177
        Me.cmdBest2.Text = "Multiple meters"
        Me.cmdBest2.UseCompatibleTextRendering = True
        Me.cmdBest2.UseVisualStyleBackColor = False
        '
        'frmUDE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(988, 543)
        Me.Controls.Add(Me.cmdBest2)
        Me.Controls.Add(Me.cmdStod)
        Me.Controls.Add(Me.cmdBest)
        Me.Controls.Add(Me.cmdMol)
        Me.Controls.Add(Me.cmdClip)
        Me.Controls.Add(Me.cmdDown)
        Me.Controls.Add(Me.cmdUp)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.cmdPS)
        Me.Controls.Add(Me.cmdDry)
        Me.Controls.Add(Me.lstEquation2)
        Me.Controls.Add(Me.lblModels)
        Me.Controls.Add(Me.cmdHTC2)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.lblProperties)
        Me.Controls.Add(Me.lblLimits)
        Me.Controls.Add(Me.cmdTE)
        Me.Controls.Add(Me.cmdC2)
        Me.Controls.Add(Me.cmdMF2)
        Me.Controls.Add(Me.cmdLMTD)
        Me.Controls.Add(Me.cmdCalc)
        Me.Controls.Add(Me.cmdCalcC)
        Me.Controls.Add(Me.lblRHS2)
        Me.Controls.Add(Me.pctRight)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.cmdCheck)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lstEquation)
        Me.Controls.Add(Me.cmdMDV)
        Me.Controls.Add(Me.cmdAT)
        Me.Controls.Add(Me.cmdMD)
        Me.Controls.Add(Me.cmdStrp)
        Me.Controls.Add(Me.cmdST)
        Me.Controls.Add(Me.cmdSP)
        Me.Controls.Add(Me.cmdS)
        Me.Controls.Add(Me.cmdMW)
        Me.Controls.Add(Me.cmdRE)
        Me.Controls.Add(Me.cmdD)
        Me.Controls.Add(Me.cmdHTC)
        Me.Controls.Add(Me.cmdQ)
        Me.Controls.Add(Me.cmdF)
        Me.Controls.Add(Me.cmdEps)
        Me.Controls.Add(Me.cmdHF)
        Me.Controls.Add(Me.cmdX)
        Me.Controls.Add(Me.cmdMWC)
        Me.Controls.Add(Me.cmdV)
        Me.Controls.Add(Me.cmdUE)
        Me.Controls.Add(Me.cmdC)
        Me.Controls.Add(Me.cmdP)
        Me.Controls.Add(Me.cmdT)
        Me.Controls.Add(Me.cmdMF)
        Me.Controls.Add(Me.cmdGE)
        Me.Controls.Add(Me.cmdLE)
        Me.Controls.Add(Me.cmdGT)
        Me.Controls.Add(Me.cmdLT)
        Me.Controls.Add(Me.cmdEQ)
        Me.Controls.Add(Me.cmdNE)
        Me.Controls.Add(Me.cmdAND)
        Me.Controls.Add(Me.cmdOR)
        Me.Controls.Add(Me.cmdRight2)
        Me.Controls.Add(Me.cmdLeft2)
        Me.Controls.Add(Me.cmdPower)
        Me.Controls.Add(Me.cmdRight)
        Me.Controls.Add(Me.cmdPlus)
        Me.Controls.Add(Me.cmdMinus)
        Me.Controls.Add(Me.cmdMultiply)
        Me.Controls.Add(Me.cmdDivide)
        Me.Controls.Add(Me.cmdLeft)
        Me.Controls.Add(Me.cmdDot)
        Me.Controls.Add(Me.cmd0)
        Me.Controls.Add(Me.cmd3)
        Me.Controls.Add(Me.cmd2)
        Me.Controls.Add(Me.cmd1)
        Me.Controls.Add(Me.cmd6)
        Me.Controls.Add(Me.cmd5)
        Me.Controls.Add(Me.cmd4)
        Me.Controls.Add(Me.cmd9)
        Me.Controls.Add(Me.cmd8)
        Me.Controls.Add(Me.cmdSNG)
        Me.Controls.Add(Me.cmdABS)
        Me.Controls.Add(Me.cmdX2)
        Me.Controls.Add(Me.cmd10X)
        Me.Controls.Add(Me.cmdEXP)
        Me.Controls.Add(Me.cmd7)
        Me.Controls.Add(Me.cmdSQRT)
        Me.Controls.Add(Me.cmdLOG)
        Me.Controls.Add(Me.cmdLN)
        Me.Controls.Add(Me.chkInUse)
        Me.Controls.Add(Me.lblRHS)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.lblTest)
        Me.Controls.Add(Me.lblUsed)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.lblEquation)
        Me.Controls.Add(Me.lblWorking)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.lblCalculated)
        Me.Controls.Add(Me.lblIndependent)
        Me.Controls.Add(Me.lblLogical)
        Me.Controls.Add(Me.lblStandard)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmUDE"
        Me.ShowInTaskbar = False
        Me.Text = "User-defined equations"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.pctRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
