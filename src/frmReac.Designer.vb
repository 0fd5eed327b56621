Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReac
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReac))
        Me.lblTitle3 = New System.Windows.Forms.Label()
        Me.lblRHeatAux = New System.Windows.Forms.Label()
        Me.lblRHeat = New System.Windows.Forms.Label()
        Me.cmdRHeat = New System.Windows.Forms.Button()
        Me.lblTitle1 = New System.Windows.Forms.Label()
        Me.lblTitle0 = New System.Windows.Forms.Label()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.cmdFind = New System.Windows.Forms.ToolStripButton()
        Me.sepFind = New System.Windows.Forms.ToolStripSeparator()
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.sepExcel = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.lblTitle4 = New System.Windows.Forms.Label()
        Me.txtRHeatVal = New System.Windows.Forms.TextBox()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.cmdCalc = New System.Windows.Forms.Button()
        Me.grdReac2 = New Torlafen.Net.ClsDataGridView()
        Me.grdReac = New Torlafen.Net.ClsDataGridView()
        Me.cmdUndo = New System.Windows.Forms.Button()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdReac2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdReac, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle3
        '
        Me.lblTitle3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblTitle3.AutoSize = True
        Me.lblTitle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle3.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle3.Location = New System.Drawing.Point(341, 253)
        Me.lblTitle3.Name = "lblTitle3"
        Me.lblTitle3.Size = New System.Drawing.Size(75, 15)
        Me.lblTitle3.TabIndex = 59
        Me.lblTitle3.Text = "Heat value"
        '
        'lblRHeatAux
        '
        Me.lblRHeatAux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblRHeatAux.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblRHeatAux.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRHeatAux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRHeatAux.Location = New System.Drawing.Point(453, 314)
        Me.lblRHeatAux.Name = "lblRHeatAux"
        Me.lblRHeatAux.Size = New System.Drawing.Size(101, 21)
        Me.lblRHeatAux.TabIndex = 57
        Me.lblRHeatAux.Text = "x"
        Me.lblRHeatAux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRHeat
        '
        Me.lblRHeat.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblRHeat.AutoEllipsis = True
        Me.lblRHeat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblRHeat.Location = New System.Drawing.Point(453, 295)
        Me.lblRHeat.Name = "lblRHeat"
        Me.lblRHeat.Size = New System.Drawing.Size(99, 16)
        Me.lblRHeat.TabIndex = 56
        Me.lblRHeat.Text = "Auxiliary"
        Me.lblRHeat.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdRHeat
        '
        Me.cmdRHeat.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdRHeat.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdRHeat.Image = CType(resources.GetObject("cmdRHeat.Image"), System.Drawing.Image)
        Me.cmdRHeat.Location = New System.Drawing.Point(555, 315)
        Me.cmdRHeat.Name = "cmdRHeat"
        Me.cmdRHeat.Size = New System.Drawing.Size(18, 20)
        Me.cmdRHeat.TabIndex = 54
        Me.cmdRHeat.UseVisualStyleBackColor = False
        '
        'lblTitle1
        '
        Me.lblTitle1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle1.AutoSize = True
        Me.lblTitle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle1.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle1.Location = New System.Drawing.Point(341, 10)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(87, 15)
        Me.lblTitle1.TabIndex = 53
        Me.lblTitle1.Text = "Composition"
        '
        'lblTitle0
        '
        Me.lblTitle0.AutoSize = True
        Me.lblTitle0.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle0.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle0.Location = New System.Drawing.Point(2, 10)
        Me.lblTitle0.Name = "lblTitle0"
        Me.lblTitle0.Size = New System.Drawing.Size(125, 17)
        Me.lblTitle0.TabIndex = 51
        Me.lblTitle0.Text = "List of reactions"
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.Location = New System.Drawing.Point(306, 88)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(26, 26)
        Me.cmdDelete.TabIndex = 50
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(306, 51)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(26, 26)
        Me.cmdAdd.TabIndex = 49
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblFind, Me.cmdFind, Me.sepFind, Me.lblExcel, Me.cmdExcel, Me.sepExcel, Me.lblHelp, Me.cmdHelp, Me.sepHelp, Me.lblCancel, Me.cmdCancel, Me.sepCancel})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(591, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 350)
        Me.ToolStrip1.TabIndex = 48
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
        Me.cmdExcel.Text = "Excel"
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(75, 6)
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
        'lblTitle2
        '
        Me.lblTitle2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle2.Location = New System.Drawing.Point(341, 30)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(76, 15)
        Me.lblTitle2.TabIndex = 62
        Me.lblTitle2.Text = "Composition"
        '
        'lblTitle4
        '
        Me.lblTitle4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblTitle4.AutoSize = True
        Me.lblTitle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle4.Location = New System.Drawing.Point(340, 271)
        Me.lblTitle4.Name = "lblTitle4"
        Me.lblTitle4.Size = New System.Drawing.Size(76, 15)
        Me.lblTitle4.TabIndex = 63
        Me.lblTitle4.Text = "Composition"
        '
        'txtRHeatVal
        '
        Me.txtRHeatVal.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtRHeatVal.BackColor = System.Drawing.SystemColors.Window
        Me.txtRHeatVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtRHeatVal.Location = New System.Drawing.Point(343, 314)
        Me.txtRHeatVal.Name = "txtRHeatVal"
        Me.txtRHeatVal.Size = New System.Drawing.Size(110, 21)
        Me.txtRHeatVal.TabIndex = 64
        '
        'lblValue
        '
        Me.lblValue.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblValue.AutoSize = True
        Me.lblValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblValue.Location = New System.Drawing.Point(418, 295)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(38, 15)
        Me.lblValue.TabIndex = 65
        Me.lblValue.Text = "Value"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdCalc
        '
        Me.cmdCalc.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCalc.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCalc.Location = New System.Drawing.Point(344, 219)
        Me.cmdCalc.Name = "cmdCalc"
        Me.cmdCalc.Size = New System.Drawing.Size(122, 20)
        Me.cmdCalc.TabIndex = 68
        Me.cmdCalc.Text = "Coef. [KMOL] --> [KG]"
        Me.cmdCalc.UseVisualStyleBackColor = False
        '
        'grdReac2
        '
        Me.grdReac2.AllowUserToAddRows = False
        Me.grdReac2.AllowUserToDeleteRows = False
        Me.grdReac2.AllowUserToResizeRows = False
        Me.grdReac2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdReac2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdReac2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdReac2.EnterPressed = False
        Me.grdReac2.Location = New System.Drawing.Point(344, 54)
        Me.grdReac2.MultiSelect = False
        Me.grdReac2.Name = "grdReac2"
        Me.grdReac2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdReac2.Size = New System.Drawing.Size(208, 159)
        Me.grdReac2.TabIndex = 67
        '
        'grdReac
        '
        Me.grdReac.AllowUserToAddRows = False
        Me.grdReac.AllowUserToDeleteRows = False
        Me.grdReac.AllowUserToResizeRows = False
        Me.grdReac.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdReac.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdReac.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdReac.EnterPressed = False
        Me.grdReac.Location = New System.Drawing.Point(5, 54)
        Me.grdReac.MultiSelect = False
        Me.grdReac.Name = "grdReac"
        Me.grdReac.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdReac.Size = New System.Drawing.Size(297, 283)
        Me.grdReac.TabIndex = 66
        '
        'cmdUndo
        '
        Me.cmdUndo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdUndo.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdUndo.Location = New System.Drawing.Point(472, 219)
        Me.cmdUndo.Name = "cmdUndo"
        Me.cmdUndo.Size = New System.Drawing.Size(74, 20)
        Me.cmdUndo.TabIndex = 69
        Me.cmdUndo.Text = "Undo"
        Me.cmdUndo.UseVisualStyleBackColor = False
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.Color.White
        Me.cmdInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfo.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdInfo.Location = New System.Drawing.Point(308, 187)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(26, 26)
        Me.cmdInfo.TabIndex = 117
        Me.cmdInfo.Text = "?"
        Me.cmdInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'frmReac
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(668, 347)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.cmdUndo)
        Me.Controls.Add(Me.cmdCalc)
        Me.Controls.Add(Me.grdReac2)
        Me.Controls.Add(Me.grdReac)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.txtRHeatVal)
        Me.Controls.Add(Me.lblTitle4)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.lblTitle3)
        Me.Controls.Add(Me.lblRHeatAux)
        Me.Controls.Add(Me.lblRHeat)
        Me.Controls.Add(Me.cmdRHeat)
        Me.Controls.Add(Me.lblTitle1)
        Me.Controls.Add(Me.lblTitle0)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmReac"
        Me.ShowInTaskbar = False
        Me.Text = "frmReac"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdReac2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdReac, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle3 As System.Windows.Forms.Label
    Friend WithEvents lblRHeatAux As System.Windows.Forms.Label
    Friend WithEvents lblRHeat As System.Windows.Forms.Label
    Friend WithEvents cmdRHeat As System.Windows.Forms.Button
    Friend WithEvents lblTitle1 As System.Windows.Forms.Label
    Friend WithEvents lblTitle0 As System.Windows.Forms.Label
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepOK As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblFind As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepFind As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents lblTitle4 As System.Windows.Forms.Label
    Friend WithEvents txtRHeatVal As System.Windows.Forms.TextBox
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExcel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents grdReac As ClsDataGridView
    Friend WithEvents grdReac2 As ClsDataGridView
    Friend WithEvents cmdCalc As System.Windows.Forms.Button
    Friend WithEvents cmdUndo As System.Windows.Forms.Button
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
End Class
End Namespace
