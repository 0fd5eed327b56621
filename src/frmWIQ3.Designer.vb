Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWIQ3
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWIQ3))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.lblTitle1 = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cmdDate1 = New System.Windows.Forms.Button()
        Me.cboDate1 = New System.Windows.Forms.ComboBox()
        Me.sbrHelp = New System.Windows.Forms.StatusStrip()
        Me.Panels1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panels2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panels3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pctButtons = New System.Windows.Forms.ToolStrip()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdStart = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblEdit = New System.Windows.Forms.Label()
        Me.lblChange = New System.Windows.Forms.Label()
        Me.cmdRestore = New System.Windows.Forms.Button()
        Me.grdEdit1 = New Torlafen.Net.ClsDataGridView()
        Me.grdEdit2 = New Torlafen.Net.ClsDataGridView()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.sbrHelp.SuspendLayout()
        Me.pctButtons.SuspendLayout()
        CType(Me.grdEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle2
        '
        Me.lblTitle2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle2.Location = New System.Drawing.Point(631, 49)
        Me.lblTitle2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(211, 20)
        Me.lblTitle2.TabIndex = 141
        Me.lblTitle2.Text = "Output (influenced) variables"
        '
        'lblTitle1
        '
        Me.lblTitle1.AutoSize = True
        Me.lblTitle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle1.Location = New System.Drawing.Point(8, 49)
        Me.lblTitle1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(202, 20)
        Me.lblTitle1.TabIndex = 139
        Me.lblTitle1.Text = "Input (influencing) variables"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(8, 13)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(192, 20)
        Me.lblTitle.TabIndex = 138
        Me.lblTitle.Text = "Task: What-if? Queries"
        '
        'cmdDate1
        '
        Me.cmdDate1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDate1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdDate1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdDate1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdDate1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdDate1.Location = New System.Drawing.Point(421, 3)
        Me.cmdDate1.Name = "cmdDate1"
        Me.cmdDate1.Size = New System.Drawing.Size(150, 30)
        Me.cmdDate1.TabIndex = 144
        Me.cmdDate1.Text = "Set date and time"
        Me.cmdDate1.UseVisualStyleBackColor = False
        '
        'cboDate1
        '
        Me.cboDate1.BackColor = System.Drawing.Color.White
        Me.cboDate1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDate1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cboDate1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboDate1.FormattingEnabled = True
        Me.cboDate1.Location = New System.Drawing.Point(579, 5)
        Me.cboDate1.Name = "cboDate1"
        Me.cboDate1.Size = New System.Drawing.Size(216, 28)
        Me.cboDate1.TabIndex = 145
        '
        'sbrHelp
        '
        Me.sbrHelp.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbrHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Panels1, Me.Panels2, Me.Panels3})
        Me.sbrHelp.Location = New System.Drawing.Point(0, 484)
        Me.sbrHelp.Name = "sbrHelp"
        Me.sbrHelp.Size = New System.Drawing.Size(1238, 24)
        Me.sbrHelp.TabIndex = 186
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
        'Panels3
        '
        Me.Panels3.AutoSize = False
        Me.Panels3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.Panels3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Panels3.Name = "Panels3"
        Me.Panels3.Size = New System.Drawing.Size(318, 19)
        Me.Panels3.Text = "Panels3"
        '
        'pctButtons
        '
        Me.pctButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctButtons.AutoSize = False
        Me.pctButtons.BackColor = System.Drawing.SystemColors.ControlLight
        Me.pctButtons.Dock = System.Windows.Forms.DockStyle.None
        Me.pctButtons.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.pctButtons.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.pctButtons.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.pctButtons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sepCancel, Me.cmdStart, Me.ToolStripSeparator1, Me.cmdCancel, Me.ToolStripSeparator3, Me.cmdExcel, Me.ToolStripSeparator2})
        Me.pctButtons.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.pctButtons.Location = New System.Drawing.Point(1158, 0)
        Me.pctButtons.Name = "pctButtons"
        Me.pctButtons.Size = New System.Drawing.Size(80, 507)
        Me.pctButtons.TabIndex = 187
        Me.pctButtons.Text = "ToolStrip1"
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(78, 6)
        '
        'cmdStart
        '
        Me.cmdStart.AutoSize = False
        Me.cmdStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdStart.Image = CType(resources.GetObject("cmdStart.Image"), System.Drawing.Image)
        Me.cmdStart.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(80, 60)
        Me.cmdStart.Text = "Start"
        Me.cmdStart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(78, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = False
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 60)
        Me.cmdCancel.Text = "Give up"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(78, 6)
        '
        'cmdExcel
        '
        Me.cmdExcel.AutoSize = False
        Me.cmdExcel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(80, 60)
        Me.cmdExcel.Text = "Excel"
        Me.cmdExcel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(78, 6)
        '
        'lblEdit
        '
        Me.lblEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEdit.AutoSize = True
        Me.lblEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblEdit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblEdit.Location = New System.Drawing.Point(369, 49)
        Me.lblEdit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEdit.Name = "lblEdit"
        Me.lblEdit.Size = New System.Drawing.Size(38, 16)
        Me.lblEdit.TabIndex = 189
        Me.lblEdit.Text = "EDIT"
        Me.lblEdit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblChange
        '
        Me.lblChange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblChange.AutoSize = True
        Me.lblChange.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblChange.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblChange.Location = New System.Drawing.Point(992, 49)
        Me.lblChange.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblChange.Name = "lblChange"
        Me.lblChange.Size = New System.Drawing.Size(64, 16)
        Me.lblChange.TabIndex = 190
        Me.lblChange.Text = "CHANGE"
        Me.lblChange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdRestore
        '
        Me.cmdRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRestore.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdRestore.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdRestore.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdRestore.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdRestore.Location = New System.Drawing.Point(486, 45)
        Me.cmdRestore.Name = "cmdRestore"
        Me.cmdRestore.Size = New System.Drawing.Size(85, 24)
        Me.cmdRestore.TabIndex = 191
        Me.cmdRestore.Text = "Restore"
        Me.cmdRestore.UseVisualStyleBackColor = False
        '
        'grdEdit1
        '
        Me.grdEdit1.AllowUserToAddRows = False
        Me.grdEdit1.AllowUserToDeleteRows = False
        Me.grdEdit1.AllowUserToResizeRows = False
        Me.grdEdit1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdEdit1.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdEdit1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdEdit1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdEdit1.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdEdit1.EnterPressed = False
        Me.grdEdit1.Location = New System.Drawing.Point(8, 79)
        Me.grdEdit1.Name = "grdEdit1"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdEdit1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdEdit1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdEdit1.Size = New System.Drawing.Size(561, 404)
        Me.grdEdit1.TabIndex = 188
        '
        'grdEdit2
        '
        Me.grdEdit2.AllowUserToAddRows = False
        Me.grdEdit2.AllowUserToDeleteRows = False
        Me.grdEdit2.AllowUserToResizeRows = False
        Me.grdEdit2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdEdit2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdEdit2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdEdit2.EnterPressed = False
        Me.grdEdit2.Location = New System.Drawing.Point(577, 81)
        Me.grdEdit2.Name = "grdEdit2"
        Me.grdEdit2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdEdit2.Size = New System.Drawing.Size(534, 402)
        Me.grdEdit2.TabIndex = 178
        '
        'Timer1
        '
        '
        'frmWIQ3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1238, 508)
        Me.Controls.Add(Me.cmdRestore)
        Me.Controls.Add(Me.lblChange)
        Me.Controls.Add(Me.lblEdit)
        Me.Controls.Add(Me.grdEdit1)
        Me.Controls.Add(Me.pctButtons)
        Me.Controls.Add(Me.sbrHelp)
        Me.Controls.Add(Me.grdEdit2)
        Me.Controls.Add(Me.cboDate1)
        Me.Controls.Add(Me.cmdDate1)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.lblTitle1)
        Me.Controls.Add(Me.lblTitle)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWIQ3"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Running WIQ calculations"
        Me.sbrHelp.ResumeLayout(False)
        Me.sbrHelp.PerformLayout()
        Me.pctButtons.ResumeLayout(False)
        Me.pctButtons.PerformLayout()
        CType(Me.grdEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents lblTitle1 As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cmdDate1 As System.Windows.Forms.Button
    Friend WithEvents cboDate1 As System.Windows.Forms.ComboBox
    Friend WithEvents grdEdit2 As Torlafen.Net.ClsDataGridView
    Friend WithEvents sbrHelp As System.Windows.Forms.StatusStrip
    Friend WithEvents Panels1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Panels2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Panels3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pctButtons As System.Windows.Forms.ToolStrip
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents grdEdit1 As Torlafen.Net.ClsDataGridView
    Friend WithEvents lblEdit As System.Windows.Forms.Label
    Friend WithEvents lblChange As System.Windows.Forms.Label
    Friend WithEvents cmdRestore As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
End Namespace
