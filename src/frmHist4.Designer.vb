Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHist4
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHist4))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblDate3 = New System.Windows.Forms.Label()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.cmdClosing23 = New System.Windows.Forms.ToolStripButton()
        Me.lblClosing23 = New System.Windows.Forms.Label()
        Me.lblClosing3 = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.cmdOpening23 = New System.Windows.Forms.ToolStripButton()
        Me.lblOpening23 = New System.Windows.Forms.Label()
        Me.lblOpening3 = New System.Windows.Forms.Label()
        Me.lstDates3 = New System.Windows.Forms.ListBox()
        Me.fraStatus3 = New System.Windows.Forms.GroupBox()
        Me.txtStatus3 = New System.Windows.Forms.TextBox()
        Me.chkStatus3 = New System.Windows.Forms.CheckBox()
        Me.fraVal3 = New System.Windows.Forms.GroupBox()
        Me.optVal32 = New System.Windows.Forms.RadioButton()
        Me.optVal31 = New System.Windows.Forms.RadioButton()
        Me.optVal30 = New System.Windows.Forms.RadioButton()
        Me.lblTitle3 = New System.Windows.Forms.Label()
        Me.lblQty3 = New System.Windows.Forms.Label()
        Me.lstQty3 = New System.Windows.Forms.ListBox()
        Me.lblComp3 = New System.Windows.Forms.Label()
        Me.lstComp3 = New System.Windows.Forms.ListBox()
        Me.optType0 = New System.Windows.Forms.RadioButton()
        Me.optType1 = New System.Windows.Forms.RadioButton()
        Me.optType12 = New System.Windows.Forms.RadioButton()
        Me.optType2 = New System.Windows.Forms.RadioButton()
        Me.optType3 = New System.Windows.Forms.RadioButton()
        Me.optType4 = New System.Windows.Forms.RadioButton()
        Me.optType5 = New System.Windows.Forms.RadioButton()
        Me.optType6 = New System.Windows.Forms.RadioButton()
        Me.optType7 = New System.Windows.Forms.RadioButton()
        Me.optType8 = New System.Windows.Forms.RadioButton()
        Me.optType9 = New System.Windows.Forms.RadioButton()
        Me.optType13 = New System.Windows.Forms.RadioButton()
        Me.optType10 = New System.Windows.Forms.RadioButton()
        Me.optType11 = New System.Windows.Forms.RadioButton()
        Me.optType14 = New System.Windows.Forms.RadioButton()
        Me.optType15 = New System.Windows.Forms.RadioButton()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.fraStatus3.SuspendLayout()
        Me.fraVal3.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.Separator105, Me.cmdHelp, Me.ToolStripSeparator1, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(620, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(82, 406)
        Me.ToolStrip1.TabIndex = 109
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 50)
        Me.cmdOK.Text = "Start"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(80, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(80, 50)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(80, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 50)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(80, 6)
        '
        'lblDate3
        '
        Me.lblDate3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblDate3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDate3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDate3.Location = New System.Drawing.Point(331, 30)
        Me.lblDate3.Name = "lblDate3"
        Me.lblDate3.Size = New System.Drawing.Size(138, 21)
        Me.lblDate3.TabIndex = 215
        Me.lblDate3.Text = "Period (Beginning)"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdClosing23})
        Me.ToolStrip3.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip3.Location = New System.Drawing.Point(577, 110)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(24, 20)
        Me.ToolStrip3.TabIndex = 214
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'cmdClosing23
        '
        Me.cmdClosing23.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdClosing23.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdClosing23.Image = CType(resources.GetObject("cmdClosing23.Image"), System.Drawing.Image)
        Me.cmdClosing23.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdClosing23.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClosing23.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClosing23.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdClosing23.Name = "cmdClosing23"
        Me.cmdClosing23.Size = New System.Drawing.Size(23, 20)
        Me.cmdClosing23.Text = "ToolStripButton2"
        '
        'lblClosing23
        '
        Me.lblClosing23.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblClosing23.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblClosing23.Location = New System.Drawing.Point(475, 109)
        Me.lblClosing23.Name = "lblClosing23"
        Me.lblClosing23.Size = New System.Drawing.Size(125, 22)
        Me.lblClosing23.TabIndex = 213
        Me.lblClosing23.Text = "dd.mm.yyyy"
        '
        'lblClosing3
        '
        Me.lblClosing3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblClosing3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblClosing3.Location = New System.Drawing.Point(475, 88)
        Me.lblClosing3.Name = "lblClosing3"
        Me.lblClosing3.Size = New System.Drawing.Size(125, 21)
        Me.lblClosing3.TabIndex = 212
        Me.lblClosing3.Text = "Date"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOpening23})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip2.Location = New System.Drawing.Point(576, 52)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(24, 20)
        Me.ToolStrip2.TabIndex = 211
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'cmdOpening23
        '
        Me.cmdOpening23.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOpening23.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOpening23.Image = CType(resources.GetObject("cmdOpening23.Image"), System.Drawing.Image)
        Me.cmdOpening23.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdOpening23.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOpening23.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpening23.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdOpening23.Name = "cmdOpening23"
        Me.cmdOpening23.Size = New System.Drawing.Size(23, 20)
        Me.cmdOpening23.Text = "ToolStripButton2"
        '
        'lblOpening23
        '
        Me.lblOpening23.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblOpening23.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblOpening23.Location = New System.Drawing.Point(475, 51)
        Me.lblOpening23.Name = "lblOpening23"
        Me.lblOpening23.Size = New System.Drawing.Size(125, 22)
        Me.lblOpening23.TabIndex = 210
        Me.lblOpening23.Text = "dd.mm.yyyy"
        '
        'lblOpening3
        '
        Me.lblOpening3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblOpening3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblOpening3.Location = New System.Drawing.Point(475, 30)
        Me.lblOpening3.Name = "lblOpening3"
        Me.lblOpening3.Size = New System.Drawing.Size(125, 21)
        Me.lblOpening3.TabIndex = 209
        Me.lblOpening3.Text = "Since"
        '
        'lstDates3
        '
        Me.lstDates3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstDates3.FormattingEnabled = True
        Me.lstDates3.ItemHeight = 16
        Me.lstDates3.Location = New System.Drawing.Point(331, 49)
        Me.lstDates3.Name = "lstDates3"
        Me.lstDates3.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDates3.Size = New System.Drawing.Size(138, 340)
        Me.lstDates3.TabIndex = 208
        '
        'fraStatus3
        '
        Me.fraStatus3.Controls.Add(Me.txtStatus3)
        Me.fraStatus3.Controls.Add(Me.chkStatus3)
        Me.fraStatus3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraStatus3.Location = New System.Drawing.Point(475, 168)
        Me.fraStatus3.Name = "fraStatus3"
        Me.fraStatus3.Size = New System.Drawing.Size(126, 73)
        Me.fraStatus3.TabIndex = 207
        Me.fraStatus3.TabStop = False
        Me.fraStatus3.Text = "Qmin/Qcrit"
        '
        'txtStatus3
        '
        Me.txtStatus3.Location = New System.Drawing.Point(58, 33)
        Me.txtStatus3.Name = "txtStatus3"
        Me.txtStatus3.Size = New System.Drawing.Size(62, 22)
        Me.txtStatus3.TabIndex = 1
        '
        'chkStatus3
        '
        Me.chkStatus3.AutoSize = True
        Me.chkStatus3.Location = New System.Drawing.Point(10, 32)
        Me.chkStatus3.Name = "chkStatus3"
        Me.chkStatus3.Size = New System.Drawing.Size(41, 20)
        Me.chkStatus3.TabIndex = 0
        Me.chkStatus3.Text = "<="
        Me.chkStatus3.UseVisualStyleBackColor = True
        '
        'fraVal3
        '
        Me.fraVal3.Controls.Add(Me.optVal32)
        Me.fraVal3.Controls.Add(Me.optVal31)
        Me.fraVal3.Controls.Add(Me.optVal30)
        Me.fraVal3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraVal3.Location = New System.Drawing.Point(475, 303)
        Me.fraVal3.Name = "fraVal3"
        Me.fraVal3.Size = New System.Drawing.Size(126, 85)
        Me.fraVal3.TabIndex = 217
        Me.fraVal3.TabStop = False
        Me.fraVal3.Text = "Sort of values"
        '
        'optVal32
        '
        Me.optVal32.AutoSize = True
        Me.optVal32.Location = New System.Drawing.Point(13, 61)
        Me.optVal32.Name = "optVal32"
        Me.optVal32.Size = New System.Drawing.Size(53, 20)
        Me.optVal32.TabIndex = 2
        Me.optVal32.TabStop = True
        Me.optVal32.Text = "Both"
        Me.optVal32.UseVisualStyleBackColor = True
        '
        'optVal31
        '
        Me.optVal31.AutoSize = True
        Me.optVal31.Location = New System.Drawing.Point(13, 42)
        Me.optVal31.Name = "optVal31"
        Me.optVal31.Size = New System.Drawing.Size(90, 20)
        Me.optVal31.TabIndex = 1
        Me.optVal31.TabStop = True
        Me.optVal31.Text = "Calculated"
        Me.optVal31.UseVisualStyleBackColor = True
        '
        'optVal30
        '
        Me.optVal30.AutoSize = True
        Me.optVal30.Location = New System.Drawing.Point(13, 23)
        Me.optVal30.Name = "optVal30"
        Me.optVal30.Size = New System.Drawing.Size(87, 20)
        Me.optVal30.TabIndex = 0
        Me.optVal30.TabStop = True
        Me.optVal30.Text = "Measured"
        Me.optVal30.UseVisualStyleBackColor = True
        '
        'lblTitle3
        '
        Me.lblTitle3.AutoSize = True
        Me.lblTitle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle3.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle3.Location = New System.Drawing.Point(7, 6)
        Me.lblTitle3.Name = "lblTitle3"
        Me.lblTitle3.Size = New System.Drawing.Size(151, 16)
        Me.lblTitle3.TabIndex = 216
        Me.lblTitle3.Text = "Select data for chart:"
        '
        'lblQty3
        '
        Me.lblQty3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblQty3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblQty3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty3.Location = New System.Drawing.Point(177, 30)
        Me.lblQty3.Name = "lblQty3"
        Me.lblQty3.Size = New System.Drawing.Size(148, 21)
        Me.lblQty3.TabIndex = 219
        Me.lblQty3.Text = "Variable"
        '
        'lstQty3
        '
        Me.lstQty3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstQty3.FormattingEnabled = True
        Me.lstQty3.ItemHeight = 16
        Me.lstQty3.Location = New System.Drawing.Point(177, 49)
        Me.lstQty3.Name = "lstQty3"
        Me.lstQty3.Size = New System.Drawing.Size(148, 212)
        Me.lstQty3.TabIndex = 218
        '
        'lblComp3
        '
        Me.lblComp3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblComp3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblComp3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblComp3.Location = New System.Drawing.Point(177, 272)
        Me.lblComp3.Name = "lblComp3"
        Me.lblComp3.Size = New System.Drawing.Size(148, 21)
        Me.lblComp3.TabIndex = 221
        Me.lblComp3.Text = "Component"
        '
        'lstComp3
        '
        Me.lstComp3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstComp3.FormattingEnabled = True
        Me.lstComp3.ItemHeight = 16
        Me.lstComp3.Location = New System.Drawing.Point(177, 291)
        Me.lstComp3.Name = "lstComp3"
        Me.lstComp3.Size = New System.Drawing.Size(148, 100)
        Me.lstComp3.TabIndex = 220
        '
        'optType0
        '
        Me.optType0.AutoSize = True
        Me.optType0.Location = New System.Drawing.Point(10, 29)
        Me.optType0.Name = "optType0"
        Me.optType0.Size = New System.Drawing.Size(77, 20)
        Me.optType0.TabIndex = 222
        Me.optType0.TabStop = True
        Me.optType0.Text = "Flowrate"
        Me.optType0.UseVisualStyleBackColor = True
        '
        'optType1
        '
        Me.optType1.AutoSize = True
        Me.optType1.Location = New System.Drawing.Point(10, 51)
        Me.optType1.Name = "optType1"
        Me.optType1.Size = New System.Drawing.Size(108, 20)
        Me.optType1.TabIndex = 223
        Me.optType1.TabStop = True
        Me.optType1.Text = "Concentration"
        Me.optType1.UseVisualStyleBackColor = True
        '
        'optType12
        '
        Me.optType12.AutoSize = True
        Me.optType12.Location = New System.Drawing.Point(10, 73)
        Me.optType12.Name = "optType12"
        Me.optType12.Size = New System.Drawing.Size(60, 20)
        Me.optType12.TabIndex = 224
        Me.optType12.TabStop = True
        Me.optType12.Text = "Stock"
        Me.optType12.UseVisualStyleBackColor = True
        '
        'optType2
        '
        Me.optType2.AutoSize = True
        Me.optType2.Location = New System.Drawing.Point(10, 95)
        Me.optType2.Name = "optType2"
        Me.optType2.Size = New System.Drawing.Size(95, 20)
        Me.optType2.TabIndex = 225
        Me.optType2.TabStop = True
        Me.optType2.Text = "Energy flow"
        Me.optType2.UseVisualStyleBackColor = True
        '
        'optType3
        '
        Me.optType3.AutoSize = True
        Me.optType3.Location = New System.Drawing.Point(10, 118)
        Me.optType3.Name = "optType3"
        Me.optType3.Size = New System.Drawing.Size(104, 20)
        Me.optType3.TabIndex = 226
        Me.optType3.TabStop = True
        Me.optType3.Text = "Temperature"
        Me.optType3.UseVisualStyleBackColor = True
        '
        'optType4
        '
        Me.optType4.AutoSize = True
        Me.optType4.Location = New System.Drawing.Point(10, 141)
        Me.optType4.Name = "optType4"
        Me.optType4.Size = New System.Drawing.Size(80, 20)
        Me.optType4.TabIndex = 227
        Me.optType4.TabStop = True
        Me.optType4.Text = "Pressure"
        Me.optType4.UseVisualStyleBackColor = True
        '
        'optType5
        '
        Me.optType5.AutoSize = True
        Me.optType5.Location = New System.Drawing.Point(10, 164)
        Me.optType5.Name = "optType5"
        Me.optType5.Size = New System.Drawing.Size(79, 20)
        Me.optType5.TabIndex = 228
        Me.optType5.TabStop = True
        Me.optType5.Text = "Wetness"
        Me.optType5.UseVisualStyleBackColor = True
        '
        'optType6
        '
        Me.optType6.AutoSize = True
        Me.optType6.Location = New System.Drawing.Point(10, 187)
        Me.optType6.Name = "optType6"
        Me.optType6.Size = New System.Drawing.Size(95, 20)
        Me.optType6.TabIndex = 229
        Me.optType6.TabStop = True
        Me.optType6.Text = "Roughness"
        Me.optType6.UseVisualStyleBackColor = True
        '
        'optType7
        '
        Me.optType7.AutoSize = True
        Me.optType7.Location = New System.Drawing.Point(10, 209)
        Me.optType7.Name = "optType7"
        Me.optType7.Size = New System.Drawing.Size(76, 20)
        Me.optType7.TabIndex = 230
        Me.optType7.TabStop = True
        Me.optType7.Text = "Auxiliary"
        Me.optType7.UseVisualStyleBackColor = True
        '
        'optType8
        '
        Me.optType8.AutoSize = True
        Me.optType8.Location = New System.Drawing.Point(10, 231)
        Me.optType8.Name = "optType8"
        Me.optType8.Size = New System.Drawing.Size(80, 20)
        Me.optType8.TabIndex = 231
        Me.optType8.TabStop = True
        Me.optType8.Text = "HT coeff."
        Me.optType8.UseVisualStyleBackColor = True
        '
        'optType9
        '
        Me.optType9.AutoSize = True
        Me.optType9.Location = New System.Drawing.Point(10, 253)
        Me.optType9.Name = "optType9"
        Me.optType9.Size = New System.Drawing.Size(83, 20)
        Me.optType9.TabIndex = 232
        Me.optType9.TabStop = True
        Me.optType9.Text = "Heat duty"
        Me.optType9.UseVisualStyleBackColor = True
        '
        'optType13
        '
        Me.optType13.AutoSize = True
        Me.optType13.Location = New System.Drawing.Point(10, 276)
        Me.optType13.Name = "optType13"
        Me.optType13.Size = New System.Drawing.Size(118, 20)
        Me.optType13.TabIndex = 233
        Me.optType13.TabStop = True
        Me.optType13.Text = "Reaction extent"
        Me.optType13.UseVisualStyleBackColor = True
        '
        'optType10
        '
        Me.optType10.AutoSize = True
        Me.optType10.Location = New System.Drawing.Point(10, 298)
        Me.optType10.Name = "optType10"
        Me.optType10.Size = New System.Drawing.Size(63, 20)
        Me.optType10.TabIndex = 234
        Me.optType10.TabStop = True
        Me.optType10.Text = "Status"
        Me.optType10.UseVisualStyleBackColor = True
        '
        'optType11
        '
        Me.optType11.AutoSize = True
        Me.optType11.Location = New System.Drawing.Point(10, 321)
        Me.optType11.Name = "optType11"
        Me.optType11.Size = New System.Drawing.Size(115, 20)
        Me.optType11.TabIndex = 235
        Me.optType11.TabStop = True
        Me.optType11.Text = "Variable group"
        Me.optType11.UseVisualStyleBackColor = True
        '
        'optType14
        '
        Me.optType14.AutoSize = True
        Me.optType14.Location = New System.Drawing.Point(10, 344)
        Me.optType14.Name = "optType14"
        Me.optType14.Size = New System.Drawing.Size(125, 20)
        Me.optType14.TabIndex = 236
        Me.optType14.TabStop = True
        Me.optType14.Text = "Mass imbalance"
        Me.optType14.UseVisualStyleBackColor = True
        '
        'optType15
        '
        Me.optType15.AutoSize = True
        Me.optType15.Location = New System.Drawing.Point(10, 370)
        Me.optType15.Name = "optType15"
        Me.optType15.Size = New System.Drawing.Size(98, 20)
        Me.optType15.TabIndex = 237
        Me.optType15.TabStop = True
        Me.optType15.Text = "Macro node"
        Me.optType15.UseVisualStyleBackColor = True
        '
        'frmHist4
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(700, 404)
        Me.Controls.Add(Me.optType15)
        Me.Controls.Add(Me.optType14)
        Me.Controls.Add(Me.optType11)
        Me.Controls.Add(Me.optType10)
        Me.Controls.Add(Me.optType13)
        Me.Controls.Add(Me.optType9)
        Me.Controls.Add(Me.optType8)
        Me.Controls.Add(Me.optType7)
        Me.Controls.Add(Me.optType6)
        Me.Controls.Add(Me.optType5)
        Me.Controls.Add(Me.optType4)
        Me.Controls.Add(Me.optType3)
        Me.Controls.Add(Me.optType2)
        Me.Controls.Add(Me.optType12)
        Me.Controls.Add(Me.optType1)
        Me.Controls.Add(Me.optType0)
        Me.Controls.Add(Me.lblComp3)
        Me.Controls.Add(Me.lstComp3)
        Me.Controls.Add(Me.lblQty3)
        Me.Controls.Add(Me.lstQty3)
        Me.Controls.Add(Me.fraVal3)
        Me.Controls.Add(Me.lblTitle3)
        Me.Controls.Add(Me.lblDate3)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Controls.Add(Me.lblClosing23)
        Me.Controls.Add(Me.lblClosing3)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.lblOpening23)
        Me.Controls.Add(Me.lblOpening3)
        Me.Controls.Add(Me.lstDates3)
        Me.Controls.Add(Me.fraStatus3)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmHist4"
        Me.ShowInTaskbar = False
        Me.Text = "frmHist4"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.fraStatus3.ResumeLayout(False)
        Me.fraStatus3.PerformLayout()
        Me.fraVal3.ResumeLayout(False)
        Me.fraVal3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblDate3 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdClosing23 As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblClosing23 As System.Windows.Forms.Label
    Friend WithEvents lblClosing3 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOpening23 As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblOpening23 As System.Windows.Forms.Label
    Friend WithEvents lblOpening3 As System.Windows.Forms.Label
    Friend WithEvents lstDates3 As System.Windows.Forms.ListBox
    Friend WithEvents fraStatus3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtStatus3 As System.Windows.Forms.TextBox
    Friend WithEvents chkStatus3 As System.Windows.Forms.CheckBox
    Friend WithEvents fraVal3 As System.Windows.Forms.GroupBox
    Friend WithEvents optVal32 As System.Windows.Forms.RadioButton
    Friend WithEvents optVal31 As System.Windows.Forms.RadioButton
    Friend WithEvents optVal30 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTitle3 As System.Windows.Forms.Label
    Friend WithEvents lblQty3 As System.Windows.Forms.Label
    Friend WithEvents lstQty3 As System.Windows.Forms.ListBox
    Friend WithEvents lblComp3 As System.Windows.Forms.Label
    Friend WithEvents lstComp3 As System.Windows.Forms.ListBox
    Friend WithEvents optType0 As System.Windows.Forms.RadioButton
    Friend WithEvents optType1 As System.Windows.Forms.RadioButton
    Friend WithEvents optType12 As System.Windows.Forms.RadioButton
    Friend WithEvents optType2 As System.Windows.Forms.RadioButton
    Friend WithEvents optType3 As System.Windows.Forms.RadioButton
    Friend WithEvents optType4 As System.Windows.Forms.RadioButton
    Friend WithEvents optType5 As System.Windows.Forms.RadioButton
    Friend WithEvents optType6 As System.Windows.Forms.RadioButton
    Friend WithEvents optType7 As System.Windows.Forms.RadioButton
    Friend WithEvents optType8 As System.Windows.Forms.RadioButton
    Friend WithEvents optType9 As System.Windows.Forms.RadioButton
    Friend WithEvents optType13 As System.Windows.Forms.RadioButton
    Friend WithEvents optType10 As System.Windows.Forms.RadioButton
    Friend WithEvents optType11 As System.Windows.Forms.RadioButton
    Friend WithEvents optType14 As System.Windows.Forms.RadioButton
    Friend WithEvents optType15 As System.Windows.Forms.RadioButton
End Class
End Namespace
