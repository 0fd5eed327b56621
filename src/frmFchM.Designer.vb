Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFchM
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFchM))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblClose = New System.Windows.Forms.ToolStripLabel()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblNew = New System.Windows.Forms.ToolStripLabel()
        Me.cmdNew = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblSave = New System.Windows.Forms.ToolStripLabel()
        Me.cmdSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblDelete = New System.Windows.Forms.ToolStripLabel()
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.Grid2 = New System.Windows.Forms.DataGridView()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Text10 = New System.Windows.Forms.TextBox()
        Me.Text11 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Text12 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Text13 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Text14 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Text15 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Combo14 = New System.Windows.Forms.ComboBox()
        Me.Text18 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Text17 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Text16 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label1A8 = New System.Windows.Forms.Label()
        Me.Label1A7 = New System.Windows.Forms.Label()
        Me.Label1B8 = New System.Windows.Forms.Label()
        Me.Label1B7 = New System.Windows.Forms.Label()
        Me.Label1C8 = New System.Windows.Forms.Label()
        Me.Label1C7 = New System.Windows.Forms.Label()
        Me.Label1D8 = New System.Windows.Forms.Label()
        Me.Command1C8 = New System.Windows.Forms.Button()
        Me.Command17 = New System.Windows.Forms.Button()
        Me.lblHelpBar = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.Grid2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblClose, Me.cmdClose, Me.Separator105, Me.lblNew, Me.cmdNew, Me.ToolStripSeparator1, Me.lblSave, Me.cmdSave, Me.ToolStripSeparator2, Me.lblDelete, Me.cmdDelete, Me.ToolStripSeparator3, Me.lblExcel, Me.cmdExcel, Me.ToolStripSeparator5, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(809, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 413)
        Me.ToolStrip1.TabIndex = 24
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblClose
        '
        Me.lblClose.Name = "lblClose"
        Me.lblClose.Size = New System.Drawing.Size(75, 14)
        Me.lblClose.Text = "Close"
        Me.lblClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cmdClose
        '
        Me.cmdClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 36)
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClose.ToolTipText = "Exit"
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'lblNew
        '
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblNew.Size = New System.Drawing.Size(75, 14)
        Me.lblNew.Text = "New"
        Me.lblNew.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdNew
        '
        Me.cmdNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(75, 33)
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdNew.ToolTipText = "New"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
        '
        'lblSave
        '
        Me.lblSave.Name = "lblSave"
        Me.lblSave.Size = New System.Drawing.Size(75, 14)
        Me.lblSave.Text = "Save"
        '
        'cmdSave
        '
        Me.cmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 36)
        Me.cmdSave.ToolTipText = "Save"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
        '
        'lblDelete
        '
        Me.lblDelete.Name = "lblDelete"
        Me.lblDelete.Size = New System.Drawing.Size(75, 14)
        Me.lblDelete.Text = "Delete"
        '
        'cmdDelete
        '
        Me.cmdDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 36)
        Me.cmdDelete.ToolTipText = "Delete"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(75, 6)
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
        'lblTitle2
        '
        Me.lblTitle2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle2.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle2.Location = New System.Drawing.Point(502, 8)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(87, 15)
        Me.lblTitle2.TabIndex = 30
        Me.lblTitle2.Text = "Components"
        '
        'Grid2
        '
        Me.Grid2.AllowUserToAddRows = False
        Me.Grid2.AllowUserToDeleteRows = False
        Me.Grid2.AllowUserToResizeRows = False
        Me.Grid2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid2.Location = New System.Drawing.Point(622, 76)
        Me.Grid2.Name = "Grid2"
        Me.Grid2.Size = New System.Drawing.Size(177, 226)
        Me.Grid2.TabIndex = 29
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(1, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(68, 17)
        Me.lblTitle.TabIndex = 28
        Me.lblTitle.Text = "Mixtures"
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToResizeRows = False
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Location = New System.Drawing.Point(4, 76)
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(362, 307)
        Me.Grid.TabIndex = 27
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.Info
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label10.Location = New System.Drawing.Point(4, 30)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(57, 17)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "Count"
        '
        'Text10
        '
        Me.Text10.Location = New System.Drawing.Point(4, 45)
        Me.Text10.Name = "Text10"
        Me.Text10.Size = New System.Drawing.Size(57, 20)
        Me.Text10.TabIndex = 32
        '
        'Text11
        '
        Me.Text11.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text11.Location = New System.Drawing.Point(181, 45)
        Me.Text11.Name = "Text11"
        Me.Text11.Size = New System.Drawing.Size(60, 20)
        Me.Text11.TabIndex = 34
        '
        'Label11
        '
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label11.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label11.Location = New System.Drawing.Point(181, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 17)
        Me.Label11.TabIndex = 33
        Me.Label11.Text = "Name"
        '
        'Text12
        '
        Me.Text12.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text12.Location = New System.Drawing.Point(241, 45)
        Me.Text12.Name = "Text12"
        Me.Text12.Size = New System.Drawing.Size(60, 20)
        Me.Text12.TabIndex = 36
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label12.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label12.Location = New System.Drawing.Point(241, 30)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 17)
        Me.Label12.TabIndex = 35
        Me.Label12.Text = "CAS"
        '
        'Text13
        '
        Me.Text13.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text13.Location = New System.Drawing.Point(302, 45)
        Me.Text13.Name = "Text13"
        Me.Text13.Size = New System.Drawing.Size(59, 20)
        Me.Text13.TabIndex = 38
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label13.Location = New System.Drawing.Point(302, 30)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(59, 17)
        Me.Label13.TabIndex = 37
        Me.Label13.Text = "Type"
        '
        'Text14
        '
        Me.Text14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text14.Location = New System.Drawing.Point(362, 45)
        Me.Text14.Name = "Text14"
        Me.Text14.Size = New System.Drawing.Size(60, 20)
        Me.Text14.TabIndex = 40
        '
        'Label14
        '
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label14.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label14.Location = New System.Drawing.Point(362, 30)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 17)
        Me.Label14.TabIndex = 39
        Me.Label14.Text = "Type"
        '
        'Text15
        '
        Me.Text15.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text15.Location = New System.Drawing.Point(423, 45)
        Me.Text15.Name = "Text15"
        Me.Text15.Size = New System.Drawing.Size(64, 20)
        Me.Text15.TabIndex = 42
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label15.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label15.Location = New System.Drawing.Point(423, 30)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(64, 17)
        Me.Label15.TabIndex = 41
        Me.Label15.Text = "MW"
        '
        'Combo14
        '
        Me.Combo14.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Combo14.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo14.FormattingEnabled = True
        Me.Combo14.Location = New System.Drawing.Point(302, 8)
        Me.Combo14.Name = "Combo14"
        Me.Combo14.Size = New System.Drawing.Size(60, 21)
        Me.Combo14.TabIndex = 43
        '
        'Text18
        '
        Me.Text18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Text18.Location = New System.Drawing.Point(740, 45)
        Me.Text18.Name = "Text18"
        Me.Text18.Size = New System.Drawing.Size(60, 20)
        Me.Text18.TabIndex = 49
        '
        'Label18
        '
        Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label18.Location = New System.Drawing.Point(740, 30)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(60, 17)
        Me.Label18.TabIndex = 48
        Me.Label18.Text = "X"
        '
        'Text17
        '
        Me.Text17.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text17.Location = New System.Drawing.Point(560, 45)
        Me.Text17.Name = "Text17"
        Me.Text17.Size = New System.Drawing.Size(60, 20)
        Me.Text17.TabIndex = 47
        '
        'Label17
        '
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label17.Location = New System.Drawing.Point(560, 30)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(60, 17)
        Me.Label17.TabIndex = 46
        Me.Label17.Text = "Name"
        '
        'Text16
        '
        Me.Text16.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Text16.Location = New System.Drawing.Point(503, 45)
        Me.Text16.Name = "Text16"
        Me.Text16.Size = New System.Drawing.Size(57, 20)
        Me.Text16.TabIndex = 45
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label16.Location = New System.Drawing.Point(503, 30)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(57, 17)
        Me.Label16.TabIndex = 44
        Me.Label16.Text = "Idx"
        '
        'Label1A8
        '
        Me.Label1A8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1A8.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1A8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1A8.Location = New System.Drawing.Point(560, 313)
        Me.Label1A8.Name = "Label1A8"
        Me.Label1A8.Size = New System.Drawing.Size(60, 17)
        Me.Label1A8.TabIndex = 52
        Me.Label1A8.Text = "X"
        '
        'Label1A7
        '
        Me.Label1A7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1A7.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label1A7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1A7.Location = New System.Drawing.Point(503, 313)
        Me.Label1A7.Name = "Label1A7"
        Me.Label1A7.Size = New System.Drawing.Size(57, 17)
        Me.Label1A7.TabIndex = 50
        Me.Label1A7.Text = "Suma"
        '
        'Label1B8
        '
        Me.Label1B8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1B8.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1B8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1B8.Location = New System.Drawing.Point(560, 330)
        Me.Label1B8.Name = "Label1B8"
        Me.Label1B8.Size = New System.Drawing.Size(60, 17)
        Me.Label1B8.TabIndex = 54
        Me.Label1B8.Text = "X"
        '
        'Label1B7
        '
        Me.Label1B7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1B7.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label1B7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1B7.Location = New System.Drawing.Point(503, 330)
        Me.Label1B7.Name = "Label1B7"
        Me.Label1B7.Size = New System.Drawing.Size(57, 17)
        Me.Label1B7.TabIndex = 53
        Me.Label1B7.Text = "Suma"
        '
        'Label1C8
        '
        Me.Label1C8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1C8.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1C8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1C8.Location = New System.Drawing.Point(560, 368)
        Me.Label1C8.Name = "Label1C8"
        Me.Label1C8.Size = New System.Drawing.Size(60, 17)
        Me.Label1C8.TabIndex = 56
        Me.Label1C8.Text = "X"
        '
        'Label1C7
        '
        Me.Label1C7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1C7.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Label1C7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1C7.Location = New System.Drawing.Point(503, 368)
        Me.Label1C7.Name = "Label1C7"
        Me.Label1C7.Size = New System.Drawing.Size(57, 17)
        Me.Label1C7.TabIndex = 55
        Me.Label1C7.Text = "Heat"
        '
        'Label1D8
        '
        Me.Label1D8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1D8.AutoSize = True
        Me.Label1D8.Location = New System.Drawing.Point(581, 353)
        Me.Label1D8.Name = "Label1D8"
        Me.Label1D8.Size = New System.Drawing.Size(39, 13)
        Me.Label1D8.TabIndex = 57
        Me.Label1D8.Text = "J/mole"
        Me.Label1D8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Command1C8
        '
        Me.Command1C8.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Command1C8.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Command1C8.Image = CType(resources.GetObject("Command1C8.Image"), System.Drawing.Image)
        Me.Command1C8.Location = New System.Drawing.Point(781, 365)
        Me.Command1C8.Name = "Command1C8"
        Me.Command1C8.Size = New System.Drawing.Size(17, 17)
        Me.Command1C8.TabIndex = 58
        Me.Command1C8.UseVisualStyleBackColor = False
        '
        'Command17
        '
        Me.Command17.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Command17.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Command17.Image = CType(resources.GetObject("Command17.Image"), System.Drawing.Image)
        Me.Command17.Location = New System.Drawing.Point(603, 8)
        Me.Command17.Name = "Command17"
        Me.Command17.Size = New System.Drawing.Size(17, 17)
        Me.Command17.TabIndex = 59
        Me.Command17.UseVisualStyleBackColor = False
        '
        'lblHelpBar
        '
        Me.lblHelpBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHelpBar.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblHelpBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHelpBar.Location = New System.Drawing.Point(-1, 396)
        Me.lblHelpBar.Name = "lblHelpBar"
        Me.lblHelpBar.Size = New System.Drawing.Size(809, 17)
        Me.lblHelpBar.TabIndex = 60
        Me.lblHelpBar.Text = "F1 - Help"
        Me.lblHelpBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmFchM
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 411)
        Me.Controls.Add(Me.lblHelpBar)
        Me.Controls.Add(Me.Command17)
        Me.Controls.Add(Me.Command1C8)
        Me.Controls.Add(Me.Label1D8)
        Me.Controls.Add(Me.Label1C8)
        Me.Controls.Add(Me.Label1C7)
        Me.Controls.Add(Me.Label1B8)
        Me.Controls.Add(Me.Label1B7)
        Me.Controls.Add(Me.Label1A8)
        Me.Controls.Add(Me.Label1A7)
        Me.Controls.Add(Me.Text18)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Text17)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Text16)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Combo14)
        Me.Controls.Add(Me.Text15)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Text14)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Text13)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Text12)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Text11)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Text10)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.Grid2)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmFchM"
        Me.ShowInTaskbar = False
        Me.Text = "Administration of mixtures"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.Grid2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblClose As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblNew As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblSave As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblDelete As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents Grid2 As System.Windows.Forms.DataGridView
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Text10 As System.Windows.Forms.TextBox
    Friend WithEvents Text11 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Text12 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Text13 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Text14 As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Text15 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Combo14 As System.Windows.Forms.ComboBox
    Friend WithEvents Text18 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Text17 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Text16 As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label1A8 As System.Windows.Forms.Label
    Friend WithEvents Label1A7 As System.Windows.Forms.Label
    Friend WithEvents Label1B8 As System.Windows.Forms.Label
    Friend WithEvents Label1B7 As System.Windows.Forms.Label
    Friend WithEvents Label1C8 As System.Windows.Forms.Label
    Friend WithEvents Label1C7 As System.Windows.Forms.Label
    Friend WithEvents Label1D8 As System.Windows.Forms.Label
    Friend WithEvents Command1C8 As System.Windows.Forms.Button
    Friend WithEvents Command17 As System.Windows.Forms.Button
    Friend WithEvents lblHelpBar As System.Windows.Forms.Label
End Class
End Namespace
