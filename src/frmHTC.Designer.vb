Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHTC
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHTC))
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
        Me.lblHRate = New System.Windows.Forms.Label()
        Me.lblHeat = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblLeng = New System.Windows.Forms.Label()
        Me.lblTemp = New System.Windows.Forms.Label()
        Me.txtHRate = New System.Windows.Forms.TextBox()
        Me.cboHeat = New System.Windows.Forms.ComboBox()
        Me.cboTime = New System.Windows.Forms.ComboBox()
        Me.cboLeng = New System.Windows.Forms.ComboBox()
        Me.cboTemp = New System.Windows.Forms.ComboBox()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(335, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 199)
        Me.ToolStrip1.TabIndex = 90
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
        'lblHRate
        '
        Me.lblHRate.AutoSize = True
        Me.lblHRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblHRate.Location = New System.Drawing.Point(30, 30)
        Me.lblHRate.Name = "lblHRate"
        Me.lblHRate.Size = New System.Drawing.Size(40, 17)
        Me.lblHRate.TabIndex = 91
        Me.lblHRate.Text = "Units"
        '
        'lblHeat
        '
        Me.lblHeat.AutoSize = True
        Me.lblHeat.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblHeat.Location = New System.Drawing.Point(61, 58)
        Me.lblHeat.Name = "lblHeat"
        Me.lblHeat.Size = New System.Drawing.Size(38, 17)
        Me.lblHeat.TabIndex = 93
        Me.lblHeat.Text = "Heat"
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblTime.Location = New System.Drawing.Point(61, 87)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(39, 17)
        Me.lblTime.TabIndex = 94
        Me.lblTime.Text = "Time"
        '
        'lblLeng
        '
        Me.lblLeng.AutoSize = True
        Me.lblLeng.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblLeng.Location = New System.Drawing.Point(61, 117)
        Me.lblLeng.Name = "lblLeng"
        Me.lblLeng.Size = New System.Drawing.Size(52, 17)
        Me.lblLeng.TabIndex = 95
        Me.lblLeng.Text = "Length"
        '
        'lblTemp
        '
        Me.lblTemp.AutoSize = True
        Me.lblTemp.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblTemp.Location = New System.Drawing.Point(61, 147)
        Me.lblTemp.Name = "lblTemp"
        Me.lblTemp.Size = New System.Drawing.Size(90, 17)
        Me.lblTemp.TabIndex = 96
        Me.lblTemp.Text = "Temperature"
        '
        'txtHRate
        '
        Me.txtHRate.Location = New System.Drawing.Point(189, 27)
        Me.txtHRate.Name = "txtHRate"
        Me.txtHRate.Size = New System.Drawing.Size(117, 22)
        Me.txtHRate.TabIndex = 97
        '
        'cboHeat
        '
        Me.cboHeat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHeat.FormattingEnabled = True
        Me.cboHeat.Location = New System.Drawing.Point(189, 55)
        Me.cboHeat.Name = "cboHeat"
        Me.cboHeat.Size = New System.Drawing.Size(118, 24)
        Me.cboHeat.TabIndex = 98
        '
        'cboTime
        '
        Me.cboTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTime.FormattingEnabled = True
        Me.cboTime.Location = New System.Drawing.Point(188, 84)
        Me.cboTime.Name = "cboTime"
        Me.cboTime.Size = New System.Drawing.Size(118, 24)
        Me.cboTime.TabIndex = 99
        '
        'cboLeng
        '
        Me.cboLeng.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLeng.FormattingEnabled = True
        Me.cboLeng.Location = New System.Drawing.Point(189, 114)
        Me.cboLeng.Name = "cboLeng"
        Me.cboLeng.Size = New System.Drawing.Size(118, 24)
        Me.cboLeng.TabIndex = 100
        '
        'cboTemp
        '
        Me.cboTemp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemp.FormattingEnabled = True
        Me.cboTemp.Location = New System.Drawing.Point(188, 144)
        Me.cboTemp.Name = "cboTemp"
        Me.cboTemp.Size = New System.Drawing.Size(118, 24)
        Me.cboTemp.TabIndex = 101
        '
        'frmHTC
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(410, 195)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboTemp)
        Me.Controls.Add(Me.cboLeng)
        Me.Controls.Add(Me.cboTime)
        Me.Controls.Add(Me.cboHeat)
        Me.Controls.Add(Me.txtHRate)
        Me.Controls.Add(Me.lblTemp)
        Me.Controls.Add(Me.lblLeng)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblHeat)
        Me.Controls.Add(Me.lblHRate)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmHTC"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmHTC"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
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
    Friend WithEvents lblHRate As System.Windows.Forms.Label
    Friend WithEvents lblHeat As System.Windows.Forms.Label
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents lblLeng As System.Windows.Forms.Label
    Friend WithEvents lblTemp As System.Windows.Forms.Label
    Friend WithEvents txtHRate As System.Windows.Forms.TextBox
    Friend WithEvents cboHeat As System.Windows.Forms.ComboBox
    Friend WithEvents cboTime As System.Windows.Forms.ComboBox
    Friend WithEvents cboLeng As System.Windows.Forms.ComboBox
    Friend WithEvents cboTemp As System.Windows.Forms.ComboBox
End Class
End Namespace
