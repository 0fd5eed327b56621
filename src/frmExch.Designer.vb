Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExch))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.lblBalance = New System.Windows.Forms.ToolStripLabel()
        Me.cmdBalance = New System.Windows.Forms.ToolStripButton()
        Me.sepBalance = New System.Windows.Forms.ToolStripSeparator()
        Me.lblImports = New System.Windows.Forms.ToolStripLabel()
        Me.cmdImports = New System.Windows.Forms.ToolStripButton()
        Me.sepImports = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExports = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExports = New System.Windows.Forms.ToolStripButton()
        Me.sepExports = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExchName = New System.Windows.Forms.Label()
        Me.lblExchName1 = New System.Windows.Forms.Label()
        Me.chkBalanceExch = New System.Windows.Forms.CheckBox()
        Me.lblExchID = New System.Windows.Forms.Label()
        Me.txtExchID = New System.Windows.Forms.TextBox()
        Me.txtExchDesc = New System.Windows.Forms.TextBox()
        Me.lblExchDesc = New System.Windows.Forms.Label()
        Me.txtArea = New System.Windows.Forms.TextBox()
        Me.lblArea = New System.Windows.Forms.Label()
        Me.txtPasses = New System.Windows.Forms.TextBox()
        Me.lblPasses = New System.Windows.Forms.Label()
        Me.cmdExcelE = New System.Windows.Forms.Button()
        Me.cboPasses = New System.Windows.Forms.ComboBox()
        Me.lblExch = New System.Windows.Forms.Label()
        Me.cmdColdStrm = New System.Windows.Forms.Button()
        Me.lblHotStrm = New System.Windows.Forms.Label()
        Me.lblColdStrm = New System.Windows.Forms.Label()
        Me.lblHotStrm2 = New System.Windows.Forms.Label()
        Me.cmdHotStrm = New System.Windows.Forms.Button()
        Me.lblColdStrm2 = New System.Windows.Forms.Label()
        Me.grdExcH = New System.Windows.Forms.DataGridView()
        Me.S = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.F = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.T = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.P = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.X = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.grdExcC = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewButtonColumn1 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.DataGridViewButtonColumn2 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.DataGridViewButtonColumn3 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.DataGridViewButtonColumn4 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdExcH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdExcC, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblCancel, Me.cmdCancel, Me.sepCancel, Me.lblBalance, Me.cmdBalance, Me.sepBalance, Me.lblImports, Me.cmdImports, Me.sepImports, Me.lblExports, Me.cmdExports, Me.sepExports, Me.lblHelp, Me.cmdHelp, Me.sepHelp})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(810, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 400)
        Me.ToolStrip1.TabIndex = 21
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
        'sepOK
        '
        Me.sepOK.Name = "sepOK"
        Me.sepOK.Size = New System.Drawing.Size(75, 6)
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
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(75, 6)
        '
        'lblBalance
        '
        Me.lblBalance.Name = "lblBalance"
        Me.lblBalance.Size = New System.Drawing.Size(75, 14)
        Me.lblBalance.Text = "Balance"
        '
        'cmdBalance
        '
        Me.cmdBalance.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdBalance.Image = CType(resources.GetObject("cmdBalance.Image"), System.Drawing.Image)
        Me.cmdBalance.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdBalance.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdBalance.Name = "cmdBalance"
        Me.cmdBalance.Size = New System.Drawing.Size(75, 36)
        Me.cmdBalance.Text = "ToolStripButton1"
        '
        'sepBalance
        '
        Me.sepBalance.Name = "sepBalance"
        Me.sepBalance.Size = New System.Drawing.Size(75, 6)
        '
        'lblImports
        '
        Me.lblImports.Name = "lblImports"
        Me.lblImports.Size = New System.Drawing.Size(75, 14)
        Me.lblImports.Text = "Imports"
        '
        'cmdImports
        '
        Me.cmdImports.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdImports.Image = CType(resources.GetObject("cmdImports.Image"), System.Drawing.Image)
        Me.cmdImports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdImports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdImports.Name = "cmdImports"
        Me.cmdImports.Size = New System.Drawing.Size(75, 36)
        Me.cmdImports.Text = "ToolStripButton1"
        '
        'sepImports
        '
        Me.sepImports.Name = "sepImports"
        Me.sepImports.Size = New System.Drawing.Size(75, 6)
        '
        'lblExports
        '
        Me.lblExports.Name = "lblExports"
        Me.lblExports.Size = New System.Drawing.Size(75, 14)
        Me.lblExports.Text = "Exports"
        '
        'cmdExports
        '
        Me.cmdExports.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdExports.Image = CType(resources.GetObject("cmdExports.Image"), System.Drawing.Image)
        Me.cmdExports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExports.Name = "cmdExports"
        Me.cmdExports.Size = New System.Drawing.Size(75, 36)
        Me.cmdExports.Text = "ToolStripButton1"
        '
        'sepExports
        '
        Me.sepExports.Name = "sepExports"
        Me.sepExports.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdHelp.Text = "ToolStripButton1"
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(75, 6)
        '
        'lblExchName
        '
        Me.lblExchName.AutoSize = True
        Me.lblExchName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblExchName.Location = New System.Drawing.Point(9, 24)
        Me.lblExchName.Name = "lblExchName"
        Me.lblExchName.Size = New System.Drawing.Size(81, 16)
        Me.lblExchName.TabIndex = 22
        Me.lblExchName.Text = "Exchanger"
        '
        'lblExchName1
        '
        Me.lblExchName1.AutoSize = True
        Me.lblExchName1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblExchName1.ForeColor = System.Drawing.Color.Blue
        Me.lblExchName1.Location = New System.Drawing.Point(125, 24)
        Me.lblExchName1.Name = "lblExchName1"
        Me.lblExchName1.Size = New System.Drawing.Size(49, 16)
        Me.lblExchName1.TabIndex = 23
        Me.lblExchName1.Text = "Name"
        '
        'chkBalanceExch
        '
        Me.chkBalanceExch.AutoSize = True
        Me.chkBalanceExch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkBalanceExch.Location = New System.Drawing.Point(331, 20)
        Me.chkBalanceExch.Name = "chkBalanceExch"
        Me.chkBalanceExch.Size = New System.Drawing.Size(77, 20)
        Me.chkBalanceExch.TabIndex = 24
        Me.chkBalanceExch.Text = "Balance"
        Me.chkBalanceExch.UseVisualStyleBackColor = True
        '
        'lblExchID
        '
        Me.lblExchID.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblExchID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExchID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblExchID.Location = New System.Drawing.Point(12, 55)
        Me.lblExchID.Name = "lblExchID"
        Me.lblExchID.Size = New System.Drawing.Size(118, 22)
        Me.lblExchID.TabIndex = 25
        Me.lblExchID.Text = "ID"
        '
        'txtExchID
        '
        Me.txtExchID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtExchID.Location = New System.Drawing.Point(12, 75)
        Me.txtExchID.Name = "txtExchID"
        Me.txtExchID.Size = New System.Drawing.Size(118, 22)
        Me.txtExchID.TabIndex = 26
        '
        'txtExchDesc
        '
        Me.txtExchDesc.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtExchDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtExchDesc.Location = New System.Drawing.Point(228, 75)
        Me.txtExchDesc.Name = "txtExchDesc"
        Me.txtExchDesc.Size = New System.Drawing.Size(204, 22)
        Me.txtExchDesc.TabIndex = 28
        '
        'lblExchDesc
        '
        Me.lblExchDesc.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExchDesc.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblExchDesc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExchDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblExchDesc.Location = New System.Drawing.Point(228, 55)
        Me.lblExchDesc.Name = "lblExchDesc"
        Me.lblExchDesc.Size = New System.Drawing.Size(204, 22)
        Me.lblExchDesc.TabIndex = 27
        Me.lblExchDesc.Text = "Description"
        '
        'txtArea
        '
        Me.txtArea.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtArea.Location = New System.Drawing.Point(431, 75)
        Me.txtArea.Name = "txtArea"
        Me.txtArea.Size = New System.Drawing.Size(148, 22)
        Me.txtArea.TabIndex = 30
        '
        'lblArea
        '
        Me.lblArea.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblArea.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblArea.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblArea.Location = New System.Drawing.Point(431, 55)
        Me.lblArea.Name = "lblArea"
        Me.lblArea.Size = New System.Drawing.Size(148, 22)
        Me.lblArea.TabIndex = 29
        Me.lblArea.Text = "Area"
        '
        'txtPasses
        '
        Me.txtPasses.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtPasses.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtPasses.Location = New System.Drawing.Point(573, 75)
        Me.txtPasses.Name = "txtPasses"
        Me.txtPasses.Size = New System.Drawing.Size(120, 22)
        Me.txtPasses.TabIndex = 32
        '
        'lblPasses
        '
        Me.lblPasses.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblPasses.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblPasses.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPasses.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPasses.Location = New System.Drawing.Point(573, 55)
        Me.lblPasses.Name = "lblPasses"
        Me.lblPasses.Size = New System.Drawing.Size(120, 22)
        Me.lblPasses.TabIndex = 31
        Me.lblPasses.Text = "Passes"
        '
        'cmdExcelE
        '
        Me.cmdExcelE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcelE.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcelE.Image = CType(resources.GetObject("cmdExcelE.Image"), System.Drawing.Image)
        Me.cmdExcelE.Location = New System.Drawing.Point(767, 132)
        Me.cmdExcelE.Name = "cmdExcelE"
        Me.cmdExcelE.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcelE.TabIndex = 39
        Me.cmdExcelE.UseVisualStyleBackColor = False
        '
        'cboPasses
        '
        Me.cboPasses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPasses.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboPasses.FormattingEnabled = True
        Me.cboPasses.Location = New System.Drawing.Point(473, 76)
        Me.cboPasses.Name = "cboPasses"
        Me.cboPasses.Size = New System.Drawing.Size(120, 21)
        Me.cboPasses.TabIndex = 40
        '
        'lblExch
        '
        Me.lblExch.AutoSize = True
        Me.lblExch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblExch.Location = New System.Drawing.Point(12, 132)
        Me.lblExch.Name = "lblExch"
        Me.lblExch.Size = New System.Drawing.Size(140, 16)
        Me.lblExch.TabIndex = 41
        Me.lblExch.Text = "Exchanger streams"
        '
        'cmdColdStrm
        '
        Me.cmdColdStrm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColdStrm.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdColdStrm.Image = CType(resources.GetObject("cmdColdStrm.Image"), System.Drawing.Image)
        Me.cmdColdStrm.Location = New System.Drawing.Point(328, 260)
        Me.cmdColdStrm.Name = "cmdColdStrm"
        Me.cmdColdStrm.Size = New System.Drawing.Size(20, 20)
        Me.cmdColdStrm.TabIndex = 45
        Me.cmdColdStrm.UseVisualStyleBackColor = False
        '
        'lblHotStrm
        '
        Me.lblHotStrm.AutoSize = True
        Me.lblHotStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHotStrm.ForeColor = System.Drawing.Color.Crimson
        Me.lblHotStrm.Location = New System.Drawing.Point(158, 160)
        Me.lblHotStrm.Name = "lblHotStrm"
        Me.lblHotStrm.Size = New System.Drawing.Size(83, 16)
        Me.lblHotStrm.TabIndex = 46
        Me.lblHotStrm.Text = "Hot stream"
        '
        'lblColdStrm
        '
        Me.lblColdStrm.AutoSize = True
        Me.lblColdStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColdStrm.ForeColor = System.Drawing.Color.Blue
        Me.lblColdStrm.Location = New System.Drawing.Point(158, 265)
        Me.lblColdStrm.Name = "lblColdStrm"
        Me.lblColdStrm.Size = New System.Drawing.Size(91, 16)
        Me.lblColdStrm.TabIndex = 47
        Me.lblColdStrm.Text = "Cold stream"
        '
        'lblHotStrm2
        '
        Me.lblHotStrm2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblHotStrm2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHotStrm2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHotStrm2.ForeColor = System.Drawing.Color.Crimson
        Me.lblHotStrm2.Location = New System.Drawing.Point(15, 160)
        Me.lblHotStrm2.Name = "lblHotStrm2"
        Me.lblHotStrm2.Size = New System.Drawing.Size(115, 20)
        Me.lblHotStrm2.TabIndex = 48
        Me.lblHotStrm2.Text = "Hot stream"
        '
        'cmdHotStrm
        '
        Me.cmdHotStrm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHotStrm.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdHotStrm.Image = CType(resources.GetObject("cmdHotStrm.Image"), System.Drawing.Image)
        Me.cmdHotStrm.Location = New System.Drawing.Point(328, 160)
        Me.cmdHotStrm.Name = "cmdHotStrm"
        Me.cmdHotStrm.Size = New System.Drawing.Size(20, 20)
        Me.cmdHotStrm.TabIndex = 49
        Me.cmdHotStrm.UseVisualStyleBackColor = False
        '
        'lblColdStrm2
        '
        Me.lblColdStrm2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblColdStrm2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColdStrm2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColdStrm2.ForeColor = System.Drawing.Color.Blue
        Me.lblColdStrm2.Location = New System.Drawing.Point(18, 260)
        Me.lblColdStrm2.Name = "lblColdStrm2"
        Me.lblColdStrm2.Size = New System.Drawing.Size(112, 20)
        Me.lblColdStrm2.TabIndex = 50
        Me.lblColdStrm2.Text = "Cold stream"
        '
        'grdExcH
        '
        Me.grdExcH.AllowUserToAddRows = False
        Me.grdExcH.AllowUserToDeleteRows = False
        Me.grdExcH.AllowUserToResizeColumns = False
        Me.grdExcH.AllowUserToResizeRows = False
        Me.grdExcH.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdExcH.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdExcH.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdExcH.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.S, Me.F, Me.T, Me.P, Me.X})
        Me.grdExcH.Location = New System.Drawing.Point(15, 185)
        Me.grdExcH.MultiSelect = False
        Me.grdExcH.Name = "grdExcH"
        Me.grdExcH.RowHeadersVisible = False
        Me.grdExcH.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdExcH.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdExcH.Size = New System.Drawing.Size(778, 54)
        Me.grdExcH.TabIndex = 85
        '
        'S
        '
        Me.S.HeaderText = "Stream"
        Me.S.Name = "S"
        Me.S.Width = 90
        '
        'F
        '
        Me.F.HeaderText = "Function"
        Me.F.Name = "F"
        Me.F.Width = 90
        '
        'T
        '
        Me.T.HeaderText = "Temperature"
        Me.T.Name = "T"
        Me.T.Width = 90
        '
        'P
        '
        Me.P.HeaderText = "Pressure"
        Me.P.Name = "P"
        Me.P.Width = 90
        '
        'X
        '
        Me.X.HeaderText = "Wetness"
        Me.X.Name = "X"
        Me.X.Width = 90
        '
        'grdExcC
        '
        Me.grdExcC.AllowUserToAddRows = False
        Me.grdExcC.AllowUserToDeleteRows = False
        Me.grdExcC.AllowUserToResizeColumns = False
        Me.grdExcC.AllowUserToResizeRows = False
        Me.grdExcC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdExcC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdExcC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdExcC.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewButtonColumn1, Me.DataGridViewButtonColumn2, Me.DataGridViewButtonColumn3, Me.DataGridViewButtonColumn4})
        Me.grdExcC.Location = New System.Drawing.Point(18, 285)
        Me.grdExcC.MultiSelect = False
        Me.grdExcC.Name = "grdExcC"
        Me.grdExcC.RowHeadersVisible = False
        Me.grdExcC.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdExcC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdExcC.Size = New System.Drawing.Size(775, 54)
        Me.grdExcC.TabIndex = 86
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Stream"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 90
        '
        'DataGridViewButtonColumn1
        '
        Me.DataGridViewButtonColumn1.HeaderText = "Function"
        Me.DataGridViewButtonColumn1.Name = "DataGridViewButtonColumn1"
        Me.DataGridViewButtonColumn1.Width = 90
        '
        'DataGridViewButtonColumn2
        '
        Me.DataGridViewButtonColumn2.HeaderText = "Temperature"
        Me.DataGridViewButtonColumn2.Name = "DataGridViewButtonColumn2"
        Me.DataGridViewButtonColumn2.Width = 90
        '
        'DataGridViewButtonColumn3
        '
        Me.DataGridViewButtonColumn3.HeaderText = "Pressure"
        Me.DataGridViewButtonColumn3.Name = "DataGridViewButtonColumn3"
        Me.DataGridViewButtonColumn3.Width = 90
        '
        'DataGridViewButtonColumn4
        '
        Me.DataGridViewButtonColumn4.HeaderText = "Wetness"
        Me.DataGridViewButtonColumn4.Name = "DataGridViewButtonColumn4"
        Me.DataGridViewButtonColumn4.Width = 90
        '
        'frmExch
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 377)
        Me.Controls.Add(Me.grdExcC)
        Me.Controls.Add(Me.grdExcH)
        Me.Controls.Add(Me.lblColdStrm2)
        Me.Controls.Add(Me.cmdHotStrm)
        Me.Controls.Add(Me.lblHotStrm2)
        Me.Controls.Add(Me.lblColdStrm)
        Me.Controls.Add(Me.lblHotStrm)
        Me.Controls.Add(Me.cmdColdStrm)
        Me.Controls.Add(Me.lblExch)
        Me.Controls.Add(Me.cboPasses)
        Me.Controls.Add(Me.cmdExcelE)
        Me.Controls.Add(Me.txtPasses)
        Me.Controls.Add(Me.lblPasses)
        Me.Controls.Add(Me.txtArea)
        Me.Controls.Add(Me.lblArea)
        Me.Controls.Add(Me.txtExchDesc)
        Me.Controls.Add(Me.lblExchDesc)
        Me.Controls.Add(Me.txtExchID)
        Me.Controls.Add(Me.lblExchID)
        Me.Controls.Add(Me.chkBalanceExch)
        Me.Controls.Add(Me.lblExchName1)
        Me.Controls.Add(Me.lblExchName)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MinimizeBox = False
        Me.Name = "frmExch"
        Me.ShowInTaskbar = False
        Me.Text = "frmExch"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdExcH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdExcC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepOK As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblBalance As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdBalance As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepBalance As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblImports As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdImports As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepImports As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExports As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExports As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExports As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExchName As System.Windows.Forms.Label
    Friend WithEvents lblExchName1 As System.Windows.Forms.Label
    Friend WithEvents chkBalanceExch As System.Windows.Forms.CheckBox
    Friend WithEvents lblExchID As System.Windows.Forms.Label
    Friend WithEvents txtExchID As System.Windows.Forms.TextBox
    Friend WithEvents txtExchDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblExchDesc As System.Windows.Forms.Label
    Friend WithEvents txtArea As System.Windows.Forms.TextBox
    Friend WithEvents lblArea As System.Windows.Forms.Label
    Friend WithEvents txtPasses As System.Windows.Forms.TextBox
    Friend WithEvents lblPasses As System.Windows.Forms.Label
    Friend WithEvents cmdExcelE As System.Windows.Forms.Button
    Friend WithEvents cboPasses As System.Windows.Forms.ComboBox
    Friend WithEvents lblExch As System.Windows.Forms.Label
    Friend WithEvents cmdColdStrm As System.Windows.Forms.Button
    Friend WithEvents lblHotStrm As System.Windows.Forms.Label
    Friend WithEvents lblColdStrm As System.Windows.Forms.Label
    Friend WithEvents lblHotStrm2 As System.Windows.Forms.Label
    Friend WithEvents cmdHotStrm As System.Windows.Forms.Button
    Friend WithEvents lblColdStrm2 As System.Windows.Forms.Label
    Friend WithEvents grdExcH As System.Windows.Forms.DataGridView
    Friend WithEvents S As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents F As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents T As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents P As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents X As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents grdExcC As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewButtonColumn1 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents DataGridViewButtonColumn2 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents DataGridViewButtonColumn3 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents DataGridViewButtonColumn4 As System.Windows.Forms.DataGridViewButtonColumn
End Class
End Namespace
