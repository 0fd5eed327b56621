Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHistTp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHistTp))
        Me.imgRegister = New System.Windows.Forms.Panel()
        Me.cmdData = New System.Windows.Forms.Button()
        Me.lblData = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblDataTitle = New System.Windows.Forms.Label()
        Me.imgRecon = New System.Windows.Forms.Panel()
        Me.imgVALBETOR = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblUser = New System.Windows.Forms.ToolStripLabel()
        Me.lblUserName = New System.Windows.Forms.ToolStripLabel()
        Me.lblRights = New System.Windows.Forms.ToolStripLabel()
        Me.lblRank = New System.Windows.Forms.ToolStripLabel()
        Me.imgCalc = New System.Windows.Forms.PictureBox()
        Me.lblAdministration = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cboTask = New System.Windows.Forms.ComboBox()
        Me.lblMeasure = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.imgCalc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgRegister
        '
        Me.imgRegister.BackgroundImage = CType(resources.GetObject("imgRegister.BackgroundImage"), System.Drawing.Image)
        Me.imgRegister.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgRegister.Location = New System.Drawing.Point(502, 286)
        Me.imgRegister.Name = "imgRegister"
        Me.imgRegister.Size = New System.Drawing.Size(38, 32)
        Me.imgRegister.TabIndex = 169
        '
        'cmdData
        '
        Me.cmdData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdData.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdData.Image = CType(resources.GetObject("cmdData.Image"), System.Drawing.Image)
        Me.cmdData.Location = New System.Drawing.Point(322, 138)
        Me.cmdData.Name = "cmdData"
        Me.cmdData.Size = New System.Drawing.Size(27, 23)
        Me.cmdData.TabIndex = 167
        Me.cmdData.UseVisualStyleBackColor = False
        '
        'lblData
        '
        Me.lblData.BackColor = System.Drawing.SystemColors.Info
        Me.lblData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblData.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblData.ForeColor = System.Drawing.Color.Black
        Me.lblData.Location = New System.Drawing.Point(24, 137)
        Me.lblData.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(296, 20)
        Me.lblData.TabIndex = 163
        Me.lblData.Text = "lblData"
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblHeader.Location = New System.Drawing.Point(25, 174)
        Me.lblHeader.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(48, 18)
        Me.lblHeader.TabIndex = 160
        Me.lblHeader.Text = "Name"
        '
        'lblDataTitle
        '
        Me.lblDataTitle.AutoSize = True
        Me.lblDataTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDataTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDataTitle.Location = New System.Drawing.Point(26, 117)
        Me.lblDataTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDataTitle.Name = "lblDataTitle"
        Me.lblDataTitle.Size = New System.Drawing.Size(175, 20)
        Me.lblDataTitle.TabIndex = 159
        Me.lblDataTitle.Text = "Database (SQL Server)"
        '
        'imgRecon
        '
        Me.imgRecon.BackgroundImage = CType(resources.GetObject("imgRecon.BackgroundImage"), System.Drawing.Image)
        Me.imgRecon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgRecon.Location = New System.Drawing.Point(610, 24)
        Me.imgRecon.Name = "imgRecon"
        Me.imgRecon.Size = New System.Drawing.Size(40, 40)
        Me.imgRecon.TabIndex = 156
        '
        'imgVALBETOR
        '
        Me.imgVALBETOR.BackgroundImage = CType(resources.GetObject("imgVALBETOR.BackgroundImage"), System.Drawing.Image)
        Me.imgVALBETOR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgVALBETOR.Location = New System.Drawing.Point(25, 24)
        Me.imgVALBETOR.Name = "imgVALBETOR"
        Me.imgVALBETOR.Size = New System.Drawing.Size(51, 40)
        Me.imgVALBETOR.TabIndex = 155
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sepCancel, Me.cmdClose, Me.ToolStripSeparator1, Me.cmdHelp, Me.ToolStripSeparator2, Me.ToolStripSeparator3, Me.lblUser, Me.lblUserName, Me.lblRights, Me.lblRank})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(664, 12)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(105, 346)
        Me.ToolStrip1.TabIndex = 154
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
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(103, 6)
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
        Me.lblRights.Text = "Rights:"
        Me.lblRights.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRank
        '
        Me.lblRank.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRank.Name = "lblRank"
        Me.lblRank.Size = New System.Drawing.Size(103, 18)
        Me.lblRank.Text = "Rank"
        '
        'imgCalc
        '
        Me.imgCalc.Image = CType(resources.GetObject("imgCalc.Image"), System.Drawing.Image)
        Me.imgCalc.Location = New System.Drawing.Point(200, 249)
        Me.imgCalc.Name = "imgCalc"
        Me.imgCalc.Size = New System.Drawing.Size(235, 91)
        Me.imgCalc.TabIndex = 153
        Me.imgCalc.TabStop = False
        '
        'lblAdministration
        '
        Me.lblAdministration.AutoSize = True
        Me.lblAdministration.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAdministration.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblAdministration.Location = New System.Drawing.Point(474, 249)
        Me.lblAdministration.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAdministration.Name = "lblAdministration"
        Me.lblAdministration.Size = New System.Drawing.Size(110, 20)
        Me.lblAdministration.TabIndex = 150
        Me.lblAdministration.Text = "Administration"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(92, 32)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(489, 30)
        Me.lblTitle.TabIndex = 149
        Me.lblTitle.Text = "Management of Errors"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboTask
        '
        Me.cboTask.BackColor = System.Drawing.SystemColors.Info
        Me.cboTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTask.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboTask.FormattingEnabled = True
        Me.cboTask.Location = New System.Drawing.Point(28, 195)
        Me.cboTask.Name = "cboTask"
        Me.cboTask.Size = New System.Drawing.Size(622, 26)
        Me.cboTask.TabIndex = 170
        '
        'lblMeasure
        '
        Me.lblMeasure.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMeasure.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblMeasure.Location = New System.Drawing.Point(387, 143)
        Me.lblMeasure.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMeasure.Name = "lblMeasure"
        Me.lblMeasure.Size = New System.Drawing.Size(48, 18)
        Me.lblMeasure.TabIndex = 171
        Me.lblMeasure.Text = "0123456789"
        Me.lblMeasure.Visible = False
        '
        'frmHistTp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(774, 370)
        Me.Controls.Add(Me.lblMeasure)
        Me.Controls.Add(Me.cboTask)
        Me.Controls.Add(Me.imgRegister)
        Me.Controls.Add(Me.cmdData)
        Me.Controls.Add(Me.lblData)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblDataTitle)
        Me.Controls.Add(Me.imgRecon)
        Me.Controls.Add(Me.imgVALBETOR)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.imgCalc)
        Me.Controls.Add(Me.lblAdministration)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHistTp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmHistTp"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.imgCalc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents imgRegister As System.Windows.Forms.Panel
    Friend WithEvents cmdData As System.Windows.Forms.Button
    Friend WithEvents lblData As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblDataTitle As System.Windows.Forms.Label
    Friend WithEvents imgRecon As System.Windows.Forms.Panel
    Friend WithEvents imgVALBETOR As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblUser As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblUserName As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblRights As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblRank As System.Windows.Forms.ToolStripLabel
    Friend WithEvents imgCalc As System.Windows.Forms.PictureBox
    Friend WithEvents lblAdministration As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cboTask As System.Windows.Forms.ComboBox
    Friend WithEvents lblMeasure As Label
End Class
End Namespace
