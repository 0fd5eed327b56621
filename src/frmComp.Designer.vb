Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComp))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblTitle0 = New System.Windows.Forms.Label()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.cmdFind = New System.Windows.Forms.ToolStripButton()
        Me.sepFind = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.grdComp2 = New System.Windows.Forms.DataGridView()
        Me.lblTitle1 = New System.Windows.Forms.Label()
        Me.cmdCHeatLow = New System.Windows.Forms.Button()
        Me.lblLHV = New System.Windows.Forms.Label()
        Me.lblLowAux = New System.Windows.Forms.Label()
        Me.lblCHeatLowAux = New System.Windows.Forms.Label()
        Me.lblCHeatLow = New System.Windows.Forms.Label()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.cmdExcel2 = New System.Windows.Forms.Button()
        Me.lblCHeatHigh = New System.Windows.Forms.Label()
        Me.lblHHV = New System.Windows.Forms.Label()
        Me.lblFHeat = New System.Windows.Forms.Label()
        Me.lblFH = New System.Windows.Forms.Label()
        Me.lblCHeatHighAux = New System.Windows.Forms.Label()
        Me.cmdCHeatHigh = New System.Windows.Forms.Button()
        Me.lblHighAux = New System.Windows.Forms.Label()
        Me.grdComp = New Torlafen.Net.ClsDataGridView()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdComp2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdComp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle0
        '
        Me.lblTitle0.AutoSize = True
        Me.lblTitle0.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle0.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle0.Location = New System.Drawing.Point(5, 9)
        Me.lblTitle0.Name = "lblTitle0"
        Me.lblTitle0.Size = New System.Drawing.Size(145, 17)
        Me.lblTitle0.TabIndex = 24
        Me.lblTitle0.Text = "List of components"
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.Location = New System.Drawing.Point(309, 69)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(26, 26)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(309, 37)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(26, 26)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.UseVisualStyleBackColor = False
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblFind, Me.cmdFind, Me.sepFind, Me.lblHelp, Me.cmdHelp, Me.sepHelp, Me.lblCancel, Me.cmdCancel, Me.sepCancel})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(709, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 365)
        Me.ToolStrip1.TabIndex = 9
        Me.ToolStrip1.TabStop = True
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
        'lblFind
        '
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(75, 14)
        Me.lblFind.Text = "Find:"
        '
        'cmdFind
        '
        Me.cmdFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(75, 36)
        '
        'sepFind
        '
        Me.sepFind.Name = "sepFind"
        Me.sepFind.Size = New System.Drawing.Size(75, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(75, 14)
        Me.lblHelp.Text = "Help:"
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdHelp
        '
        Me.cmdHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(75, 36)
        Me.cmdHelp.Text = "Print table of users"
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(75, 6)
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
        'grdComp2
        '
        Me.grdComp2.AllowUserToAddRows = False
        Me.grdComp2.AllowUserToDeleteRows = False
        Me.grdComp2.AllowUserToResizeRows = False
        Me.grdComp2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.grdComp2.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdComp2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdComp2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdComp2.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdComp2.Location = New System.Drawing.Point(404, 37)
        Me.grdComp2.MultiSelect = False
        Me.grdComp2.Name = "grdComp2"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdComp2.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdComp2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdComp2.Size = New System.Drawing.Size(212, 155)
        Me.grdComp2.TabIndex = 5
        '
        'lblTitle1
        '
        Me.lblTitle1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle1.AutoSize = True
        Me.lblTitle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle1.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle1.Location = New System.Drawing.Point(401, 9)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(87, 15)
        Me.lblTitle1.TabIndex = 26
        Me.lblTitle1.Text = "Composition"
        '
        'cmdCHeatLow
        '
        Me.cmdCHeatLow.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCHeatLow.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCHeatLow.Image = CType(resources.GetObject("cmdCHeatLow.Image"), System.Drawing.Image)
        Me.cmdCHeatLow.Location = New System.Drawing.Point(609, 263)
        Me.cmdCHeatLow.Name = "cmdCHeatLow"
        Me.cmdCHeatLow.Size = New System.Drawing.Size(18, 20)
        Me.cmdCHeatLow.TabIndex = 7
        Me.cmdCHeatLow.UseVisualStyleBackColor = False
        '
        'lblLHV
        '
        Me.lblLHV.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblLHV.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLHV.Location = New System.Drawing.Point(401, 243)
        Me.lblLHV.Name = "lblLHV"
        Me.lblLHV.Size = New System.Drawing.Size(106, 15)
        Me.lblLHV.TabIndex = 39
        Me.lblLHV.Text = "LHV"
        Me.lblLHV.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLowAux
        '
        Me.lblLowAux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblLowAux.AutoEllipsis = True
        Me.lblLowAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLowAux.Location = New System.Drawing.Point(507, 243)
        Me.lblLowAux.Name = "lblLowAux"
        Me.lblLowAux.Size = New System.Drawing.Size(99, 16)
        Me.lblLowAux.TabIndex = 40
        Me.lblLowAux.Text = "Auxiliary"
        Me.lblLowAux.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCHeatLowAux
        '
        Me.lblCHeatLowAux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCHeatLowAux.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCHeatLowAux.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCHeatLowAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCHeatLowAux.Location = New System.Drawing.Point(507, 262)
        Me.lblCHeatLowAux.Name = "lblCHeatLowAux"
        Me.lblCHeatLowAux.Size = New System.Drawing.Size(101, 21)
        Me.lblCHeatLowAux.TabIndex = 42
        Me.lblCHeatLowAux.Text = "x"
        Me.lblCHeatLowAux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCHeatLow
        '
        Me.lblCHeatLow.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCHeatLow.BackColor = System.Drawing.SystemColors.Info
        Me.lblCHeatLow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCHeatLow.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCHeatLow.Location = New System.Drawing.Point(404, 262)
        Me.lblCHeatLow.Name = "lblCHeatLow"
        Me.lblCHeatLow.Size = New System.Drawing.Size(103, 21)
        Me.lblCHeatLow.TabIndex = 43
        Me.lblCHeatLow.Text = "x"
        Me.lblCHeatLow.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTitle2
        '
        Me.lblTitle2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle2.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle2.Location = New System.Drawing.Point(401, 221)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(73, 15)
        Me.lblTitle2.TabIndex = 44
        Me.lblTitle2.Text = "Properties"
        '
        'cmdExcel
        '
        Me.cmdExcel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.Location = New System.Drawing.Point(309, 134)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcel.TabIndex = 4
        Me.cmdExcel.UseVisualStyleBackColor = False
        '
        'cmdExcel2
        '
        Me.cmdExcel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcel2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcel2.Image = CType(resources.GetObject("cmdExcel2.Image"), System.Drawing.Image)
        Me.cmdExcel2.Location = New System.Drawing.Point(680, 37)
        Me.cmdExcel2.Name = "cmdExcel2"
        Me.cmdExcel2.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcel2.TabIndex = 6
        Me.cmdExcel2.UseVisualStyleBackColor = False
        '
        'lblCHeatHigh
        '
        Me.lblCHeatHigh.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCHeatHigh.BackColor = System.Drawing.SystemColors.Info
        Me.lblCHeatHigh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCHeatHigh.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCHeatHigh.Location = New System.Drawing.Point(404, 306)
        Me.lblCHeatHigh.Name = "lblCHeatHigh"
        Me.lblCHeatHigh.Size = New System.Drawing.Size(103, 21)
        Me.lblCHeatHigh.TabIndex = 46
        Me.lblCHeatHigh.Text = "x"
        Me.lblCHeatHigh.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHHV
        '
        Me.lblHHV.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblHHV.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHHV.Location = New System.Drawing.Point(401, 291)
        Me.lblHHV.Name = "lblHHV"
        Me.lblHHV.Size = New System.Drawing.Size(106, 15)
        Me.lblHHV.TabIndex = 45
        Me.lblHHV.Text = "HHV"
        Me.lblHHV.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFHeat
        '
        Me.lblFHeat.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblFHeat.BackColor = System.Drawing.SystemColors.Info
        Me.lblFHeat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFHeat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFHeat.Location = New System.Drawing.Point(505, 221)
        Me.lblFHeat.Name = "lblFHeat"
        Me.lblFHeat.Size = New System.Drawing.Size(103, 21)
        Me.lblFHeat.TabIndex = 48
        Me.lblFHeat.Text = "x"
        Me.lblFHeat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFH
        '
        Me.lblFH.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblFH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFH.Location = New System.Drawing.Point(502, 206)
        Me.lblFH.Name = "lblFH"
        Me.lblFH.Size = New System.Drawing.Size(106, 15)
        Me.lblFH.TabIndex = 47
        Me.lblFH.Text = "FH"
        Me.lblFH.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCHeatHighAux
        '
        Me.lblCHeatHighAux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCHeatHighAux.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCHeatHighAux.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCHeatHighAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCHeatHighAux.Location = New System.Drawing.Point(505, 306)
        Me.lblCHeatHighAux.Name = "lblCHeatHighAux"
        Me.lblCHeatHighAux.Size = New System.Drawing.Size(101, 21)
        Me.lblCHeatHighAux.TabIndex = 50
        Me.lblCHeatHighAux.Text = "x"
        Me.lblCHeatHighAux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdCHeatHigh
        '
        Me.cmdCHeatHigh.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCHeatHigh.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCHeatHigh.Image = CType(resources.GetObject("cmdCHeatHigh.Image"), System.Drawing.Image)
        Me.cmdCHeatHigh.Location = New System.Drawing.Point(607, 307)
        Me.cmdCHeatHigh.Name = "cmdCHeatHigh"
        Me.cmdCHeatHigh.Size = New System.Drawing.Size(18, 20)
        Me.cmdCHeatHigh.TabIndex = 49
        Me.cmdCHeatHigh.UseVisualStyleBackColor = False
        '
        'lblHighAux
        '
        Me.lblHighAux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblHighAux.AutoEllipsis = True
        Me.lblHighAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHighAux.Location = New System.Drawing.Point(507, 290)
        Me.lblHighAux.Name = "lblHighAux"
        Me.lblHighAux.Size = New System.Drawing.Size(99, 16)
        Me.lblHighAux.TabIndex = 51
        Me.lblHighAux.Text = "Auxiliary"
        Me.lblHighAux.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grdComp
        '
        Me.grdComp.AllowUserToAddRows = False
        Me.grdComp.AllowUserToDeleteRows = False
        Me.grdComp.AllowUserToResizeRows = False
        Me.grdComp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdComp.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdComp.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.grdComp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdComp.DefaultCellStyle = DataGridViewCellStyle5
        Me.grdComp.EnterPressed = False
        Me.grdComp.Location = New System.Drawing.Point(8, 37)
        Me.grdComp.MultiSelect = False
        Me.grdComp.Name = "grdComp"
        Me.grdComp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdComp.Size = New System.Drawing.Size(295, 309)
        Me.grdComp.TabIndex = 1
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.Color.White
        Me.cmdInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfo.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdInfo.Location = New System.Drawing.Point(309, 166)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(26, 26)
        Me.cmdInfo.TabIndex = 116
        Me.cmdInfo.Text = "?"
        Me.cmdInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'frmComp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(784, 362)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.lblHighAux)
        Me.Controls.Add(Me.lblCHeatHighAux)
        Me.Controls.Add(Me.cmdCHeatHigh)
        Me.Controls.Add(Me.lblFHeat)
        Me.Controls.Add(Me.lblFH)
        Me.Controls.Add(Me.lblCHeatHigh)
        Me.Controls.Add(Me.lblHHV)
        Me.Controls.Add(Me.grdComp)
        Me.Controls.Add(Me.cmdExcel2)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.lblCHeatLow)
        Me.Controls.Add(Me.lblCHeatLowAux)
        Me.Controls.Add(Me.lblLowAux)
        Me.Controls.Add(Me.lblLHV)
        Me.Controls.Add(Me.cmdCHeatLow)
        Me.Controls.Add(Me.lblTitle1)
        Me.Controls.Add(Me.grdComp2)
        Me.Controls.Add(Me.lblTitle0)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmComp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmComp"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdComp2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdComp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents lblTitle0 As System.Windows.Forms.Label
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents lblOK As ToolStripLabel
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents sepOK As ToolStripSeparator
    Friend WithEvents lblFind As ToolStripLabel
    Friend WithEvents cmdFind As ToolStripButton
    Friend WithEvents sepFind As ToolStripSeparator
    Friend WithEvents lblHelp As ToolStripLabel
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents sepHelp As ToolStripSeparator
    Friend WithEvents lblCancel As ToolStripLabel
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents sepCancel As ToolStripSeparator
    Friend WithEvents grdComp2 As System.Windows.Forms.DataGridView
    Friend WithEvents lblTitle1 As Label
    Friend WithEvents cmdCHeatLow As Button
    Friend WithEvents lblLHV As Label
    Friend WithEvents lblLowAux As Label
    Friend WithEvents lblCHeatLowAux As Label
    Friend WithEvents lblCHeatLow As Label
    Friend WithEvents lblTitle2 As Label
    Friend WithEvents cmdExcel As Button
    Friend WithEvents cmdExcel2 As Button
    Friend WithEvents grdComp As ClsDataGridView
    Friend WithEvents lblCHeatHigh As Label
    Friend WithEvents lblHHV As Label
    Friend WithEvents lblFHeat As Label
    Friend WithEvents lblFH As Label
    Friend WithEvents lblCHeatHighAux As Label
    Friend WithEvents cmdCHeatHigh As Button
    Friend WithEvents lblHighAux As Label
    Friend WithEvents cmdInfo As Button
End Class
End Namespace
