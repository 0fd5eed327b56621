Namespace Torlafen.Net
Partial Class frmSrc
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSrc))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator()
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
        Me.PHD = New System.Windows.Forms.TabPage()
        Me.PIS = New System.Windows.Forms.TabPage()
        Me.INS = New System.Windows.Forms.TabPage()
        Me.TXT = New System.Windows.Forms.TabPage()
        Me.DBF = New System.Windows.Forms.TabPage()
        Me.XLS = New System.Windows.Forms.TabPage()
        Me.MDB = New System.Windows.Forms.TabPage()
        Me.SQL = New System.Windows.Forms.TabPage()
        Me.ORA = New System.Windows.Forms.TabPage()
        Me.tabSource = New System.Windows.Forms.TabControl()
        Me.OPC = New System.Windows.Forms.TabPage()
        Me.IP21 = New System.Windows.Forms.TabPage()
        Me.LIMS = New System.Windows.Forms.TabPage()
        Me.OPH = New System.Windows.Forms.TabPage()
        Me.MSQL = New System.Windows.Forms.TabPage()
        Me.dbgSource = New System.Windows.Forms.DataGridView()
        Me.lblCurrent = New System.Windows.Forms.Label()
        Me.cmdPass = New System.Windows.Forms.Button()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdCheck = New System.Windows.Forms.Button()
        Me.fraTimestamp = New System.Windows.Forms.GroupBox()
        Me.optTimestamp1 = New System.Windows.Forms.RadioButton()
        Me.optTimestamp2 = New System.Windows.Forms.RadioButton()
        Me.optTimestamp0 = New System.Windows.Forms.RadioButton()
        Me.fraSource = New System.Windows.Forms.GroupBox()
        Me.lblUnitHdr = New System.Windows.Forms.Label()
        Me.lblTagHdr = New System.Windows.Forms.Label()
        Me.lblValueHdr = New System.Windows.Forms.Label()
        Me.cboSource6 = New System.Windows.Forms.ComboBox()
        Me.cboSource5 = New System.Windows.Forms.ComboBox()
        Me.cboSource4 = New System.Windows.Forms.ComboBox()
        Me.cboSource3 = New System.Windows.Forms.ComboBox()
        Me.cboSource2 = New System.Windows.Forms.ComboBox()
        Me.cboSource1 = New System.Windows.Forms.ComboBox()
        Me.lblQValue = New System.Windows.Forms.Label()
        Me.txtSource36 = New System.Windows.Forms.TextBox()
        Me.txtSource35 = New System.Windows.Forms.TextBox()
        Me.txtSource34 = New System.Windows.Forms.TextBox()
        Me.txtSource33 = New System.Windows.Forms.TextBox()
        Me.txtSource32 = New System.Windows.Forms.TextBox()
        Me.txtSource31 = New System.Windows.Forms.TextBox()
        Me.txtSource30 = New System.Windows.Forms.TextBox()
        Me.txtSource26 = New System.Windows.Forms.TextBox()
        Me.txtSource25 = New System.Windows.Forms.TextBox()
        Me.txtSource24 = New System.Windows.Forms.TextBox()
        Me.txtSource23 = New System.Windows.Forms.TextBox()
        Me.txtSource22 = New System.Windows.Forms.TextBox()
        Me.txtSource21 = New System.Windows.Forms.TextBox()
        Me.txtSource20 = New System.Windows.Forms.TextBox()
        Me.txtSource16 = New System.Windows.Forms.TextBox()
        Me.txtSource15 = New System.Windows.Forms.TextBox()
        Me.txtSource14 = New System.Windows.Forms.TextBox()
        Me.txtSource13 = New System.Windows.Forms.TextBox()
        Me.txtSource12 = New System.Windows.Forms.TextBox()
        Me.txtSource11 = New System.Windows.Forms.TextBox()
        Me.txtSource10 = New System.Windows.Forms.TextBox()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.lblTag = New System.Windows.Forms.Label()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.lblSource6 = New System.Windows.Forms.Label()
        Me.lblSource5 = New System.Windows.Forms.Label()
        Me.lblSource4 = New System.Windows.Forms.Label()
        Me.lblSource3 = New System.Windows.Forms.Label()
        Me.lblSource2 = New System.Windows.Forms.Label()
        Me.lblSource1 = New System.Windows.Forms.Label()
        Me.lblSource0 = New System.Windows.Forms.Label()
        Me.fraBasis = New System.Windows.Forms.GroupBox()
        Me.optBasis5 = New System.Windows.Forms.RadioButton()
        Me.optBasis3 = New System.Windows.Forms.RadioButton()
        Me.optBasis4 = New System.Windows.Forms.RadioButton()
        Me.optBasis1 = New System.Windows.Forms.RadioButton()
        Me.optBasis2 = New System.Windows.Forms.RadioButton()
        Me.optBasis0 = New System.Windows.Forms.RadioButton()
        Me.fraFormat = New System.Windows.Forms.GroupBox()
        Me.optFormat1 = New System.Windows.Forms.RadioButton()
        Me.optFormat0 = New System.Windows.Forms.RadioButton()
        Me.txtGrid4 = New System.Windows.Forms.TextBox()
        Me.txtGrid3 = New System.Windows.Forms.TextBox()
        Me.txtGrid2 = New System.Windows.Forms.TextBox()
        Me.txtGrid1 = New System.Windows.Forms.TextBox()
        Me.txtGrid0 = New System.Windows.Forms.TextBox()
        Me.lblGrid4 = New System.Windows.Forms.Label()
        Me.lblGrid3 = New System.Windows.Forms.Label()
        Me.lblGrid2 = New System.Windows.Forms.Label()
        Me.lblGrid1 = New System.Windows.Forms.Label()
        Me.lblGrid0 = New System.Windows.Forms.Label()
        Me.lblOra0 = New System.Windows.Forms.Label()
        Me.cmdOraInfo = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        Me.tabSource.SuspendLayout()
        CType(Me.dbgSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraTimestamp.SuspendLayout()
        Me.fraSource.SuspendLayout()
        Me.fraBasis.SuspendLayout()
        Me.fraFormat.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.sepOK, Me.cmdNew, Me.sepNew, Me.cmdSave, Me.sepSave, Me.cmdDelete, Me.sepDelete, Me.cmdExcel, Me.sepExcel, Me.cmdHelp, Me.sepHelp})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(809, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 511)
        Me.ToolStrip1.TabIndex = 22
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 50)
        Me.cmdOK.Text = "Close"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOK.ToolTipText = "Exit"
        '
        'sepOK
        '
        Me.sepOK.Name = "sepOK"
        Me.sepOK.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdExcel.Visible = False
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(75, 6)
        Me.sepExcel.Visible = False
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
        'PHD
        '
        Me.PHD.Location = New System.Drawing.Point(4, 24)
        Me.PHD.Name = "PHD"
        Me.PHD.Size = New System.Drawing.Size(796, 0)
        Me.PHD.TabIndex = 8
        Me.PHD.Text = "9-PHD Server"
        Me.PHD.UseVisualStyleBackColor = True
        '
        'PIS
        '
        Me.PIS.Location = New System.Drawing.Point(4, 24)
        Me.PIS.Name = "PIS"
        Me.PIS.Size = New System.Drawing.Size(796, 0)
        Me.PIS.TabIndex = 7
        Me.PIS.Text = "8-PI Server"
        Me.PIS.UseVisualStyleBackColor = True
        '
        'INS
        '
        Me.INS.Location = New System.Drawing.Point(4, 24)
        Me.INS.Name = "INS"
        Me.INS.Size = New System.Drawing.Size(796, 0)
        Me.INS.TabIndex = 6
        Me.INS.Text = "7-IN Server"
        Me.INS.UseVisualStyleBackColor = True
        '
        'TXT
        '
        Me.TXT.Location = New System.Drawing.Point(4, 24)
        Me.TXT.Name = "TXT"
        Me.TXT.Size = New System.Drawing.Size(796, 0)
        Me.TXT.TabIndex = 5
        Me.TXT.Text = "6-TXT-files"
        Me.TXT.UseVisualStyleBackColor = True
        '
        'DBF
        '
        Me.DBF.Location = New System.Drawing.Point(4, 24)
        Me.DBF.Name = "DBF"
        Me.DBF.Size = New System.Drawing.Size(796, 0)
        Me.DBF.TabIndex = 4
        Me.DBF.Text = "5-DBF files"
        Me.DBF.UseVisualStyleBackColor = True
        '
        'XLS
        '
        Me.XLS.Location = New System.Drawing.Point(4, 24)
        Me.XLS.Name = "XLS"
        Me.XLS.Size = New System.Drawing.Size(796, 0)
        Me.XLS.TabIndex = 3
        Me.XLS.Text = "4-Excel"
        Me.XLS.UseVisualStyleBackColor = True
        '
        'MDB
        '
        Me.MDB.Location = New System.Drawing.Point(4, 24)
        Me.MDB.Name = "MDB"
        Me.MDB.Size = New System.Drawing.Size(796, 0)
        Me.MDB.TabIndex = 2
        Me.MDB.Text = "3-Access"
        Me.MDB.UseVisualStyleBackColor = True
        '
        'SQL
        '
        Me.SQL.Location = New System.Drawing.Point(4, 24)
        Me.SQL.Margin = New System.Windows.Forms.Padding(4)
        Me.SQL.Name = "SQL"
        Me.SQL.Padding = New System.Windows.Forms.Padding(4)
        Me.SQL.Size = New System.Drawing.Size(796, 0)
        Me.SQL.TabIndex = 1
        Me.SQL.Text = "2-SQL Server"
        Me.SQL.UseVisualStyleBackColor = True
        '
        'ORA
        '
        Me.ORA.BackColor = System.Drawing.SystemColors.Info
        Me.ORA.Location = New System.Drawing.Point(4, 24)
        Me.ORA.Margin = New System.Windows.Forms.Padding(4)
        Me.ORA.Name = "ORA"
        Me.ORA.Padding = New System.Windows.Forms.Padding(4)
        Me.ORA.Size = New System.Drawing.Size(796, 0)
        Me.ORA.TabIndex = 0
        Me.ORA.Text = "1-Oracle"
        '
        'tabSource
        '
        Me.tabSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSource.Controls.Add(Me.ORA)
        Me.tabSource.Controls.Add(Me.SQL)
        Me.tabSource.Controls.Add(Me.MDB)
        Me.tabSource.Controls.Add(Me.XLS)
        Me.tabSource.Controls.Add(Me.DBF)
        Me.tabSource.Controls.Add(Me.TXT)
        Me.tabSource.Controls.Add(Me.INS)
        Me.tabSource.Controls.Add(Me.PIS)
        Me.tabSource.Controls.Add(Me.PHD)
        Me.tabSource.Controls.Add(Me.OPC)
        Me.tabSource.Controls.Add(Me.IP21)
        Me.tabSource.Controls.Add(Me.LIMS)
        Me.tabSource.Controls.Add(Me.OPH)
        Me.tabSource.Controls.Add(Me.MSQL)
        Me.tabSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tabSource.Location = New System.Drawing.Point(1, 1)
        Me.tabSource.Margin = New System.Windows.Forms.Padding(4)
        Me.tabSource.Name = "tabSource"
        Me.tabSource.SelectedIndex = 0
        Me.tabSource.Size = New System.Drawing.Size(804, 25)
        Me.tabSource.TabIndex = 0
        '
        'OPC
        '
        Me.OPC.Location = New System.Drawing.Point(4, 24)
        Me.OPC.Name = "OPC"
        Me.OPC.Size = New System.Drawing.Size(796, 0)
        Me.OPC.TabIndex = 9
        Me.OPC.Text = "OPC HDA"
        Me.OPC.UseVisualStyleBackColor = True
        '
        'IP21
        '
        Me.IP21.Location = New System.Drawing.Point(4, 24)
        Me.IP21.Name = "IP21"
        Me.IP21.Size = New System.Drawing.Size(796, 0)
        Me.IP21.TabIndex = 10
        Me.IP21.Text = "IP21"
        Me.IP21.UseVisualStyleBackColor = True
        '
        'LIMS
        '
        Me.LIMS.Location = New System.Drawing.Point(4, 24)
        Me.LIMS.Name = "LIMS"
        Me.LIMS.Size = New System.Drawing.Size(796, 0)
        Me.LIMS.TabIndex = 11
        Me.LIMS.Text = "LIMS"
        Me.LIMS.UseVisualStyleBackColor = True
        '
        'OPH
        '
        Me.OPH.Location = New System.Drawing.Point(4, 24)
        Me.OPH.Name = "OPH"
        Me.OPH.Size = New System.Drawing.Size(796, 0)
        Me.OPH.TabIndex = 12
        Me.OPH.Text = "Ovation"
        Me.OPH.ToolTipText = "Ovation Process Historian"
        Me.OPH.UseVisualStyleBackColor = True
        '
        'MSQL
        '
        Me.MSQL.Location = New System.Drawing.Point(4, 24)
        Me.MSQL.Name = "MSQL"
        Me.MSQL.Size = New System.Drawing.Size(796, 0)
        Me.MSQL.TabIndex = 13
        Me.MSQL.Text = "MySQL"
        Me.MSQL.ToolTipText = "MySQL and/or MariaDB"
        Me.MSQL.UseVisualStyleBackColor = True
        '
        'dbgSource
        '
        Me.dbgSource.AllowUserToAddRows = False
        Me.dbgSource.AllowUserToDeleteRows = False
        Me.dbgSource.AllowUserToResizeRows = False
        Me.dbgSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dbgSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dbgSource.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dbgSource.Location = New System.Drawing.Point(5, 398)
        Me.dbgSource.Name = "dbgSource"
        Me.dbgSource.Size = New System.Drawing.Size(760, 97)
        Me.dbgSource.TabIndex = 69
        '
        'lblCurrent
        '
        Me.lblCurrent.AutoSize = True
        Me.lblCurrent.Location = New System.Drawing.Point(2, 379)
        Me.lblCurrent.Name = "lblCurrent"
        Me.lblCurrent.Size = New System.Drawing.Size(103, 16)
        Me.lblCurrent.TabIndex = 151
        Me.lblCurrent.Text = "Current sources:"
        '
        'cmdPass
        '
        Me.cmdPass.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPass.BackColor = System.Drawing.Color.White
        Me.cmdPass.Image = CType(resources.GetObject("cmdPass.Image"), System.Drawing.Image)
        Me.cmdPass.Location = New System.Drawing.Point(765, 70)
        Me.cmdPass.Name = "cmdPass"
        Me.cmdPass.Size = New System.Drawing.Size(27, 21)
        Me.cmdPass.TabIndex = 169
        Me.cmdPass.UseVisualStyleBackColor = False
        '
        'cmdPath
        '
        Me.cmdPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPath.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPath.Image = CType(resources.GetObject("cmdPath.Image"), System.Drawing.Image)
        Me.cmdPath.Location = New System.Drawing.Point(738, 70)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(27, 19)
        Me.cmdPath.TabIndex = 168
        Me.cmdPath.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.Color.White
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(765, 138)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(27, 26)
        Me.cmdCancel.TabIndex = 167
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdCheck
        '
        Me.cmdCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCheck.BackColor = System.Drawing.Color.White
        Me.cmdCheck.Image = CType(resources.GetObject("cmdCheck.Image"), System.Drawing.Image)
        Me.cmdCheck.Location = New System.Drawing.Point(765, 106)
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(27, 26)
        Me.cmdCheck.TabIndex = 166
        Me.cmdCheck.UseVisualStyleBackColor = False
        '
        'fraTimestamp
        '
        Me.fraTimestamp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTimestamp.Controls.Add(Me.optTimestamp1)
        Me.fraTimestamp.Controls.Add(Me.optTimestamp2)
        Me.fraTimestamp.Controls.Add(Me.optTimestamp0)
        Me.fraTimestamp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraTimestamp.Location = New System.Drawing.Point(5, 316)
        Me.fraTimestamp.Name = "fraTimestamp"
        Me.fraTimestamp.Size = New System.Drawing.Size(760, 48)
        Me.fraTimestamp.TabIndex = 164
        Me.fraTimestamp.TabStop = False
        Me.fraTimestamp.Text = "Time stamp"
        '
        'optTimestamp1
        '
        Me.optTimestamp1.AutoSize = True
        Me.optTimestamp1.Location = New System.Drawing.Point(291, 20)
        Me.optTimestamp1.Name = "optTimestamp1"
        Me.optTimestamp1.Size = New System.Drawing.Size(64, 20)
        Me.optTimestamp1.TabIndex = 6
        Me.optTimestamp1.TabStop = True
        Me.optTimestamp1.Text = "Center"
        Me.optTimestamp1.UseVisualStyleBackColor = True
        '
        'optTimestamp2
        '
        Me.optTimestamp2.AutoSize = True
        Me.optTimestamp2.Location = New System.Drawing.Point(490, 20)
        Me.optTimestamp2.Name = "optTimestamp2"
        Me.optTimestamp2.Size = New System.Drawing.Size(49, 20)
        Me.optTimestamp2.TabIndex = 5
        Me.optTimestamp2.TabStop = True
        Me.optTimestamp2.Text = "End"
        Me.optTimestamp2.UseVisualStyleBackColor = True
        '
        'optTimestamp0
        '
        Me.optTimestamp0.AutoSize = True
        Me.optTimestamp0.Location = New System.Drawing.Point(94, 20)
        Me.optTimestamp0.Name = "optTimestamp0"
        Me.optTimestamp0.Size = New System.Drawing.Size(52, 20)
        Me.optTimestamp0.TabIndex = 4
        Me.optTimestamp0.TabStop = True
        Me.optTimestamp0.Text = "Start"
        Me.optTimestamp0.UseVisualStyleBackColor = True
        '
        'fraSource
        '
        Me.fraSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSource.Controls.Add(Me.lblUnitHdr)
        Me.fraSource.Controls.Add(Me.lblTagHdr)
        Me.fraSource.Controls.Add(Me.lblValueHdr)
        Me.fraSource.Controls.Add(Me.cboSource6)
        Me.fraSource.Controls.Add(Me.cboSource5)
        Me.fraSource.Controls.Add(Me.cboSource4)
        Me.fraSource.Controls.Add(Me.cboSource3)
        Me.fraSource.Controls.Add(Me.cboSource2)
        Me.fraSource.Controls.Add(Me.cboSource1)
        Me.fraSource.Controls.Add(Me.lblQValue)
        Me.fraSource.Controls.Add(Me.txtSource36)
        Me.fraSource.Controls.Add(Me.txtSource35)
        Me.fraSource.Controls.Add(Me.txtSource34)
        Me.fraSource.Controls.Add(Me.txtSource33)
        Me.fraSource.Controls.Add(Me.txtSource32)
        Me.fraSource.Controls.Add(Me.txtSource31)
        Me.fraSource.Controls.Add(Me.txtSource30)
        Me.fraSource.Controls.Add(Me.txtSource26)
        Me.fraSource.Controls.Add(Me.txtSource25)
        Me.fraSource.Controls.Add(Me.txtSource24)
        Me.fraSource.Controls.Add(Me.txtSource23)
        Me.fraSource.Controls.Add(Me.txtSource22)
        Me.fraSource.Controls.Add(Me.txtSource21)
        Me.fraSource.Controls.Add(Me.txtSource20)
        Me.fraSource.Controls.Add(Me.txtSource16)
        Me.fraSource.Controls.Add(Me.txtSource15)
        Me.fraSource.Controls.Add(Me.txtSource14)
        Me.fraSource.Controls.Add(Me.txtSource13)
        Me.fraSource.Controls.Add(Me.txtSource12)
        Me.fraSource.Controls.Add(Me.txtSource11)
        Me.fraSource.Controls.Add(Me.txtSource10)
        Me.fraSource.Controls.Add(Me.lblUnit)
        Me.fraSource.Controls.Add(Me.lblTag)
        Me.fraSource.Controls.Add(Me.lblValue)
        Me.fraSource.Controls.Add(Me.lblSource6)
        Me.fraSource.Controls.Add(Me.lblSource5)
        Me.fraSource.Controls.Add(Me.lblSource4)
        Me.fraSource.Controls.Add(Me.lblSource3)
        Me.fraSource.Controls.Add(Me.lblSource2)
        Me.fraSource.Controls.Add(Me.lblSource1)
        Me.fraSource.Controls.Add(Me.lblSource0)
        Me.fraSource.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraSource.Location = New System.Drawing.Point(138, 97)
        Me.fraSource.Name = "fraSource"
        Me.fraSource.Size = New System.Drawing.Size(627, 218)
        Me.fraSource.TabIndex = 165
        Me.fraSource.TabStop = False
        Me.fraSource.Text = "Time basis"
        '
        'lblUnitHdr
        '
        Me.lblUnitHdr.AutoSize = True
        Me.lblUnitHdr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblUnitHdr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblUnitHdr.Location = New System.Drawing.Point(299, 69)
        Me.lblUnitHdr.Name = "lblUnitHdr"
        Me.lblUnitHdr.Size = New System.Drawing.Size(61, 15)
        Me.lblUnitHdr.TabIndex = 129
        Me.lblUnitHdr.Text = "Headers"
        '
        'lblTagHdr
        '
        Me.lblTagHdr.AutoSize = True
        Me.lblTagHdr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTagHdr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTagHdr.Location = New System.Drawing.Point(200, 69)
        Me.lblTagHdr.Name = "lblTagHdr"
        Me.lblTagHdr.Size = New System.Drawing.Size(61, 15)
        Me.lblTagHdr.TabIndex = 128
        Me.lblTagHdr.Text = "Headers"
        '
        'lblValueHdr
        '
        Me.lblValueHdr.AutoSize = True
        Me.lblValueHdr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblValueHdr.ForeColor = System.Drawing.Color.Blue
        Me.lblValueHdr.Location = New System.Drawing.Point(101, 71)
        Me.lblValueHdr.Name = "lblValueHdr"
        Me.lblValueHdr.Size = New System.Drawing.Size(61, 15)
        Me.lblValueHdr.TabIndex = 127
        Me.lblValueHdr.Text = "Headers"
        '
        'cboSource6
        '
        Me.cboSource6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboSource6.FormattingEnabled = True
        Me.cboSource6.Location = New System.Drawing.Point(399, 181)
        Me.cboSource6.Name = "cboSource6"
        Me.cboSource6.Size = New System.Drawing.Size(93, 21)
        Me.cboSource6.TabIndex = 126
        '
        'cboSource5
        '
        Me.cboSource5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboSource5.FormattingEnabled = True
        Me.cboSource5.Location = New System.Drawing.Point(399, 163)
        Me.cboSource5.Name = "cboSource5"
        Me.cboSource5.Size = New System.Drawing.Size(93, 21)
        Me.cboSource5.TabIndex = 125
        '
        'cboSource4
        '
        Me.cboSource4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboSource4.FormattingEnabled = True
        Me.cboSource4.Location = New System.Drawing.Point(399, 144)
        Me.cboSource4.Name = "cboSource4"
        Me.cboSource4.Size = New System.Drawing.Size(93, 21)
        Me.cboSource4.TabIndex = 124
        '
        'cboSource3
        '
        Me.cboSource3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboSource3.FormattingEnabled = True
        Me.cboSource3.Location = New System.Drawing.Point(399, 125)
        Me.cboSource3.Name = "cboSource3"
        Me.cboSource3.Size = New System.Drawing.Size(93, 21)
        Me.cboSource3.TabIndex = 123
        '
        'cboSource2
        '
        Me.cboSource2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboSource2.FormattingEnabled = True
        Me.cboSource2.Location = New System.Drawing.Point(399, 106)
        Me.cboSource2.Name = "cboSource2"
        Me.cboSource2.Size = New System.Drawing.Size(93, 21)
        Me.cboSource2.TabIndex = 122
        '
        'cboSource1
        '
        Me.cboSource1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboSource1.FormattingEnabled = True
        Me.cboSource1.Location = New System.Drawing.Point(399, 87)
        Me.cboSource1.Name = "cboSource1"
        Me.cboSource1.Size = New System.Drawing.Size(93, 21)
        Me.cboSource1.TabIndex = 121
        '
        'lblQValue
        '
        Me.lblQValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblQValue.Location = New System.Drawing.Point(201, 181)
        Me.lblQValue.Name = "lblQValue"
        Me.lblQValue.Size = New System.Drawing.Size(93, 20)
        Me.lblQValue.TabIndex = 31
        Me.lblQValue.Text = "Table name"
        Me.lblQValue.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSource36
        '
        Me.txtSource36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource36.Location = New System.Drawing.Point(300, 181)
        Me.txtSource36.Name = "txtSource36"
        Me.txtSource36.Size = New System.Drawing.Size(93, 20)
        Me.txtSource36.TabIndex = 30
        '
        'txtSource35
        '
        Me.txtSource35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource35.Location = New System.Drawing.Point(300, 162)
        Me.txtSource35.Name = "txtSource35"
        Me.txtSource35.Size = New System.Drawing.Size(93, 20)
        Me.txtSource35.TabIndex = 29
        '
        'txtSource34
        '
        Me.txtSource34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource34.Location = New System.Drawing.Point(300, 143)
        Me.txtSource34.Name = "txtSource34"
        Me.txtSource34.Size = New System.Drawing.Size(93, 20)
        Me.txtSource34.TabIndex = 28
        '
        'txtSource33
        '
        Me.txtSource33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource33.Location = New System.Drawing.Point(300, 124)
        Me.txtSource33.Name = "txtSource33"
        Me.txtSource33.Size = New System.Drawing.Size(93, 20)
        Me.txtSource33.TabIndex = 27
        '
        'txtSource32
        '
        Me.txtSource32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource32.Location = New System.Drawing.Point(300, 105)
        Me.txtSource32.Name = "txtSource32"
        Me.txtSource32.Size = New System.Drawing.Size(93, 20)
        Me.txtSource32.TabIndex = 26
        '
        'txtSource31
        '
        Me.txtSource31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource31.Location = New System.Drawing.Point(300, 86)
        Me.txtSource31.Name = "txtSource31"
        Me.txtSource31.Size = New System.Drawing.Size(93, 20)
        Me.txtSource31.TabIndex = 25
        '
        'txtSource30
        '
        Me.txtSource30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource30.Location = New System.Drawing.Point(300, 45)
        Me.txtSource30.MaxLength = 18
        Me.txtSource30.Name = "txtSource30"
        Me.txtSource30.Size = New System.Drawing.Size(93, 20)
        Me.txtSource30.TabIndex = 24
        '
        'txtSource26
        '
        Me.txtSource26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource26.Location = New System.Drawing.Point(182, 202)
        Me.txtSource26.Name = "txtSource26"
        Me.txtSource26.Size = New System.Drawing.Size(93, 20)
        Me.txtSource26.TabIndex = 23
        '
        'txtSource25
        '
        Me.txtSource25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource25.Location = New System.Drawing.Point(201, 162)
        Me.txtSource25.Name = "txtSource25"
        Me.txtSource25.Size = New System.Drawing.Size(93, 20)
        Me.txtSource25.TabIndex = 22
        '
        'txtSource24
        '
        Me.txtSource24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource24.Location = New System.Drawing.Point(201, 143)
        Me.txtSource24.Name = "txtSource24"
        Me.txtSource24.Size = New System.Drawing.Size(93, 20)
        Me.txtSource24.TabIndex = 21
        '
        'txtSource23
        '
        Me.txtSource23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource23.Location = New System.Drawing.Point(201, 124)
        Me.txtSource23.Name = "txtSource23"
        Me.txtSource23.Size = New System.Drawing.Size(93, 20)
        Me.txtSource23.TabIndex = 20
        '
        'txtSource22
        '
        Me.txtSource22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource22.Location = New System.Drawing.Point(201, 105)
        Me.txtSource22.Name = "txtSource22"
        Me.txtSource22.Size = New System.Drawing.Size(93, 20)
        Me.txtSource22.TabIndex = 19
        '
        'txtSource21
        '
        Me.txtSource21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource21.Location = New System.Drawing.Point(201, 86)
        Me.txtSource21.Name = "txtSource21"
        Me.txtSource21.Size = New System.Drawing.Size(93, 20)
        Me.txtSource21.TabIndex = 18
        '
        'txtSource20
        '
        Me.txtSource20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource20.Location = New System.Drawing.Point(201, 44)
        Me.txtSource20.MaxLength = 18
        Me.txtSource20.Name = "txtSource20"
        Me.txtSource20.Size = New System.Drawing.Size(93, 20)
        Me.txtSource20.TabIndex = 17
        '
        'txtSource16
        '
        Me.txtSource16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource16.Location = New System.Drawing.Point(102, 181)
        Me.txtSource16.Name = "txtSource16"
        Me.txtSource16.Size = New System.Drawing.Size(93, 20)
        Me.txtSource16.TabIndex = 16
        '
        'txtSource15
        '
        Me.txtSource15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource15.Location = New System.Drawing.Point(102, 162)
        Me.txtSource15.Name = "txtSource15"
        Me.txtSource15.Size = New System.Drawing.Size(93, 20)
        Me.txtSource15.TabIndex = 15
        '
        'txtSource14
        '
        Me.txtSource14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource14.Location = New System.Drawing.Point(102, 143)
        Me.txtSource14.Name = "txtSource14"
        Me.txtSource14.Size = New System.Drawing.Size(93, 20)
        Me.txtSource14.TabIndex = 14
        '
        'txtSource13
        '
        Me.txtSource13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource13.Location = New System.Drawing.Point(102, 124)
        Me.txtSource13.Name = "txtSource13"
        Me.txtSource13.Size = New System.Drawing.Size(93, 20)
        Me.txtSource13.TabIndex = 13
        '
        'txtSource12
        '
        Me.txtSource12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource12.Location = New System.Drawing.Point(102, 105)
        Me.txtSource12.Name = "txtSource12"
        Me.txtSource12.Size = New System.Drawing.Size(93, 20)
        Me.txtSource12.TabIndex = 12
        '
        'txtSource11
        '
        Me.txtSource11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource11.Location = New System.Drawing.Point(102, 86)
        Me.txtSource11.Name = "txtSource11"
        Me.txtSource11.Size = New System.Drawing.Size(93, 20)
        Me.txtSource11.TabIndex = 11
        '
        'txtSource10
        '
        Me.txtSource10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtSource10.Location = New System.Drawing.Point(102, 45)
        Me.txtSource10.MaxLength = 18
        Me.txtSource10.Name = "txtSource10"
        Me.txtSource10.Size = New System.Drawing.Size(93, 20)
        Me.txtSource10.TabIndex = 10
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblUnit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblUnit.Location = New System.Drawing.Point(297, 20)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(81, 15)
        Me.lblUnit.TabIndex = 9
        Me.lblUnit.Text = "List of units"
        '
        'lblTag
        '
        Me.lblTag.AutoSize = True
        Me.lblTag.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTag.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTag.Location = New System.Drawing.Point(198, 20)
        Me.lblTag.Name = "lblTag"
        Me.lblTag.Size = New System.Drawing.Size(77, 15)
        Me.lblTag.TabIndex = 8
        Me.lblTag.Text = "List of tags"
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblValue.ForeColor = System.Drawing.Color.Blue
        Me.lblValue.Location = New System.Drawing.Point(99, 22)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(50, 15)
        Me.lblValue.TabIndex = 7
        Me.lblValue.Text = "Values"
        '
        'lblSource6
        '
        Me.lblSource6.AutoSize = True
        Me.lblSource6.Location = New System.Drawing.Point(6, 181)
        Me.lblSource6.Name = "lblSource6"
        Me.lblSource6.Size = New System.Drawing.Size(94, 16)
        Me.lblSource6.TabIndex = 6
        Me.lblSource6.Text = "Quality column"
        '
        'lblSource5
        '
        Me.lblSource5.AutoSize = True
        Me.lblSource5.Location = New System.Drawing.Point(6, 161)
        Me.lblSource5.Name = "lblSource5"
        Me.lblSource5.Size = New System.Drawing.Size(76, 16)
        Me.lblSource5.TabIndex = 5
        Me.lblSource5.Text = "Unit column"
        '
        'lblSource4
        '
        Me.lblSource4.AutoSize = True
        Me.lblSource4.Location = New System.Drawing.Point(6, 143)
        Me.lblSource4.Name = "lblSource4"
        Me.lblSource4.Size = New System.Drawing.Size(86, 16)
        Me.lblSource4.TabIndex = 4
        Me.lblSource4.Text = "UKey column"
        '
        'lblSource3
        '
        Me.lblSource3.AutoSize = True
        Me.lblSource3.Location = New System.Drawing.Point(6, 124)
        Me.lblSource3.Name = "lblSource3"
        Me.lblSource3.Size = New System.Drawing.Size(88, 16)
        Me.lblSource3.TabIndex = 3
        Me.lblSource3.Text = "Value column"
        '
        'lblSource2
        '
        Me.lblSource2.AutoSize = True
        Me.lblSource2.Location = New System.Drawing.Point(6, 105)
        Me.lblSource2.Name = "lblSource2"
        Me.lblSource2.Size = New System.Drawing.Size(82, 16)
        Me.lblSource2.TabIndex = 2
        Me.lblSource2.Text = "Date column"
        '
        'lblSource1
        '
        Me.lblSource1.AutoSize = True
        Me.lblSource1.Location = New System.Drawing.Point(6, 86)
        Me.lblSource1.Name = "lblSource1"
        Me.lblSource1.Size = New System.Drawing.Size(78, 16)
        Me.lblSource1.TabIndex = 1
        Me.lblSource1.Text = "Tag column"
        '
        'lblSource0
        '
        Me.lblSource0.AutoSize = True
        Me.lblSource0.Location = New System.Drawing.Point(6, 46)
        Me.lblSource0.Name = "lblSource0"
        Me.lblSource0.Size = New System.Drawing.Size(80, 16)
        Me.lblSource0.TabIndex = 0
        Me.lblSource0.Text = "Table name"
        '
        'fraBasis
        '
        Me.fraBasis.Controls.Add(Me.optBasis5)
        Me.fraBasis.Controls.Add(Me.optBasis3)
        Me.fraBasis.Controls.Add(Me.optBasis4)
        Me.fraBasis.Controls.Add(Me.optBasis1)
        Me.fraBasis.Controls.Add(Me.optBasis2)
        Me.fraBasis.Controls.Add(Me.optBasis0)
        Me.fraBasis.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraBasis.Location = New System.Drawing.Point(5, 176)
        Me.fraBasis.Name = "fraBasis"
        Me.fraBasis.Size = New System.Drawing.Size(127, 139)
        Me.fraBasis.TabIndex = 163
        Me.fraBasis.TabStop = False
        Me.fraBasis.Text = "Time basis"
        '
        'optBasis5
        '
        Me.optBasis5.AutoEllipsis = True
        Me.optBasis5.Location = New System.Drawing.Point(6, 115)
        Me.optBasis5.Name = "optBasis5"
        Me.optBasis5.Size = New System.Drawing.Size(115, 20)
        Me.optBasis5.TabIndex = 6
        Me.optBasis5.TabStop = True
        Me.optBasis5.Text = " 5-min"
        Me.optBasis5.UseVisualStyleBackColor = True
        '
        'optBasis3
        '
        Me.optBasis3.AutoEllipsis = True
        Me.optBasis3.Location = New System.Drawing.Point(6, 77)
        Me.optBasis3.Name = "optBasis3"
        Me.optBasis3.Size = New System.Drawing.Size(115, 20)
        Me.optBasis3.TabIndex = 5
        Me.optBasis3.TabStop = True
        Me.optBasis3.Text = "10-min"
        Me.optBasis3.UseVisualStyleBackColor = True
        '
        'optBasis4
        '
        Me.optBasis4.AutoEllipsis = True
        Me.optBasis4.Location = New System.Drawing.Point(6, 96)
        Me.optBasis4.Name = "optBasis4"
        Me.optBasis4.Size = New System.Drawing.Size(115, 20)
        Me.optBasis4.TabIndex = 4
        Me.optBasis4.TabStop = True
        Me.optBasis4.Text = " 6-min"
        Me.optBasis4.UseVisualStyleBackColor = True
        '
        'optBasis1
        '
        Me.optBasis1.AutoEllipsis = True
        Me.optBasis1.Location = New System.Drawing.Point(6, 39)
        Me.optBasis1.Name = "optBasis1"
        Me.optBasis1.Size = New System.Drawing.Size(115, 20)
        Me.optBasis1.TabIndex = 3
        Me.optBasis1.TabStop = True
        Me.optBasis1.Text = "Hourly"
        Me.optBasis1.UseVisualStyleBackColor = True
        '
        'optBasis2
        '
        Me.optBasis2.AutoEllipsis = True
        Me.optBasis2.Location = New System.Drawing.Point(6, 58)
        Me.optBasis2.Name = "optBasis2"
        Me.optBasis2.Size = New System.Drawing.Size(115, 20)
        Me.optBasis2.TabIndex = 2
        Me.optBasis2.TabStop = True
        Me.optBasis2.Text = "15-min"
        Me.optBasis2.UseVisualStyleBackColor = True
        '
        'optBasis0
        '
        Me.optBasis0.AutoEllipsis = True
        Me.optBasis0.Location = New System.Drawing.Point(6, 20)
        Me.optBasis0.Name = "optBasis0"
        Me.optBasis0.Size = New System.Drawing.Size(115, 20)
        Me.optBasis0.TabIndex = 1
        Me.optBasis0.TabStop = True
        Me.optBasis0.Text = "Daily"
        Me.optBasis0.UseVisualStyleBackColor = True
        '
        'fraFormat
        '
        Me.fraFormat.Controls.Add(Me.optFormat1)
        Me.fraFormat.Controls.Add(Me.optFormat0)
        Me.fraFormat.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraFormat.Location = New System.Drawing.Point(5, 97)
        Me.fraFormat.Name = "fraFormat"
        Me.fraFormat.Size = New System.Drawing.Size(127, 75)
        Me.fraFormat.TabIndex = 162
        Me.fraFormat.TabStop = False
        Me.fraFormat.Text = "Table format"
        '
        'optFormat1
        '
        Me.optFormat1.AutoEllipsis = True
        Me.optFormat1.Location = New System.Drawing.Point(6, 39)
        Me.optFormat1.Name = "optFormat1"
        Me.optFormat1.Size = New System.Drawing.Size(115, 20)
        Me.optFormat1.TabIndex = 1
        Me.optFormat1.TabStop = True
        Me.optFormat1.Text = "ChemPlant"
        Me.optFormat1.UseVisualStyleBackColor = True
        '
        'optFormat0
        '
        Me.optFormat0.AutoEllipsis = True
        Me.optFormat0.Location = New System.Drawing.Point(6, 20)
        Me.optFormat0.Name = "optFormat0"
        Me.optFormat0.Size = New System.Drawing.Size(115, 20)
        Me.optFormat0.TabIndex = 0
        Me.optFormat0.TabStop = True
        Me.optFormat0.Text = "Common"
        Me.optFormat0.UseVisualStyleBackColor = True
        '
        'txtGrid4
        '
        Me.txtGrid4.Location = New System.Drawing.Point(517, 69)
        Me.txtGrid4.MaxLength = 50
        Me.txtGrid4.Name = "txtGrid4"
        Me.txtGrid4.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtGrid4.Size = New System.Drawing.Size(129, 22)
        Me.txtGrid4.TabIndex = 161
        '
        'txtGrid3
        '
        Me.txtGrid3.Location = New System.Drawing.Point(389, 69)
        Me.txtGrid3.MaxLength = 34
        Me.txtGrid3.Name = "txtGrid3"
        Me.txtGrid3.Size = New System.Drawing.Size(129, 22)
        Me.txtGrid3.TabIndex = 160
        '
        'txtGrid2
        '
        Me.txtGrid2.Location = New System.Drawing.Point(260, 69)
        Me.txtGrid2.MaxLength = 34
        Me.txtGrid2.Name = "txtGrid2"
        Me.txtGrid2.Size = New System.Drawing.Size(129, 22)
        Me.txtGrid2.TabIndex = 159
        '
        'txtGrid1
        '
        Me.txtGrid1.Location = New System.Drawing.Point(132, 69)
        Me.txtGrid1.MaxLength = 257
        Me.txtGrid1.Name = "txtGrid1"
        Me.txtGrid1.Size = New System.Drawing.Size(129, 22)
        Me.txtGrid1.TabIndex = 158
        '
        'txtGrid0
        '
        Me.txtGrid0.Location = New System.Drawing.Point(5, 69)
        Me.txtGrid0.MaxLength = 12
        Me.txtGrid0.Name = "txtGrid0"
        Me.txtGrid0.Size = New System.Drawing.Size(129, 22)
        Me.txtGrid0.TabIndex = 157
        '
        'lblGrid4
        '
        Me.lblGrid4.AutoSize = True
        Me.lblGrid4.Location = New System.Drawing.Point(514, 50)
        Me.lblGrid4.Name = "lblGrid4"
        Me.lblGrid4.Size = New System.Drawing.Size(48, 16)
        Me.lblGrid4.TabIndex = 156
        Me.lblGrid4.Text = "Label4"
        '
        'lblGrid3
        '
        Me.lblGrid3.AutoSize = True
        Me.lblGrid3.Location = New System.Drawing.Point(386, 50)
        Me.lblGrid3.Name = "lblGrid3"
        Me.lblGrid3.Size = New System.Drawing.Size(48, 16)
        Me.lblGrid3.TabIndex = 155
        Me.lblGrid3.Text = "Label3"
        '
        'lblGrid2
        '
        Me.lblGrid2.AutoSize = True
        Me.lblGrid2.Location = New System.Drawing.Point(257, 50)
        Me.lblGrid2.Name = "lblGrid2"
        Me.lblGrid2.Size = New System.Drawing.Size(48, 16)
        Me.lblGrid2.TabIndex = 154
        Me.lblGrid2.Text = "Label2"
        '
        'lblGrid1
        '
        Me.lblGrid1.AutoSize = True
        Me.lblGrid1.Location = New System.Drawing.Point(129, 50)
        Me.lblGrid1.Name = "lblGrid1"
        Me.lblGrid1.Size = New System.Drawing.Size(48, 16)
        Me.lblGrid1.TabIndex = 153
        Me.lblGrid1.Text = "Label1"
        '
        'lblGrid0
        '
        Me.lblGrid0.AutoSize = True
        Me.lblGrid0.Location = New System.Drawing.Point(2, 50)
        Me.lblGrid0.Name = "lblGrid0"
        Me.lblGrid0.Size = New System.Drawing.Size(20, 16)
        Me.lblGrid0.TabIndex = 152
        Me.lblGrid0.Text = "ID"
        '
        'lblOra0
        '
        Me.lblOra0.AutoSize = True
        Me.lblOra0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblOra0.ForeColor = System.Drawing.Color.DarkRed
        Me.lblOra0.Location = New System.Drawing.Point(2, 29)
        Me.lblOra0.Name = "lblOra0"
        Me.lblOra0.Size = New System.Drawing.Size(312, 15)
        Me.lblOra0.TabIndex = 170
        Me.lblOra0.Text = "No Oracle client installed !  To overcome it, append /SID."
        '
        'cmdOraInfo
        '
        Me.cmdOraInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOraInfo.BackColor = System.Drawing.Color.White
        Me.cmdOraInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdOraInfo.Location = New System.Drawing.Point(765, 173)
        Me.cmdOraInfo.Name = "cmdOraInfo"
        Me.cmdOraInfo.Size = New System.Drawing.Size(27, 26)
        Me.cmdOraInfo.TabIndex = 171
        Me.cmdOraInfo.Text = "i"
        Me.cmdOraInfo.UseVisualStyleBackColor = False
        '
        'frmSrc
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 507)
        Me.Controls.Add(Me.cmdOraInfo)
        Me.Controls.Add(Me.lblOra0)
        Me.Controls.Add(Me.cmdPass)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdCheck)
        Me.Controls.Add(Me.fraTimestamp)
        Me.Controls.Add(Me.fraSource)
        Me.Controls.Add(Me.fraBasis)
        Me.Controls.Add(Me.fraFormat)
        Me.Controls.Add(Me.txtGrid4)
        Me.Controls.Add(Me.txtGrid3)
        Me.Controls.Add(Me.txtGrid2)
        Me.Controls.Add(Me.txtGrid1)
        Me.Controls.Add(Me.txtGrid0)
        Me.Controls.Add(Me.lblGrid4)
        Me.Controls.Add(Me.lblGrid3)
        Me.Controls.Add(Me.lblGrid2)
        Me.Controls.Add(Me.lblGrid1)
        Me.Controls.Add(Me.lblGrid0)
        Me.Controls.Add(Me.lblCurrent)
        Me.Controls.Add(Me.dbgSource)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.tabSource)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSrc"
        Me.ShowInTaskbar = False
        Me.Text = "frmSrc"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.tabSource.ResumeLayout(False)
        CType(Me.dbgSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraTimestamp.ResumeLayout(False)
        Me.fraTimestamp.PerformLayout()
        Me.fraSource.ResumeLayout(False)
        Me.fraSource.PerformLayout()
        Me.fraBasis.ResumeLayout(False)
        Me.fraFormat.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
