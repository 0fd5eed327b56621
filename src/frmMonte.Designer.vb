Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMonte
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMonte))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdStart = New System.Windows.Forms.ToolStripButton()
        Me.sepStop = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdStop = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdTrend = New System.Windows.Forms.ToolStripButton()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblSQP = New System.Windows.Forms.Label()
        Me.chkQuadratic = New System.Windows.Forms.CheckBox()
        Me.cboSQP = New System.Windows.Forms.ComboBox()
        Me.lblPerturb = New System.Windows.Forms.Label()
        Me.cboPerturb = New System.Windows.Forms.ComboBox()
        Me.chkDatabase = New System.Windows.Forms.CheckBox()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdStart, Me.sepStop, Me.cmdStop, Me.sepHelp, Me.cmdHelp, Me.sepCancel, Me.cmdTrend, Me.cmdClose, Me.ToolStripSeparator7})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(390, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(87, 412)
        Me.ToolStrip1.TabIndex = 93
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
        'cmdStop
        '
        Me.cmdStop.AutoSize = False
        Me.cmdStop.Image = CType(resources.GetObject("cmdStop.Image"), System.Drawing.Image)
        Me.cmdStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(85, 50)
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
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
        'cmdTrend
        '
        Me.cmdTrend.AutoSize = False
        Me.cmdTrend.Image = CType(resources.GetObject("cmdTrend.Image"), System.Drawing.Image)
        Me.cmdTrend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdTrend.Name = "cmdTrend"
        Me.cmdTrend.Size = New System.Drawing.Size(85, 50)
        Me.cmdTrend.Text = "Trends"
        Me.cmdTrend.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdTrend.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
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
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(211, 17)
        Me.Label1.TabIndex = 94
        Me.Label1.Text = "Analysis by Monte-Carlo method"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(133, 20)
        Me.Label2.TabIndex = 95
        Me.Label2.Text = "Počet opakování"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(147, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(224, 20)
        Me.Label3.TabIndex = 96
        Me.Label3.Text = "Odhad doby výpočtu"
        '
        'List1
        '
        Me.List1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.List1.FormattingEnabled = True
        Me.List1.ItemHeight = 16
        Me.List1.Location = New System.Drawing.Point(12, 61)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(359, 196)
        Me.List1.TabIndex = 97
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.SystemColors.Menu
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Navy
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 363)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(359, 13)
        Me.ProgressBar1.TabIndex = 98
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Info
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(9, 379)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(359, 20)
        Me.Label4.TabIndex = 99
        Me.Label4.Text = "Odhad doby výpočtu"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSQP
        '
        Me.lblSQP.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSQP.Location = New System.Drawing.Point(285, 268)
        Me.lblSQP.Name = "lblSQP"
        Me.lblSQP.Size = New System.Drawing.Size(83, 41)
        Me.lblSQP.TabIndex = 102
        Me.lblSQP.Text = "(number of steps)"
        '
        'chkQuadratic
        '
        Me.chkQuadratic.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkQuadratic.Location = New System.Drawing.Point(20, 263)
        Me.chkQuadratic.Name = "chkQuadratic"
        Me.chkQuadratic.Size = New System.Drawing.Size(164, 42)
        Me.chkQuadratic.TabIndex = 101
        Me.chkQuadratic.Text = "Quadratic programming"
        Me.chkQuadratic.UseVisualStyleBackColor = True
        '
        'cboSQP
        '
        Me.cboSQP.FormattingEnabled = True
        Me.cboSQP.Location = New System.Drawing.Point(195, 272)
        Me.cboSQP.Name = "cboSQP"
        Me.cboSQP.Size = New System.Drawing.Size(84, 24)
        Me.cboSQP.TabIndex = 100
        '
        'lblPerturb
        '
        Me.lblPerturb.AutoSize = True
        Me.lblPerturb.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPerturb.Location = New System.Drawing.Point(34, 308)
        Me.lblPerturb.Name = "lblPerturb"
        Me.lblPerturb.Size = New System.Drawing.Size(126, 17)
        Me.lblPerturb.TabIndex = 103
        Me.lblPerturb.Text = "Perturbation factor"
        Me.lblPerturb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboPerturb
        '
        Me.cboPerturb.FormattingEnabled = True
        Me.cboPerturb.Location = New System.Drawing.Point(195, 305)
        Me.cboPerturb.Name = "cboPerturb"
        Me.cboPerturb.Size = New System.Drawing.Size(84, 24)
        Me.cboPerturb.TabIndex = 104
        '
        'chkDatabase
        '
        Me.chkDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkDatabase.Location = New System.Drawing.Point(20, 332)
        Me.chkDatabase.Name = "chkDatabase"
        Me.chkDatabase.Size = New System.Drawing.Size(348, 29)
        Me.chkDatabase.TabIndex = 105
        Me.chkDatabase.Text = "Create database"
        Me.chkDatabase.UseVisualStyleBackColor = True
        '
        'frmMonte
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(475, 408)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkDatabase)
        Me.Controls.Add(Me.cboPerturb)
        Me.Controls.Add(Me.lblPerturb)
        Me.Controls.Add(Me.lblSQP)
        Me.Controls.Add(Me.chkQuadratic)
        Me.Controls.Add(Me.cboSQP)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmMonte"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMonte"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepStop As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblSQP As System.Windows.Forms.Label
    Friend WithEvents chkQuadratic As System.Windows.Forms.CheckBox
    Friend WithEvents cboSQP As System.Windows.Forms.ComboBox
    Friend WithEvents cmdTrend As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblPerturb As System.Windows.Forms.Label
    Friend WithEvents cboPerturb As System.Windows.Forms.ComboBox
    Friend WithEvents chkDatabase As System.Windows.Forms.CheckBox
End Class
End Namespace
