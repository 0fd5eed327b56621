Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmList))
        Me.lblVar = New System.Windows.Forms.Label
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.lblOK = New System.Windows.Forms.ToolStripLabel
        Me.cmdOK = New System.Windows.Forms.ToolStripButton
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton
        Me.sepExcel = New System.Windows.Forms.ToolStripSeparator
        Me.lblFind = New System.Windows.Forms.ToolStripLabel
        Me.cmdFind = New System.Windows.Forms.ToolStripButton
        Me.sepFind = New System.Windows.Forms.ToolStripSeparator
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator
        Me.lblHide = New System.Windows.Forms.ToolStripLabel
        Me.cmdInfo = New System.Windows.Forms.Button
        Me.lblPostproc = New System.Windows.Forms.Label
        Me.fraHide = New System.Windows.Forms.GroupBox
        Me.chkHideN = New System.Windows.Forms.CheckBox
        Me.chkHideF = New System.Windows.Forms.CheckBox
        Me.chkHideM = New System.Windows.Forms.CheckBox
        Me.lblCount = New System.Windows.Forms.Label
        Me.grdVar = New ClsDataGridView
        Me.ToolStrip1.SuspendLayout()
        Me.fraHide.SuspendLayout()
        CType(Me.grdVar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblVar
        '
        Me.lblVar.AutoSize = True
        Me.lblVar.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVar.ForeColor = System.Drawing.Color.Blue
        Me.lblVar.Location = New System.Drawing.Point(5, 8)
        Me.lblVar.Name = "lblVar"
        Me.lblVar.Size = New System.Drawing.Size(73, 17)
        Me.lblVar.TabIndex = 24
        Me.lblVar.Text = "List of ..."
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.Location = New System.Drawing.Point(762, 70)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(31, 31)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(763, 32)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(31, 31)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.UseVisualStyleBackColor = False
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblExcel, Me.cmdExcel, Me.sepExcel, Me.lblFind, Me.cmdFind, Me.sepFind, Me.lblHelp, Me.cmdHelp, Me.sepHelp, Me.lblCancel, Me.cmdCancel, Me.sepCancel, Me.lblHide})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(806, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 455)
        Me.ToolStrip1.TabIndex = 4
        Me.ToolStrip1.TabStop = True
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
        'sepOK
        '
        Me.sepOK.Name = "sepOK"
        Me.sepOK.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdExcel.Text = "ToolStripButton1"
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(75, 6)
        '
        'lblFind
        '
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(75, 14)
        Me.lblFind.Text = "Find:"
        '
        'cmdFind
        '
        Me.cmdFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(75, 36)
        '
        'sepFind
        '
        Me.sepFind.Name = "sepFind"
        Me.sepFind.Size = New System.Drawing.Size(75, 6)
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
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(75, 6)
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
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(75, 6)
        '
        'lblHide
        '
        Me.lblHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblHide.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHide.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblHide.Name = "lblHide"
        Me.lblHide.Size = New System.Drawing.Size(75, 14)
        Me.lblHide.Text = "Hide..."
        Me.lblHide.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cmdInfo
        '
        Me.cmdInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInfo.BackColor = System.Drawing.Color.White
        Me.cmdInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfo.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdInfo.Location = New System.Drawing.Point(763, 140)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(31, 31)
        Me.cmdInfo.TabIndex = 120
        Me.cmdInfo.Text = "?"
        Me.cmdInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'lblPostproc
        '
        Me.lblPostproc.AutoSize = True
        Me.lblPostproc.Location = New System.Drawing.Point(674, 16)
        Me.lblPostproc.Name = "lblPostproc"
        Me.lblPostproc.Size = New System.Drawing.Size(82, 13)
        Me.lblPostproc.TabIndex = 121
        Me.lblPostproc.Text = "Post-processing"
        '
        'fraHide
        '
        Me.fraHide.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraHide.BackColor = System.Drawing.Color.WhiteSmoke
        Me.fraHide.Controls.Add(Me.chkHideN)
        Me.fraHide.Controls.Add(Me.chkHideF)
        Me.fraHide.Controls.Add(Me.chkHideM)
        Me.fraHide.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fraHide.Location = New System.Drawing.Point(811, 328)
        Me.fraHide.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.fraHide.Name = "fraHide"
        Me.fraHide.Size = New System.Drawing.Size(72, 83)
        Me.fraHide.TabIndex = 122
        Me.fraHide.TabStop = False
        Me.fraHide.Text = "Type"
        '
        'chkHideN
        '
        Me.chkHideN.AutoSize = True
        Me.chkHideN.Location = New System.Drawing.Point(6, 58)
        Me.chkHideN.Name = "chkHideN"
        Me.chkHideN.Size = New System.Drawing.Size(34, 17)
        Me.chkHideN.TabIndex = 85
        Me.chkHideN.Text = "N"
        Me.chkHideN.UseVisualStyleBackColor = True
        '
        'chkHideF
        '
        Me.chkHideF.AutoSize = True
        Me.chkHideF.Location = New System.Drawing.Point(6, 39)
        Me.chkHideF.Name = "chkHideF"
        Me.chkHideF.Size = New System.Drawing.Size(32, 17)
        Me.chkHideF.TabIndex = 84
        Me.chkHideF.Text = "F"
        Me.chkHideF.UseVisualStyleBackColor = True
        '
        'chkHideM
        '
        Me.chkHideM.AutoSize = True
        Me.chkHideM.Location = New System.Drawing.Point(6, 19)
        Me.chkHideM.Name = "chkHideM"
        Me.chkHideM.Size = New System.Drawing.Size(35, 17)
        Me.chkHideM.TabIndex = 83
        Me.chkHideM.Text = "M"
        Me.chkHideM.UseVisualStyleBackColor = True
        '
        'lblCount
        '
        Me.lblCount.AutoSize = True
        Me.lblCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCount.Location = New System.Drawing.Point(84, 8)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(45, 17)
        Me.lblCount.TabIndex = 123
        Me.lblCount.Text = "Count"
        '
        'grdVar
        '
        Me.grdVar.AllowUserToAddRows = False
        Me.grdVar.AllowUserToDeleteRows = False
        Me.grdVar.AllowUserToResizeRows = False
        Me.grdVar.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdVar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdVar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdVar.EnterPressed = False
        Me.grdVar.Location = New System.Drawing.Point(8, 32)
        Me.grdVar.Name = "grdVar"
        Me.grdVar.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdVar.Size = New System.Drawing.Size(748, 399)
        Me.grdVar.TabIndex = 1
        '
        'frmList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 452)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.fraHide)
        Me.Controls.Add(Me.lblPostproc)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.grdVar)
        Me.Controls.Add(Me.lblVar)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmList"
        Me.ShowInTaskbar = False
        Me.Text = "frmList"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraHide.ResumeLayout(False)
        Me.fraHide.PerformLayout()
        CType(Me.grdVar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblVar As System.Windows.Forms.Label
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepOK As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExcel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblFind As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepFind As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents grdVar As ClsDataGridView
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents lblPostproc As System.Windows.Forms.Label
    Friend WithEvents lblHide As ToolStripLabel
    Friend WithEvents fraHide As GroupBox
    Friend WithEvents chkHideN As CheckBox
    Friend WithEvents chkHideF As CheckBox
    Friend WithEvents chkHideM As CheckBox
    Friend WithEvents lblCount As Label
End Class
End Namespace
