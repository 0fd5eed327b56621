Namespace Torlafen.Net
Partial Class frmExp
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExp))
        Me.lblQtyC = New System.Windows.Forms.Label()
        Me.grdImp = New System.Windows.Forms.DataGridView()
        Me.C1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C2 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.C3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C7 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.C8 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tabImp = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExclude = New System.Windows.Forms.ToolStripLabel()
        Me.fraExclVals = New System.Windows.Forms.GroupBox()
        Me.chkExclValue2 = New System.Windows.Forms.CheckBox()
        Me.chkExclValue1 = New System.Windows.Forms.CheckBox()
        Me.chkExclValue0 = New System.Windows.Forms.CheckBox()
        Me.fraExclTags = New System.Windows.Forms.GroupBox()
        Me.chkExclValue3 = New System.Windows.Forms.CheckBox()
        Me.lblTask = New System.Windows.Forms.Label()
        Me.lblQty = New System.Windows.Forms.Label()
        Me.grdImpC = New System.Windows.Forms.DataGridView()
        Me.C11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C12 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.C13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C17 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.C18 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkExclVariable0 = New System.Windows.Forms.CheckBox()
        Me.chkExclVariable1 = New System.Windows.Forms.CheckBox()
        Me.chkExclVariable2 = New System.Windows.Forms.CheckBox()
        Me.chkExclVariableC = New System.Windows.Forms.CheckBox()
        Me.lblExclVariable = New System.Windows.Forms.Label()
        Me.sbrHelp = New System.Windows.Forms.StatusStrip()
        Me.lblVariable = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblValue = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblCBase = New System.Windows.Forms.Label()
        Me.cboCbase = New System.Windows.Forms.ComboBox()
        CType(Me.grdImp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabImp.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.fraExclVals.SuspendLayout()
        Me.fraExclTags.SuspendLayout()
        CType(Me.grdImpC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sbrHelp.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblQtyC
        '
        Me.lblQtyC.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblQtyC.AutoSize = True
        Me.lblQtyC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQtyC.ForeColor = System.Drawing.Color.Blue
        Me.lblQtyC.Location = New System.Drawing.Point(2, 297)
        Me.lblQtyC.Name = "lblQtyC"
        Me.lblQtyC.Size = New System.Drawing.Size(111, 16)
        Me.lblQtyC.TabIndex = 77
        Me.lblQtyC.Text = "Concentrations"
        '
        'grdImp
        '
        Me.grdImp.AllowUserToAddRows = False
        Me.grdImp.AllowUserToDeleteRows = False
        Me.grdImp.AllowUserToResizeRows = False
        Me.grdImp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdImp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdImp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdImp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.C1, Me.C2, Me.C3, Me.C4, Me.C5, Me.C6, Me.C7, Me.C8})
        Me.grdImp.Location = New System.Drawing.Point(3, 67)
        Me.grdImp.MultiSelect = False
        Me.grdImp.Name = "grdImp"
        Me.grdImp.RowHeadersVisible = False
        Me.grdImp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdImp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdImp.Size = New System.Drawing.Size(793, 226)
        Me.grdImp.TabIndex = 75
        '
        'C1
        '
        Me.C1.HeaderText = "ID"
        Me.C1.Name = "C1"
        '
        'C2
        '
        Me.C2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.C2.HeaderText = "Type"
        Me.C2.Name = "C2"
        Me.C2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'C3
        '
        Me.C3.HeaderText = "Value"
        Me.C3.Name = "C3"
        '
        'C4
        '
        Me.C4.HeaderText = "Error"
        Me.C4.Name = "C4"
        '
        'C5
        '
        Me.C5.HeaderText = "Target"
        Me.C5.Name = "C5"
        '
        'C6
        '
        Me.C6.HeaderText = "Export tag"
        Me.C6.Name = "C6"
        '
        'C7
        '
        Me.C7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.C7.HeaderText = "M.u."
        Me.C7.Name = "C7"
        Me.C7.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'C8
        '
        Me.C8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.C8.HeaderText = "Exclude"
        Me.C8.Name = "C8"
        Me.C8.TrueValue = ""
        '
        'tabImp
        '
        Me.tabImp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabImp.Controls.Add(Me.TabPage1)
        Me.tabImp.Controls.Add(Me.TabPage2)
        Me.tabImp.Location = New System.Drawing.Point(0, 0)
        Me.tabImp.Name = "tabImp"
        Me.tabImp.SelectedIndex = 0
        Me.tabImp.Size = New System.Drawing.Size(796, 26)
        Me.tabImp.TabIndex = 74
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(788, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(788, 0)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator2, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator3, Me.lblExcel, Me.cmdExcel, Me.ToolStripSeparator4, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6, Me.lblExclude})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(802, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(83, 462)
        Me.ToolStrip1.TabIndex = 78
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(81, 14)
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
        Me.cmdOK.Size = New System.Drawing.Size(81, 36)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator2
        '
        Me.Separator2.Name = "Separator2"
        Me.Separator2.Size = New System.Drawing.Size(81, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(81, 14)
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
        Me.cmdCancel.Size = New System.Drawing.Size(81, 36)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(81, 6)
        '
        'lblExcel
        '
        Me.lblExcel.Name = "lblExcel"
        Me.lblExcel.Size = New System.Drawing.Size(81, 14)
        Me.lblExcel.Text = "Excel"
        '
        'cmdExcel
        '
        Me.cmdExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(81, 36)
        Me.cmdExcel.Text = "ToolStripButton1"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(81, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(81, 14)
        Me.lblHelp.Text = "Help"
        '
        'cmdHelp
        '
        Me.cmdHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(81, 36)
        Me.cmdHelp.Text = "ToolStripButton1"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(81, 6)
        '
        'lblExclude
        '
        Me.lblExclude.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblExclude.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblExclude.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblExclude.Name = "lblExclude"
        Me.lblExclude.Size = New System.Drawing.Size(81, 14)
        Me.lblExclude.Text = "Exclude..."
        Me.lblExclude.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'fraExclVals
        '
        Me.fraExclVals.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraExclVals.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fraExclVals.Controls.Add(Me.chkExclValue2)
        Me.fraExclVals.Controls.Add(Me.chkExclValue1)
        Me.fraExclVals.Controls.Add(Me.chkExclValue0)
        Me.fraExclVals.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraExclVals.Location = New System.Drawing.Point(802, 277)
        Me.fraExclVals.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.fraExclVals.Name = "fraExclVals"
        Me.fraExclVals.Size = New System.Drawing.Size(82, 83)
        Me.fraExclVals.TabIndex = 79
        Me.fraExclVals.TabStop = False
        Me.fraExclVals.Text = "...Values"
        '
        'chkExclValue2
        '
        Me.chkExclValue2.AutoSize = True
        Me.chkExclValue2.Location = New System.Drawing.Point(6, 58)
        Me.chkExclValue2.Name = "chkExclValue2"
        Me.chkExclValue2.Size = New System.Drawing.Size(33, 17)
        Me.chkExclValue2.TabIndex = 85
        Me.chkExclValue2.Text = "E"
        Me.chkExclValue2.UseVisualStyleBackColor = True
        '
        'chkExclValue1
        '
        Me.chkExclValue1.AutoSize = True
        Me.chkExclValue1.Location = New System.Drawing.Point(6, 39)
        Me.chkExclValue1.Name = "chkExclValue1"
        Me.chkExclValue1.Size = New System.Drawing.Size(33, 17)
        Me.chkExclValue1.TabIndex = 84
        Me.chkExclValue1.Text = "C"
        Me.chkExclValue1.UseVisualStyleBackColor = True
        '
        'chkExclValue0
        '
        Me.chkExclValue0.AutoSize = True
        Me.chkExclValue0.Location = New System.Drawing.Point(6, 19)
        Me.chkExclValue0.Name = "chkExclValue0"
        Me.chkExclValue0.Size = New System.Drawing.Size(35, 17)
        Me.chkExclValue0.TabIndex = 83
        Me.chkExclValue0.Text = "M"
        Me.chkExclValue0.UseVisualStyleBackColor = True
        '
        'fraExclTags
        '
        Me.fraExclTags.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraExclTags.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fraExclTags.Controls.Add(Me.chkExclValue3)
        Me.fraExclTags.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraExclTags.Location = New System.Drawing.Point(802, 361)
        Me.fraExclTags.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.fraExclTags.Name = "fraExclTags"
        Me.fraExclTags.Size = New System.Drawing.Size(82, 49)
        Me.fraExclTags.TabIndex = 81
        Me.fraExclTags.TabStop = False
        Me.fraExclTags.Text = "...Tags"
        '
        'chkExclValue3
        '
        Me.chkExclValue3.AutoSize = True
        Me.chkExclValue3.Location = New System.Drawing.Point(9, 20)
        Me.chkExclValue3.Name = "chkExclValue3"
        Me.chkExclValue3.Size = New System.Drawing.Size(48, 17)
        Me.chkExclValue3.TabIndex = 83
        Me.chkExclValue3.Text = "Auto"
        Me.chkExclValue3.UseVisualStyleBackColor = True
        '
        'lblTask
        '
        Me.lblTask.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblTask.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTask.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTask.ForeColor = System.Drawing.Color.Blue
        Me.lblTask.Location = New System.Drawing.Point(3, 28)
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Size = New System.Drawing.Size(328, 19)
        Me.lblTask.TabIndex = 82
        Me.lblTask.Text = "Task variables"
        Me.lblTask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblQty
        '
        Me.lblQty.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblQty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblQty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty.Location = New System.Drawing.Point(331, 28)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(321, 19)
        Me.lblQty.TabIndex = 83
        Me.lblQty.Text = "User-defined export tags"
        Me.lblQty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grdImpC
        '
        Me.grdImpC.AllowUserToAddRows = False
        Me.grdImpC.AllowUserToDeleteRows = False
        Me.grdImpC.AllowUserToResizeRows = False
        Me.grdImpC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdImpC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdImpC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdImpC.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.C11, Me.C12, Me.C13, Me.C14, Me.C15, Me.C16, Me.C17, Me.C18})
        Me.grdImpC.Location = New System.Drawing.Point(3, 316)
        Me.grdImpC.MultiSelect = False
        Me.grdImpC.Name = "grdImpC"
        Me.grdImpC.RowHeadersVisible = False
        Me.grdImpC.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdImpC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdImpC.Size = New System.Drawing.Size(793, 94)
        Me.grdImpC.TabIndex = 84
        '
        'C11
        '
        Me.C11.HeaderText = "ID"
        Me.C11.Name = "C11"
        '
        'C12
        '
        Me.C12.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.C12.HeaderText = "Type"
        Me.C12.Name = "C12"
        Me.C12.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'C13
        '
        Me.C13.HeaderText = "Value"
        Me.C13.Name = "C13"
        '
        'C14
        '
        Me.C14.HeaderText = "Error"
        Me.C14.Name = "C14"
        '
        'C15
        '
        Me.C15.HeaderText = "Target"
        Me.C15.Name = "C15"
        '
        'C16
        '
        Me.C16.HeaderText = "Export tag"
        Me.C16.Name = "C16"
        '
        'C17
        '
        Me.C17.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.C17.HeaderText = "M.u."
        Me.C17.Name = "C17"
        Me.C17.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C17.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'C18
        '
        Me.C18.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.C18.HeaderText = "Exclude"
        Me.C18.Name = "C18"
        Me.C18.TrueValue = ""
        '
        'chkExclVariable0
        '
        Me.chkExclVariable0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExclVariable0.AutoSize = True
        Me.chkExclVariable0.Location = New System.Drawing.Point(738, 47)
        Me.chkExclVariable0.Name = "chkExclVariable0"
        Me.chkExclVariable0.Size = New System.Drawing.Size(46, 20)
        Me.chkExclVariable0.TabIndex = 88
        Me.chkExclVariable0.Text = "MF"
        Me.chkExclVariable0.UseVisualStyleBackColor = True
        '
        'chkExclVariable1
        '
        Me.chkExclVariable1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExclVariable1.AutoSize = True
        Me.chkExclVariable1.Location = New System.Drawing.Point(689, 47)
        Me.chkExclVariable1.Name = "chkExclVariable1"
        Me.chkExclVariable1.Size = New System.Drawing.Size(45, 20)
        Me.chkExclVariable1.TabIndex = 87
        Me.chkExclVariable1.Text = "HF"
        Me.chkExclVariable1.UseVisualStyleBackColor = True
        '
        'chkExclVariable2
        '
        Me.chkExclVariable2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExclVariable2.AutoSize = True
        Me.chkExclVariable2.Location = New System.Drawing.Point(645, 47)
        Me.chkExclVariable2.Name = "chkExclVariable2"
        Me.chkExclVariable2.Size = New System.Drawing.Size(38, 20)
        Me.chkExclVariable2.TabIndex = 86
        Me.chkExclVariable2.Text = "M"
        Me.chkExclVariable2.UseVisualStyleBackColor = True
        '
        'chkExclVariableC
        '
        Me.chkExclVariableC.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.chkExclVariableC.AutoSize = True
        Me.chkExclVariableC.Location = New System.Drawing.Point(614, 296)
        Me.chkExclVariableC.Name = "chkExclVariableC"
        Me.chkExclVariableC.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkExclVariableC.Size = New System.Drawing.Size(144, 20)
        Me.chkExclVariableC.TabIndex = 89
        Me.chkExclVariableC.Text = "Exclude form export"
        Me.chkExclVariableC.UseVisualStyleBackColor = True
        '
        'lblExclVariable
        '
        Me.lblExclVariable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExclVariable.AutoSize = True
        Me.lblExclVariable.Location = New System.Drawing.Point(510, 48)
        Me.lblExclVariable.Name = "lblExclVariable"
        Me.lblExclVariable.Size = New System.Drawing.Size(128, 16)
        Me.lblExclVariable.TabIndex = 90
        Me.lblExclVariable.Text = "Exclude form export:"
        '
        'sbrHelp
        '
        Me.sbrHelp.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbrHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblVariable, Me.lblInfo, Me.lblValue})
        Me.sbrHelp.Location = New System.Drawing.Point(0, 435)
        Me.sbrHelp.Name = "sbrHelp"
        Me.sbrHelp.Size = New System.Drawing.Size(884, 24)
        Me.sbrHelp.TabIndex = 109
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
        'lblCBase
        '
        Me.lblCBase.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCBase.AutoSize = True
        Me.lblCBase.Location = New System.Drawing.Point(328, 295)
        Me.lblCBase.Name = "lblCBase"
        Me.lblCBase.Size = New System.Drawing.Size(128, 16)
        Me.lblCBase.TabIndex = 110
        Me.lblCBase.Text = "Exclude form export:"
        '
        'cboCbase
        '
        Me.cboCbase.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cboCbase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboCbase.FormattingEnabled = True
        Me.cboCbase.Location = New System.Drawing.Point(479, 292)
        Me.cboCbase.Name = "cboCbase"
        Me.cboCbase.Size = New System.Drawing.Size(65, 21)
        Me.cboCbase.TabIndex = 111
        '
        'frmExp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 459)
        Me.Controls.Add(Me.cboCbase)
        Me.Controls.Add(Me.lblCBase)
        Me.Controls.Add(Me.sbrHelp)
        Me.Controls.Add(Me.lblExclVariable)
        Me.Controls.Add(Me.chkExclVariableC)
        Me.Controls.Add(Me.chkExclVariable0)
        Me.Controls.Add(Me.chkExclVariable1)
        Me.Controls.Add(Me.chkExclVariable2)
        Me.Controls.Add(Me.grdImpC)
        Me.Controls.Add(Me.lblQty)
        Me.Controls.Add(Me.lblTask)
        Me.Controls.Add(Me.fraExclTags)
        Me.Controls.Add(Me.fraExclVals)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.lblQtyC)
        Me.Controls.Add(Me.grdImp)
        Me.Controls.Add(Me.tabImp)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmExp"
        Me.ShowInTaskbar = False
        Me.Text = "frmExp"
        CType(Me.grdImp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabImp.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraExclVals.ResumeLayout(False)
        Me.fraExclVals.PerformLayout()
        Me.fraExclTags.ResumeLayout(False)
        Me.fraExclTags.PerformLayout()
        CType(Me.grdImpC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sbrHelp.ResumeLayout(False)
        Me.sbrHelp.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblQtyC As System.Windows.Forms.Label
End Class
End Namespace
