Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolver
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSolver))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.Separator112 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblVariant = New System.Windows.Forms.Label()
        Me.cboVariant = New System.Windows.Forms.ComboBox()
        Me.chkComponents = New System.Windows.Forms.CheckBox()
        Me.cboSQP = New System.Windows.Forms.ComboBox()
        Me.chkNoNorm = New System.Windows.Forms.CheckBox()
        Me.cboResidue = New System.Windows.Forms.ComboBox()
        Me.chkHeat = New System.Windows.Forms.CheckBox()
        Me.chkKinetic = New System.Windows.Forms.CheckBox()
        Me.chkHydraulic = New System.Windows.Forms.CheckBox()
        Me.chkUsers = New System.Windows.Forms.CheckBox()
        Me.chkQuadratic = New System.Windows.Forms.CheckBox()
        Me.lblResidue = New System.Windows.Forms.Label()
        Me.lblSQP = New System.Windows.Forms.Label()
        Me.fraIterations = New System.Windows.Forms.GroupBox()
        Me.optTwice = New System.Windows.Forms.RadioButton()
        Me.optDefault = New System.Windows.Forms.RadioButton()
        Me.optJustOne = New System.Windows.Forms.RadioButton()
        Me.ToolStrip1.SuspendLayout()
        Me.fraIterations.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.Separator105, Me.cmdHelp, Me.Separator112, Me.cmdCancel, Me.ToolStripSeparator1})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(473, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(90, 435)
        Me.ToolStrip1.TabIndex = 15
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = False
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(88, 55)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(88, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.AutoSize = False
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(88, 55)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator112
        '
        Me.Separator112.Name = "Separator112"
        Me.Separator112.Size = New System.Drawing.Size(88, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = False
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 55)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(88, 6)
        '
        'lblVariant
        '
        Me.lblVariant.AutoSize = True
        Me.lblVariant.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVariant.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblVariant.Location = New System.Drawing.Point(27, 13)
        Me.lblVariant.Name = "lblVariant"
        Me.lblVariant.Size = New System.Drawing.Size(139, 20)
        Me.lblVariant.TabIndex = 16
        Me.lblVariant.Text = "Variant to solve:"
        '
        'cboVariant
        '
        Me.cboVariant.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVariant.FormattingEnabled = True
        Me.cboVariant.Location = New System.Drawing.Point(194, 12)
        Me.cboVariant.Name = "cboVariant"
        Me.cboVariant.Size = New System.Drawing.Size(169, 21)
        Me.cboVariant.TabIndex = 17
        '
        'chkComponents
        '
        Me.chkComponents.AutoSize = True
        Me.chkComponents.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkComponents.Location = New System.Drawing.Point(30, 45)
        Me.chkComponents.Name = "chkComponents"
        Me.chkComponents.Size = New System.Drawing.Size(164, 21)
        Me.chkComponents.TabIndex = 18
        Me.chkComponents.Text = "Component balancing"
        Me.chkComponents.UseVisualStyleBackColor = True
        '
        'cboSQP
        '
        Me.cboSQP.FormattingEnabled = True
        Me.cboSQP.Location = New System.Drawing.Point(110, 307)
        Me.cboSQP.Name = "cboSQP"
        Me.cboSQP.Size = New System.Drawing.Size(84, 21)
        Me.cboSQP.TabIndex = 19
        '
        'chkNoNorm
        '
        Me.chkNoNorm.AutoSize = True
        Me.chkNoNorm.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkNoNorm.Location = New System.Drawing.Point(78, 68)
        Me.chkNoNorm.Name = "chkNoNorm"
        Me.chkNoNorm.Size = New System.Drawing.Size(245, 21)
        Me.chkNoNorm.TabIndex = 20
        Me.chkNoNorm.Text = "Without normalization of equations"
        Me.chkNoNorm.UseVisualStyleBackColor = True
        '
        'cboResidue
        '
        Me.cboResidue.FormattingEnabled = True
        Me.cboResidue.Location = New System.Drawing.Point(109, 197)
        Me.cboResidue.Name = "cboResidue"
        Me.cboResidue.Size = New System.Drawing.Size(84, 21)
        Me.cboResidue.TabIndex = 21
        '
        'chkHeat
        '
        Me.chkHeat.AutoSize = True
        Me.chkHeat.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkHeat.Location = New System.Drawing.Point(31, 104)
        Me.chkHeat.Name = "chkHeat"
        Me.chkHeat.Size = New System.Drawing.Size(189, 21)
        Me.chkHeat.TabIndex = 22
        Me.chkHeat.Text = "Heat balance calculations"
        Me.chkHeat.UseVisualStyleBackColor = True
        '
        'chkKinetic
        '
        Me.chkKinetic.AutoSize = True
        Me.chkKinetic.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkKinetic.Location = New System.Drawing.Point(79, 132)
        Me.chkKinetic.Name = "chkKinetic"
        Me.chkKinetic.Size = New System.Drawing.Size(175, 21)
        Me.chkKinetic.TabIndex = 23
        Me.chkKinetic.Text = "Including kinetic energy"
        Me.chkKinetic.UseVisualStyleBackColor = True
        '
        'chkHydraulic
        '
        Me.chkHydraulic.AutoSize = True
        Me.chkHydraulic.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkHydraulic.Location = New System.Drawing.Point(30, 170)
        Me.chkHydraulic.Name = "chkHydraulic"
        Me.chkHydraulic.Size = New System.Drawing.Size(164, 21)
        Me.chkHydraulic.TabIndex = 24
        Me.chkHydraulic.Text = "Hydraulic calculations"
        Me.chkHydraulic.UseVisualStyleBackColor = True
        '
        'chkUsers
        '
        Me.chkUsers.AutoSize = True
        Me.chkUsers.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkUsers.Location = New System.Drawing.Point(31, 235)
        Me.chkUsers.Name = "chkUsers"
        Me.chkUsers.Size = New System.Drawing.Size(202, 21)
        Me.chkUsers.TabIndex = 25
        Me.chkUsers.Text = "Use user-defined equations"
        Me.chkUsers.UseVisualStyleBackColor = True
        '
        'chkQuadratic
        '
        Me.chkQuadratic.AutoSize = True
        Me.chkQuadratic.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkQuadratic.Location = New System.Drawing.Point(30, 278)
        Me.chkQuadratic.Name = "chkQuadratic"
        Me.chkQuadratic.Size = New System.Drawing.Size(176, 21)
        Me.chkQuadratic.TabIndex = 26
        Me.chkQuadratic.Text = "Quadratic programming"
        Me.chkQuadratic.UseVisualStyleBackColor = True
        '
        'lblResidue
        '
        Me.lblResidue.AutoSize = True
        Me.lblResidue.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResidue.Location = New System.Drawing.Point(199, 201)
        Me.lblResidue.Name = "lblResidue"
        Me.lblResidue.Size = New System.Drawing.Size(208, 17)
        Me.lblResidue.TabIndex = 27
        Me.lblResidue.Text = "(residue of hydraulic equations)"
        '
        'lblSQP
        '
        Me.lblSQP.AutoSize = True
        Me.lblSQP.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSQP.Location = New System.Drawing.Point(200, 311)
        Me.lblSQP.Name = "lblSQP"
        Me.lblSQP.Size = New System.Drawing.Size(120, 17)
        Me.lblSQP.TabIndex = 28
        Me.lblSQP.Text = "(number of steps)"
        '
        'fraIterations
        '
        Me.fraIterations.BackColor = System.Drawing.Color.LightYellow
        Me.fraIterations.Controls.Add(Me.optJustOne)
        Me.fraIterations.Controls.Add(Me.optTwice)
        Me.fraIterations.Controls.Add(Me.optDefault)
        Me.fraIterations.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraIterations.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraIterations.Location = New System.Drawing.Point(12, 334)
        Me.fraIterations.Name = "fraIterations"
        Me.fraIterations.Size = New System.Drawing.Size(458, 89)
        Me.fraIterations.TabIndex = 29
        Me.fraIterations.TabStop = False
        Me.fraIterations.Text = "Number of iterations:"
        '
        'optTwice
        '
        Me.optTwice.AutoSize = True
        Me.optTwice.Location = New System.Drawing.Point(20, 39)
        Me.optTwice.Name = "optTwice"
        Me.optTwice.Size = New System.Drawing.Size(133, 21)
        Me.optTwice.TabIndex = 1
        Me.optTwice.TabStop = True
        Me.optTwice.Text = "Twice the default"
        Me.optTwice.UseVisualStyleBackColor = True
        '
        'optDefault
        '
        Me.optDefault.AutoSize = True
        Me.optDefault.Location = New System.Drawing.Point(20, 22)
        Me.optDefault.Name = "optDefault"
        Me.optDefault.Size = New System.Drawing.Size(63, 21)
        Me.optDefault.TabIndex = 0
        Me.optDefault.TabStop = True
        Me.optDefault.Text = "Defalt"
        Me.optDefault.UseVisualStyleBackColor = True
        '
        'optJustOne
        '
        Me.optJustOne.AutoSize = True
        Me.optJustOne.Location = New System.Drawing.Point(20, 62)
        Me.optJustOne.Name = "optJustOne"
        Me.optJustOne.Size = New System.Drawing.Size(64, 21)
        Me.optJustOne.TabIndex = 2
        Me.optJustOne.TabStop = True
        Me.optJustOne.Text = "&Just 1"
        Me.optJustOne.UseVisualStyleBackColor = True
        '
        'frmSolver
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightYellow
        Me.ClientSize = New System.Drawing.Size(561, 435)
        Me.Controls.Add(Me.fraIterations)
        Me.Controls.Add(Me.lblSQP)
        Me.Controls.Add(Me.lblResidue)
        Me.Controls.Add(Me.chkQuadratic)
        Me.Controls.Add(Me.chkUsers)
        Me.Controls.Add(Me.chkHydraulic)
        Me.Controls.Add(Me.chkKinetic)
        Me.Controls.Add(Me.chkHeat)
        Me.Controls.Add(Me.cboResidue)
        Me.Controls.Add(Me.chkNoNorm)
        Me.Controls.Add(Me.cboSQP)
        Me.Controls.Add(Me.chkComponents)
        Me.Controls.Add(Me.cboVariant)
        Me.Controls.Add(Me.lblVariant)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmSolver"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmSolver"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraIterations.ResumeLayout(False)
        Me.fraIterations.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator112 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblVariant As System.Windows.Forms.Label
    Friend WithEvents cboVariant As System.Windows.Forms.ComboBox
    Friend WithEvents chkComponents As System.Windows.Forms.CheckBox
    Friend WithEvents cboSQP As System.Windows.Forms.ComboBox
    Friend WithEvents chkNoNorm As System.Windows.Forms.CheckBox
    Friend WithEvents cboResidue As System.Windows.Forms.ComboBox
    Friend WithEvents chkHeat As System.Windows.Forms.CheckBox
    Friend WithEvents chkKinetic As System.Windows.Forms.CheckBox
    Friend WithEvents chkHydraulic As System.Windows.Forms.CheckBox
    Friend WithEvents chkUsers As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuadratic As System.Windows.Forms.CheckBox
    Friend WithEvents lblResidue As System.Windows.Forms.Label
    Friend WithEvents lblSQP As System.Windows.Forms.Label
    Friend WithEvents fraIterations As System.Windows.Forms.GroupBox
    Friend WithEvents optTwice As System.Windows.Forms.RadioButton
    Friend WithEvents optDefault As System.Windows.Forms.RadioButton
    Friend WithEvents optJustOne As System.Windows.Forms.RadioButton
End Class
End Namespace
