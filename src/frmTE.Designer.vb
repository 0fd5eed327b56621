Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTE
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTE))
    Me.lblEquation = New System.Windows.Forms.Label()
    Me.lblDesc = New System.Windows.Forms.Label()
    Me.txtName = New System.Windows.Forms.TextBox()
    Me.txtDesc = New System.Windows.Forms.TextBox()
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
    Me.fraInput = New System.Windows.Forms.GroupBox()
    Me.cboInput5 = New System.Windows.Forms.ComboBox()
    Me.cboInput4 = New System.Windows.Forms.ComboBox()
    Me.cboInput3 = New System.Windows.Forms.ComboBox()
    Me.cboInput2 = New System.Windows.Forms.ComboBox()
    Me.cboInput1 = New System.Windows.Forms.ComboBox()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.fraOutput = New System.Windows.Forms.GroupBox()
    Me.cboOutput5 = New System.Windows.Forms.ComboBox()
    Me.cboOutput4 = New System.Windows.Forms.ComboBox()
    Me.cboOutput3 = New System.Windows.Forms.ComboBox()
    Me.cboOutput2 = New System.Windows.Forms.ComboBox()
    Me.cboOutput1 = New System.Windows.Forms.ComboBox()
    Me.Label15 = New System.Windows.Forms.Label()
    Me.Label14 = New System.Windows.Forms.Label()
    Me.Label13 = New System.Windows.Forms.Label()
    Me.Label12 = New System.Windows.Forms.Label()
    Me.Label11 = New System.Windows.Forms.Label()
    Me.fraCalcul = New System.Windows.Forms.GroupBox()
    Me.txtAuxTE = New System.Windows.Forms.TextBox()
    Me.cmdEffic2 = New System.Windows.Forms.Button()
    Me.cmdEffic = New System.Windows.Forms.Button()
    Me.txtEffic = New System.Windows.Forms.TextBox()
    Me.fraIdeal = New System.Windows.Forms.GroupBox()
    Me.txtWetnTE = New System.Windows.Forms.TextBox()
    Me.txtTempTE = New System.Windows.Forms.TextBox()
    Me.cmdIdealX2 = New System.Windows.Forms.Button()
    Me.cmdIdealX = New System.Windows.Forms.Button()
    Me.txtIdealX = New System.Windows.Forms.TextBox()
    Me.cmdIdealT2 = New System.Windows.Forms.Button()
    Me.cmdIdealT = New System.Windows.Forms.Button()
    Me.txtIdealT = New System.Windows.Forms.TextBox()
    Me.ToolStrip1.SuspendLayout()
    Me.fraInput.SuspendLayout()
    Me.fraOutput.SuspendLayout()
    Me.fraCalcul.SuspendLayout()
    Me.fraIdeal.SuspendLayout()
    Me.SuspendLayout()
    '
    'lblEquation
    '
    Me.lblEquation.AutoSize = True
    Me.lblEquation.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblEquation.Location = New System.Drawing.Point(9, 9)
    Me.lblEquation.Name = "lblEquation"
    Me.lblEquation.Size = New System.Drawing.Size(69, 16)
    Me.lblEquation.TabIndex = 0
    Me.lblEquation.Text = "Equation"
    '
    'lblDesc
    '
    Me.lblDesc.AutoSize = True
    Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblDesc.Location = New System.Drawing.Point(132, 9)
    Me.lblDesc.Name = "lblDesc"
    Me.lblDesc.Size = New System.Drawing.Size(87, 16)
    Me.lblDesc.TabIndex = 1
    Me.lblDesc.Text = "Description"
    '
    'txtName
    '
    Me.txtName.Location = New System.Drawing.Point(12, 28)
    Me.txtName.Name = "txtName"
    Me.txtName.Size = New System.Drawing.Size(124, 22)
    Me.txtName.TabIndex = 2
    '
    'txtDesc
    '
    Me.txtDesc.Location = New System.Drawing.Point(135, 28)
    Me.txtDesc.Name = "txtDesc"
    Me.txtDesc.Size = New System.Drawing.Size(489, 22)
    Me.txtDesc.TabIndex = 3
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
    Me.ToolStrip1.Location = New System.Drawing.Point(630, 0)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(77, 356)
    Me.ToolStrip1.TabIndex = 89
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'lblOK
    '
    Me.lblOK.Name = "lblOK"
    Me.lblOK.Size = New System.Drawing.Size(75, 14)
    Me.lblOK.Text = "OK:"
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
    'fraInput
    '
    Me.fraInput.Controls.Add(Me.cboInput5)
    Me.fraInput.Controls.Add(Me.cboInput4)
    Me.fraInput.Controls.Add(Me.cboInput3)
    Me.fraInput.Controls.Add(Me.cboInput2)
    Me.fraInput.Controls.Add(Me.cboInput1)
    Me.fraInput.Controls.Add(Me.Label5)
    Me.fraInput.Controls.Add(Me.Label4)
    Me.fraInput.Controls.Add(Me.Label3)
    Me.fraInput.Controls.Add(Me.Label2)
    Me.fraInput.Controls.Add(Me.Label1)
    Me.fraInput.Location = New System.Drawing.Point(12, 56)
    Me.fraInput.Name = "fraInput"
    Me.fraInput.Size = New System.Drawing.Size(612, 72)
    Me.fraInput.TabIndex = 90
    Me.fraInput.TabStop = False
    Me.fraInput.Text = "Steam: Inlet"
    '
    'cboInput5
    '
    Me.cboInput5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboInput5.FormattingEnabled = True
    Me.cboInput5.Location = New System.Drawing.Point(481, 37)
    Me.cboInput5.Name = "cboInput5"
    Me.cboInput5.Size = New System.Drawing.Size(120, 24)
    Me.cboInput5.TabIndex = 9
    '
    'cboInput4
    '
    Me.cboInput4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboInput4.FormattingEnabled = True
    Me.cboInput4.Location = New System.Drawing.Point(363, 37)
    Me.cboInput4.Name = "cboInput4"
    Me.cboInput4.Size = New System.Drawing.Size(120, 24)
    Me.cboInput4.TabIndex = 8
    '
    'cboInput3
    '
    Me.cboInput3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboInput3.FormattingEnabled = True
    Me.cboInput3.Location = New System.Drawing.Point(245, 37)
    Me.cboInput3.Name = "cboInput3"
    Me.cboInput3.Size = New System.Drawing.Size(120, 24)
    Me.cboInput3.TabIndex = 7
    '
    'cboInput2
    '
    Me.cboInput2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboInput2.FormattingEnabled = True
    Me.cboInput2.Location = New System.Drawing.Point(127, 37)
    Me.cboInput2.Name = "cboInput2"
    Me.cboInput2.Size = New System.Drawing.Size(120, 24)
    Me.cboInput2.TabIndex = 6
    '
    'cboInput1
    '
    Me.cboInput1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboInput1.FormattingEnabled = True
    Me.cboInput1.Location = New System.Drawing.Point(9, 37)
    Me.cboInput1.Name = "cboInput1"
    Me.cboInput1.Size = New System.Drawing.Size(120, 24)
    Me.cboInput1.TabIndex = 5
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(481, 18)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(39, 16)
    Me.Label5.TabIndex = 4
    Me.Label5.Text = "Wetn"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(363, 18)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(36, 16)
    Me.Label4.TabIndex = 3
    Me.Label4.Text = "Pres"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(245, 18)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(44, 16)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Temp"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(127, 18)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(46, 16)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Model"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(9, 18)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(51, 16)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Stream"
    '
    'fraOutput
    '
    Me.fraOutput.Controls.Add(Me.cboOutput5)
    Me.fraOutput.Controls.Add(Me.cboOutput4)
    Me.fraOutput.Controls.Add(Me.cboOutput3)
    Me.fraOutput.Controls.Add(Me.cboOutput2)
    Me.fraOutput.Controls.Add(Me.cboOutput1)
    Me.fraOutput.Controls.Add(Me.Label15)
    Me.fraOutput.Controls.Add(Me.Label14)
    Me.fraOutput.Controls.Add(Me.Label13)
    Me.fraOutput.Controls.Add(Me.Label12)
    Me.fraOutput.Controls.Add(Me.Label11)
    Me.fraOutput.Location = New System.Drawing.Point(12, 254)
    Me.fraOutput.Name = "fraOutput"
    Me.fraOutput.Size = New System.Drawing.Size(612, 72)
    Me.fraOutput.TabIndex = 91
    Me.fraOutput.TabStop = False
    Me.fraOutput.Text = "Steam: Inlet"
    '
    'cboOutput5
    '
    Me.cboOutput5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboOutput5.FormattingEnabled = True
    Me.cboOutput5.Location = New System.Drawing.Point(481, 37)
    Me.cboOutput5.Name = "cboOutput5"
    Me.cboOutput5.Size = New System.Drawing.Size(120, 24)
    Me.cboOutput5.TabIndex = 9
    '
    'cboOutput4
    '
    Me.cboOutput4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboOutput4.FormattingEnabled = True
    Me.cboOutput4.Location = New System.Drawing.Point(363, 37)
    Me.cboOutput4.Name = "cboOutput4"
    Me.cboOutput4.Size = New System.Drawing.Size(120, 24)
    Me.cboOutput4.TabIndex = 8
    '
    'cboOutput3
    '
    Me.cboOutput3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboOutput3.FormattingEnabled = True
    Me.cboOutput3.Location = New System.Drawing.Point(245, 37)
    Me.cboOutput3.Name = "cboOutput3"
    Me.cboOutput3.Size = New System.Drawing.Size(120, 24)
    Me.cboOutput3.TabIndex = 7
    '
    'cboOutput2
    '
    Me.cboOutput2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboOutput2.FormattingEnabled = True
    Me.cboOutput2.Location = New System.Drawing.Point(127, 37)
    Me.cboOutput2.Name = "cboOutput2"
    Me.cboOutput2.Size = New System.Drawing.Size(120, 24)
    Me.cboOutput2.TabIndex = 6
    '
    'cboOutput1
    '
    Me.cboOutput1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboOutput1.FormattingEnabled = True
    Me.cboOutput1.Location = New System.Drawing.Point(9, 37)
    Me.cboOutput1.Name = "cboOutput1"
    Me.cboOutput1.Size = New System.Drawing.Size(120, 24)
    Me.cboOutput1.TabIndex = 5
    '
    'Label15
    '
    Me.Label15.AutoSize = True
    Me.Label15.Location = New System.Drawing.Point(481, 18)
    Me.Label15.Name = "Label15"
    Me.Label15.Size = New System.Drawing.Size(39, 16)
    Me.Label15.TabIndex = 4
    Me.Label15.Text = "Wetn"
    '
    'Label14
    '
    Me.Label14.AutoSize = True
    Me.Label14.Location = New System.Drawing.Point(363, 18)
    Me.Label14.Name = "Label14"
    Me.Label14.Size = New System.Drawing.Size(36, 16)
    Me.Label14.TabIndex = 3
    Me.Label14.Text = "Pres"
    '
    'Label13
    '
    Me.Label13.AutoSize = True
    Me.Label13.Location = New System.Drawing.Point(245, 18)
    Me.Label13.Name = "Label13"
    Me.Label13.Size = New System.Drawing.Size(44, 16)
    Me.Label13.TabIndex = 2
    Me.Label13.Text = "Temp"
    '
    'Label12
    '
    Me.Label12.AutoSize = True
    Me.Label12.Location = New System.Drawing.Point(127, 18)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(46, 16)
    Me.Label12.TabIndex = 1
    Me.Label12.Text = "Model"
    '
    'Label11
    '
    Me.Label11.AutoSize = True
    Me.Label11.Location = New System.Drawing.Point(9, 18)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(35, 16)
    Me.Label11.TabIndex = 0
    Me.Label11.Text = "Strm"
    '
    'fraCalcul
    '
    Me.fraCalcul.Controls.Add(Me.txtAuxTE)
    Me.fraCalcul.Controls.Add(Me.cmdEffic2)
    Me.fraCalcul.Controls.Add(Me.cmdEffic)
    Me.fraCalcul.Controls.Add(Me.txtEffic)
    Me.fraCalcul.Location = New System.Drawing.Point(154, 140)
    Me.fraCalcul.Name = "fraCalcul"
    Me.fraCalcul.Size = New System.Drawing.Size(230, 90)
    Me.fraCalcul.TabIndex = 92
    Me.fraCalcul.TabStop = False
    Me.fraCalcul.Text = "Isentropic efficiency"
    '
    'txtAuxTE
    '
    Me.txtAuxTE.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtAuxTE.Enabled = False
    Me.txtAuxTE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtAuxTE.Location = New System.Drawing.Point(6, 42)
    Me.txtAuxTE.Name = "txtAuxTE"
    Me.txtAuxTE.Size = New System.Drawing.Size(26, 22)
    Me.txtAuxTE.TabIndex = 95
    Me.txtAuxTE.Text = "A:"
    Me.txtAuxTE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'cmdEffic2
    '
    Me.cmdEffic2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdEffic2.Image = CType(resources.GetObject("cmdEffic2.Image"), System.Drawing.Image)
    Me.cmdEffic2.Location = New System.Drawing.Point(188, 42)
    Me.cmdEffic2.Name = "cmdEffic2"
    Me.cmdEffic2.Size = New System.Drawing.Size(34, 22)
    Me.cmdEffic2.TabIndex = 94
    Me.cmdEffic2.UseVisualStyleBackColor = False
    '
    'cmdEffic
    '
    Me.cmdEffic.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdEffic.Image = CType(resources.GetObject("cmdEffic.Image"), System.Drawing.Image)
    Me.cmdEffic.Location = New System.Drawing.Point(168, 42)
    Me.cmdEffic.Name = "cmdEffic"
    Me.cmdEffic.Size = New System.Drawing.Size(21, 22)
    Me.cmdEffic.TabIndex = 87
    Me.cmdEffic.UseVisualStyleBackColor = False
    '
    'txtEffic
    '
    Me.txtEffic.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtEffic.Enabled = False
    Me.txtEffic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtEffic.Location = New System.Drawing.Point(38, 42)
    Me.txtEffic.Name = "txtEffic"
    Me.txtEffic.Size = New System.Drawing.Size(130, 22)
    Me.txtEffic.TabIndex = 86
    '
    'fraIdeal
    '
    Me.fraIdeal.Controls.Add(Me.txtWetnTE)
    Me.fraIdeal.Controls.Add(Me.txtTempTE)
    Me.fraIdeal.Controls.Add(Me.cmdIdealX2)
    Me.fraIdeal.Controls.Add(Me.cmdIdealX)
    Me.fraIdeal.Controls.Add(Me.txtIdealX)
    Me.fraIdeal.Controls.Add(Me.cmdIdealT2)
    Me.fraIdeal.Controls.Add(Me.cmdIdealT)
    Me.fraIdeal.Controls.Add(Me.txtIdealT)
    Me.fraIdeal.Location = New System.Drawing.Point(378, 140)
    Me.fraIdeal.Name = "fraIdeal"
    Me.fraIdeal.Size = New System.Drawing.Size(235, 90)
    Me.fraIdeal.TabIndex = 93
    Me.fraIdeal.TabStop = False
    Me.fraIdeal.Text = "Ideal outlet values"
    '
    'txtWetnTE
    '
    Me.txtWetnTE.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtWetnTE.Enabled = False
    Me.txtWetnTE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtWetnTE.Location = New System.Drawing.Point(7, 52)
    Me.txtWetnTE.Name = "txtWetnTE"
    Me.txtWetnTE.Size = New System.Drawing.Size(26, 22)
    Me.txtWetnTE.TabIndex = 100
    Me.txtWetnTE.Text = "X:"
    Me.txtWetnTE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'txtTempTE
    '
    Me.txtTempTE.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtTempTE.Enabled = False
    Me.txtTempTE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtTempTE.Location = New System.Drawing.Point(7, 32)
    Me.txtTempTE.Name = "txtTempTE"
    Me.txtTempTE.Size = New System.Drawing.Size(26, 22)
    Me.txtTempTE.TabIndex = 99
    Me.txtTempTE.Text = "T:"
    Me.txtTempTE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'cmdIdealX2
    '
    Me.cmdIdealX2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdIdealX2.Image = CType(resources.GetObject("cmdIdealX2.Image"), System.Drawing.Image)
    Me.cmdIdealX2.Location = New System.Drawing.Point(190, 53)
    Me.cmdIdealX2.Name = "cmdIdealX2"
    Me.cmdIdealX2.Size = New System.Drawing.Size(34, 21)
    Me.cmdIdealX2.TabIndex = 98
    Me.cmdIdealX2.UseVisualStyleBackColor = False
    '
    'cmdIdealX
    '
    Me.cmdIdealX.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdIdealX.Image = CType(resources.GetObject("cmdIdealX.Image"), System.Drawing.Image)
    Me.cmdIdealX.Location = New System.Drawing.Point(165, 53)
    Me.cmdIdealX.Name = "cmdIdealX"
    Me.cmdIdealX.Size = New System.Drawing.Size(21, 21)
    Me.cmdIdealX.TabIndex = 97
    Me.cmdIdealX.UseVisualStyleBackColor = False
    '
    'txtIdealX
    '
    Me.txtIdealX.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtIdealX.Enabled = False
    Me.txtIdealX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtIdealX.Location = New System.Drawing.Point(39, 52)
    Me.txtIdealX.Name = "txtIdealX"
    Me.txtIdealX.Size = New System.Drawing.Size(126, 22)
    Me.txtIdealX.TabIndex = 96
    '
    'cmdIdealT2
    '
    Me.cmdIdealT2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdIdealT2.Image = CType(resources.GetObject("cmdIdealT2.Image"), System.Drawing.Image)
    Me.cmdIdealT2.Location = New System.Drawing.Point(190, 32)
    Me.cmdIdealT2.Name = "cmdIdealT2"
    Me.cmdIdealT2.Size = New System.Drawing.Size(34, 21)
    Me.cmdIdealT2.TabIndex = 94
    Me.cmdIdealT2.UseVisualStyleBackColor = False
    '
    'cmdIdealT
    '
    Me.cmdIdealT.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.cmdIdealT.Image = CType(resources.GetObject("cmdIdealT.Image"), System.Drawing.Image)
    Me.cmdIdealT.Location = New System.Drawing.Point(165, 32)
    Me.cmdIdealT.Name = "cmdIdealT"
    Me.cmdIdealT.Size = New System.Drawing.Size(21, 21)
    Me.cmdIdealT.TabIndex = 87
    Me.cmdIdealT.UseVisualStyleBackColor = False
    '
    'txtIdealT
    '
    Me.txtIdealT.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtIdealT.Enabled = False
    Me.txtIdealT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.txtIdealT.Location = New System.Drawing.Point(39, 31)
    Me.txtIdealT.Name = "txtIdealT"
    Me.txtIdealT.Size = New System.Drawing.Size(126, 22)
    Me.txtIdealT.TabIndex = 86
    '
    'frmTE
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(707, 358)
    Me.Controls.Add(Me.fraIdeal)
    Me.Controls.Add(Me.fraCalcul)
    Me.Controls.Add(Me.fraOutput)
    Me.Controls.Add(Me.fraInput)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Controls.Add(Me.txtDesc)
    Me.Controls.Add(Me.txtName)
    Me.Controls.Add(Me.lblDesc)
    Me.Controls.Add(Me.lblEquation)
    Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Margin = New System.Windows.Forms.Padding(4)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmTE"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "frmTE"
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    Me.fraInput.ResumeLayout(False)
    Me.fraInput.PerformLayout()
    Me.fraOutput.ResumeLayout(False)
    Me.fraOutput.PerformLayout()
    Me.fraCalcul.ResumeLayout(False)
    Me.fraCalcul.PerformLayout()
    Me.fraIdeal.ResumeLayout(False)
    Me.fraIdeal.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblEquation As System.Windows.Forms.Label
  Friend WithEvents lblDesc As System.Windows.Forms.Label
  Friend WithEvents txtName As System.Windows.Forms.TextBox
  Friend WithEvents txtDesc As System.Windows.Forms.TextBox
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
  Friend WithEvents fraInput As System.Windows.Forms.GroupBox
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents cboInput5 As System.Windows.Forms.ComboBox
  Friend WithEvents cboInput4 As System.Windows.Forms.ComboBox
  Friend WithEvents cboInput3 As System.Windows.Forms.ComboBox
  Friend WithEvents cboInput2 As System.Windows.Forms.ComboBox
  Friend WithEvents cboInput1 As System.Windows.Forms.ComboBox
  Friend WithEvents fraOutput As System.Windows.Forms.GroupBox
  Friend WithEvents cboOutput5 As System.Windows.Forms.ComboBox
  Friend WithEvents cboOutput4 As System.Windows.Forms.ComboBox
  Friend WithEvents cboOutput3 As System.Windows.Forms.ComboBox
  Friend WithEvents cboOutput2 As System.Windows.Forms.ComboBox
  Friend WithEvents cboOutput1 As System.Windows.Forms.ComboBox
  Friend WithEvents Label15 As System.Windows.Forms.Label
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents fraCalcul As System.Windows.Forms.GroupBox
  Friend WithEvents cmdEffic As System.Windows.Forms.Button
  Friend WithEvents txtEffic As System.Windows.Forms.TextBox
  Friend WithEvents cmdEffic2 As System.Windows.Forms.Button
  Friend WithEvents fraIdeal As System.Windows.Forms.GroupBox
  Friend WithEvents cmdIdealT2 As System.Windows.Forms.Button
  Friend WithEvents cmdIdealT As System.Windows.Forms.Button
  Friend WithEvents txtIdealT As System.Windows.Forms.TextBox
  Friend WithEvents cmdIdealX2 As System.Windows.Forms.Button
  Friend WithEvents cmdIdealX As System.Windows.Forms.Button
  Friend WithEvents txtIdealX As System.Windows.Forms.TextBox
  Friend WithEvents txtAuxTE As System.Windows.Forms.TextBox
  Friend WithEvents txtWetnTE As System.Windows.Forms.TextBox
  Friend WithEvents txtTempTE As System.Windows.Forms.TextBox
End Class
End Namespace
