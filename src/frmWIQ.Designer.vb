Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWIQ
    Inherits System.Windows.Forms.Form

    'Formularüberschreibung zum Bereinigen der Komponentenliste.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWIQ))
        Me.lblCalculations = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblAdministration = New System.Windows.Forms.Label()
        Me.cmdInputs = New System.Windows.Forms.Button()
        Me.cmdOutputs = New System.Windows.Forms.Button()
        Me.imgCalc = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAbout = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblUser = New System.Windows.Forms.ToolStripLabel()
        Me.lblUserName = New System.Windows.Forms.ToolStripLabel()
        Me.lblRights = New System.Windows.Forms.ToolStripLabel()
        Me.lblRank = New System.Windows.Forms.ToolStripLabel()
        Me.imgVALBETOR = New System.Windows.Forms.Panel()
        Me.imgRecon = New System.Windows.Forms.Panel()
        Me.lblTaskTitle = New System.Windows.Forms.Label()
        Me.lblBase = New System.Windows.Forms.Label()
        Me.lblDataTitle = New System.Windows.Forms.Label()
        Me.lblVariTitle = New System.Windows.Forms.Label()
        Me.lblKind = New System.Windows.Forms.Label()
        Me.lblData = New System.Windows.Forms.Label()
        Me.lblTask = New System.Windows.Forms.Label()
        Me.lblVari = New System.Windows.Forms.Label()
        Me.cmdTask = New System.Windows.Forms.Button()
        Me.cmdAllTask = New System.Windows.Forms.Button()
        Me.cmdData = New System.Windows.Forms.Button()
        Me.cmdVari = New System.Windows.Forms.Button()
        Me.sbrHelp = New System.Windows.Forms.StatusStrip()
        Me.Panels1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panels2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.imgRegister = New System.Windows.Forms.Panel()
        CType(Me.imgCalc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.sbrHelp.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCalculations
        '
        Me.lblCalculations.AutoSize = True
        Me.lblCalculations.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCalculations.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblCalculations.Location = New System.Drawing.Point(361, 217)
        Me.lblCalculations.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCalculations.Name = "lblCalculations"
        Me.lblCalculations.Size = New System.Drawing.Size(95, 20)
        Me.lblCalculations.TabIndex = 122
        Me.lblCalculations.Text = "Calculations"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(99, 20)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(449, 30)
        Me.lblTitle.TabIndex = 123
        Me.lblTitle.Text = "What-If? Simulations"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAdministration
        '
        Me.lblAdministration.AutoSize = True
        Me.lblAdministration.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAdministration.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblAdministration.Location = New System.Drawing.Point(28, 217)
        Me.lblAdministration.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAdministration.Name = "lblAdministration"
        Me.lblAdministration.Size = New System.Drawing.Size(110, 20)
        Me.lblAdministration.TabIndex = 125
        Me.lblAdministration.Text = "Administration"
        '
        'cmdInputs
        '
        Me.cmdInputs.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdInputs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdInputs.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInputs.Location = New System.Drawing.Point(32, 240)
        Me.cmdInputs.Name = "cmdInputs"
        Me.cmdInputs.Size = New System.Drawing.Size(257, 31)
        Me.cmdInputs.TabIndex = 127
        Me.cmdInputs.Text = "Influencing variables"
        Me.cmdInputs.UseVisualStyleBackColor = False
        '
        'cmdOutputs
        '
        Me.cmdOutputs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdOutputs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdOutputs.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdOutputs.Location = New System.Drawing.Point(32, 300)
        Me.cmdOutputs.Name = "cmdOutputs"
        Me.cmdOutputs.Size = New System.Drawing.Size(257, 31)
        Me.cmdOutputs.TabIndex = 128
        Me.cmdOutputs.Text = "Influenced variables"
        Me.cmdOutputs.UseVisualStyleBackColor = False
        '
        'imgCalc
        '
        Me.imgCalc.Image = CType(resources.GetObject("imgCalc.Image"), System.Drawing.Image)
        Me.imgCalc.Location = New System.Drawing.Point(365, 240)
        Me.imgCalc.Name = "imgCalc"
        Me.imgCalc.Size = New System.Drawing.Size(235, 91)
        Me.imgCalc.TabIndex = 129
        Me.imgCalc.TabStop = False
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sepCancel, Me.cmdClose, Me.ToolStripSeparator1, Me.cmdHelp, Me.ToolStripSeparator2, Me.cmdAbout, Me.ToolStripSeparator3, Me.lblUser, Me.lblUserName, Me.lblRights, Me.lblRank})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(631, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(105, 360)
        Me.ToolStrip1.TabIndex = 130
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(103, 6)
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = False
        Me.cmdClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(103, 60)
        Me.cmdClose.Text = "Finish"
        Me.cmdClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(103, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.AutoSize = False
        Me.cmdHelp.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(103, 60)
        Me.cmdHelp.Text = "Documentation"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(103, 6)
        '
        'cmdAbout
        '
        Me.cmdAbout.AutoSize = False
        Me.cmdAbout.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdAbout.Image = CType(resources.GetObject("cmdAbout.Image"), System.Drawing.Image)
        Me.cmdAbout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAbout.Name = "cmdAbout"
        Me.cmdAbout.Size = New System.Drawing.Size(103, 60)
        Me.cmdAbout.Text = "About"
        Me.cmdAbout.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(103, 6)
        '
        'lblUser
        '
        Me.lblUser.AutoSize = False
        Me.lblUser.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(103, 50)
        Me.lblUser.Text = "User:"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblUserName
        '
        Me.lblUserName.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(103, 18)
        Me.lblUserName.Text = "Name"
        '
        'lblRights
        '
        Me.lblRights.AutoSize = False
        Me.lblRights.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRights.Name = "lblRights"
        Me.lblRights.Size = New System.Drawing.Size(103, 33)
        Me.lblRights.Text = "Rghts:"
        Me.lblRights.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRank
        '
        Me.lblRank.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRank.Name = "lblRank"
        Me.lblRank.Size = New System.Drawing.Size(103, 18)
        Me.lblRank.Text = "Rank"
        '
        'imgVALBETOR
        '
        Me.imgVALBETOR.BackgroundImage = CType(resources.GetObject("imgVALBETOR.BackgroundImage"), System.Drawing.Image)
        Me.imgVALBETOR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgVALBETOR.Location = New System.Drawing.Point(12, 12)
        Me.imgVALBETOR.Name = "imgVALBETOR"
        Me.imgVALBETOR.Size = New System.Drawing.Size(51, 40)
        Me.imgVALBETOR.TabIndex = 132
        '
        'imgRecon
        '
        Me.imgRecon.BackgroundImage = CType(resources.GetObject("imgRecon.BackgroundImage"), System.Drawing.Image)
        Me.imgRecon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgRecon.Location = New System.Drawing.Point(577, 12)
        Me.imgRecon.Name = "imgRecon"
        Me.imgRecon.Size = New System.Drawing.Size(40, 40)
        Me.imgRecon.TabIndex = 133
        '
        'lblTaskTitle
        '
        Me.lblTaskTitle.AutoSize = True
        Me.lblTaskTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTaskTitle.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblTaskTitle.Location = New System.Drawing.Point(28, 78)
        Me.lblTaskTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTaskTitle.Name = "lblTaskTitle"
        Me.lblTaskTitle.Size = New System.Drawing.Size(127, 20)
        Me.lblTaskTitle.TabIndex = 134
        Me.lblTaskTitle.Text = "Model simulation"
        '
        'lblBase
        '
        Me.lblBase.AutoSize = True
        Me.lblBase.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblBase.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblBase.Location = New System.Drawing.Point(28, 98)
        Me.lblBase.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBase.Name = "lblBase"
        Me.lblBase.Size = New System.Drawing.Size(51, 20)
        Me.lblBase.TabIndex = 135
        Me.lblBase.Text = "Name"
        '
        'lblDataTitle
        '
        Me.lblDataTitle.AutoSize = True
        Me.lblDataTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDataTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDataTitle.Location = New System.Drawing.Point(334, 98)
        Me.lblDataTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDataTitle.Name = "lblDataTitle"
        Me.lblDataTitle.Size = New System.Drawing.Size(175, 20)
        Me.lblDataTitle.TabIndex = 136
        Me.lblDataTitle.Text = "Database (SQL Server)"
        '
        'lblVariTitle
        '
        Me.lblVariTitle.AutoSize = True
        Me.lblVariTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVariTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVariTitle.Location = New System.Drawing.Point(32, 162)
        Me.lblVariTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVariTitle.Name = "lblVariTitle"
        Me.lblVariTitle.Size = New System.Drawing.Size(60, 20)
        Me.lblVariTitle.TabIndex = 137
        Me.lblVariTitle.Text = "Variant"
        '
        'lblKind
        '
        Me.lblKind.AutoSize = True
        Me.lblKind.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblKind.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblKind.Location = New System.Drawing.Point(481, 162)
        Me.lblKind.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblKind.Name = "lblKind"
        Me.lblKind.Size = New System.Drawing.Size(40, 20)
        Me.lblKind.TabIndex = 138
        Me.lblKind.Text = "Kind"
        '
        'lblData
        '
        Me.lblData.BackColor = System.Drawing.SystemColors.Info
        Me.lblData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblData.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblData.ForeColor = System.Drawing.Color.Black
        Me.lblData.Location = New System.Drawing.Point(332, 118)
        Me.lblData.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(251, 20)
        Me.lblData.TabIndex = 140
        Me.lblData.Text = "lblData"
        '
        'lblTask
        '
        Me.lblTask.BackColor = System.Drawing.SystemColors.Info
        Me.lblTask.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTask.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTask.ForeColor = System.Drawing.Color.Black
        Me.lblTask.Location = New System.Drawing.Point(28, 118)
        Me.lblTask.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Size = New System.Drawing.Size(218, 20)
        Me.lblTask.TabIndex = 139
        Me.lblTask.Text = "lblTask"
        '
        'lblVari
        '
        Me.lblVari.BackColor = System.Drawing.SystemColors.Info
        Me.lblVari.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblVari.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVari.ForeColor = System.Drawing.Color.Black
        Me.lblVari.Location = New System.Drawing.Point(37, 182)
        Me.lblVari.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVari.Name = "lblVari"
        Me.lblVari.Size = New System.Drawing.Size(546, 20)
        Me.lblVari.TabIndex = 141
        Me.lblVari.Text = "lblVari"
        '
        'cmdTask
        '
        Me.cmdTask.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTask.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTask.Image = CType(resources.GetObject("cmdTask.Image"), System.Drawing.Image)
        Me.cmdTask.Location = New System.Drawing.Point(246, 118)
        Me.cmdTask.Name = "cmdTask"
        Me.cmdTask.Size = New System.Drawing.Size(27, 23)
        Me.cmdTask.TabIndex = 142
        Me.cmdTask.UseVisualStyleBackColor = False
        '
        'cmdAllTask
        '
        Me.cmdAllTask.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAllTask.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdAllTask.Location = New System.Drawing.Point(281, 118)
        Me.cmdAllTask.Name = "cmdAllTask"
        Me.cmdAllTask.Size = New System.Drawing.Size(29, 23)
        Me.cmdAllTask.TabIndex = 143
        Me.cmdAllTask.Text = "All"
        Me.cmdAllTask.UseVisualStyleBackColor = False
        '
        'cmdData
        '
        Me.cmdData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdData.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdData.Image = CType(resources.GetObject("cmdData.Image"), System.Drawing.Image)
        Me.cmdData.Location = New System.Drawing.Point(590, 119)
        Me.cmdData.Name = "cmdData"
        Me.cmdData.Size = New System.Drawing.Size(27, 23)
        Me.cmdData.TabIndex = 144
        Me.cmdData.UseVisualStyleBackColor = False
        '
        'cmdVari
        '
        Me.cmdVari.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVari.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdVari.Image = CType(resources.GetObject("cmdVari.Image"), System.Drawing.Image)
        Me.cmdVari.Location = New System.Drawing.Point(590, 182)
        Me.cmdVari.Name = "cmdVari"
        Me.cmdVari.Size = New System.Drawing.Size(27, 23)
        Me.cmdVari.TabIndex = 145
        Me.cmdVari.UseVisualStyleBackColor = False
        '
        'sbrHelp
        '
        Me.sbrHelp.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbrHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Panels1, Me.Panels2})
        Me.sbrHelp.Location = New System.Drawing.Point(0, 360)
        Me.sbrHelp.Name = "sbrHelp"
        Me.sbrHelp.Size = New System.Drawing.Size(734, 24)
        Me.sbrHelp.TabIndex = 146
        Me.sbrHelp.Text = "StatusStrip1"
        '
        'Panels1
        '
        Me.Panels1.AutoSize = False
        Me.Panels1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.Panels1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Panels1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Panels1.Name = "Panels1"
        Me.Panels1.Size = New System.Drawing.Size(318, 19)
        Me.Panels1.Text = "Panels1"
        '
        'Panels2
        '
        Me.Panels2.AutoSize = False
        Me.Panels2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.Panels2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Panels2.Name = "Panels2"
        Me.Panels2.Size = New System.Drawing.Size(318, 19)
        Me.Panels2.Text = "Panels2"
        '
        'imgRegister
        '
        Me.imgRegister.BackgroundImage = CType(resources.GetObject("imgRegister.BackgroundImage"), System.Drawing.Image)
        Me.imgRegister.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgRegister.Location = New System.Drawing.Point(251, 205)
        Me.imgRegister.Name = "imgRegister"
        Me.imgRegister.Size = New System.Drawing.Size(38, 32)
        Me.imgRegister.TabIndex = 147
        '
        'frmWIQ
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.ClientSize = New System.Drawing.Size(734, 384)
        Me.Controls.Add(Me.imgRegister)
        Me.Controls.Add(Me.sbrHelp)
        Me.Controls.Add(Me.cmdVari)
        Me.Controls.Add(Me.cmdData)
        Me.Controls.Add(Me.cmdAllTask)
        Me.Controls.Add(Me.cmdTask)
        Me.Controls.Add(Me.lblVari)
        Me.Controls.Add(Me.lblData)
        Me.Controls.Add(Me.lblTask)
        Me.Controls.Add(Me.lblKind)
        Me.Controls.Add(Me.lblVariTitle)
        Me.Controls.Add(Me.lblDataTitle)
        Me.Controls.Add(Me.lblBase)
        Me.Controls.Add(Me.lblTaskTitle)
        Me.Controls.Add(Me.imgRecon)
        Me.Controls.Add(Me.imgVALBETOR)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.imgCalc)
        Me.Controls.Add(Me.cmdOutputs)
        Me.Controls.Add(Me.cmdInputs)
        Me.Controls.Add(Me.lblAdministration)
        Me.Controls.Add(Me.lblCalculations)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWIQ"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "What-If Operations"
        CType(Me.imgCalc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.sbrHelp.ResumeLayout(False)
        Me.sbrHelp.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCalculations As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblAdministration As System.Windows.Forms.Label
    Friend WithEvents cmdInputs As System.Windows.Forms.Button
    Friend WithEvents cmdOutputs As System.Windows.Forms.Button
    Friend WithEvents imgCalc As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents imgVALBETOR As Panel
    Friend WithEvents imgRecon As Panel
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lblTaskTitle As Label
    Friend WithEvents lblBase As Label
    Friend WithEvents lblDataTitle As Label
    Friend WithEvents lblVariTitle As Label
    Friend WithEvents lblKind As Label
    Friend WithEvents lblData As Label
    Friend WithEvents lblTask As Label
    Friend WithEvents lblVari As Label
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents cmdTask As Button
    Friend WithEvents cmdAllTask As Button
    Friend WithEvents cmdData As Button
    Friend WithEvents cmdVari As Button
    Friend WithEvents lblUser As ToolStripLabel
    Friend WithEvents lblUserName As ToolStripLabel
    Friend WithEvents lblRights As ToolStripLabel
    Friend WithEvents lblRank As ToolStripLabel
    Friend WithEvents sbrHelp As StatusStrip
    Friend WithEvents Panels1 As ToolStripStatusLabel
    Friend WithEvents Panels2 As ToolStripStatusLabel
    Friend WithEvents imgRegister As Panel
    Friend WithEvents cmdAbout As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
End Class
End Namespace
