Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNode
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNode))
        Me.cmdAddR = New System.Windows.Forms.Button()
        Me.cmdDeleteR = New System.Windows.Forms.Button()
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
        Me.lblInfo = New System.Windows.Forms.ToolStripLabel()
        Me.cmdInfo = New System.Windows.Forms.ToolStripButton()
        Me.sepInfo = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblNodeName = New System.Windows.Forms.Label()
        Me.lblNodeName1 = New System.Windows.Forms.Label()
        Me.lblNodeID = New System.Windows.Forms.Label()
        Me.lblNodeDesc = New System.Windows.Forms.Label()
        Me.txtNodeID = New System.Windows.Forms.TextBox()
        Me.txtNodeDesc = New System.Windows.Forms.TextBox()
        Me.lblAboveSea = New System.Windows.Forms.Label()
        Me.lblPresName = New System.Windows.Forms.Label()
        Me.txtAboveSea = New System.Windows.Forms.TextBox()
        Me.txtPresName = New System.Windows.Forms.TextBox()
        Me.cmdPresName = New System.Windows.Forms.Button()
        Me.chkRHeat = New System.Windows.Forms.CheckBox()
        Me.chkElements = New System.Windows.Forms.CheckBox()
        Me.lblStrm = New System.Windows.Forms.Label()
        Me.lblReac = New System.Windows.Forms.Label()
        Me.grdNReac = New System.Windows.Forms.DataGridView()
        Me.R = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdExcelS = New System.Windows.Forms.Button()
        Me.cmdExcelR = New System.Windows.Forms.Button()
        Me.fraNodeSort = New System.Windows.Forms.GroupBox()
        Me.chkRNode = New System.Windows.Forms.CheckBox()
        Me.chkHNode = New System.Windows.Forms.CheckBox()
        Me.chkHydraulicNode = New System.Windows.Forms.CheckBox()
        Me.chkBalanceNode = New System.Windows.Forms.CheckBox()
        Me.grdNStrm = New System.Windows.Forms.DataGridView()
        Me.S = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.F = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.T = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.P = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.X = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.lblMeasure = New System.Windows.Forms.Label()
        Me.cmdInfoS = New System.Windows.Forms.Button()
        Me.cmdPictName = New System.Windows.Forms.Button()
        Me.txtPictName = New System.Windows.Forms.TextBox()
        Me.lblPictName = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdNReac, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraNodeSort.SuspendLayout()
        CType(Me.grdNStrm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAddR
        '
        Me.cmdAddR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddR.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAddR.Image = CType(resources.GetObject("cmdAddR.Image"), System.Drawing.Image)
        Me.cmdAddR.Location = New System.Drawing.Point(776, 183)
        Me.cmdAddR.Name = "cmdAddR"
        Me.cmdAddR.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddR.TabIndex = 18
        Me.cmdAddR.UseVisualStyleBackColor = False
        '
        'cmdDeleteR
        '
        Me.cmdDeleteR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteR.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDeleteR.Image = CType(resources.GetObject("cmdDeleteR.Image"), System.Drawing.Image)
        Me.cmdDeleteR.Location = New System.Drawing.Point(776, 216)
        Me.cmdDeleteR.Name = "cmdDeleteR"
        Me.cmdDeleteR.Size = New System.Drawing.Size(26, 26)
        Me.cmdDeleteR.TabIndex = 19
        Me.cmdDeleteR.UseVisualStyleBackColor = False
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblCancel, Me.cmdCancel, Me.sepCancel, Me.lblBalance, Me.cmdBalance, Me.sepBalance, Me.lblImports, Me.cmdImports, Me.sepImports, Me.lblExports, Me.cmdExports, Me.sepExports, Me.lblInfo, Me.cmdInfo, Me.sepInfo, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(809, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 449)
        Me.ToolStrip1.TabIndex = 20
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
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(75, 14)
        Me.lblInfo.Text = "Info"
        '
        'cmdInfo
        '
        Me.cmdInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(75, 36)
        Me.cmdInfo.Text = "ToolStripButton1"
        '
        'sepInfo
        '
        Me.sepInfo.Name = "sepInfo"
        Me.sepInfo.Size = New System.Drawing.Size(75, 6)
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
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
        '
        'lblNodeName
        '
        Me.lblNodeName.AutoSize = True
        Me.lblNodeName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblNodeName.Location = New System.Drawing.Point(9, 9)
        Me.lblNodeName.Name = "lblNodeName"
        Me.lblNodeName.Size = New System.Drawing.Size(49, 16)
        Me.lblNodeName.TabIndex = 21
        Me.lblNodeName.Text = "Name"
        '
        'lblNodeName1
        '
        Me.lblNodeName1.AutoSize = True
        Me.lblNodeName1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblNodeName1.ForeColor = System.Drawing.Color.Blue
        Me.lblNodeName1.Location = New System.Drawing.Point(64, 9)
        Me.lblNodeName1.Name = "lblNodeName1"
        Me.lblNodeName1.Size = New System.Drawing.Size(49, 16)
        Me.lblNodeName1.TabIndex = 22
        Me.lblNodeName1.Text = "Name"
        '
        'lblNodeID
        '
        Me.lblNodeID.AutoSize = True
        Me.lblNodeID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblNodeID.Location = New System.Drawing.Point(9, 34)
        Me.lblNodeID.Name = "lblNodeID"
        Me.lblNodeID.Size = New System.Drawing.Size(21, 16)
        Me.lblNodeID.TabIndex = 23
        Me.lblNodeID.Text = "ID"
        '
        'lblNodeDesc
        '
        Me.lblNodeDesc.AutoSize = True
        Me.lblNodeDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblNodeDesc.Location = New System.Drawing.Point(121, 34)
        Me.lblNodeDesc.Name = "lblNodeDesc"
        Me.lblNodeDesc.Size = New System.Drawing.Size(76, 16)
        Me.lblNodeDesc.TabIndex = 24
        Me.lblNodeDesc.Text = "Description"
        '
        'txtNodeID
        '
        Me.txtNodeID.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNodeID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtNodeID.Location = New System.Drawing.Point(10, 53)
        Me.txtNodeID.Name = "txtNodeID"
        Me.txtNodeID.Size = New System.Drawing.Size(110, 22)
        Me.txtNodeID.TabIndex = 25
        '
        'txtNodeDesc
        '
        Me.txtNodeDesc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNodeDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtNodeDesc.Location = New System.Drawing.Point(118, 53)
        Me.txtNodeDesc.Name = "txtNodeDesc"
        Me.txtNodeDesc.Size = New System.Drawing.Size(458, 22)
        Me.txtNodeDesc.TabIndex = 26
        '
        'lblAboveSea
        '
        Me.lblAboveSea.AutoSize = True
        Me.lblAboveSea.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAboveSea.Location = New System.Drawing.Point(9, 78)
        Me.lblAboveSea.Name = "lblAboveSea"
        Me.lblAboveSea.Size = New System.Drawing.Size(106, 16)
        Me.lblAboveSea.TabIndex = 27
        Me.lblAboveSea.Text = "Above sea level"
        '
        'lblPresName
        '
        Me.lblPresName.AutoSize = True
        Me.lblPresName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPresName.Location = New System.Drawing.Point(121, 78)
        Me.lblPresName.Name = "lblPresName"
        Me.lblPresName.Size = New System.Drawing.Size(98, 16)
        Me.lblPresName.TabIndex = 28
        Me.lblPresName.Text = "Node pressure"
        '
        'txtAboveSea
        '
        Me.txtAboveSea.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtAboveSea.Location = New System.Drawing.Point(10, 97)
        Me.txtAboveSea.MaxLength = 16
        Me.txtAboveSea.Name = "txtAboveSea"
        Me.txtAboveSea.Size = New System.Drawing.Size(110, 22)
        Me.txtAboveSea.TabIndex = 29
        '
        'txtPresName
        '
        Me.txtPresName.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.txtPresName.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPresName.Enabled = False
        Me.txtPresName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtPresName.Location = New System.Drawing.Point(118, 97)
        Me.txtPresName.Name = "txtPresName"
        Me.txtPresName.Size = New System.Drawing.Size(142, 22)
        Me.txtPresName.TabIndex = 30
        '
        'cmdPresName
        '
        Me.cmdPresName.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdPresName.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPresName.Image = CType(resources.GetObject("cmdPresName.Image"), System.Drawing.Image)
        Me.cmdPresName.Location = New System.Drawing.Point(242, 98)
        Me.cmdPresName.Name = "cmdPresName"
        Me.cmdPresName.Size = New System.Drawing.Size(20, 18)
        Me.cmdPresName.TabIndex = 31
        Me.cmdPresName.UseVisualStyleBackColor = False
        '
        'chkRHeat
        '
        Me.chkRHeat.AutoSize = True
        Me.chkRHeat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkRHeat.Location = New System.Drawing.Point(12, 132)
        Me.chkRHeat.Name = "chkRHeat"
        Me.chkRHeat.Size = New System.Drawing.Size(217, 20)
        Me.chkRHeat.TabIndex = 32
        Me.chkRHeat.Text = "Use database to calc. reac.heat"
        Me.chkRHeat.UseVisualStyleBackColor = True
        '
        'chkElements
        '
        Me.chkElements.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkElements.AutoSize = True
        Me.chkElements.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkElements.Location = New System.Drawing.Point(628, 132)
        Me.chkElements.Name = "chkElements"
        Me.chkElements.Size = New System.Drawing.Size(129, 20)
        Me.chkElements.TabIndex = 33
        Me.chkElements.Text = "Invariant balance"
        Me.chkElements.UseVisualStyleBackColor = True
        '
        'lblStrm
        '
        Me.lblStrm.AutoSize = True
        Me.lblStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStrm.Location = New System.Drawing.Point(8, 163)
        Me.lblStrm.Name = "lblStrm"
        Me.lblStrm.Size = New System.Drawing.Size(142, 16)
        Me.lblStrm.TabIndex = 34
        Me.lblStrm.Text = "Node incident streams"
        '
        'lblReac
        '
        Me.lblReac.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReac.AutoSize = True
        Me.lblReac.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblReac.Location = New System.Drawing.Point(596, 163)
        Me.lblReac.Name = "lblReac"
        Me.lblReac.Size = New System.Drawing.Size(116, 16)
        Me.lblReac.TabIndex = 35
        Me.lblReac.Text = "Reactions in node"
        '
        'grdNReac
        '
        Me.grdNReac.AllowUserToAddRows = False
        Me.grdNReac.AllowUserToDeleteRows = False
        Me.grdNReac.AllowUserToResizeColumns = False
        Me.grdNReac.AllowUserToResizeRows = False
        Me.grdNReac.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdNReac.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdNReac.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdNReac.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.R})
        Me.grdNReac.Location = New System.Drawing.Point(599, 183)
        Me.grdNReac.Name = "grdNReac"
        Me.grdNReac.RowHeadersVisible = False
        Me.grdNReac.RowHeadersWidth = 4
        Me.grdNReac.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdNReac.Size = New System.Drawing.Size(171, 245)
        Me.grdNReac.TabIndex = 37
        '
        'R
        '
        Me.R.HeaderText = "Reaction"
        Me.R.Name = "R"
        Me.R.ReadOnly = True
        Me.R.Width = 155
        '
        'cmdExcelS
        '
        Me.cmdExcelS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcelS.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcelS.Image = CType(resources.GetObject("cmdExcelS.Image"), System.Drawing.Image)
        Me.cmdExcelS.Location = New System.Drawing.Point(550, 185)
        Me.cmdExcelS.Name = "cmdExcelS"
        Me.cmdExcelS.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcelS.TabIndex = 38
        Me.cmdExcelS.UseVisualStyleBackColor = False
        '
        'cmdExcelR
        '
        Me.cmdExcelR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcelR.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcelR.Image = CType(resources.GetObject("cmdExcelR.Image"), System.Drawing.Image)
        Me.cmdExcelR.Location = New System.Drawing.Point(776, 248)
        Me.cmdExcelR.Name = "cmdExcelR"
        Me.cmdExcelR.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcelR.TabIndex = 39
        Me.cmdExcelR.UseVisualStyleBackColor = False
        '
        'fraNodeSort
        '
        Me.fraNodeSort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraNodeSort.BackColor = System.Drawing.SystemColors.Info
        Me.fraNodeSort.Controls.Add(Me.chkRNode)
        Me.fraNodeSort.Controls.Add(Me.chkHNode)
        Me.fraNodeSort.Controls.Add(Me.chkHydraulicNode)
        Me.fraNodeSort.Controls.Add(Me.chkBalanceNode)
        Me.fraNodeSort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraNodeSort.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraNodeSort.Location = New System.Drawing.Point(599, 0)
        Me.fraNodeSort.Name = "fraNodeSort"
        Me.fraNodeSort.Size = New System.Drawing.Size(203, 126)
        Me.fraNodeSort.TabIndex = 40
        Me.fraNodeSort.TabStop = False
        Me.fraNodeSort.Text = "Sort of calculations"
        '
        'chkRNode
        '
        Me.chkRNode.AutoSize = True
        Me.chkRNode.Location = New System.Drawing.Point(29, 97)
        Me.chkRNode.Name = "chkRNode"
        Me.chkRNode.Size = New System.Drawing.Size(118, 20)
        Me.chkRNode.TabIndex = 3
        Me.chkRNode.Text = "Reaction Node"
        Me.chkRNode.UseVisualStyleBackColor = True
        '
        'chkHNode
        '
        Me.chkHNode.AutoSize = True
        Me.chkHNode.Location = New System.Drawing.Point(29, 74)
        Me.chkHNode.Name = "chkHNode"
        Me.chkHNode.Size = New System.Drawing.Size(93, 20)
        Me.chkHNode.TabIndex = 2
        Me.chkHNode.Text = "Heat Node"
        Me.chkHNode.UseVisualStyleBackColor = True
        '
        'chkHydraulicNode
        '
        Me.chkHydraulicNode.AutoSize = True
        Me.chkHydraulicNode.Location = New System.Drawing.Point(29, 53)
        Me.chkHydraulicNode.Name = "chkHydraulicNode"
        Me.chkHydraulicNode.Size = New System.Drawing.Size(121, 20)
        Me.chkHydraulicNode.TabIndex = 1
        Me.chkHydraulicNode.Text = "Hydraulic Node"
        Me.chkHydraulicNode.UseVisualStyleBackColor = True
        '
        'chkBalanceNode
        '
        Me.chkBalanceNode.AutoSize = True
        Me.chkBalanceNode.Location = New System.Drawing.Point(29, 26)
        Me.chkBalanceNode.Name = "chkBalanceNode"
        Me.chkBalanceNode.Size = New System.Drawing.Size(114, 20)
        Me.chkBalanceNode.TabIndex = 0
        Me.chkBalanceNode.Text = "Balance Node"
        Me.chkBalanceNode.UseVisualStyleBackColor = True
        '
        'grdNStrm
        '
        Me.grdNStrm.AllowUserToAddRows = False
        Me.grdNStrm.AllowUserToDeleteRows = False
        Me.grdNStrm.AllowUserToResizeColumns = False
        Me.grdNStrm.AllowUserToResizeRows = False
        Me.grdNStrm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdNStrm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdNStrm.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdNStrm.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.S, Me.F, Me.T, Me.P, Me.X})
        Me.grdNStrm.Location = New System.Drawing.Point(12, 185)
        Me.grdNStrm.MultiSelect = False
        Me.grdNStrm.Name = "grdNStrm"
        Me.grdNStrm.RowHeadersVisible = False
        Me.grdNStrm.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdNStrm.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdNStrm.Size = New System.Drawing.Size(532, 243)
        Me.grdNStrm.TabIndex = 84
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
        'lblMeasure
        '
        Me.lblMeasure.AutoSize = True
        Me.lblMeasure.Location = New System.Drawing.Point(513, 36)
        Me.lblMeasure.Name = "lblMeasure"
        Me.lblMeasure.Size = New System.Drawing.Size(58, 13)
        Me.lblMeasure.TabIndex = 112
        Me.lblMeasure.Text = "lblMeasure"
        Me.lblMeasure.Visible = False
        '
        'cmdInfoS
        '
        Me.cmdInfoS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInfoS.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdInfoS.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfoS.Location = New System.Drawing.Point(550, 216)
        Me.cmdInfoS.Name = "cmdInfoS"
        Me.cmdInfoS.Size = New System.Drawing.Size(26, 26)
        Me.cmdInfoS.TabIndex = 113
        Me.cmdInfoS.Text = "?"
        Me.cmdInfoS.UseVisualStyleBackColor = False
        '
        'cmdPictName
        '
        Me.cmdPictName.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmdPictName.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPictName.Image = CType(resources.GetObject("cmdPictName.Image"), System.Drawing.Image)
        Me.cmdPictName.Location = New System.Drawing.Point(555, 98)
        Me.cmdPictName.Name = "cmdPictName"
        Me.cmdPictName.Size = New System.Drawing.Size(20, 18)
        Me.cmdPictName.TabIndex = 115
        Me.cmdPictName.UseVisualStyleBackColor = False
        '
        'txtPictName
        '
        Me.txtPictName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPictName.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPictName.Enabled = False
        Me.txtPictName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtPictName.Location = New System.Drawing.Point(268, 97)
        Me.txtPictName.Name = "txtPictName"
        Me.txtPictName.Size = New System.Drawing.Size(307, 22)
        Me.txtPictName.TabIndex = 114
        '
        'lblPictName
        '
        Me.lblPictName.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblPictName.AutoSize = True
        Me.lblPictName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPictName.Location = New System.Drawing.Point(265, 78)
        Me.lblPictName.Name = "lblPictName"
        Me.lblPictName.Size = New System.Drawing.Size(83, 16)
        Me.lblPictName.TabIndex = 116
        Me.lblPictName.Text = "Node image"
        '
        'frmNode
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 436)
        Me.Controls.Add(Me.lblPictName)
        Me.Controls.Add(Me.cmdPictName)
        Me.Controls.Add(Me.txtPictName)
        Me.Controls.Add(Me.cmdInfoS)
        Me.Controls.Add(Me.lblMeasure)
        Me.Controls.Add(Me.grdNStrm)
        Me.Controls.Add(Me.fraNodeSort)
        Me.Controls.Add(Me.cmdExcelR)
        Me.Controls.Add(Me.cmdExcelS)
        Me.Controls.Add(Me.grdNReac)
        Me.Controls.Add(Me.lblReac)
        Me.Controls.Add(Me.lblStrm)
        Me.Controls.Add(Me.chkElements)
        Me.Controls.Add(Me.chkRHeat)
        Me.Controls.Add(Me.cmdPresName)
        Me.Controls.Add(Me.txtPresName)
        Me.Controls.Add(Me.txtAboveSea)
        Me.Controls.Add(Me.lblPresName)
        Me.Controls.Add(Me.lblAboveSea)
        Me.Controls.Add(Me.txtNodeDesc)
        Me.Controls.Add(Me.txtNodeID)
        Me.Controls.Add(Me.lblNodeDesc)
        Me.Controls.Add(Me.lblNodeID)
        Me.Controls.Add(Me.lblNodeName1)
        Me.Controls.Add(Me.lblNodeName)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.cmdDeleteR)
        Me.Controls.Add(Me.cmdAddR)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmNode"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmNode"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdNReac, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraNodeSort.ResumeLayout(False)
        Me.fraNodeSort.PerformLayout()
        CType(Me.grdNStrm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdAddR As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteR As System.Windows.Forms.Button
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
    Friend WithEvents lblInfo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdInfo As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepInfo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblNodeName As System.Windows.Forms.Label
    Friend WithEvents lblNodeName1 As System.Windows.Forms.Label
    Friend WithEvents lblNodeID As System.Windows.Forms.Label
    Friend WithEvents lblNodeDesc As System.Windows.Forms.Label
    Friend WithEvents txtNodeID As System.Windows.Forms.TextBox
    Friend WithEvents txtNodeDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblAboveSea As System.Windows.Forms.Label
    Friend WithEvents lblPresName As System.Windows.Forms.Label
    Friend WithEvents txtAboveSea As System.Windows.Forms.TextBox
    Friend WithEvents txtPresName As System.Windows.Forms.TextBox
    Friend WithEvents cmdPresName As System.Windows.Forms.Button
    Friend WithEvents chkRHeat As System.Windows.Forms.CheckBox
    Friend WithEvents chkElements As System.Windows.Forms.CheckBox
    Friend WithEvents lblStrm As System.Windows.Forms.Label
    Friend WithEvents lblReac As System.Windows.Forms.Label
    Friend WithEvents grdNReac As System.Windows.Forms.DataGridView
    Friend WithEvents cmdExcelS As System.Windows.Forms.Button
    Friend WithEvents cmdExcelR As System.Windows.Forms.Button
    Friend WithEvents fraNodeSort As System.Windows.Forms.GroupBox
    Friend WithEvents chkRNode As System.Windows.Forms.CheckBox
    Friend WithEvents chkHNode As System.Windows.Forms.CheckBox
    Friend WithEvents chkHydraulicNode As System.Windows.Forms.CheckBox
    Friend WithEvents chkBalanceNode As System.Windows.Forms.CheckBox
    Friend WithEvents grdNStrm As System.Windows.Forms.DataGridView
    Friend WithEvents S As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents F As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents T As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents P As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents X As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents R As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
    Friend WithEvents cmdInfoS As System.Windows.Forms.Button
    Friend WithEvents cmdPictName As System.Windows.Forms.Button
    Friend WithEvents txtPictName As System.Windows.Forms.TextBox
    Friend WithEvents lblPictName As System.Windows.Forms.Label

End Class
End Namespace
