Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmNodeR
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNodeR))
        Me.lblRNode2 = New System.Windows.Forms.Label()
        Me.lblRNode = New System.Windows.Forms.Label()
        Me.cmdExcel2 = New System.Windows.Forms.Button()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.Grid2 = New System.Windows.Forms.DataGridView()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.cmdFind = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.cmdDelete2 = New System.Windows.Forms.Button()
        Me.cmdAdd2 = New System.Windows.Forms.Button()
        Me.chkRHeat = New System.Windows.Forms.CheckBox()
        Me.chkElements = New System.Windows.Forms.CheckBox()
        CType(Me.Grid2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblRNode2
        '
        Me.lblRNode2.AutoSize = True
        Me.lblRNode2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblRNode2.Location = New System.Drawing.Point(202, 50)
        Me.lblRNode2.Name = "lblRNode2"
        Me.lblRNode2.Size = New System.Drawing.Size(165, 17)
        Me.lblRNode2.TabIndex = 73
        Me.lblRNode2.Text = "Parameters of heat node"
        '
        'lblRNode
        '
        Me.lblRNode.AutoSize = True
        Me.lblRNode.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblRNode.Location = New System.Drawing.Point(2, 52)
        Me.lblRNode.Name = "lblRNode"
        Me.lblRNode.Size = New System.Drawing.Size(89, 17)
        Me.lblRNode.TabIndex = 72
        Me.lblRNode.Text = "List of nodes"
        '
        'cmdExcel2
        '
        Me.cmdExcel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcel2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcel2.Image = CType(resources.GetObject("cmdExcel2.Image"), System.Drawing.Image)
        Me.cmdExcel2.Location = New System.Drawing.Point(561, 134)
        Me.cmdExcel2.Name = "cmdExcel2"
        Me.cmdExcel2.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcel2.TabIndex = 71
        Me.cmdExcel2.UseVisualStyleBackColor = False
        '
        'cmdExcel
        '
        Me.cmdExcel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.Location = New System.Drawing.Point(173, 134)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(26, 26)
        Me.cmdExcel.TabIndex = 70
        Me.cmdExcel.UseVisualStyleBackColor = False
        '
        'Grid2
        '
        Me.Grid2.AllowUserToAddRows = False
        Me.Grid2.AllowUserToDeleteRows = False
        Me.Grid2.AllowUserToResizeRows = False
        Me.Grid2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Grid2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid2.Location = New System.Drawing.Point(205, 70)
        Me.Grid2.Name = "Grid2"
        Me.Grid2.Size = New System.Drawing.Size(352, 146)
        Me.Grid2.TabIndex = 69
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(2, -1)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(145, 17)
        Me.lblTitle.TabIndex = 68
        Me.lblTitle.Text = "List of components"
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.Location = New System.Drawing.Point(173, 102)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(26, 26)
        Me.cmdDelete.TabIndex = 67
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(173, 70)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(26, 26)
        Me.cmdAdd.TabIndex = 66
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblFind, Me.cmdFind, Me.ToolStripSeparator3, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(590, -1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 349)
        Me.ToolStrip1.TabIndex = 65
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
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(75, 6)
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
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToResizeRows = False
        Me.Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Location = New System.Drawing.Point(5, 70)
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(150, 253)
        Me.Grid.TabIndex = 64
        '
        'cmdDelete2
        '
        Me.cmdDelete2.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete2.Image = CType(resources.GetObject("cmdDelete2.Image"), System.Drawing.Image)
        Me.cmdDelete2.Location = New System.Drawing.Point(561, 102)
        Me.cmdDelete2.Name = "cmdDelete2"
        Me.cmdDelete2.Size = New System.Drawing.Size(26, 26)
        Me.cmdDelete2.TabIndex = 75
        Me.cmdDelete2.UseVisualStyleBackColor = False
        '
        'cmdAdd2
        '
        Me.cmdAdd2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd2.Image = CType(resources.GetObject("cmdAdd2.Image"), System.Drawing.Image)
        Me.cmdAdd2.Location = New System.Drawing.Point(561, 70)
        Me.cmdAdd2.Name = "cmdAdd2"
        Me.cmdAdd2.Size = New System.Drawing.Size(26, 26)
        Me.cmdAdd2.TabIndex = 74
        Me.cmdAdd2.UseVisualStyleBackColor = False
        '
        'chkRHeat
        '
        Me.chkRHeat.AutoSize = True
        Me.chkRHeat.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.chkRHeat.Location = New System.Drawing.Point(5, 19)
        Me.chkRHeat.Name = "chkRHeat"
        Me.chkRHeat.Size = New System.Drawing.Size(278, 21)
        Me.chkRHeat.TabIndex = 76
        Me.chkRHeat.Text = "&Use database to calculate reaction heat"
        Me.chkRHeat.UseVisualStyleBackColor = True
        '
        'chkElements
        '
        Me.chkElements.AutoSize = True
        Me.chkElements.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.chkElements.Location = New System.Drawing.Point(380, 19)
        Me.chkElements.Name = "chkElements"
        Me.chkElements.Size = New System.Drawing.Size(135, 21)
        Me.chkElements.TabIndex = 77
        Me.chkElements.Text = "&Invariant balance"
        Me.chkElements.UseVisualStyleBackColor = True
        '
        'frmNodeR
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(668, 346)
        Me.Controls.Add(Me.chkElements)
        Me.Controls.Add(Me.chkRHeat)
        Me.Controls.Add(Me.cmdDelete2)
        Me.Controls.Add(Me.cmdAdd2)
        Me.Controls.Add(Me.lblRNode2)
        Me.Controls.Add(Me.lblRNode)
        Me.Controls.Add(Me.cmdExcel2)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.Grid2)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Grid)
        Me.Name = "frmNodeR"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmNodeR"
        CType(Me.Grid2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRNode2 As Label
    Friend WithEvents lblRNode As Label
    Friend WithEvents cmdExcel2 As Button
    Friend WithEvents cmdExcel As Button
    Friend WithEvents Grid2 As DataGridView
    Friend WithEvents lblTitle As Label
    Friend WithEvents cmdDelete As Button
    Friend WithEvents cmdAdd As Button
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents lblOK As ToolStripLabel
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents Separator105 As ToolStripSeparator
    Friend WithEvents lblFind As ToolStripLabel
    Friend WithEvents cmdFind As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents lblHelp As ToolStripLabel
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lblCancel As ToolStripLabel
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Grid As DataGridView
    Friend WithEvents cmdDelete2 As Button
    Friend WithEvents cmdAdd2 As Button
    Friend WithEvents chkRHeat As CheckBox
    Friend WithEvents chkElements As CheckBox
End Class
End Namespace
