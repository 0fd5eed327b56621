Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImpMU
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImpMU))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.cmdOK = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdNewUnit = New System.Windows.Forms.Button
        Me.cmdOldUnit = New System.Windows.Forms.Button
        Me.txtNewUnit = New System.Windows.Forms.TextBox
        Me.txtOldUnit = New System.Windows.Forms.TextBox
        Me.lblNewUnit = New System.Windows.Forms.Label
        Me.lblOldUnit = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.ToolStrip1.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.ToolStripSeparator7, Me.cmdCancel, Me.Separator105, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(482, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 338)
        Me.ToolStrip1.TabIndex = 24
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
        'cmdNewUnit
        '
        Me.cmdNewUnit.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdNewUnit.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdNewUnit.Image = CType(resources.GetObject("cmdNewUnit.Image"), System.Drawing.Image)
        Me.cmdNewUnit.Location = New System.Drawing.Point(445, 98)
        Me.cmdNewUnit.Name = "cmdNewUnit"
        Me.cmdNewUnit.Size = New System.Drawing.Size(17, 20)
        Me.cmdNewUnit.TabIndex = 68
        Me.cmdNewUnit.UseVisualStyleBackColor = False
        '
        'cmdOldUnit
        '
        Me.cmdOldUnit.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOldUnit.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOldUnit.Image = CType(resources.GetObject("cmdOldUnit.Image"), System.Drawing.Image)
        Me.cmdOldUnit.Location = New System.Drawing.Point(445, 69)
        Me.cmdOldUnit.Name = "cmdOldUnit"
        Me.cmdOldUnit.Size = New System.Drawing.Size(17, 20)
        Me.cmdOldUnit.TabIndex = 67
        Me.cmdOldUnit.UseVisualStyleBackColor = False
        '
        'txtNewUnit
        '
        Me.txtNewUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtNewUnit.Location = New System.Drawing.Point(267, 98)
        Me.txtNewUnit.Name = "txtNewUnit"
        Me.txtNewUnit.Size = New System.Drawing.Size(184, 21)
        Me.txtNewUnit.TabIndex = 66
        '
        'txtOldUnit
        '
        Me.txtOldUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtOldUnit.Location = New System.Drawing.Point(267, 69)
        Me.txtOldUnit.Name = "txtOldUnit"
        Me.txtOldUnit.Size = New System.Drawing.Size(184, 21)
        Me.txtOldUnit.TabIndex = 65
        '
        'lblNewUnit
        '
        Me.lblNewUnit.AutoSize = True
        Me.lblNewUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblNewUnit.Location = New System.Drawing.Point(39, 98)
        Me.lblNewUnit.Name = "lblNewUnit"
        Me.lblNewUnit.Size = New System.Drawing.Size(62, 17)
        Me.lblNewUnit.TabIndex = 64
        Me.lblNewUnit.Text = "New unit"
        '
        'lblOldUnit
        '
        Me.lblOldUnit.AutoSize = True
        Me.lblOldUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblOldUnit.Location = New System.Drawing.Point(39, 69)
        Me.lblOldUnit.Name = "lblOldUnit"
        Me.lblOldUnit.Size = New System.Drawing.Size(57, 17)
        Me.lblOldUnit.TabIndex = 63
        Me.lblOldUnit.Text = "Old unit"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(22, 21)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(191, 17)
        Me.lblTitle.TabIndex = 62
        Me.lblTitle.Text = "Updating import tag units"
        '
        'frmImpMU
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(557, 331)
        Me.Controls.Add(Me.cmdNewUnit)
        Me.Controls.Add(Me.cmdOldUnit)
        Me.Controls.Add(Me.txtNewUnit)
        Me.Controls.Add(Me.txtOldUnit)
        Me.Controls.Add(Me.lblNewUnit)
        Me.Controls.Add(Me.lblOldUnit)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmImpMU"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmImpMU"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdNewUnit As System.Windows.Forms.Button
    Friend WithEvents cmdOldUnit As System.Windows.Forms.Button
    Friend WithEvents txtNewUnit As System.Windows.Forms.TextBox
    Friend WithEvents txtOldUnit As System.Windows.Forms.TextBox
    Friend WithEvents lblNewUnit As System.Windows.Forms.Label
    Friend WithEvents lblOldUnit As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
End Class
End Namespace
