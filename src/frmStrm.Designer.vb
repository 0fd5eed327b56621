Namespace Torlafen.Net
Partial Class frmStrm
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle doit être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStrm))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdImports = New System.Windows.Forms.ToolStripButton()
        Me.sepImports = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdExports = New System.Windows.Forms.ToolStripButton()
        Me.sepExports = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdInfo = New System.Windows.Forms.ToolStripButton()
        Me.sepInfo = New System.Windows.Forms.ToolStripSeparator()
        Me.fraSort = New System.Windows.Forms.GroupBox()
        Me.cboStrmType = New System.Windows.Forms.ComboBox()
        Me.chkDepend = New System.Windows.Forms.CheckBox()
        Me.fraDens = New System.Windows.Forms.GroupBox()
        Me.optDens1 = New System.Windows.Forms.RadioButton()
        Me.optDens0 = New System.Windows.Forms.RadioButton()
        Me.cmdDens1 = New System.Windows.Forms.Button()
        Me.txtDens1 = New System.Windows.Forms.TextBox()
        Me.cmdDens0 = New System.Windows.Forms.Button()
        Me.txtDens0 = New System.Windows.Forms.TextBox()
        Me.chkDens = New System.Windows.Forms.CheckBox()
        Me.fraVisc = New System.Windows.Forms.GroupBox()
        Me.optVisc1 = New System.Windows.Forms.RadioButton()
        Me.optVisc0 = New System.Windows.Forms.RadioButton()
        Me.cmdVisc1 = New System.Windows.Forms.Button()
        Me.txtVisc1 = New System.Windows.Forms.TextBox()
        Me.cmdVisc0 = New System.Windows.Forms.Button()
        Me.txtVisc0 = New System.Windows.Forms.TextBox()
        Me.chkVisc = New System.Windows.Forms.CheckBox()
        Me.lblStrmName = New System.Windows.Forms.Label()
        Me.lblIntoNode1 = New System.Windows.Forms.Label()
        Me.lblIntoNode = New System.Windows.Forms.Label()
        Me.lblFromNode1 = New System.Windows.Forms.Label()
        Me.lblFromNode = New System.Windows.Forms.Label()
        Me.lblStrmName1 = New System.Windows.Forms.Label()
        Me.lblMVal = New System.Windows.Forms.Label()
        Me.lblMVal1 = New System.Windows.Forms.Label()
        Me.cboMBase = New System.Windows.Forms.ComboBox()
        Me.cboCBase = New System.Windows.Forms.ComboBox()
        Me.lblCVal = New System.Windows.Forms.Label()
        Me.lblCVal1 = New System.Windows.Forms.Label()
        Me.grdRate = New System.Windows.Forms.DataGridView()
        Me.lblMCalc1 = New System.Windows.Forms.Label()
        Me.lblMCalc2 = New System.Windows.Forms.Label()
        Me.lblMaster = New System.Windows.Forms.Label()
        Me.cmdMaster = New System.Windows.Forms.Button()
        Me.grdConc = New System.Windows.Forms.DataGridView()
        Me.lblPipe = New System.Windows.Forms.Label()
        Me.chkReduct = New System.Windows.Forms.CheckBox()
        Me.lblPump = New System.Windows.Forms.Label()
        Me.lblPump1 = New System.Windows.Forms.Label()
        Me.chkSteam = New System.Windows.Forms.CheckBox()
        Me.chkComment = New System.Windows.Forms.CheckBox()
        Me.chkWater = New System.Windows.Forms.CheckBox()
        Me.chkDiam = New System.Windows.Forms.CheckBox()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblWater = New System.Windows.Forms.Label()
        Me.txtWater = New System.Windows.Forms.TextBox()
        Me.cmdWater = New System.Windows.Forms.Button()
        Me.grdPipe = New System.Windows.Forms.DataGridView()
        Me.grdPump = New System.Windows.Forms.DataGridView()
        Me.fraModel = New System.Windows.Forms.GroupBox()
        Me.lblModel3 = New System.Windows.Forms.Label()
        Me.cmdModel3 = New System.Windows.Forms.Button()
        Me.txtModel3 = New System.Windows.Forms.TextBox()
        Me.lblModel2 = New System.Windows.Forms.Label()
        Me.cmdModel2 = New System.Windows.Forms.Button()
        Me.txtModel2 = New System.Windows.Forms.TextBox()
        Me.lblModel1 = New System.Windows.Forms.Label()
        Me.cmdModel1 = New System.Windows.Forms.Button()
        Me.txtModel1 = New System.Windows.Forms.TextBox()
        Me.lblModel0 = New System.Windows.Forms.Label()
        Me.cmdModel0 = New System.Windows.Forms.Button()
        Me.txtModel0 = New System.Windows.Forms.TextBox()
        Me.chkModel = New System.Windows.Forms.CheckBox()
        Me.txtDiam = New System.Windows.Forms.TextBox()
        Me.lblDiam = New System.Windows.Forms.Label()
        Me.lblDiam1 = New System.Windows.Forms.Label()
        Me.lblCSum2 = New System.Windows.Forms.Label()
        Me.lblCSum1 = New System.Windows.Forms.Label()
        Me.lblMCalc3 = New System.Windows.Forms.Label()
        Me.lblPump2 = New System.Windows.Forms.Label()
        Me.lblPump3 = New System.Windows.Forms.Label()
        Me.lblPostproc = New System.Windows.Forms.Label()
        Me.lblMixture = New System.Windows.Forms.Label()
        Me.cboMixture = New System.Windows.Forms.ComboBox()
        Me.ToolStrip1.SuspendLayout()
        Me.fraSort.SuspendLayout()
        Me.fraDens.SuspendLayout()
        Me.fraVisc.SuspendLayout()
        CType(Me.grdRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdConc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdPipe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdPump, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraModel.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.sepOK, Me.cmdCancel, Me.sepCancel, Me.cmdImports, Me.sepImports, Me.cmdExports, Me.sepExports, Me.cmdHelp, Me.sepHelp, Me.cmdInfo, Me.sepInfo})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(802, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(85, 485)
        Me.ToolStrip1.TabIndex = 21
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = False
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(83, 50)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepOK
        '
        Me.sepOK.Name = "sepOK"
        Me.sepOK.Size = New System.Drawing.Size(83, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = False
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(83, 50)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(83, 6)
        '
        'cmdImports
        '
        Me.cmdImports.AutoSize = False
        Me.cmdImports.Image = CType(resources.GetObject("cmdImports.Image"), System.Drawing.Image)
        Me.cmdImports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdImports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdImports.Name = "cmdImports"
        Me.cmdImports.Size = New System.Drawing.Size(83, 50)
        Me.cmdImports.Text = "Imports"
        Me.cmdImports.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdImports.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepImports
        '
        Me.sepImports.Name = "sepImports"
        Me.sepImports.Size = New System.Drawing.Size(83, 6)
        '
        'cmdExports
        '
        Me.cmdExports.AutoSize = False
        Me.cmdExports.Image = CType(resources.GetObject("cmdExports.Image"), System.Drawing.Image)
        Me.cmdExports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExports.Name = "cmdExports"
        Me.cmdExports.Size = New System.Drawing.Size(83, 50)
        Me.cmdExports.Text = "Exports"
        Me.cmdExports.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdExports.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepExports
        '
        Me.sepExports.Name = "sepExports"
        Me.sepExports.Size = New System.Drawing.Size(83, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.AutoSize = False
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(83, 50)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(83, 6)
        '
        'cmdInfo
        '
        Me.cmdInfo.AutoSize = False
        Me.cmdInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cmdInfo.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(83, 50)
        Me.cmdInfo.Text = "i"
        Me.cmdInfo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdInfo.ToolTipText = "Where used?"
        '
        'sepInfo
        '
        Me.sepInfo.Name = "sepInfo"
        Me.sepInfo.Size = New System.Drawing.Size(83, 6)
        '
        'fraSort
        '
        Me.fraSort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSort.BackColor = System.Drawing.SystemColors.Info
        Me.fraSort.Controls.Add(Me.cboStrmType)
        Me.fraSort.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.fraSort.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraSort.Location = New System.Drawing.Point(673, 5)
        Me.fraSort.Name = "fraSort"
        Me.fraSort.Padding = New System.Windows.Forms.Padding(3, 1, 1, 3)
        Me.fraSort.Size = New System.Drawing.Size(116, 51)
        Me.fraSort.TabIndex = 41
        Me.fraSort.TabStop = False
        Me.fraSort.Text = "Sort of stream"
        '
        'cboStrmType
        '
        Me.cboStrmType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStrmType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboStrmType.FormattingEnabled = True
        Me.cboStrmType.Location = New System.Drawing.Point(8, 19)
        Me.cboStrmType.Name = "cboStrmType"
        Me.cboStrmType.Size = New System.Drawing.Size(102, 21)
        Me.cboStrmType.TabIndex = 0
        '
        'chkDepend
        '
        Me.chkDepend.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkDepend.Location = New System.Drawing.Point(520, 3)
        Me.chkDepend.Name = "chkDepend"
        Me.chkDepend.Size = New System.Drawing.Size(148, 20)
        Me.chkDepend.TabIndex = 3
        Me.chkDepend.Text = "Dependent stream"
        Me.chkDepend.UseVisualStyleBackColor = True
        '
        'fraDens
        '
        Me.fraDens.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDens.BackColor = System.Drawing.Color.LightYellow
        Me.fraDens.Controls.Add(Me.optDens1)
        Me.fraDens.Controls.Add(Me.optDens0)
        Me.fraDens.Controls.Add(Me.cmdDens1)
        Me.fraDens.Controls.Add(Me.txtDens1)
        Me.fraDens.Controls.Add(Me.cmdDens0)
        Me.fraDens.Controls.Add(Me.txtDens0)
        Me.fraDens.Controls.Add(Me.chkDens)
        Me.fraDens.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.fraDens.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraDens.Location = New System.Drawing.Point(521, 339)
        Me.fraDens.Name = "fraDens"
        Me.fraDens.Padding = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.fraDens.Size = New System.Drawing.Size(163, 60)
        Me.fraDens.TabIndex = 43
        Me.fraDens.TabStop = False
        '
        'optDens1
        '
        Me.optDens1.AutoSize = True
        Me.optDens1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optDens1.Location = New System.Drawing.Point(6, 36)
        Me.optDens1.Name = "optDens1"
        Me.optDens1.Size = New System.Drawing.Size(67, 17)
        Me.optDens1.TabIndex = 95
        Me.optDens1.TabStop = True
        Me.optDens1.Text = "Equation"
        Me.optDens1.UseVisualStyleBackColor = True
        '
        'optDens0
        '
        Me.optDens0.AutoSize = True
        Me.optDens0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optDens0.Location = New System.Drawing.Point(6, 19)
        Me.optDens0.Name = "optDens0"
        Me.optDens0.Size = New System.Drawing.Size(63, 17)
        Me.optDens0.TabIndex = 94
        Me.optDens0.TabStop = True
        Me.optDens0.Text = "Variable"
        Me.optDens0.UseVisualStyleBackColor = True
        '
        'cmdDens1
        '
        Me.cmdDens1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDens1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdDens1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdDens1.Image = CType(resources.GetObject("cmdDens1.Image"), System.Drawing.Image)
        Me.cmdDens1.Location = New System.Drawing.Point(137, 38)
        Me.cmdDens1.Name = "cmdDens1"
        Me.cmdDens1.Size = New System.Drawing.Size(20, 16)
        Me.cmdDens1.TabIndex = 93
        Me.cmdDens1.UseVisualStyleBackColor = False
        '
        'txtDens1
        '
        Me.txtDens1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDens1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtDens1.Location = New System.Drawing.Point(75, 36)
        Me.txtDens1.Name = "txtDens1"
        Me.txtDens1.Size = New System.Drawing.Size(83, 20)
        Me.txtDens1.TabIndex = 92
        '
        'cmdDens0
        '
        Me.cmdDens0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDens0.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdDens0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdDens0.Image = CType(resources.GetObject("cmdDens0.Image"), System.Drawing.Image)
        Me.cmdDens0.Location = New System.Drawing.Point(137, 19)
        Me.cmdDens0.Name = "cmdDens0"
        Me.cmdDens0.Size = New System.Drawing.Size(20, 16)
        Me.cmdDens0.TabIndex = 90
        Me.cmdDens0.UseVisualStyleBackColor = False
        '
        'txtDens0
        '
        Me.txtDens0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDens0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtDens0.Location = New System.Drawing.Point(75, 17)
        Me.txtDens0.Name = "txtDens0"
        Me.txtDens0.Size = New System.Drawing.Size(83, 20)
        Me.txtDens0.TabIndex = 89
        '
        'chkDens
        '
        Me.chkDens.AutoSize = True
        Me.chkDens.Location = New System.Drawing.Point(6, 0)
        Me.chkDens.Name = "chkDens"
        Me.chkDens.Size = New System.Drawing.Size(93, 20)
        Me.chkDens.TabIndex = 5
        Me.chkDens.Text = "Set density"
        Me.chkDens.UseVisualStyleBackColor = True
        '
        'fraVisc
        '
        Me.fraVisc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVisc.BackColor = System.Drawing.Color.LightYellow
        Me.fraVisc.Controls.Add(Me.optVisc1)
        Me.fraVisc.Controls.Add(Me.optVisc0)
        Me.fraVisc.Controls.Add(Me.cmdVisc1)
        Me.fraVisc.Controls.Add(Me.txtVisc1)
        Me.fraVisc.Controls.Add(Me.cmdVisc0)
        Me.fraVisc.Controls.Add(Me.txtVisc0)
        Me.fraVisc.Controls.Add(Me.chkVisc)
        Me.fraVisc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.fraVisc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraVisc.Location = New System.Drawing.Point(707, 375)
        Me.fraVisc.Name = "fraVisc"
        Me.fraVisc.Padding = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.fraVisc.Size = New System.Drawing.Size(163, 60)
        Me.fraVisc.TabIndex = 43
        Me.fraVisc.TabStop = False
        '
        'optVisc1
        '
        Me.optVisc1.AutoSize = True
        Me.optVisc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optVisc1.Location = New System.Drawing.Point(6, 36)
        Me.optVisc1.Name = "optVisc1"
        Me.optVisc1.Size = New System.Drawing.Size(67, 17)
        Me.optVisc1.TabIndex = 97
        Me.optVisc1.TabStop = True
        Me.optVisc1.Text = "Equation"
        Me.optVisc1.UseVisualStyleBackColor = True
        '
        'optVisc0
        '
        Me.optVisc0.AutoSize = True
        Me.optVisc0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optVisc0.Location = New System.Drawing.Point(6, 19)
        Me.optVisc0.Name = "optVisc0"
        Me.optVisc0.Size = New System.Drawing.Size(63, 17)
        Me.optVisc0.TabIndex = 96
        Me.optVisc0.TabStop = True
        Me.optVisc0.Text = "Variable"
        Me.optVisc0.UseVisualStyleBackColor = True
        '
        'cmdVisc1
        '
        Me.cmdVisc1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVisc1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdVisc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdVisc1.Image = CType(resources.GetObject("cmdVisc1.Image"), System.Drawing.Image)
        Me.cmdVisc1.Location = New System.Drawing.Point(137, 38)
        Me.cmdVisc1.Name = "cmdVisc1"
        Me.cmdVisc1.Size = New System.Drawing.Size(20, 16)
        Me.cmdVisc1.TabIndex = 93
        Me.cmdVisc1.UseVisualStyleBackColor = False
        '
        'txtVisc1
        '
        Me.txtVisc1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtVisc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtVisc1.Location = New System.Drawing.Point(75, 36)
        Me.txtVisc1.Name = "txtVisc1"
        Me.txtVisc1.Size = New System.Drawing.Size(83, 20)
        Me.txtVisc1.TabIndex = 92
        '
        'cmdVisc0
        '
        Me.cmdVisc0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVisc0.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdVisc0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdVisc0.Image = CType(resources.GetObject("cmdVisc0.Image"), System.Drawing.Image)
        Me.cmdVisc0.Location = New System.Drawing.Point(137, 19)
        Me.cmdVisc0.Name = "cmdVisc0"
        Me.cmdVisc0.Size = New System.Drawing.Size(20, 16)
        Me.cmdVisc0.TabIndex = 90
        Me.cmdVisc0.UseVisualStyleBackColor = False
        '
        'txtVisc0
        '
        Me.txtVisc0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtVisc0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtVisc0.Location = New System.Drawing.Point(75, 17)
        Me.txtVisc0.Name = "txtVisc0"
        Me.txtVisc0.Size = New System.Drawing.Size(82, 20)
        Me.txtVisc0.TabIndex = 89
        '
        'chkVisc
        '
        Me.chkVisc.AutoSize = True
        Me.chkVisc.Location = New System.Drawing.Point(6, 0)
        Me.chkVisc.Name = "chkVisc"
        Me.chkVisc.Size = New System.Drawing.Size(102, 20)
        Me.chkVisc.TabIndex = 5
        Me.chkVisc.Text = "Set viscosity"
        Me.chkVisc.UseVisualStyleBackColor = True
        '
        'lblStrmName
        '
        Me.lblStrmName.AutoSize = True
        Me.lblStrmName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStrmName.Location = New System.Drawing.Point(2, 6)
        Me.lblStrmName.Name = "lblStrmName"
        Me.lblStrmName.Size = New System.Drawing.Size(57, 16)
        Me.lblStrmName.TabIndex = 44
        Me.lblStrmName.Text = "Stream"
        '
        'lblIntoNode1
        '
        Me.lblIntoNode1.AutoSize = True
        Me.lblIntoNode1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblIntoNode1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblIntoNode1.Location = New System.Drawing.Point(76, 39)
        Me.lblIntoNode1.Name = "lblIntoNode1"
        Me.lblIntoNode1.Size = New System.Drawing.Size(51, 15)
        Me.lblIntoNode1.TabIndex = 45
        Me.lblIntoNode1.Text = "Label1"
        '
        'lblIntoNode
        '
        Me.lblIntoNode.AutoSize = True
        Me.lblIntoNode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblIntoNode.Location = New System.Drawing.Point(21, 39)
        Me.lblIntoNode.Name = "lblIntoNode"
        Me.lblIntoNode.Size = New System.Drawing.Size(29, 16)
        Me.lblIntoNode.TabIndex = 46
        Me.lblIntoNode.Text = "Into"
        '
        'lblFromNode1
        '
        Me.lblFromNode1.AutoSize = True
        Me.lblFromNode1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFromNode1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblFromNode1.Location = New System.Drawing.Point(76, 23)
        Me.lblFromNode1.Name = "lblFromNode1"
        Me.lblFromNode1.Size = New System.Drawing.Size(51, 15)
        Me.lblFromNode1.TabIndex = 47
        Me.lblFromNode1.Text = "Label1"
        '
        'lblFromNode
        '
        Me.lblFromNode.AutoSize = True
        Me.lblFromNode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFromNode.Location = New System.Drawing.Point(21, 23)
        Me.lblFromNode.Name = "lblFromNode"
        Me.lblFromNode.Size = New System.Drawing.Size(39, 16)
        Me.lblFromNode.TabIndex = 48
        Me.lblFromNode.Text = "From"
        '
        'lblStrmName1
        '
        Me.lblStrmName1.AutoSize = True
        Me.lblStrmName1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStrmName1.ForeColor = System.Drawing.Color.Blue
        Me.lblStrmName1.Location = New System.Drawing.Point(65, 6)
        Me.lblStrmName1.Name = "lblStrmName1"
        Me.lblStrmName1.Size = New System.Drawing.Size(23, 16)
        Me.lblStrmName1.TabIndex = 49
        Me.lblStrmName1.Text = "ID"
        '
        'lblMVal
        '
        Me.lblMVal.AutoSize = True
        Me.lblMVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMVal.Location = New System.Drawing.Point(2, 57)
        Me.lblMVal.Name = "lblMVal"
        Me.lblMVal.Size = New System.Drawing.Size(59, 16)
        Me.lblMVal.TabIndex = 51
        Me.lblMVal.Text = "Flowrate"
        '
        'lblMVal1
        '
        Me.lblMVal1.AutoSize = True
        Me.lblMVal1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMVal1.Location = New System.Drawing.Point(199, 57)
        Me.lblMVal1.Name = "lblMVal1"
        Me.lblMVal1.Size = New System.Drawing.Size(31, 16)
        Me.lblMVal1.TabIndex = 50
        Me.lblMVal1.Text = "Unit"
        '
        'cboMBase
        '
        Me.cboMBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMBase.FormattingEnabled = True
        Me.cboMBase.Location = New System.Drawing.Point(106, 54)
        Me.cboMBase.Name = "cboMBase"
        Me.cboMBase.Size = New System.Drawing.Size(87, 21)
        Me.cboMBase.TabIndex = 52
        '
        'cboCBase
        '
        Me.cboCBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCBase.FormattingEnabled = True
        Me.cboCBase.Location = New System.Drawing.Point(106, 128)
        Me.cboCBase.Name = "cboCBase"
        Me.cboCBase.Size = New System.Drawing.Size(87, 21)
        Me.cboCBase.TabIndex = 55
        '
        'lblCVal
        '
        Me.lblCVal.AutoSize = True
        Me.lblCVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCVal.Location = New System.Drawing.Point(2, 131)
        Me.lblCVal.Name = "lblCVal"
        Me.lblCVal.Size = New System.Drawing.Size(84, 16)
        Me.lblCVal.TabIndex = 54
        Me.lblCVal.Text = "Components"
        '
        'lblCVal1
        '
        Me.lblCVal1.AutoSize = True
        Me.lblCVal1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCVal1.Location = New System.Drawing.Point(199, 131)
        Me.lblCVal1.Name = "lblCVal1"
        Me.lblCVal1.Size = New System.Drawing.Size(31, 16)
        Me.lblCVal1.TabIndex = 53
        Me.lblCVal1.Text = "Unit"
        '
        'grdRate
        '
        Me.grdRate.AllowUserToAddRows = False
        Me.grdRate.AllowUserToDeleteRows = False
        Me.grdRate.AllowUserToResizeColumns = False
        Me.grdRate.AllowUserToResizeRows = False
        Me.grdRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdRate.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRate.Location = New System.Drawing.Point(5, 78)
        Me.grdRate.MultiSelect = False
        Me.grdRate.Name = "grdRate"
        Me.grdRate.RowHeadersVisible = False
        Me.grdRate.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdRate.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdRate.Size = New System.Drawing.Size(794, 40)
        Me.grdRate.TabIndex = 56
        '
        'lblMCalc1
        '
        Me.lblMCalc1.AutoSize = True
        Me.lblMCalc1.Location = New System.Drawing.Point(250, 62)
        Me.lblMCalc1.Name = "lblMCalc1"
        Me.lblMCalc1.Size = New System.Drawing.Size(57, 13)
        Me.lblMCalc1.TabIndex = 57
        Me.lblMCalc1.Text = "Calculated"
        '
        'lblMCalc2
        '
        Me.lblMCalc2.AutoSize = True
        Me.lblMCalc2.ForeColor = System.Drawing.Color.Red
        Me.lblMCalc2.Location = New System.Drawing.Point(313, 62)
        Me.lblMCalc2.Name = "lblMCalc2"
        Me.lblMCalc2.Size = New System.Drawing.Size(34, 13)
        Me.lblMCalc2.TabIndex = 58
        Me.lblMCalc2.Text = "Value"
        '
        'lblMaster
        '
        Me.lblMaster.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMaster.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblMaster.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMaster.Location = New System.Drawing.Point(520, 23)
        Me.lblMaster.Name = "lblMaster"
        Me.lblMaster.Size = New System.Drawing.Size(148, 21)
        Me.lblMaster.TabIndex = 59
        '
        'cmdMaster
        '
        Me.cmdMaster.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMaster.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMaster.Image = CType(resources.GetObject("cmdMaster.Image"), System.Drawing.Image)
        Me.cmdMaster.Location = New System.Drawing.Point(645, 23)
        Me.cmdMaster.Name = "cmdMaster"
        Me.cmdMaster.Size = New System.Drawing.Size(21, 19)
        Me.cmdMaster.TabIndex = 60
        Me.cmdMaster.UseVisualStyleBackColor = False
        '
        'grdConc
        '
        Me.grdConc.AllowUserToAddRows = False
        Me.grdConc.AllowUserToDeleteRows = False
        Me.grdConc.AllowUserToResizeColumns = False
        Me.grdConc.AllowUserToResizeRows = False
        Me.grdConc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdConc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdConc.Location = New System.Drawing.Point(5, 152)
        Me.grdConc.MultiSelect = False
        Me.grdConc.Name = "grdConc"
        Me.grdConc.RowHeadersVisible = False
        Me.grdConc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdConc.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdConc.Size = New System.Drawing.Size(794, 51)
        Me.grdConc.TabIndex = 61
        '
        'lblPipe
        '
        Me.lblPipe.AutoSize = True
        Me.lblPipe.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPipe.Location = New System.Drawing.Point(2, 215)
        Me.lblPipe.Name = "lblPipe"
        Me.lblPipe.Size = New System.Drawing.Size(36, 16)
        Me.lblPipe.TabIndex = 62
        Me.lblPipe.Text = "Pipe"
        '
        'chkReduct
        '
        Me.chkReduct.AutoSize = True
        Me.chkReduct.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkReduct.Location = New System.Drawing.Point(289, 211)
        Me.chkReduct.Name = "chkReduct"
        Me.chkReduct.Size = New System.Drawing.Size(88, 20)
        Me.chkReduct.TabIndex = 63
        Me.chkReduct.Text = "Reduction"
        Me.chkReduct.UseVisualStyleBackColor = True
        '
        'lblPump
        '
        Me.lblPump.AutoSize = True
        Me.lblPump.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPump.Location = New System.Drawing.Point(2, 273)
        Me.lblPump.Name = "lblPump"
        Me.lblPump.Size = New System.Drawing.Size(43, 16)
        Me.lblPump.TabIndex = 64
        Me.lblPump.Text = "Pump"
        '
        'lblPump1
        '
        Me.lblPump1.AutoSize = True
        Me.lblPump1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPump1.Location = New System.Drawing.Point(103, 272)
        Me.lblPump1.Name = "lblPump1"
        Me.lblPump1.Size = New System.Drawing.Size(164, 16)
        Me.lblPump1.TabIndex = 65
        Me.lblPump1.Text = "P = a + b.V + c.V^2 + d.V^3"
        '
        'chkSteam
        '
        Me.chkSteam.AutoSize = True
        Me.chkSteam.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkSteam.Location = New System.Drawing.Point(24, 357)
        Me.chkSteam.Name = "chkSteam"
        Me.chkSteam.Size = New System.Drawing.Size(66, 20)
        Me.chkSteam.TabIndex = 66
        Me.chkSteam.Text = "Steam"
        Me.chkSteam.UseVisualStyleBackColor = True
        '
        'chkComment
        '
        Me.chkComment.AutoSize = True
        Me.chkComment.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkComment.Location = New System.Drawing.Point(5, 424)
        Me.chkComment.Name = "chkComment"
        Me.chkComment.Size = New System.Drawing.Size(158, 20)
        Me.chkComment.TabIndex = 67
        Me.chkComment.Text = "Add comment on data"
        Me.chkComment.UseVisualStyleBackColor = True
        '
        'chkWater
        '
        Me.chkWater.AutoSize = True
        Me.chkWater.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkWater.Location = New System.Drawing.Point(5, 339)
        Me.chkWater.Name = "chkWater"
        Me.chkWater.Size = New System.Drawing.Size(63, 20)
        Me.chkWater.TabIndex = 68
        Me.chkWater.Text = "Water"
        Me.chkWater.UseVisualStyleBackColor = True
        '
        'chkDiam
        '
        Me.chkDiam.AutoSize = True
        Me.chkDiam.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkDiam.Location = New System.Drawing.Point(5, 379)
        Me.chkDiam.Name = "chkDiam"
        Me.chkDiam.Size = New System.Drawing.Size(133, 20)
        Me.chkDiam.TabIndex = 69
        Me.chkDiam.Text = "Set pipe diameter"
        Me.chkDiam.UseVisualStyleBackColor = True
        '
        'txtComment
        '
        Me.txtComment.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtComment.Location = New System.Drawing.Point(5, 445)
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(679, 22)
        Me.txtComment.TabIndex = 71
        '
        'lblWater
        '
        Me.lblWater.AutoSize = True
        Me.lblWater.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblWater.Location = New System.Drawing.Point(199, 336)
        Me.lblWater.Name = "lblWater"
        Me.lblWater.Size = New System.Drawing.Size(35, 16)
        Me.lblWater.TabIndex = 72
        Me.lblWater.Text = "% wt"
        '
        'txtWater
        '
        Me.txtWater.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtWater.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtWater.Location = New System.Drawing.Point(202, 352)
        Me.txtWater.Name = "txtWater"
        Me.txtWater.Size = New System.Drawing.Size(102, 22)
        Me.txtWater.TabIndex = 79
        '
        'cmdWater
        '
        Me.cmdWater.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdWater.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdWater.Image = CType(resources.GetObject("cmdWater.Image"), System.Drawing.Image)
        Me.cmdWater.Location = New System.Drawing.Point(304, 352)
        Me.cmdWater.Name = "cmdWater"
        Me.cmdWater.Size = New System.Drawing.Size(20, 20)
        Me.cmdWater.TabIndex = 82
        Me.cmdWater.UseVisualStyleBackColor = False
        '
        'grdPipe
        '
        Me.grdPipe.AllowUserToAddRows = False
        Me.grdPipe.AllowUserToDeleteRows = False
        Me.grdPipe.AllowUserToResizeColumns = False
        Me.grdPipe.AllowUserToResizeRows = False
        Me.grdPipe.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdPipe.Location = New System.Drawing.Point(5, 231)
        Me.grdPipe.MultiSelect = False
        Me.grdPipe.Name = "grdPipe"
        Me.grdPipe.RowHeadersVisible = False
        Me.grdPipe.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.grdPipe.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdPipe.Size = New System.Drawing.Size(505, 38)
        Me.grdPipe.TabIndex = 83
        '
        'grdPump
        '
        Me.grdPump.AllowUserToAddRows = False
        Me.grdPump.AllowUserToDeleteRows = False
        Me.grdPump.AllowUserToResizeColumns = False
        Me.grdPump.AllowUserToResizeRows = False
        Me.grdPump.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdPump.Location = New System.Drawing.Point(4, 293)
        Me.grdPump.MultiSelect = False
        Me.grdPump.Name = "grdPump"
        Me.grdPump.RowHeadersVisible = False
        Me.grdPump.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.grdPump.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdPump.Size = New System.Drawing.Size(506, 40)
        Me.grdPump.TabIndex = 84
        '
        'fraModel
        '
        Me.fraModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraModel.BackColor = System.Drawing.Color.LightYellow
        Me.fraModel.Controls.Add(Me.lblModel3)
        Me.fraModel.Controls.Add(Me.cmdModel3)
        Me.fraModel.Controls.Add(Me.txtModel3)
        Me.fraModel.Controls.Add(Me.lblModel2)
        Me.fraModel.Controls.Add(Me.cmdModel2)
        Me.fraModel.Controls.Add(Me.txtModel2)
        Me.fraModel.Controls.Add(Me.lblModel1)
        Me.fraModel.Controls.Add(Me.cmdModel1)
        Me.fraModel.Controls.Add(Me.txtModel1)
        Me.fraModel.Controls.Add(Me.lblModel0)
        Me.fraModel.Controls.Add(Me.cmdModel0)
        Me.fraModel.Controls.Add(Me.txtModel0)
        Me.fraModel.Controls.Add(Me.chkModel)
        Me.fraModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.fraModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraModel.Location = New System.Drawing.Point(632, 215)
        Me.fraModel.Name = "fraModel"
        Me.fraModel.Padding = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.fraModel.Size = New System.Drawing.Size(163, 100)
        Me.fraModel.TabIndex = 85
        Me.fraModel.TabStop = False
        '
        'lblModel3
        '
        Me.lblModel3.AutoSize = True
        Me.lblModel3.Location = New System.Drawing.Point(5, 79)
        Me.lblModel3.Name = "lblModel3"
        Me.lblModel3.Size = New System.Drawing.Size(42, 16)
        Me.lblModel3.TabIndex = 94
        Me.lblModel3.Text = "Wetn."
        '
        'cmdModel3
        '
        Me.cmdModel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdModel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdModel3.Image = CType(resources.GetObject("cmdModel3.Image"), System.Drawing.Image)
        Me.cmdModel3.Location = New System.Drawing.Point(137, 78)
        Me.cmdModel3.Name = "cmdModel3"
        Me.cmdModel3.Size = New System.Drawing.Size(20, 16)
        Me.cmdModel3.TabIndex = 93
        Me.cmdModel3.UseVisualStyleBackColor = False
        '
        'txtModel3
        '
        Me.txtModel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtModel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtModel3.Location = New System.Drawing.Point(75, 76)
        Me.txtModel3.Name = "txtModel3"
        Me.txtModel3.Size = New System.Drawing.Size(83, 20)
        Me.txtModel3.TabIndex = 92
        '
        'lblModel2
        '
        Me.lblModel2.AutoSize = True
        Me.lblModel2.Location = New System.Drawing.Point(6, 60)
        Me.lblModel2.Name = "lblModel2"
        Me.lblModel2.Size = New System.Drawing.Size(46, 16)
        Me.lblModel2.TabIndex = 91
        Me.lblModel2.Text = "Press."
        '
        'cmdModel2
        '
        Me.cmdModel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdModel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdModel2.Image = CType(resources.GetObject("cmdModel2.Image"), System.Drawing.Image)
        Me.cmdModel2.Location = New System.Drawing.Point(137, 59)
        Me.cmdModel2.Name = "cmdModel2"
        Me.cmdModel2.Size = New System.Drawing.Size(20, 16)
        Me.cmdModel2.TabIndex = 90
        Me.cmdModel2.UseVisualStyleBackColor = False
        '
        'txtModel2
        '
        Me.txtModel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtModel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtModel2.Location = New System.Drawing.Point(75, 57)
        Me.txtModel2.Name = "txtModel2"
        Me.txtModel2.Size = New System.Drawing.Size(83, 20)
        Me.txtModel2.TabIndex = 89
        '
        'lblModel1
        '
        Me.lblModel1.AutoSize = True
        Me.lblModel1.Location = New System.Drawing.Point(5, 42)
        Me.lblModel1.Name = "lblModel1"
        Me.lblModel1.Size = New System.Drawing.Size(47, 16)
        Me.lblModel1.TabIndex = 88
        Me.lblModel1.Text = "Temp."
        '
        'cmdModel1
        '
        Me.cmdModel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdModel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdModel1.Image = CType(resources.GetObject("cmdModel1.Image"), System.Drawing.Image)
        Me.cmdModel1.Location = New System.Drawing.Point(137, 40)
        Me.cmdModel1.Name = "cmdModel1"
        Me.cmdModel1.Size = New System.Drawing.Size(20, 16)
        Me.cmdModel1.TabIndex = 87
        Me.cmdModel1.UseVisualStyleBackColor = False
        '
        'txtModel1
        '
        Me.txtModel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtModel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtModel1.Location = New System.Drawing.Point(75, 38)
        Me.txtModel1.Name = "txtModel1"
        Me.txtModel1.Size = New System.Drawing.Size(83, 20)
        Me.txtModel1.TabIndex = 86
        '
        'lblModel0
        '
        Me.lblModel0.AutoSize = True
        Me.lblModel0.Location = New System.Drawing.Point(6, 23)
        Me.lblModel0.Name = "lblModel0"
        Me.lblModel0.Size = New System.Drawing.Size(46, 16)
        Me.lblModel0.TabIndex = 85
        Me.lblModel0.Text = "Model"
        '
        'cmdModel0
        '
        Me.cmdModel0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModel0.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdModel0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdModel0.Image = CType(resources.GetObject("cmdModel0.Image"), System.Drawing.Image)
        Me.cmdModel0.Location = New System.Drawing.Point(137, 20)
        Me.cmdModel0.Name = "cmdModel0"
        Me.cmdModel0.Size = New System.Drawing.Size(20, 16)
        Me.cmdModel0.TabIndex = 84
        Me.cmdModel0.UseVisualStyleBackColor = False
        '
        'txtModel0
        '
        Me.txtModel0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtModel0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtModel0.Location = New System.Drawing.Point(75, 19)
        Me.txtModel0.Name = "txtModel0"
        Me.txtModel0.Size = New System.Drawing.Size(82, 20)
        Me.txtModel0.TabIndex = 83
        '
        'chkModel
        '
        Me.chkModel.AutoSize = True
        Me.chkModel.Location = New System.Drawing.Point(6, 0)
        Me.chkModel.Name = "chkModel"
        Me.chkModel.Size = New System.Drawing.Size(88, 20)
        Me.chkModel.TabIndex = 4
        Me.chkModel.Text = "Set model"
        Me.chkModel.UseVisualStyleBackColor = True
        '
        'txtDiam
        '
        Me.txtDiam.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtDiam.Location = New System.Drawing.Point(106, 397)
        Me.txtDiam.Name = "txtDiam"
        Me.txtDiam.Size = New System.Drawing.Size(102, 22)
        Me.txtDiam.TabIndex = 86
        '
        'lblDiam
        '
        Me.lblDiam.AutoSize = True
        Me.lblDiam.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDiam.Location = New System.Drawing.Point(21, 400)
        Me.lblDiam.Name = "lblDiam"
        Me.lblDiam.Size = New System.Drawing.Size(63, 16)
        Me.lblDiam.TabIndex = 87
        Me.lblDiam.Text = "Diameter"
        '
        'lblDiam1
        '
        Me.lblDiam1.AutoSize = True
        Me.lblDiam1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDiam1.Location = New System.Drawing.Point(214, 400)
        Me.lblDiam1.Name = "lblDiam1"
        Me.lblDiam1.Size = New System.Drawing.Size(19, 16)
        Me.lblDiam1.TabIndex = 88
        Me.lblDiam1.Text = "M"
        '
        'lblCSum2
        '
        Me.lblCSum2.AutoSize = True
        Me.lblCSum2.ForeColor = System.Drawing.Color.SlateBlue
        Me.lblCSum2.Location = New System.Drawing.Point(313, 136)
        Me.lblCSum2.Name = "lblCSum2"
        Me.lblCSum2.Size = New System.Drawing.Size(34, 13)
        Me.lblCSum2.TabIndex = 90
        Me.lblCSum2.Text = "Value"
        '
        'lblCSum1
        '
        Me.lblCSum1.AutoSize = True
        Me.lblCSum1.Location = New System.Drawing.Point(244, 136)
        Me.lblCSum1.Name = "lblCSum1"
        Me.lblCSum1.Size = New System.Drawing.Size(63, 13)
        Me.lblCSum1.TabIndex = 89
        Me.lblCSum1.Text = "Current sum"
        '
        'lblMCalc3
        '
        Me.lblMCalc3.AutoSize = True
        Me.lblMCalc3.ForeColor = System.Drawing.Color.Red
        Me.lblMCalc3.Location = New System.Drawing.Point(405, 62)
        Me.lblMCalc3.Name = "lblMCalc3"
        Me.lblMCalc3.Size = New System.Drawing.Size(29, 13)
        Me.lblMCalc3.TabIndex = 91
        Me.lblMCalc3.Text = "Error"
        '
        'lblPump2
        '
        Me.lblPump2.AutoSize = True
        Me.lblPump2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPump2.Location = New System.Drawing.Point(286, 272)
        Me.lblPump2.Name = "lblPump2"
        Me.lblPump2.Size = New System.Drawing.Size(98, 16)
        Me.lblPump2.TabIndex = 92
        Me.lblPump2.Text = "[pressure; flow]"
        '
        'lblPump3
        '
        Me.lblPump3.AutoSize = True
        Me.lblPump3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPump3.Location = New System.Drawing.Point(425, 272)
        Me.lblPump3.Name = "lblPump3"
        Me.lblPump3.Size = New System.Drawing.Size(63, 16)
        Me.lblPump3.TabIndex = 93
        Me.lblPump3.Text = "P = value"
        '
        'lblPostproc
        '
        Me.lblPostproc.AutoSize = True
        Me.lblPostproc.Location = New System.Drawing.Point(678, 62)
        Me.lblPostproc.Name = "lblPostproc"
        Me.lblPostproc.Size = New System.Drawing.Size(82, 13)
        Me.lblPostproc.TabIndex = 94
        Me.lblPostproc.Text = "Post-processing"
        '
        'lblMixture
        '
        Me.lblMixture.AutoSize = True
        Me.lblMixture.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMixture.Location = New System.Drawing.Point(360, 3)
        Me.lblMixture.Name = "lblMixture"
        Me.lblMixture.Size = New System.Drawing.Size(98, 16)
        Me.lblMixture.TabIndex = 95
        Me.lblMixture.Text = "Apply mixture ?"
        '
        'cboMixture
        '
        Me.cboMixture.FormattingEnabled = True
        Me.cboMixture.Location = New System.Drawing.Point(360, 23)
        Me.cboMixture.Name = "cboMixture"
        Me.cboMixture.Size = New System.Drawing.Size(148, 21)
        Me.cboMixture.TabIndex = 97
        '
        'frmStrm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightYellow
        Me.ClientSize = New System.Drawing.Size(883, 479)
        Me.Controls.Add(Me.cboMixture)
        Me.Controls.Add(Me.lblMixture)
        Me.Controls.Add(Me.lblPostproc)
        Me.Controls.Add(Me.lblPump3)
        Me.Controls.Add(Me.lblPump2)
        Me.Controls.Add(Me.lblMCalc3)
        Me.Controls.Add(Me.lblCSum2)
        Me.Controls.Add(Me.lblCSum1)
        Me.Controls.Add(Me.lblDiam1)
        Me.Controls.Add(Me.lblDiam)
        Me.Controls.Add(Me.txtDiam)
        Me.Controls.Add(Me.fraModel)
        Me.Controls.Add(Me.grdPump)
        Me.Controls.Add(Me.grdPipe)
        Me.Controls.Add(Me.cmdWater)
        Me.Controls.Add(Me.txtWater)
        Me.Controls.Add(Me.lblWater)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.chkDiam)
        Me.Controls.Add(Me.chkWater)
        Me.Controls.Add(Me.chkComment)
        Me.Controls.Add(Me.chkSteam)
        Me.Controls.Add(Me.lblPump1)
        Me.Controls.Add(Me.lblPump)
        Me.Controls.Add(Me.chkReduct)
        Me.Controls.Add(Me.lblPipe)
        Me.Controls.Add(Me.grdConc)
        Me.Controls.Add(Me.cmdMaster)
        Me.Controls.Add(Me.lblMaster)
        Me.Controls.Add(Me.lblMCalc2)
        Me.Controls.Add(Me.lblMCalc1)
        Me.Controls.Add(Me.grdRate)
        Me.Controls.Add(Me.cboCBase)
        Me.Controls.Add(Me.lblCVal)
        Me.Controls.Add(Me.lblCVal1)
        Me.Controls.Add(Me.cboMBase)
        Me.Controls.Add(Me.lblMVal)
        Me.Controls.Add(Me.lblMVal1)
        Me.Controls.Add(Me.lblStrmName1)
        Me.Controls.Add(Me.lblFromNode)
        Me.Controls.Add(Me.lblFromNode1)
        Me.Controls.Add(Me.lblIntoNode)
        Me.Controls.Add(Me.lblIntoNode1)
        Me.Controls.Add(Me.lblStrmName)
        Me.Controls.Add(Me.fraDens)
        Me.Controls.Add(Me.fraVisc)
        Me.Controls.Add(Me.chkDepend)
        Me.Controls.Add(Me.fraSort)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmStrm"
        Me.ShowInTaskbar = False
        Me.Text = "frmStrm"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraSort.ResumeLayout(False)
        Me.fraDens.ResumeLayout(False)
        Me.fraDens.PerformLayout()
        Me.fraVisc.ResumeLayout(False)
        Me.fraVisc.PerformLayout()
        CType(Me.grdRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdConc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdPipe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdPump, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraModel.ResumeLayout(False)
        Me.fraModel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
