Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBal))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.sepExcel = New System.Windows.Forms.ToolStripSeparator()
        Me.lblImports = New System.Windows.Forms.ToolStripLabel()
        Me.cmdImports = New System.Windows.Forms.ToolStripButton()
        Me.sepImports = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExports = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExports = New System.Windows.Forms.ToolStripButton()
        Me.sepExports = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.lblColdStrm1 = New System.Windows.Forms.Label()
        Me.lblHotStrm1 = New System.Windows.Forms.Label()
        Me.lblColdStrm = New System.Windows.Forms.Label()
        Me.lblHotStrm = New System.Windows.Forms.Label()
        Me.lblName1 = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblDesc1 = New System.Windows.Forms.Label()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.grdIn = New System.Windows.Forms.DataGridView()
        Me.grdOut = New System.Windows.Forms.DataGridView()
        Me.grdSum = New System.Windows.Forms.DataGridView()
        Me.lblSum = New System.Windows.Forms.Label()
        Me.lblHTC = New System.Windows.Forms.Label()
        Me.lblMinTD = New System.Windows.Forms.Label()
        Me.lblLMTD = New System.Windows.Forms.Label()
        Me.HScroll1 = New System.Windows.Forms.HScrollBar()
        Me.lblHotCp = New System.Windows.Forms.Label()
        Me.lblColdCp = New System.Windows.Forms.Label()
        Me.fraData = New System.Windows.Forms.GroupBox()
        Me.optData1 = New System.Windows.Forms.RadioButton()
        Me.optData0 = New System.Windows.Forms.RadioButton()
        Me.fraBalance = New System.Windows.Forms.GroupBox()
        Me.optBalance2 = New System.Windows.Forms.RadioButton()
        Me.optBalance1 = New System.Windows.Forms.RadioButton()
        Me.optBalance0 = New System.Windows.Forms.RadioButton()
        Me.lblType1 = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdIn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdOut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdSum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraData.SuspendLayout()
        Me.fraBalance.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblExcel, Me.cmdExcel, Me.sepExcel, Me.lblImports, Me.cmdImports, Me.sepImports, Me.lblExports, Me.cmdExports, Me.sepExports, Me.lblHelp, Me.cmdHelp, Me.sepHelp})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(807, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 422)
        Me.ToolStrip1.TabIndex = 22
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(75, 14)
        Me.lblOK.Text = "Close"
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
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepOK
        '
        Me.sepOK.Name = "sepOK"
        Me.sepOK.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdExcel.Text = "ToolStripButton1"
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(75, 6)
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
        'lblColdStrm1
        '
        Me.lblColdStrm1.AutoSize = True
        Me.lblColdStrm1.BackColor = System.Drawing.SystemColors.Info
        Me.lblColdStrm1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColdStrm1.ForeColor = System.Drawing.Color.Navy
        Me.lblColdStrm1.Location = New System.Drawing.Point(96, 176)
        Me.lblColdStrm1.Name = "lblColdStrm1"
        Me.lblColdStrm1.Size = New System.Drawing.Size(91, 16)
        Me.lblColdStrm1.TabIndex = 56
        Me.lblColdStrm1.Text = "Cold stream"
        '
        'lblHotStrm1
        '
        Me.lblHotStrm1.AutoSize = True
        Me.lblHotStrm1.BackColor = System.Drawing.SystemColors.Info
        Me.lblHotStrm1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHotStrm1.ForeColor = System.Drawing.Color.Maroon
        Me.lblHotStrm1.Location = New System.Drawing.Point(92, 78)
        Me.lblHotStrm1.Name = "lblHotStrm1"
        Me.lblHotStrm1.Size = New System.Drawing.Size(83, 16)
        Me.lblHotStrm1.TabIndex = 55
        Me.lblHotStrm1.Text = "Hot stream"
        '
        'lblColdStrm
        '
        Me.lblColdStrm.AutoSize = True
        Me.lblColdStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColdStrm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColdStrm.Location = New System.Drawing.Point(3, 176)
        Me.lblColdStrm.Name = "lblColdStrm"
        Me.lblColdStrm.Size = New System.Drawing.Size(91, 16)
        Me.lblColdStrm.TabIndex = 54
        Me.lblColdStrm.Text = "Cold stream"
        '
        'lblHotStrm
        '
        Me.lblHotStrm.AutoSize = True
        Me.lblHotStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHotStrm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHotStrm.Location = New System.Drawing.Point(3, 78)
        Me.lblHotStrm.Name = "lblHotStrm"
        Me.lblHotStrm.Size = New System.Drawing.Size(83, 16)
        Me.lblHotStrm.TabIndex = 53
        Me.lblHotStrm.Text = "Hot stream"
        '
        'lblName1
        '
        Me.lblName1.AutoSize = True
        Me.lblName1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblName1.ForeColor = System.Drawing.Color.Blue
        Me.lblName1.Location = New System.Drawing.Point(119, 9)
        Me.lblName1.Name = "lblName1"
        Me.lblName1.Size = New System.Drawing.Size(49, 16)
        Me.lblName1.TabIndex = 52
        Me.lblName1.Text = "Name"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblName.Location = New System.Drawing.Point(3, 9)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(81, 16)
        Me.lblName.TabIndex = 51
        Me.lblName.Text = "Exchanger"
        '
        'lblDesc1
        '
        Me.lblDesc1.AutoSize = True
        Me.lblDesc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDesc1.ForeColor = System.Drawing.Color.Red
        Me.lblDesc1.Location = New System.Drawing.Point(119, 25)
        Me.lblDesc1.Name = "lblDesc1"
        Me.lblDesc1.Size = New System.Drawing.Size(87, 16)
        Me.lblDesc1.TabIndex = 58
        Me.lblDesc1.Text = "Description"
        '
        'lblDesc
        '
        Me.lblDesc.AutoSize = True
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDesc.Location = New System.Drawing.Point(3, 25)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(87, 16)
        Me.lblDesc.TabIndex = 57
        Me.lblDesc.Text = "Description"
        '
        'grdIn
        '
        Me.grdIn.AllowUserToAddRows = False
        Me.grdIn.AllowUserToDeleteRows = False
        Me.grdIn.AllowUserToResizeColumns = False
        Me.grdIn.AllowUserToResizeRows = False
        Me.grdIn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdIn.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdIn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdIn.Location = New System.Drawing.Point(6, 107)
        Me.grdIn.MultiSelect = False
        Me.grdIn.Name = "grdIn"
        Me.grdIn.RowHeadersVisible = False
        Me.grdIn.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdIn.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdIn.Size = New System.Drawing.Size(795, 54)
        Me.grdIn.TabIndex = 86
        '
        'grdOut
        '
        Me.grdOut.AllowUserToAddRows = False
        Me.grdOut.AllowUserToDeleteRows = False
        Me.grdOut.AllowUserToResizeColumns = False
        Me.grdOut.AllowUserToResizeRows = False
        Me.grdOut.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdOut.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdOut.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdOut.Location = New System.Drawing.Point(6, 195)
        Me.grdOut.MultiSelect = False
        Me.grdOut.Name = "grdOut"
        Me.grdOut.RowHeadersVisible = False
        Me.grdOut.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdOut.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdOut.Size = New System.Drawing.Size(795, 54)
        Me.grdOut.TabIndex = 87
        '
        'grdSum
        '
        Me.grdSum.AllowUserToAddRows = False
        Me.grdSum.AllowUserToDeleteRows = False
        Me.grdSum.AllowUserToResizeColumns = False
        Me.grdSum.AllowUserToResizeRows = False
        Me.grdSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdSum.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdSum.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdSum.Location = New System.Drawing.Point(6, 278)
        Me.grdSum.MultiSelect = False
        Me.grdSum.Name = "grdSum"
        Me.grdSum.RowHeadersVisible = False
        Me.grdSum.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdSum.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdSum.Size = New System.Drawing.Size(795, 54)
        Me.grdSum.TabIndex = 88
        '
        'lblSum
        '
        Me.lblSum.AutoSize = True
        Me.lblSum.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSum.Location = New System.Drawing.Point(3, 259)
        Me.lblSum.Name = "lblSum"
        Me.lblSum.Size = New System.Drawing.Size(44, 16)
        Me.lblSum.TabIndex = 89
        Me.lblSum.Text = "Total"
        '
        'lblHTC
        '
        Me.lblHTC.AutoSize = True
        Me.lblHTC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHTC.Location = New System.Drawing.Point(9, 356)
        Me.lblHTC.Name = "lblHTC"
        Me.lblHTC.Size = New System.Drawing.Size(36, 16)
        Me.lblHTC.TabIndex = 90
        Me.lblHTC.Text = "HTC"
        '
        'lblMinTD
        '
        Me.lblMinTD.AutoSize = True
        Me.lblMinTD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMinTD.Location = New System.Drawing.Point(9, 388)
        Me.lblMinTD.Name = "lblMinTD"
        Me.lblMinTD.Size = New System.Drawing.Size(51, 16)
        Me.lblMinTD.TabIndex = 91
        Me.lblMinTD.Text = "Min TD"
        '
        'lblLMTD
        '
        Me.lblLMTD.AutoSize = True
        Me.lblLMTD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLMTD.Location = New System.Drawing.Point(9, 372)
        Me.lblLMTD.Name = "lblLMTD"
        Me.lblLMTD.Size = New System.Drawing.Size(45, 16)
        Me.lblLMTD.TabIndex = 92
        Me.lblLMTD.Text = "LMTD"
        '
        'HScroll1
        '
        Me.HScroll1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScroll1.Location = New System.Drawing.Point(6, 342)
        Me.HScroll1.Name = "HScroll1"
        Me.HScroll1.Size = New System.Drawing.Size(780, 14)
        Me.HScroll1.TabIndex = 93
        '
        'lblHotCp
        '
        Me.lblHotCp.AutoSize = True
        Me.lblHotCp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHotCp.Location = New System.Drawing.Point(260, 78)
        Me.lblHotCp.Name = "lblHotCp"
        Me.lblHotCp.Size = New System.Drawing.Size(50, 16)
        Me.lblHotCp.TabIndex = 94
        Me.lblHotCp.Text = "Hot CP"
        '
        'lblColdCp
        '
        Me.lblColdCp.AutoSize = True
        Me.lblColdCp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColdCp.Location = New System.Drawing.Point(260, 176)
        Me.lblColdCp.Name = "lblColdCp"
        Me.lblColdCp.Size = New System.Drawing.Size(57, 16)
        Me.lblColdCp.TabIndex = 95
        Me.lblColdCp.Text = "Cold CP"
        '
        'fraData
        '
        Me.fraData.Controls.Add(Me.optData1)
        Me.fraData.Controls.Add(Me.optData0)
        Me.fraData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraData.Location = New System.Drawing.Point(408, 12)
        Me.fraData.Name = "fraData"
        Me.fraData.Size = New System.Drawing.Size(165, 84)
        Me.fraData.TabIndex = 96
        Me.fraData.TabStop = False
        Me.fraData.Text = "Values:"
        '
        'optData1
        '
        Me.optData1.AutoSize = True
        Me.optData1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optData1.Location = New System.Drawing.Point(22, 43)
        Me.optData1.Name = "optData1"
        Me.optData1.Size = New System.Drawing.Size(103, 20)
        Me.optData1.TabIndex = 26
        Me.optData1.TabStop = True
        Me.optData1.Text = "Reconc data"
        Me.optData1.UseVisualStyleBackColor = True
        '
        'optData0
        '
        Me.optData0.AutoSize = True
        Me.optData0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optData0.Location = New System.Drawing.Point(22, 25)
        Me.optData0.Name = "optData0"
        Me.optData0.Size = New System.Drawing.Size(83, 20)
        Me.optData0.TabIndex = 25
        Me.optData0.TabStop = True
        Me.optData0.Text = "Raw data"
        Me.optData0.UseVisualStyleBackColor = True
        '
        'fraBalance
        '
        Me.fraBalance.Controls.Add(Me.optBalance2)
        Me.fraBalance.Controls.Add(Me.optBalance1)
        Me.fraBalance.Controls.Add(Me.optBalance0)
        Me.fraBalance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraBalance.Location = New System.Drawing.Point(588, 12)
        Me.fraBalance.Name = "fraBalance"
        Me.fraBalance.Size = New System.Drawing.Size(198, 84)
        Me.fraBalance.TabIndex = 97
        Me.fraBalance.TabStop = False
        Me.fraBalance.Text = "Balance:"
        '
        'optBalance2
        '
        Me.optBalance2.AutoSize = True
        Me.optBalance2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optBalance2.Location = New System.Drawing.Point(18, 61)
        Me.optBalance2.Name = "optBalance2"
        Me.optBalance2.Size = New System.Drawing.Size(82, 20)
        Me.optBalance2.TabIndex = 28
        Me.optBalance2.TabStop = True
        Me.optBalance2.Text = "Elements"
        Me.optBalance2.UseVisualStyleBackColor = True
        '
        'optBalance1
        '
        Me.optBalance1.AutoSize = True
        Me.optBalance1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optBalance1.Location = New System.Drawing.Point(18, 39)
        Me.optBalance1.Name = "optBalance1"
        Me.optBalance1.Size = New System.Drawing.Size(102, 20)
        Me.optBalance1.TabIndex = 27
        Me.optBalance1.TabStop = True
        Me.optBalance1.Text = "Components"
        Me.optBalance1.UseVisualStyleBackColor = True
        '
        'optBalance0
        '
        Me.optBalance0.AutoSize = True
        Me.optBalance0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optBalance0.Location = New System.Drawing.Point(16, 17)
        Me.optBalance0.Name = "optBalance0"
        Me.optBalance0.Size = New System.Drawing.Size(84, 20)
        Me.optBalance0.TabIndex = 26
        Me.optBalance0.TabStop = True
        Me.optBalance0.Text = "Flowrates"
        Me.optBalance0.UseVisualStyleBackColor = True
        '
        'lblType1
        '
        Me.lblType1.AutoSize = True
        Me.lblType1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblType1.ForeColor = System.Drawing.Color.Green
        Me.lblType1.Location = New System.Drawing.Point(119, 62)
        Me.lblType1.Name = "lblType1"
        Me.lblType1.Size = New System.Drawing.Size(63, 16)
        Me.lblType1.TabIndex = 99
        Me.lblType1.Text = "Reactor"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblType.Location = New System.Drawing.Point(3, 62)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(48, 16)
        Me.lblType.TabIndex = 98
        Me.lblType.Text = "Type:"
        '
        'frmBal
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 419)
        Me.Controls.Add(Me.lblType1)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.fraBalance)
        Me.Controls.Add(Me.fraData)
        Me.Controls.Add(Me.lblColdCp)
        Me.Controls.Add(Me.lblHotCp)
        Me.Controls.Add(Me.HScroll1)
        Me.Controls.Add(Me.lblLMTD)
        Me.Controls.Add(Me.lblMinTD)
        Me.Controls.Add(Me.lblHTC)
        Me.Controls.Add(Me.lblSum)
        Me.Controls.Add(Me.grdSum)
        Me.Controls.Add(Me.grdOut)
        Me.Controls.Add(Me.grdIn)
        Me.Controls.Add(Me.lblDesc1)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.lblColdStrm1)
        Me.Controls.Add(Me.lblHotStrm1)
        Me.Controls.Add(Me.lblColdStrm)
        Me.Controls.Add(Me.lblHotStrm)
        Me.Controls.Add(Me.lblName1)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmBal"
        Me.ShowInTaskbar = False
        Me.Text = "frmBal"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdIn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdOut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdSum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraData.ResumeLayout(False)
        Me.fraData.PerformLayout()
        Me.fraBalance.ResumeLayout(False)
        Me.fraBalance.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepOK As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExcel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblImports As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdImports As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepImports As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExports As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExports As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExports As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblColdStrm1 As System.Windows.Forms.Label
    Friend WithEvents lblHotStrm1 As System.Windows.Forms.Label
    Friend WithEvents lblColdStrm As System.Windows.Forms.Label
    Friend WithEvents lblHotStrm As System.Windows.Forms.Label
    Friend WithEvents lblName1 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblDesc1 As System.Windows.Forms.Label
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents grdIn As System.Windows.Forms.DataGridView
    Friend WithEvents grdOut As System.Windows.Forms.DataGridView
    Friend WithEvents grdSum As System.Windows.Forms.DataGridView
    Friend WithEvents lblSum As System.Windows.Forms.Label
    Friend WithEvents lblHTC As System.Windows.Forms.Label
    Friend WithEvents lblMinTD As System.Windows.Forms.Label
    Friend WithEvents lblLMTD As System.Windows.Forms.Label
    Friend WithEvents HScroll1 As System.Windows.Forms.HScrollBar
    Friend WithEvents lblHotCp As System.Windows.Forms.Label
    Friend WithEvents lblColdCp As System.Windows.Forms.Label
    Friend WithEvents fraData As System.Windows.Forms.GroupBox
    Friend WithEvents optData1 As System.Windows.Forms.RadioButton
    Friend WithEvents optData0 As System.Windows.Forms.RadioButton
    Friend WithEvents fraBalance As System.Windows.Forms.GroupBox
    Friend WithEvents optBalance2 As System.Windows.Forms.RadioButton
    Friend WithEvents optBalance1 As System.Windows.Forms.RadioButton
    Friend WithEvents optBalance0 As System.Windows.Forms.RadioButton
    Friend WithEvents lblType1 As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
End Class
End Namespace
