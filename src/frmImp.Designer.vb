Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImp))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.lblOK = New System.Windows.Forms.ToolStripLabel
        Me.cmdOK = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator
        Me.lblCheck = New System.Windows.Forms.ToolStripLabel
        Me.cmdCheck = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.lblEnbloc = New System.Windows.Forms.ToolStripLabel
        Me.cmdEnbloc = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tabImp = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.grdImpC = New System.Windows.Forms.DataGridView
        Me.C11 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C12 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.C13 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C14 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C15 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C16 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C17 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.C18 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C19 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.C110 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.lblQty = New System.Windows.Forms.Label
        Me.lblTask = New System.Windows.Forms.Label
        Me.lblQtyC = New System.Windows.Forms.Label
        Me.grdImp = New System.Windows.Forms.DataGridView
        Me.C1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C2 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.C3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C7 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.C8 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.C9 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.Column1 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.lblMeasure = New System.Windows.Forms.Label
        Me.ToolStrip1.SuspendLayout()
        Me.tabImp.SuspendLayout()
        CType(Me.grdImpC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdImp, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.ToolStripSeparator7, Me.lblCancel, Me.cmdCancel, Me.Separator105, Me.lblCheck, Me.cmdCheck, Me.ToolStripSeparator1, Me.lblEnbloc, Me.cmdEnbloc, Me.ToolStripSeparator2, Me.lblExcel, Me.cmdExcel, Me.ToolStripSeparator5, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(715, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 461)
        Me.ToolStrip1.TabIndex = 22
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
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(75, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Size = New System.Drawing.Size(75, 14)
        Me.lblCancel.Text = "Cancel"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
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
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'lblCheck
        '
        Me.lblCheck.Name = "lblCheck"
        Me.lblCheck.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCheck.Size = New System.Drawing.Size(75, 14)
        Me.lblCheck.Text = "Check"
        Me.lblCheck.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdCheck
        '
        Me.cmdCheck.AutoSize = False
        Me.cmdCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCheck.Image = CType(resources.GetObject("cmdCheck.Image"), System.Drawing.Image)
        Me.cmdCheck.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(75, 36)
        Me.cmdCheck.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdCheck.ToolTipText = "Check"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
        '
        'lblEnbloc
        '
        Me.lblEnbloc.Name = "lblEnbloc"
        Me.lblEnbloc.Size = New System.Drawing.Size(75, 14)
        Me.lblEnbloc.Text = "Enbloc"
        '
        'cmdEnbloc
        '
        Me.cmdEnbloc.AutoSize = False
        Me.cmdEnbloc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdEnbloc.Image = CType(resources.GetObject("cmdEnbloc.Image"), System.Drawing.Image)
        Me.cmdEnbloc.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdEnbloc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdEnbloc.Name = "cmdEnbloc"
        Me.cmdEnbloc.Size = New System.Drawing.Size(75, 36)
        Me.cmdEnbloc.ToolTipText = "Enbloc"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
        '
        'lblExcel
        '
        Me.lblExcel.Name = "lblExcel"
        Me.lblExcel.Size = New System.Drawing.Size(75, 14)
        Me.lblExcel.Text = "Excel"
        '
        'cmdExcel
        '
        Me.cmdExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(75, 36)
        Me.cmdExcel.ToolTipText = "Excel"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(75, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(75, 14)
        Me.lblHelp.Text = "Help"
        '
        'cmdHelp
        '
        Me.cmdHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(75, 36)
        Me.cmdHelp.ToolTipText = "Help"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
        '
        'tabImp
        '
        Me.tabImp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabImp.Controls.Add(Me.TabPage1)
        Me.tabImp.Controls.Add(Me.TabPage2)
        Me.tabImp.Location = New System.Drawing.Point(0, 1)
        Me.tabImp.Name = "tabImp"
        Me.tabImp.SelectedIndex = 0
        Me.tabImp.Size = New System.Drawing.Size(712, 26)
        Me.tabImp.TabIndex = 75
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(704, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(811, 0)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'grdImpC
        '
        Me.grdImpC.AllowUserToAddRows = False
        Me.grdImpC.AllowUserToDeleteRows = False
        Me.grdImpC.AllowUserToResizeRows = False
        Me.grdImpC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdImpC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdImpC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdImpC.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.C11, Me.C12, Me.C13, Me.C14, Me.C15, Me.C16, Me.C17, Me.C18, Me.C19, Me.C110})
        Me.grdImpC.Location = New System.Drawing.Point(0, 314)
        Me.grdImpC.MultiSelect = False
        Me.grdImpC.Name = "grdImpC"
        Me.grdImpC.RowHeadersVisible = False
        Me.grdImpC.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdImpC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdImpC.Size = New System.Drawing.Size(711, 131)
        Me.grdImpC.TabIndex = 95
        '
        'C11
        '
        Me.C11.HeaderText = "ID"
        Me.C11.Name = "C11"
        '
        'C12
        '
        Me.C12.HeaderText = "Type"
        Me.C12.Name = "C12"
        Me.C12.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.C12.Width = 50
        '
        'C13
        '
        Me.C13.HeaderText = "Value"
        Me.C13.Name = "C13"
        Me.C13.Width = 50
        '
        'C14
        '
        Me.C14.HeaderText = "Error"
        Me.C14.Name = "C14"
        Me.C14.Width = 50
        '
        'C15
        '
        Me.C15.HeaderText = "Target"
        Me.C15.Name = "C15"
        Me.C15.Width = 50
        '
        'C16
        '
        Me.C16.HeaderText = "Export tag"
        Me.C16.Name = "C16"
        '
        'C17
        '
        Me.C17.HeaderText = "M.u."
        Me.C17.Name = "C17"
        Me.C17.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C17.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'C18
        '
        Me.C18.HeaderText = "Min.val."
        Me.C18.Name = "C18"
        Me.C18.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C18.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.C18.Width = 50
        '
        'C19
        '
        Me.C19.HeaderText = "{L}"
        Me.C19.Name = "C19"
        Me.C19.Width = 50
        '
        'C110
        '
        Me.C110.HeaderText = "Master"
        Me.C110.Name = "C110"
        '
        'lblQty
        '
        Me.lblQty.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblQty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblQty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty.Location = New System.Drawing.Point(328, 26)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(321, 19)
        Me.lblQty.TabIndex = 94
        Me.lblQty.Text = "User-defined import tags"
        Me.lblQty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTask
        '
        Me.lblTask.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblTask.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTask.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTask.ForeColor = System.Drawing.Color.Blue
        Me.lblTask.Location = New System.Drawing.Point(0, 26)
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Size = New System.Drawing.Size(328, 19)
        Me.lblTask.TabIndex = 93
        Me.lblTask.Text = "Task variables"
        Me.lblTask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblQtyC
        '
        Me.lblQtyC.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblQtyC.AutoSize = True
        Me.lblQtyC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQtyC.ForeColor = System.Drawing.Color.Blue
        Me.lblQtyC.Location = New System.Drawing.Point(-1, 295)
        Me.lblQtyC.Name = "lblQtyC"
        Me.lblQtyC.Size = New System.Drawing.Size(111, 16)
        Me.lblQtyC.TabIndex = 92
        Me.lblQtyC.Text = "Concentrations"
        '
        'grdImp
        '
        Me.grdImp.AllowUserToAddRows = False
        Me.grdImp.AllowUserToDeleteRows = False
        Me.grdImp.AllowUserToResizeRows = False
        Me.grdImp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdImp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdImp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdImp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.C1, Me.C2, Me.C3, Me.C4, Me.C5, Me.C6, Me.C7, Me.C8, Me.C9, Me.Column1})
        Me.grdImp.Location = New System.Drawing.Point(0, 48)
        Me.grdImp.MultiSelect = False
        Me.grdImp.Name = "grdImp"
        Me.grdImp.RowHeadersVisible = False
        Me.grdImp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdImp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grdImp.Size = New System.Drawing.Size(711, 243)
        Me.grdImp.TabIndex = 91
        '
        'C1
        '
        Me.C1.HeaderText = "ID"
        Me.C1.Name = "C1"
        '
        'C2
        '
        Me.C2.HeaderText = "Type"
        Me.C2.Name = "C2"
        Me.C2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.C2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.C2.Width = 50
        '
        'C3
        '
        Me.C3.HeaderText = "Value"
        Me.C3.Name = "C3"
        Me.C3.Width = 50
        '
        'C4
        '
        Me.C4.HeaderText = "Error"
        Me.C4.Name = "C4"
        Me.C4.Width = 50
        '
        'C5
        '
        Me.C5.HeaderText = "Source"
        Me.C5.Name = "C5"
        Me.C5.Width = 50
        '
        'C6
        '
        Me.C6.HeaderText = "Import tag"
        Me.C6.Name = "C6"
        '
        'C7
        '
        Me.C7.HeaderText = "M.u."
        Me.C7.Name = "C7"
        Me.C7.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'C8
        '
        Me.C8.HeaderText = "Min.val."
        Me.C8.Name = "C8"
        Me.C8.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.C8.Width = 50
        '
        'C9
        '
        Me.C9.HeaderText = "{L}"
        Me.C9.Name = "C9"
        Me.C9.Width = 50
        '
        'Column1
        '
        Me.Column1.HeaderText = "Master"
        Me.Column1.Name = "Column1"
        '
        'lblMeasure
        '
        Me.lblMeasure.AutoSize = True
        Me.lblMeasure.Location = New System.Drawing.Point(610, 297)
        Me.lblMeasure.Name = "lblMeasure"
        Me.lblMeasure.Size = New System.Drawing.Size(58, 13)
        Me.lblMeasure.TabIndex = 96
        Me.lblMeasure.Text = "lblMeasure"
        Me.lblMeasure.Visible = False
        '
        'frmImp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(792, 459)
        Me.Controls.Add(Me.lblMeasure)
        Me.Controls.Add(Me.grdImpC)
        Me.Controls.Add(Me.lblQty)
        Me.Controls.Add(Me.lblTask)
        Me.Controls.Add(Me.lblQtyC)
        Me.Controls.Add(Me.grdImp)
        Me.Controls.Add(Me.tabImp)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmImp"
        Me.ShowInTaskbar = False
        Me.Text = "frmImp"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.tabImp.ResumeLayout(False)
        CType(Me.grdImpC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdImp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCheck As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblEnbloc As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdEnbloc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tabImp As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents grdImpC As System.Windows.Forms.DataGridView
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents lblTask As System.Windows.Forms.Label
    Friend WithEvents lblQtyC As System.Windows.Forms.Label
    Friend WithEvents grdImp As System.Windows.Forms.DataGridView
    Friend WithEvents C11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C12 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C17 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C19 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C110 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C2 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C7 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C9 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
End Class
End Namespace
