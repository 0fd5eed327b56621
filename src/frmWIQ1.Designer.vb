Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWIQ1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWIQ1))
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle30 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle31 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblCheckTitle = New System.Windows.Forms.Label()
        Me.lblSelectTitle = New System.Windows.Forms.Label()
        Me.lstCheck = New System.Windows.Forms.CheckedListBox()
        Me.pctButtons = New System.Windows.Forms.ToolStrip()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddAll = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdRemoveAll = New System.Windows.Forms.Button()
        Me.sbrHelp = New System.Windows.Forms.StatusStrip()
        Me.Panels1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panels2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblCheck = New System.Windows.Forms.Label()
        Me.lblEdit = New System.Windows.Forms.Label()
        Me.grdEdit1 = New Torlafen.Net.ClsDataGridView()
        Me.pctButtons.SuspendLayout()
        Me.sbrHelp.SuspendLayout()
        CType(Me.grdEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(8, 13)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(331, 20)
        Me.lblTitle.TabIndex = 124
        Me.lblTitle.Text = "Task 'OBRAC-WIQ': Creating input table"
        '
        'lblCheckTitle
        '
        Me.lblCheckTitle.AutoSize = True
        Me.lblCheckTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCheckTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCheckTitle.Location = New System.Drawing.Point(8, 49)
        Me.lblCheckTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCheckTitle.Name = "lblCheckTitle"
        Me.lblCheckTitle.Size = New System.Drawing.Size(202, 20)
        Me.lblCheckTitle.TabIndex = 127
        Me.lblCheckTitle.Text = "Input (influencing) variables"
        '
        'lblSelectTitle
        '
        Me.lblSelectTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelectTitle.AutoSize = True
        Me.lblSelectTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSelectTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSelectTitle.Location = New System.Drawing.Point(599, 49)
        Me.lblSelectTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSelectTitle.Name = "lblSelectTitle"
        Me.lblSelectTitle.Size = New System.Drawing.Size(119, 20)
        Me.lblSelectTitle.TabIndex = 129
        Me.lblSelectTitle.Text = "Selected inputs"
        '
        'lstCheck
        '
        Me.lstCheck.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCheck.CheckOnClick = True
        Me.lstCheck.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstCheck.FormattingEnabled = True
        Me.lstCheck.Location = New System.Drawing.Point(8, 104)
        Me.lstCheck.Name = "lstCheck"
        Me.lstCheck.Size = New System.Drawing.Size(566, 378)
        Me.lstCheck.TabIndex = 136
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
        Me.pctButtons.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sepCancel, Me.cmdOK, Me.ToolStripSeparator1, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.pctButtons.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.pctButtons.Location = New System.Drawing.Point(1156, 0)
        Me.pctButtons.Name = "pctButtons"
        Me.pctButtons.Size = New System.Drawing.Size(80, 519)
        Me.pctButtons.TabIndex = 137
        Me.pctButtons.Text = "ToolStrip1"
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(78, 6)
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = False
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 60)
        Me.cmdOK.Text = "Save"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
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
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(78, 6)
        '
        'cmdAddAll
        '
        Me.cmdAddAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddAll.BackColor = System.Drawing.Color.White
        Me.cmdAddAll.Image = CType(resources.GetObject("cmdAddAll.Image"), System.Drawing.Image)
        Me.cmdAddAll.Location = New System.Drawing.Point(575, 104)
        Me.cmdAddAll.Name = "cmdAddAll"
        Me.cmdAddAll.Size = New System.Drawing.Size(35, 40)
        Me.cmdAddAll.TabIndex = 168
        Me.cmdAddAll.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.Color.White
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(575, 152)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(35, 35)
        Me.cmdAdd.TabIndex = 169
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.BackColor = System.Drawing.Color.White
        Me.cmdRemove.Image = CType(resources.GetObject("cmdRemove.Image"), System.Drawing.Image)
        Me.cmdRemove.Location = New System.Drawing.Point(575, 203)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(35, 35)
        Me.cmdRemove.TabIndex = 170
        Me.cmdRemove.UseVisualStyleBackColor = False
        '
        'cmdRemoveAll
        '
        Me.cmdRemoveAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemoveAll.BackColor = System.Drawing.Color.White
        Me.cmdRemoveAll.Image = CType(resources.GetObject("cmdRemoveAll.Image"), System.Drawing.Image)
        Me.cmdRemoveAll.Location = New System.Drawing.Point(575, 247)
        Me.cmdRemoveAll.Name = "cmdRemoveAll"
        Me.cmdRemoveAll.Size = New System.Drawing.Size(35, 40)
        Me.cmdRemoveAll.TabIndex = 171
        Me.cmdRemoveAll.UseVisualStyleBackColor = False
        '
        'sbrHelp
        '
        Me.sbrHelp.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbrHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Panels1, Me.Panels2})
        Me.sbrHelp.Location = New System.Drawing.Point(0, 495)
        Me.sbrHelp.Name = "sbrHelp"
        Me.sbrHelp.Size = New System.Drawing.Size(1239, 24)
        Me.sbrHelp.TabIndex = 172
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
        'lblCheck
        '
        Me.lblCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCheck.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCheck.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCheck.ForeColor = System.Drawing.Color.Black
        Me.lblCheck.Location = New System.Drawing.Point(8, 81)
        Me.lblCheck.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCheck.Name = "lblCheck"
        Me.lblCheck.Size = New System.Drawing.Size(566, 20)
        Me.lblCheck.TabIndex = 173
        Me.lblCheck.Text = "lblCheck"
        Me.lblCheck.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEdit
        '
        Me.lblEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEdit.AutoSize = True
        Me.lblEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblEdit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblEdit.Location = New System.Drawing.Point(991, 49)
        Me.lblEdit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEdit.Name = "lblEdit"
        Me.lblEdit.Size = New System.Drawing.Size(39, 16)
        Me.lblEdit.TabIndex = 179
        Me.lblEdit.Text = "EDIT"
        Me.lblEdit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grdEdit1
        '
        Me.grdEdit1.AllowUserToAddRows = False
        Me.grdEdit1.AllowUserToDeleteRows = False
        Me.grdEdit1.AllowUserToResizeRows = False
        Me.grdEdit1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdEdit1.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle29.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle29.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        DataGridViewCellStyle29.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle29.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle29.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle29.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdEdit1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle29
        Me.grdEdit1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle30.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle30.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle30.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle30.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle30.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle30.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdEdit1.DefaultCellStyle = DataGridViewCellStyle30
        Me.grdEdit1.EnterPressed = False
        Me.grdEdit1.Location = New System.Drawing.Point(610, 81)
        Me.grdEdit1.Name = "grdEdit1"
        DataGridViewCellStyle31.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle31.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle31.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle31.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle31.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle31.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdEdit1.RowHeadersDefaultCellStyle = DataGridViewCellStyle31
        Me.grdEdit1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdEdit1.Size = New System.Drawing.Size(525, 402)
        Me.grdEdit1.TabIndex = 134
        '
        'frmWIQ1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1239, 519)
        Me.Controls.Add(Me.lblEdit)
        Me.Controls.Add(Me.lblCheck)
        Me.Controls.Add(Me.sbrHelp)
        Me.Controls.Add(Me.cmdRemoveAll)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdAddAll)
        Me.Controls.Add(Me.pctButtons)
        Me.Controls.Add(Me.lstCheck)
        Me.Controls.Add(Me.grdEdit1)
        Me.Controls.Add(Me.lblSelectTitle)
        Me.Controls.Add(Me.lblCheckTitle)
        Me.Controls.Add(Me.lblTitle)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWIQ1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Set of influencing variables"
        Me.pctButtons.ResumeLayout(False)
        Me.pctButtons.PerformLayout()
        Me.sbrHelp.ResumeLayout(False)
        Me.sbrHelp.PerformLayout()
        CType(Me.grdEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblCheckTitle As System.Windows.Forms.Label
    Friend WithEvents lblSelectTitle As System.Windows.Forms.Label
    Friend WithEvents grdEdit1 As ClsDataGridView
    Friend WithEvents lstCheck As System.Windows.Forms.CheckedListBox
    Friend WithEvents pctButtons As System.Windows.Forms.ToolStrip
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdAddAll As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAll As System.Windows.Forms.Button
    Friend WithEvents sbrHelp As System.Windows.Forms.StatusStrip
    Friend WithEvents Panels1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Panels2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblCheck As System.Windows.Forms.Label
    Friend WithEvents lblEdit As System.Windows.Forms.Label
End Class
End Namespace
