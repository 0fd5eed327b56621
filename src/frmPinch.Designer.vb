Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPinch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPinch))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdStart = New System.Windows.Forms.ToolStripButton()
        Me.sepStop = New System.Windows.Forms.ToolStripSeparator()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblT = New System.Windows.Forms.Label()
        Me.txtT = New System.Windows.Forms.TextBox()
        Me.lblU = New System.Windows.Forms.Label()
        Me.fraW = New System.Windows.Forms.GroupBox()
        Me.lblSumQN = New System.Windows.Forms.Label()
        Me.lblSumQE = New System.Windows.Forms.Label()
        Me.lblMinTN = New System.Windows.Forms.Label()
        Me.lblMinTE = New System.Windows.Forms.Label()
        Me.lblSumQ = New System.Windows.Forms.Label()
        Me.lblMinT = New System.Windows.Forms.Label()
        Me.chkN = New System.Windows.Forms.CheckBox()
        Me.chkE = New System.Windows.Forms.CheckBox()
        Me.ToolStrip1.SuspendLayout()
        Me.fraW.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdStart, Me.sepStop, Me.sepHelp, Me.cmdHelp, Me.sepCancel, Me.cmdClose, Me.ToolStripSeparator7})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(408, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(87, 293)
        Me.ToolStrip1.TabIndex = 94
        Me.ToolStrip1.Text = "ToolStrip2"
        '
        'cmdStart
        '
        Me.cmdStart.Image = CType(resources.GetObject("cmdStart.Image"), System.Drawing.Image)
        Me.cmdStart.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(85, 50)
        Me.cmdStart.Text = "Run"
        Me.cmdStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepStop
        '
        Me.sepStop.Name = "sepStop"
        Me.sepStop.Size = New System.Drawing.Size(85, 6)
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(85, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(85, 50)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(85, 6)
        '
        'cmdClose
        '
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(85, 50)
        Me.cmdClose.Text = "Cancel"
        Me.cmdClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(85, 6)
        '
        'lblT
        '
        Me.lblT.AutoSize = True
        Me.lblT.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblT.Location = New System.Drawing.Point(12, 44)
        Me.lblT.Name = "lblT"
        Me.lblT.Size = New System.Drawing.Size(116, 18)
        Me.lblT.TabIndex = 95
        Me.lblT.Text = " Delta T at Pinch"
        '
        'txtT
        '
        Me.txtT.Location = New System.Drawing.Point(15, 65)
        Me.txtT.Name = "txtT"
        Me.txtT.Size = New System.Drawing.Size(139, 20)
        Me.txtT.TabIndex = 96
        '
        'lblU
        '
        Me.lblU.AutoSize = True
        Me.lblU.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblU.Location = New System.Drawing.Point(160, 65)
        Me.lblU.Name = "lblU"
        Me.lblU.Size = New System.Drawing.Size(17, 18)
        Me.lblU.TabIndex = 97
        Me.lblU.Text = "T"
        '
        'fraW
        '
        Me.fraW.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraW.BackColor = System.Drawing.SystemColors.Info
        Me.fraW.Controls.Add(Me.lblSumQN)
        Me.fraW.Controls.Add(Me.lblSumQE)
        Me.fraW.Controls.Add(Me.lblMinTN)
        Me.fraW.Controls.Add(Me.lblMinTE)
        Me.fraW.Controls.Add(Me.lblSumQ)
        Me.fraW.Controls.Add(Me.lblMinT)
        Me.fraW.Controls.Add(Me.chkN)
        Me.fraW.Controls.Add(Me.chkE)
        Me.fraW.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraW.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraW.Location = New System.Drawing.Point(15, 104)
        Me.fraW.Name = "fraW"
        Me.fraW.Size = New System.Drawing.Size(377, 126)
        Me.fraW.TabIndex = 98
        Me.fraW.TabStop = False
        Me.fraW.Text = "What to analyze:"
        '
        'lblSumQN
        '
        Me.lblSumQN.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSumQN.Location = New System.Drawing.Point(277, 84)
        Me.lblSumQN.Name = "lblSumQN"
        Me.lblSumQN.Size = New System.Drawing.Size(84, 18)
        Me.lblSumQN.TabIndex = 103
        Me.lblSumQN.Text = "Sum Q"
        Me.lblSumQN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSumQE
        '
        Me.lblSumQE.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSumQE.Location = New System.Drawing.Point(277, 59)
        Me.lblSumQE.Name = "lblSumQE"
        Me.lblSumQE.Size = New System.Drawing.Size(84, 18)
        Me.lblSumQE.TabIndex = 102
        Me.lblSumQE.Text = "Sum Q"
        Me.lblSumQE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMinTN
        '
        Me.lblMinTN.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMinTN.Location = New System.Drawing.Point(168, 84)
        Me.lblMinTN.Name = "lblMinTN"
        Me.lblMinTN.Size = New System.Drawing.Size(77, 18)
        Me.lblMinTN.TabIndex = 101
        Me.lblMinTN.Text = "Min dT"
        Me.lblMinTN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMinTE
        '
        Me.lblMinTE.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMinTE.Location = New System.Drawing.Point(168, 59)
        Me.lblMinTE.Name = "lblMinTE"
        Me.lblMinTE.Size = New System.Drawing.Size(77, 18)
        Me.lblMinTE.TabIndex = 100
        Me.lblMinTE.Text = "Min dT"
        Me.lblMinTE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSumQ
        '
        Me.lblSumQ.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSumQ.Location = New System.Drawing.Point(277, 20)
        Me.lblSumQ.Name = "lblSumQ"
        Me.lblSumQ.Size = New System.Drawing.Size(84, 18)
        Me.lblSumQ.TabIndex = 99
        Me.lblSumQ.Text = "Sum Q"
        Me.lblSumQ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMinT
        '
        Me.lblMinT.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMinT.Location = New System.Drawing.Point(168, 20)
        Me.lblMinT.Name = "lblMinT"
        Me.lblMinT.Size = New System.Drawing.Size(77, 18)
        Me.lblMinT.TabIndex = 98
        Me.lblMinT.Text = "Min dT"
        Me.lblMinT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkN
        '
        Me.chkN.AutoSize = True
        Me.chkN.Location = New System.Drawing.Point(15, 80)
        Me.chkN.Name = "chkN"
        Me.chkN.Size = New System.Drawing.Size(103, 22)
        Me.chkN.TabIndex = 2
        Me.chkN.Text = "Heat nodes"
        Me.chkN.UseVisualStyleBackColor = True
        '
        'chkE
        '
        Me.chkE.AutoSize = True
        Me.chkE.Location = New System.Drawing.Point(15, 59)
        Me.chkE.Name = "chkE"
        Me.chkE.Size = New System.Drawing.Size(138, 22)
        Me.chkE.TabIndex = 1
        Me.chkE.Text = "Heat &exchangers"
        Me.chkE.UseVisualStyleBackColor = True
        '
        'frmPinch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(499, 291)
        Me.ControlBox = False
        Me.Controls.Add(Me.fraW)
        Me.Controls.Add(Me.lblU)
        Me.Controls.Add(Me.txtT)
        Me.Controls.Add(Me.lblT)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPinch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmPinch"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraW.ResumeLayout(False)
        Me.fraW.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepStop As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblT As System.Windows.Forms.Label
    Friend WithEvents txtT As System.Windows.Forms.TextBox
    Friend WithEvents lblU As System.Windows.Forms.Label
    Friend WithEvents fraW As System.Windows.Forms.GroupBox
    Friend WithEvents lblSumQN As System.Windows.Forms.Label
    Friend WithEvents lblSumQE As System.Windows.Forms.Label
    Friend WithEvents lblMinTN As System.Windows.Forms.Label
    Friend WithEvents lblMinTE As System.Windows.Forms.Label
    Friend WithEvents lblSumQ As System.Windows.Forms.Label
    Friend WithEvents lblMinT As System.Windows.Forms.Label
    Friend WithEvents chkN As System.Windows.Forms.CheckBox
    Friend WithEvents chkE As System.Windows.Forms.CheckBox
End Class
End Namespace
