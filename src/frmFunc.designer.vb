Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFunc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFunc))
        Me.lblValue = New System.Windows.Forms.Label()
        Me.txtEnth0 = New System.Windows.Forms.TextBox()
        Me.lblTitle4 = New System.Windows.Forms.Label()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.lblTitle3 = New System.Windows.Forms.Label()
        Me.lblEnth0Aux = New System.Windows.Forms.Label()
        Me.lblEnth0 = New System.Windows.Forms.Label()
        Me.cmdEnth0 = New System.Windows.Forms.Button()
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
        Me.cmdCalc = New System.Windows.Forms.Button()
        Me.grdFunc2 = New Torlafen.Net.ClsDataGridView()
        Me.grdFunc = New Torlafen.Net.ClsDataGridView()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdFunc2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFunc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblValue
        '
        Me.lblValue.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblValue.AutoSize = True
        Me.lblValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblValue.Location = New System.Drawing.Point(526, 291)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(38, 15)
        Me.lblValue.TabIndex = 79
        Me.lblValue.Text = "Value"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtEnth0
        '
        Me.txtEnth0.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtEnth0.BackColor = System.Drawing.SystemColors.Window
        Me.txtEnth0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtEnth0.Location = New System.Drawing.Point(451, 310)
        Me.txtEnth0.Name = "txtEnth0"
        Me.txtEnth0.Size = New System.Drawing.Size(110, 21)
        Me.txtEnth0.TabIndex = 78
        '
        'lblTitle4
        '
        Me.lblTitle4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblTitle4.AutoSize = True
        Me.lblTitle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle4.Location = New System.Drawing.Point(448, 267)
        Me.lblTitle4.Name = "lblTitle4"
        Me.lblTitle4.Size = New System.Drawing.Size(76, 15)
        Me.lblTitle4.TabIndex = 77
        Me.lblTitle4.Text = "Composition"
        '
        'lblTitle2
        '
        Me.lblTitle2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle2.Location = New System.Drawing.Point(449, 28)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(76, 15)
        Me.lblTitle2.TabIndex = 76
        Me.lblTitle2.Text = "Composition"
        '
        'lblTitle3
        '
        Me.lblTitle3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblTitle3.AutoSize = True
        Me.lblTitle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle3.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle3.Location = New System.Drawing.Point(449, 249)
        Me.lblTitle3.Name = "lblTitle3"
        Me.lblTitle3.Size = New System.Drawing.Size(75, 15)
        Me.lblTitle3.TabIndex = 75
        Me.lblTitle3.Text = "Heat value"
        '
        'lblEnth0Aux
        '
        Me.lblEnth0Aux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblEnth0Aux.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblEnth0Aux.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEnth0Aux.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblEnth0Aux.Location = New System.Drawing.Point(561, 310)
        Me.lblEnth0Aux.Name = "lblEnth0Aux"
        Me.lblEnth0Aux.Size = New System.Drawing.Size(101, 21)
        Me.lblEnth0Aux.TabIndex = 74
        Me.lblEnth0Aux.Text = "x"
        Me.lblEnth0Aux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEnth0
        '
        Me.lblEnth0.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblEnth0.AutoEllipsis = True
        Me.lblEnth0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblEnth0.Location = New System.Drawing.Point(561, 291)
        Me.lblEnth0.Name = "lblEnth0"
        Me.lblEnth0.Size = New System.Drawing.Size(99, 16)
        Me.lblEnth0.TabIndex = 73
        Me.lblEnth0.Text = "Auxiliary"
        Me.lblEnth0.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdEnth0
        '
        Me.cmdEnth0.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdEnth0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdEnth0.Image = CType(resources.GetObject("cmdEnth0.Image"), System.Drawing.Image)
        Me.cmdEnth0.Location = New System.Drawing.Point(663, 311)
        Me.cmdEnth0.Name = "cmdEnth0"
        Me.cmdEnth0.Size = New System.Drawing.Size(18, 20)
        Me.cmdEnth0.TabIndex = 6
        Me.cmdEnth0.UseVisualStyleBackColor = False
        '
        'lblTitle1
        '
        Me.lblTitle1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle1.AutoSize = True
        Me.lblTitle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle1.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle1.Location = New System.Drawing.Point(449, 8)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(87, 15)
        Me.lblTitle1.TabIndex = 71
        Me.lblTitle1.Text = "Composition"
        '
        'lblTitle0
        '
        Me.lblTitle0.AutoSize = True
        Me.lblTitle0.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle0.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle0.Location = New System.Drawing.Point(2, 8)
        Me.lblTitle0.Name = "lblTitle0"
        Me.lblTitle0.Size = New System.Drawing.Size(124, 17)
        Me.lblTitle0.TabIndex = 69
        Me.lblTitle0.Text = "List of functions"
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.Location = New System.Drawing.Point(306, 81)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(26, 26)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(306, 49)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(26, 26)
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblFind, Me.cmdFind, Me.sepFind, Me.lblExcel, Me.cmdExcel, Me.sepExcel, Me.lblHelp, Me.cmdHelp, Me.sepHelp, Me.lblCancel, Me.cmdCancel, Me.sepCancel})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(810, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 345)
        Me.ToolStrip1.TabIndex = 7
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
        'cmdCalc
        '
        Me.cmdCalc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalc.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCalc.Image = CType(resources.GetObject("cmdCalc.Image"), System.Drawing.Image)
        Me.cmdCalc.Location = New System.Drawing.Point(522, 145)
        Me.cmdCalc.Name = "cmdCalc"
        Me.cmdCalc.Size = New System.Drawing.Size(26, 26)
        Me.cmdCalc.TabIndex = 4
        Me.cmdCalc.UseVisualStyleBackColor = False
        '
        'grdFunc2
        '
        Me.grdFunc2.AllowUserToAddRows = False
        Me.grdFunc2.AllowUserToDeleteRows = False
        Me.grdFunc2.AllowUserToResizeRows = False
        Me.grdFunc2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdFunc2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdFunc2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFunc2.EnterPressed = False
        Me.grdFunc2.Location = New System.Drawing.Point(344, 49)
        Me.grdFunc2.MultiSelect = False
        Me.grdFunc2.Name = "grdFunc2"
        Me.grdFunc2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdFunc2.Size = New System.Drawing.Size(210, 154)
        Me.grdFunc2.TabIndex = 5
        '
        'grdFunc
        '
        Me.grdFunc.AllowUserToAddRows = False
        Me.grdFunc.AllowUserToDeleteRows = False
        Me.grdFunc.AllowUserToResizeRows = False
        Me.grdFunc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdFunc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdFunc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFunc.EnterPressed = False
        Me.grdFunc.Location = New System.Drawing.Point(5, 49)
        Me.grdFunc.MultiSelect = False
        Me.grdFunc.Name = "grdFunc"
        Me.grdFunc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdFunc.Size = New System.Drawing.Size(299, 278)
        Me.grdFunc.TabIndex = 1
        '
        'cmdInfo
        '
        Me.cmdInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInfo.BackColor = System.Drawing.Color.White
        Me.cmdInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdInfo.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdInfo.Location = New System.Drawing.Point(306, 213)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(26, 26)
        Me.cmdInfo.TabIndex = 118
        Me.cmdInfo.Text = "?"
        Me.cmdInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'frmFunc
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 342)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.grdFunc2)
        Me.Controls.Add(Me.grdFunc)
        Me.Controls.Add(Me.cmdCalc)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.txtEnth0)
        Me.Controls.Add(Me.lblTitle4)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.lblTitle3)
        Me.Controls.Add(Me.lblEnth0Aux)
        Me.Controls.Add(Me.lblEnth0)
        Me.Controls.Add(Me.cmdEnth0)
        Me.Controls.Add(Me.lblTitle1)
        Me.Controls.Add(Me.lblTitle0)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdAdd)
        Me.Name = "frmFunc"
        Me.ShowInTaskbar = False
        Me.Text = "frmFunc"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdFunc2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFunc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents txtEnth0 As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle4 As System.Windows.Forms.Label
    Friend WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents lblTitle3 As System.Windows.Forms.Label
    Friend WithEvents lblEnth0Aux As System.Windows.Forms.Label
    Friend WithEvents lblEnth0 As System.Windows.Forms.Label
    Friend WithEvents cmdEnth0 As System.Windows.Forms.Button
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
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExcel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCalc As System.Windows.Forms.Button
    Friend WithEvents grdFunc2 As Torlafen.Net.ClsDataGridView
    Friend WithEvents grdFunc As Torlafen.Net.ClsDataGridView
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
End Class
End Namespace
