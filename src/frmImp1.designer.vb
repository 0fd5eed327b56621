Namespace Torlafen.Net
Partial Class frmImp1
  Inherits System.Windows.Forms.Form


  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmImp1))
    Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
    Dim DataGridViewCellStyle2 As DataGridViewCellStyle = New DataGridViewCellStyle()
    Dim DataGridViewCellStyle3 As DataGridViewCellStyle = New DataGridViewCellStyle()
    Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
    Dim DataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
    Dim DataGridViewCellStyle6 As DataGridViewCellStyle = New DataGridViewCellStyle()
    Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
    Me.cmdOK = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
    Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmdCheck = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmdEnbloc = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
    Me.grdImpC = New System.Windows.Forms.DataGridView()
    Me.lblQty = New System.Windows.Forms.Label()
    Me.lblTask = New System.Windows.Forms.Label()
    Me.lblQtyC = New System.Windows.Forms.Label()
    Me.grdImp = New System.Windows.Forms.DataGridView()
    Me.tabImp = New System.Windows.Forms.TabControl()
    Me.TabPage1 = New System.Windows.Forms.TabPage()
    Me.TabPage2 = New System.Windows.Forms.TabPage()
    Me.lblCode = New System.Windows.Forms.Label()
    Me.cboCode = New System.Windows.Forms.ComboBox()
    Me.txtFind = New System.Windows.Forms.TextBox()
    Me.lblTag = New System.Windows.Forms.Label()
    Me.lvwTag0 = New System.Windows.Forms.ListBox()
    Me.sbrHelp = New System.Windows.Forms.StatusStrip()
    Me.lblVariable = New System.Windows.Forms.ToolStripStatusLabel()
    Me.lblInfo = New System.Windows.Forms.ToolStripStatusLabel()
    Me.lblValue = New System.Windows.Forms.ToolStripStatusLabel()
    Me.lblMeasureCN = New System.Windows.Forms.Label()
    Me.lblMeasure = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.ToolStrip1.SuspendLayout()
    CType(Me.grdImpC, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdImp, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.tabImp.SuspendLayout()
    Me.sbrHelp.SuspendLayout()
    Me.SuspendLayout()
    '
    'ToolStrip1
    '
    Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ToolStrip1.AutoSize = False
    Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
    Me.ToolStrip1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
    Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.ToolStripSeparator7, Me.cmdCancel, Me.Separator105, Me.cmdCheck, Me.ToolStripSeparator1, Me.cmdEnbloc, Me.ToolStripSeparator2, Me.cmdExcel, Me.ToolStripSeparator5, Me.cmdHelp, Me.ToolStripSeparator6})
    Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
    Me.ToolStrip1.Location = New System.Drawing.Point(936, 1)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(77, 430)
    Me.ToolStrip1.TabIndex = 23
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'cmdOK
    '
    Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
    Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.Size = New System.Drawing.Size(75, 50)
    Me.cmdOK.Text = "Accept"
    Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
    '
    'ToolStripSeparator7
    '
    Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
    Me.ToolStripSeparator7.Size = New System.Drawing.Size(75, 6)
    '
    'cmdCancel
    '
    Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
    Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(75, 50)
    Me.cmdCancel.Text = "Cancel"
    Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
    '
    'Separator105
    '
    Me.Separator105.Name = "Separator105"
    Me.Separator105.Size = New System.Drawing.Size(75, 6)
    '
    'cmdCheck
    '
    Me.cmdCheck.AutoSize = False
    Me.cmdCheck.Image = CType(resources.GetObject("cmdCheck.Image"), System.Drawing.Image)
    Me.cmdCheck.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdCheck.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdCheck.Name = "cmdCheck"
    Me.cmdCheck.Size = New System.Drawing.Size(75, 50)
    Me.cmdCheck.Text = "Check"
    Me.cmdCheck.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
    Me.cmdCheck.ToolTipText = "Check"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
    '
    'cmdEnbloc
    '
    Me.cmdEnbloc.AutoSize = False
    Me.cmdEnbloc.Image = CType(resources.GetObject("cmdEnbloc.Image"), System.Drawing.Image)
    Me.cmdEnbloc.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.cmdEnbloc.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.cmdEnbloc.Name = "cmdEnbloc"
    Me.cmdEnbloc.Size = New System.Drawing.Size(75, 50)
    Me.cmdEnbloc.Text = "Enblock"
    Me.cmdEnbloc.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
    Me.cmdEnbloc.ToolTipText = "Enbloc"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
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
    'ToolStripSeparator5
    '
    Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
    Me.ToolStripSeparator5.Size = New System.Drawing.Size(75, 6)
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
    'ToolStripSeparator6
    '
    Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
    Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
    '
    'grdImpC
    '
    Me.grdImpC.AllowUserToAddRows = False
    Me.grdImpC.AllowUserToDeleteRows = False
    Me.grdImpC.AllowUserToResizeRows = False
    Me.grdImpC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.grdImpC.BorderStyle = System.Windows.Forms.BorderStyle.None
    DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.grdImpC.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
    Me.grdImpC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
    DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
    DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
    Me.grdImpC.DefaultCellStyle = DataGridViewCellStyle2
    Me.grdImpC.Location = New System.Drawing.Point(1, 316)
    Me.grdImpC.MultiSelect = False
    Me.grdImpC.Name = "grdImpC"
    DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.grdImpC.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
    Me.grdImpC.RowHeadersVisible = False
    Me.grdImpC.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.grdImpC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
    Me.grdImpC.Size = New System.Drawing.Size(616, 115)
    Me.grdImpC.TabIndex = 101
    '
    'lblQty
    '
    Me.lblQty.BackColor = System.Drawing.Color.WhiteSmoke
    Me.lblQty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblQty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblQty.Location = New System.Drawing.Point(290, 28)
    Me.lblQty.Name = "lblQty"
    Me.lblQty.Size = New System.Drawing.Size(327, 19)
    Me.lblQty.TabIndex = 100
    Me.lblQty.Text = "User-defined import tags"
    Me.lblQty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblTask
    '
    Me.lblTask.BackColor = System.Drawing.Color.WhiteSmoke
    Me.lblTask.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblTask.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblTask.ForeColor = System.Drawing.Color.Blue
    Me.lblTask.Location = New System.Drawing.Point(1, 28)
    Me.lblTask.Name = "lblTask"
    Me.lblTask.Size = New System.Drawing.Size(283, 19)
    Me.lblTask.TabIndex = 99
    Me.lblTask.Text = "Task variables"
    Me.lblTask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblQtyC
    '
    Me.lblQtyC.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.lblQtyC.AutoSize = True
    Me.lblQtyC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblQtyC.ForeColor = System.Drawing.Color.Blue
    Me.lblQtyC.Location = New System.Drawing.Point(0, 297)
    Me.lblQtyC.Name = "lblQtyC"
    Me.lblQtyC.Size = New System.Drawing.Size(110, 16)
    Me.lblQtyC.TabIndex = 98
    Me.lblQtyC.Text = "Concentrations"
    '
    'grdImp
    '
    Me.grdImp.AllowUserToAddRows = False
    Me.grdImp.AllowUserToDeleteRows = False
    Me.grdImp.AllowUserToResizeRows = False
    Me.grdImp.BorderStyle = System.Windows.Forms.BorderStyle.None
    DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.grdImp.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
    Me.grdImp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
    DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
    DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
    Me.grdImp.DefaultCellStyle = DataGridViewCellStyle5
    Me.grdImp.Location = New System.Drawing.Point(1, 50)
    Me.grdImp.MultiSelect = False
    Me.grdImp.Name = "grdImp"
    DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.grdImp.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
    Me.grdImp.RowHeadersVisible = False
    Me.grdImp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.grdImp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
    Me.grdImp.Size = New System.Drawing.Size(623, 243)
    Me.grdImp.TabIndex = 97
    '
    'tabImp
    '
    Me.tabImp.Controls.Add(Me.TabPage1)
    Me.tabImp.Controls.Add(Me.TabPage2)
    Me.tabImp.Location = New System.Drawing.Point(1, 3)
    Me.tabImp.Name = "tabImp"
    Me.tabImp.SelectedIndex = 0
    Me.tabImp.Size = New System.Drawing.Size(617, 26)
    Me.tabImp.TabIndex = 96
    '
    'TabPage1
    '
    Me.TabPage1.Location = New System.Drawing.Point(4, 22)
    Me.TabPage1.Name = "TabPage1"
    Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage1.Size = New System.Drawing.Size(609, 0)
    Me.TabPage1.TabIndex = 0
    Me.TabPage1.Text = "TabPage1"
    Me.TabPage1.UseVisualStyleBackColor = True
    '
    'TabPage2
    '
    Me.TabPage2.Location = New System.Drawing.Point(4, 22)
    Me.TabPage2.Name = "TabPage2"
    Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage2.Size = New System.Drawing.Size(609, 0)
    Me.TabPage2.TabIndex = 1
    Me.TabPage2.Text = "TabPage2"
    Me.TabPage2.UseVisualStyleBackColor = True
    '
    'lblCode
    '
    Me.lblCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblCode.BackColor = System.Drawing.Color.LightGray
    Me.lblCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblCode.ForeColor = System.Drawing.Color.Blue
    Me.lblCode.Location = New System.Drawing.Point(750, 6)
    Me.lblCode.Name = "lblCode"
    Me.lblCode.Size = New System.Drawing.Size(183, 19)
    Me.lblCode.TabIndex = 102
    Me.lblCode.Text = "Data source"
    Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'cboCode
    '
    Me.cboCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cboCode.BackColor = System.Drawing.Color.WhiteSmoke
    Me.cboCode.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.cboCode.FormattingEnabled = True
    Me.cboCode.Location = New System.Drawing.Point(750, 26)
    Me.cboCode.Name = "cboCode"
    Me.cboCode.Size = New System.Drawing.Size(183, 23)
    Me.cboCode.TabIndex = 103
    '
    'txtFind
    '
    Me.txtFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtFind.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtFind.Location = New System.Drawing.Point(750, 50)
    Me.txtFind.Name = "txtFind"
    Me.txtFind.Size = New System.Drawing.Size(183, 21)
    Me.txtFind.TabIndex = 104
    '
    'lblTag
    '
    Me.lblTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblTag.BackColor = System.Drawing.Color.LightGray
    Me.lblTag.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblTag.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblTag.ForeColor = System.Drawing.Color.Blue
    Me.lblTag.Location = New System.Drawing.Point(749, 74)
    Me.lblTag.Name = "lblTag"
    Me.lblTag.Size = New System.Drawing.Size(183, 19)
    Me.lblTag.TabIndex = 106
    Me.lblTag.Text = "Tag name"
    Me.lblTag.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lvwTag0
    '
    Me.lvwTag0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lvwTag0.BackColor = System.Drawing.Color.Honeydew
    Me.lvwTag0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lvwTag0.FormattingEnabled = True
    Me.lvwTag0.ItemHeight = 15
    Me.lvwTag0.Location = New System.Drawing.Point(752, 97)
    Me.lvwTag0.Name = "lvwTag0"
    Me.lvwTag0.Size = New System.Drawing.Size(179, 334)
    Me.lvwTag0.TabIndex = 107
    '
    'sbrHelp
    '
    Me.sbrHelp.BackColor = System.Drawing.SystemColors.MenuBar
    Me.sbrHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblVariable, Me.lblInfo, Me.lblValue})
    Me.sbrHelp.Location = New System.Drawing.Point(0, 435)
    Me.sbrHelp.Name = "sbrHelp"
    Me.sbrHelp.Size = New System.Drawing.Size(1013, 24)
    Me.sbrHelp.TabIndex = 108
    Me.sbrHelp.Text = "StatusStrip1"
    '
    'lblVariable
    '
    Me.lblVariable.AutoSize = False
    Me.lblVariable.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
    Me.lblVariable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
    Me.lblVariable.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblVariable.Name = "lblVariable"
    Me.lblVariable.Size = New System.Drawing.Size(135, 19)
    Me.lblVariable.Text = "Variable"
    Me.lblVariable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'lblInfo
    '
    Me.lblInfo.AutoSize = False
    Me.lblInfo.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
    Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblInfo.Name = "lblInfo"
    Me.lblInfo.Size = New System.Drawing.Size(135, 19)
    Me.lblInfo.Text = "Info"
    '
    'lblValue
    '
    Me.lblValue.AutoSize = False
    Me.lblValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblValue.Name = "lblValue"
    Me.lblValue.Size = New System.Drawing.Size(280, 19)
    Me.lblValue.Text = "Value and unit"
    Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblMeasureCN
    '
    Me.lblMeasureCN.AutoSize = True
    Me.lblMeasureCN.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblMeasureCN.Location = New System.Drawing.Point(655, 135)
    Me.lblMeasureCN.Name = "lblMeasureCN"
    Me.lblMeasureCN.Size = New System.Drawing.Size(91, 15)
    Me.lblMeasureCN.TabIndex = 109
    Me.lblMeasureCN.Text = "lblMeasureCN"
    Me.lblMeasureCN.Visible = False
    '
    'lblMeasure
    '
    Me.lblMeasure.AutoSize = True
    Me.lblMeasure.Location = New System.Drawing.Point(655, 109)
    Me.lblMeasure.Name = "lblMeasure"
    Me.lblMeasure.Size = New System.Drawing.Size(58, 13)
    Me.lblMeasure.TabIndex = 111
    Me.lblMeasure.Text = "lblMeasure"
    Me.lblMeasure.Visible = False
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(487, 223)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(39, 13)
    Me.Label2.TabIndex = 112
    Me.Label2.Text = "Label2"
    Me.Label2.Visible = False
    '
    'frmImp1
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.BackColor = System.Drawing.Color.Ivory
    Me.ClientSize = New System.Drawing.Size(1013, 459)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.lblMeasure)
    Me.Controls.Add(Me.lblMeasureCN)
    Me.Controls.Add(Me.sbrHelp)
    Me.Controls.Add(Me.lvwTag0)
    Me.Controls.Add(Me.lblTag)
    Me.Controls.Add(Me.txtFind)
    Me.Controls.Add(Me.cboCode)
    Me.Controls.Add(Me.lblCode)
    Me.Controls.Add(Me.grdImpC)
    Me.Controls.Add(Me.lblQty)
    Me.Controls.Add(Me.lblTask)
    Me.Controls.Add(Me.lblQtyC)
    Me.Controls.Add(Me.grdImp)
    Me.Controls.Add(Me.tabImp)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.Name = "frmImp1"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Import configuration"
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    CType(Me.grdImpC, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdImp, System.ComponentModel.ISupportInitialize).EndInit()
    Me.tabImp.ResumeLayout(False)
    Me.sbrHelp.ResumeLayout(False)
    Me.sbrHelp.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
  Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
  Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmdCheck As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
