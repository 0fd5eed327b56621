Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConc))
        Me.fraComp = New System.Windows.Forms.GroupBox()
        Me.cmdStrm = New System.Windows.Forms.Button()
        Me.lblComp2 = New System.Windows.Forms.Label()
        Me.lblStrm2 = New System.Windows.Forms.Label()
        Me.cboComp = New System.Windows.Forms.ComboBox()
        Me.lblComp = New System.Windows.Forms.Label()
        Me.lblStrm = New System.Windows.Forms.Label()
        Me.txtStrm = New System.Windows.Forms.TextBox()
        Me.fraAux = New System.Windows.Forms.GroupBox()
        Me.cboUnit = New System.Windows.Forms.ComboBox()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.lblAux2 = New System.Windows.Forms.Label()
        Me.cmdAux = New System.Windows.Forms.Button()
        Me.txtAux = New System.Windows.Forms.TextBox()
        Me.lblAux = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.lblEquation = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.fraRes = New System.Windows.Forms.GroupBox()
        Me.lblResIN2 = New System.Windows.Forms.Label()
        Me.lblResOUT2 = New System.Windows.Forms.Label()
        Me.lblResIN = New System.Windows.Forms.Label()
        Me.lblResOUT = New System.Windows.Forms.Label()
        Me.fraComp.SuspendLayout()
        Me.fraAux.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.fraRes.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraComp
        '
        Me.fraComp.Controls.Add(Me.cmdStrm)
        Me.fraComp.Controls.Add(Me.lblComp2)
        Me.fraComp.Controls.Add(Me.lblStrm2)
        Me.fraComp.Controls.Add(Me.cboComp)
        Me.fraComp.Controls.Add(Me.lblComp)
        Me.fraComp.Controls.Add(Me.lblStrm)
        Me.fraComp.Controls.Add(Me.txtStrm)
        Me.fraComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraComp.Location = New System.Drawing.Point(15, 136)
        Me.fraComp.Name = "fraComp"
        Me.fraComp.Size = New System.Drawing.Size(612, 92)
        Me.fraComp.TabIndex = 108
        Me.fraComp.TabStop = False
        Me.fraComp.Text = "Component: Select item"
        '
        'cmdStrm
        '
        Me.cmdStrm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStrm.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdStrm.Image = CType(resources.GetObject("cmdStrm.Image"), System.Drawing.Image)
        Me.cmdStrm.Location = New System.Drawing.Point(275, 24)
        Me.cmdStrm.Name = "cmdStrm"
        Me.cmdStrm.Size = New System.Drawing.Size(25, 20)
        Me.cmdStrm.TabIndex = 103
        Me.cmdStrm.UseVisualStyleBackColor = False
        '
        'lblComp2
        '
        Me.lblComp2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblComp2.AutoSize = True
        Me.lblComp2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblComp2.Location = New System.Drawing.Point(302, 55)
        Me.lblComp2.Name = "lblComp2"
        Me.lblComp2.Size = New System.Drawing.Size(77, 16)
        Me.lblComp2.TabIndex = 102
        Me.lblComp2.Text = "Component"
        '
        'lblStrm2
        '
        Me.lblStrm2.AutoSize = True
        Me.lblStrm2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStrm2.Location = New System.Drawing.Point(302, 26)
        Me.lblStrm2.Name = "lblStrm2"
        Me.lblStrm2.Size = New System.Drawing.Size(51, 16)
        Me.lblStrm2.TabIndex = 101
        Me.lblStrm2.Text = "Stream"
        Me.lblStrm2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboComp
        '
        Me.cboComp.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cboComp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboComp.FormattingEnabled = True
        Me.cboComp.Location = New System.Drawing.Point(129, 52)
        Me.cboComp.Name = "cboComp"
        Me.cboComp.Size = New System.Drawing.Size(167, 24)
        Me.cboComp.TabIndex = 100
        '
        'lblComp
        '
        Me.lblComp.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblComp.AutoSize = True
        Me.lblComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblComp.Location = New System.Drawing.Point(6, 55)
        Me.lblComp.Name = "lblComp"
        Me.lblComp.Size = New System.Drawing.Size(77, 16)
        Me.lblComp.TabIndex = 99
        Me.lblComp.Text = "Component"
        '
        'lblStrm
        '
        Me.lblStrm.AutoSize = True
        Me.lblStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStrm.Location = New System.Drawing.Point(6, 27)
        Me.lblStrm.Name = "lblStrm"
        Me.lblStrm.Size = New System.Drawing.Size(51, 16)
        Me.lblStrm.TabIndex = 98
        Me.lblStrm.Text = "Stream"
        Me.lblStrm.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStrm
        '
        Me.txtStrm.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtStrm.Enabled = False
        Me.txtStrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtStrm.Location = New System.Drawing.Point(129, 24)
        Me.txtStrm.Name = "txtStrm"
        Me.txtStrm.Size = New System.Drawing.Size(146, 22)
        Me.txtStrm.TabIndex = 97
        '
        'fraAux
        '
        Me.fraAux.Controls.Add(Me.cboUnit)
        Me.fraAux.Controls.Add(Me.lblUnit)
        Me.fraAux.Controls.Add(Me.lblAux2)
        Me.fraAux.Controls.Add(Me.cmdAux)
        Me.fraAux.Controls.Add(Me.txtAux)
        Me.fraAux.Controls.Add(Me.lblAux)
        Me.fraAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraAux.Location = New System.Drawing.Point(12, 234)
        Me.fraAux.Name = "fraAux"
        Me.fraAux.Size = New System.Drawing.Size(615, 92)
        Me.fraAux.TabIndex = 107
        Me.fraAux.TabStop = False
        Me.fraAux.Text = "Variable:"
        '
        'cboUnit
        '
        Me.cboUnit.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cboUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUnit.FormattingEnabled = True
        Me.cboUnit.Location = New System.Drawing.Point(132, 52)
        Me.cboUnit.Name = "cboUnit"
        Me.cboUnit.Size = New System.Drawing.Size(167, 24)
        Me.cboUnit.TabIndex = 104
        '
        'lblUnit
        '
        Me.lblUnit.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblUnit.Location = New System.Drawing.Point(9, 55)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(77, 16)
        Me.lblUnit.TabIndex = 103
        Me.lblUnit.Text = "Component"
        '
        'lblAux2
        '
        Me.lblAux2.AutoSize = True
        Me.lblAux2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAux2.Location = New System.Drawing.Point(309, 25)
        Me.lblAux2.Name = "lblAux2"
        Me.lblAux2.Size = New System.Drawing.Size(58, 16)
        Me.lblAux2.TabIndex = 98
        Me.lblAux2.Text = "Auxiliary"
        Me.lblAux2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdAux
        '
        Me.cmdAux.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAux.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdAux.Image = CType(resources.GetObject("cmdAux.Image"), System.Drawing.Image)
        Me.cmdAux.Location = New System.Drawing.Point(278, 21)
        Me.cmdAux.Name = "cmdAux"
        Me.cmdAux.Size = New System.Drawing.Size(25, 20)
        Me.cmdAux.TabIndex = 97
        Me.cmdAux.UseVisualStyleBackColor = False
        '
        'txtAux
        '
        Me.txtAux.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtAux.Enabled = False
        Me.txtAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtAux.Location = New System.Drawing.Point(132, 21)
        Me.txtAux.Name = "txtAux"
        Me.txtAux.Size = New System.Drawing.Size(149, 22)
        Me.txtAux.TabIndex = 96
        '
        'lblAux
        '
        Me.lblAux.AutoSize = True
        Me.lblAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAux.Location = New System.Drawing.Point(12, 24)
        Me.lblAux.Name = "lblAux"
        Me.lblAux.Size = New System.Drawing.Size(58, 16)
        Me.lblAux.TabIndex = 95
        Me.lblAux.Text = "Auxiliary"
        Me.lblAux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(144, 84)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(474, 20)
        Me.txtDesc.TabIndex = 106
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(144, 58)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(137, 20)
        Me.txtName.TabIndex = 105
        '
        'lblDesc
        '
        Me.lblDesc.AutoSize = True
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDesc.Location = New System.Drawing.Point(12, 88)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(87, 16)
        Me.lblDesc.TabIndex = 104
        Me.lblDesc.Text = "Description"
        '
        'lblEquation
        '
        Me.lblEquation.AutoSize = True
        Me.lblEquation.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblEquation.Location = New System.Drawing.Point(13, 59)
        Me.lblEquation.Name = "lblEquation"
        Me.lblEquation.Size = New System.Drawing.Size(69, 16)
        Me.lblEquation.TabIndex = 103
        Me.lblEquation.Text = "Equation"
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(648, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 398)
        Me.ToolStrip1.TabIndex = 102
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(75, 14)
        Me.lblOK.Text = "OK:"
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
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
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
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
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
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(13, 19)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(89, 17)
        Me.lblTitle.TabIndex = 109
        Me.lblTitle.Text = "Conversion"
        '
        'fraRes
        '
        Me.fraRes.Controls.Add(Me.lblResOUT)
        Me.fraRes.Controls.Add(Me.lblResIN2)
        Me.fraRes.Controls.Add(Me.lblResOUT2)
        Me.fraRes.Controls.Add(Me.lblResIN)
        Me.fraRes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraRes.Location = New System.Drawing.Point(12, 340)
        Me.fraRes.Name = "fraRes"
        Me.fraRes.Size = New System.Drawing.Size(615, 48)
        Me.fraRes.TabIndex = 110
        Me.fraRes.TabStop = False
        Me.fraRes.Text = "UDE: Values"
        '
        'lblResIN2
        '
        Me.lblResIN2.AutoSize = True
        Me.lblResIN2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResIN2.Location = New System.Drawing.Point(129, 23)
        Me.lblResIN2.Name = "lblResIN2"
        Me.lblResIN2.Size = New System.Drawing.Size(43, 16)
        Me.lblResIN2.TabIndex = 99
        Me.lblResIN2.Text = "Value"
        Me.lblResIN2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblResOUT2
        '
        Me.lblResOUT2.AutoSize = True
        Me.lblResOUT2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResOUT2.Location = New System.Drawing.Point(420, 23)
        Me.lblResOUT2.Name = "lblResOUT2"
        Me.lblResOUT2.Size = New System.Drawing.Size(43, 16)
        Me.lblResOUT2.TabIndex = 98
        Me.lblResOUT2.Text = "Value"
        Me.lblResOUT2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblResIN
        '
        Me.lblResIN.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResIN.Location = New System.Drawing.Point(12, 23)
        Me.lblResIN.Name = "lblResIN"
        Me.lblResIN.Size = New System.Drawing.Size(111, 16)
        Me.lblResIN.TabIndex = 95
        Me.lblResIN.Text = "Raw data"
        Me.lblResIN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblResOUT
        '
        Me.lblResOUT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResOUT.Location = New System.Drawing.Point(293, 23)
        Me.lblResOUT.Name = "lblResOUT"
        Me.lblResOUT.Size = New System.Drawing.Size(111, 16)
        Me.lblResOUT.TabIndex = 100
        Me.lblResOUT.Text = "Reconciled"
        Me.lblResOUT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmConc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(725, 400)
        Me.Controls.Add(Me.fraRes)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.fraComp)
        Me.Controls.Add(Me.fraAux)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.lblEquation)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConc"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmConc"
        Me.fraComp.ResumeLayout(False)
        Me.fraComp.PerformLayout()
        Me.fraAux.ResumeLayout(False)
        Me.fraAux.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraRes.ResumeLayout(False)
        Me.fraRes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents fraComp As System.Windows.Forms.GroupBox
    Friend WithEvents cboComp As System.Windows.Forms.ComboBox
    Friend WithEvents lblComp As System.Windows.Forms.Label
    Friend WithEvents lblStrm As System.Windows.Forms.Label
    Friend WithEvents txtStrm As System.Windows.Forms.TextBox
    Friend WithEvents fraAux As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAux As System.Windows.Forms.Button
    Friend WithEvents txtAux As System.Windows.Forms.TextBox
    Friend WithEvents lblAux As System.Windows.Forms.Label
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents lblEquation As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdStrm As System.Windows.Forms.Button
    Friend WithEvents lblComp2 As System.Windows.Forms.Label
    Friend WithEvents lblStrm2 As System.Windows.Forms.Label
    Friend WithEvents cboUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents lblAux2 As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents fraRes As System.Windows.Forms.GroupBox
    Friend WithEvents lblResOUT2 As System.Windows.Forms.Label
    Friend WithEvents lblResIN As System.Windows.Forms.Label
    Friend WithEvents lblResIN2 As System.Windows.Forms.Label
    Friend WithEvents lblResOUT As System.Windows.Forms.Label
End Class
End Namespace
