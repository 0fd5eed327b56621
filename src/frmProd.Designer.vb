Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProd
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProd))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.lblOK = New System.Windows.Forms.ToolStripLabel
        Me.cmdOK = New System.Windows.Forms.ToolStripButton
        Me.sepExcel = New System.Windows.Forms.ToolStripSeparator
        Me.lblExcel = New System.Windows.Forms.ToolStripLabel
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton
        Me.sepEnd = New System.Windows.Forms.ToolStripSeparator
        Me.Option10 = New System.Windows.Forms.RadioButton
        Me.Option11 = New System.Windows.Forms.RadioButton
        Me.Option12 = New System.Windows.Forms.RadioButton
        Me.Option13 = New System.Windows.Forms.RadioButton
        Me.Frame10 = New System.Windows.Forms.GroupBox
        Me.Text17 = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Text16 = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Text15 = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Text14 = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Text13 = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Text12 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Text11 = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Text10 = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Frame11 = New System.Windows.Forms.GroupBox
        Me.Text117 = New System.Windows.Forms.TextBox
        Me.Label117 = New System.Windows.Forms.Label
        Me.Text116 = New System.Windows.Forms.TextBox
        Me.Label116 = New System.Windows.Forms.Label
        Me.Text115 = New System.Windows.Forms.TextBox
        Me.Label115 = New System.Windows.Forms.Label
        Me.Text114 = New System.Windows.Forms.TextBox
        Me.Label114 = New System.Windows.Forms.Label
        Me.Text113 = New System.Windows.Forms.TextBox
        Me.Label113 = New System.Windows.Forms.Label
        Me.Text112 = New System.Windows.Forms.TextBox
        Me.Label112 = New System.Windows.Forms.Label
        Me.Text111 = New System.Windows.Forms.TextBox
        Me.Label111 = New System.Windows.Forms.Label
        Me.Text110 = New System.Windows.Forms.TextBox
        Me.Label110 = New System.Windows.Forms.Label
        Me.Frame12 = New System.Windows.Forms.GroupBox
        Me.Text127 = New System.Windows.Forms.TextBox
        Me.Label127 = New System.Windows.Forms.Label
        Me.Text126 = New System.Windows.Forms.TextBox
        Me.Label126 = New System.Windows.Forms.Label
        Me.Text125 = New System.Windows.Forms.TextBox
        Me.Label125 = New System.Windows.Forms.Label
        Me.Text124 = New System.Windows.Forms.TextBox
        Me.Label124 = New System.Windows.Forms.Label
        Me.Text123 = New System.Windows.Forms.TextBox
        Me.Label123 = New System.Windows.Forms.Label
        Me.Text122 = New System.Windows.Forms.TextBox
        Me.Label122 = New System.Windows.Forms.Label
        Me.Text121 = New System.Windows.Forms.TextBox
        Me.Label121 = New System.Windows.Forms.Label
        Me.Text120 = New System.Windows.Forms.TextBox
        Me.Label120 = New System.Windows.Forms.Label
        Me.Frame13 = New System.Windows.Forms.GroupBox
        Me.Text137 = New System.Windows.Forms.TextBox
        Me.Label137 = New System.Windows.Forms.Label
        Me.Text136 = New System.Windows.Forms.TextBox
        Me.Label136 = New System.Windows.Forms.Label
        Me.Text135 = New System.Windows.Forms.TextBox
        Me.Label135 = New System.Windows.Forms.Label
        Me.Text134 = New System.Windows.Forms.TextBox
        Me.Label134 = New System.Windows.Forms.Label
        Me.Text133 = New System.Windows.Forms.TextBox
        Me.Label133 = New System.Windows.Forms.Label
        Me.Text132 = New System.Windows.Forms.TextBox
        Me.Label132 = New System.Windows.Forms.Label
        Me.Text131 = New System.Windows.Forms.TextBox
        Me.Label131 = New System.Windows.Forms.Label
        Me.Text130 = New System.Windows.Forms.TextBox
        Me.Label130 = New System.Windows.Forms.Label
        Me.ToolStrip1.SuspendLayout()
        Me.Frame10.SuspendLayout()
        Me.Frame11.SuspendLayout()
        Me.Frame12.SuspendLayout()
        Me.Frame13.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.sepExcel, Me.lblExcel, Me.cmdExcel, Me.sepHelp, Me.lblHelp, Me.cmdHelp, Me.sepCancel, Me.lblCancel, Me.cmdCancel, Me.sepEnd})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(635, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(66, 405)
        Me.ToolStrip1.TabIndex = 87
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(64, 14)
        Me.lblOK.Text = "OK"
        Me.lblOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cmdOK
        '
        Me.cmdOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 36)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(64, 6)
        '
        'lblExcel
        '
        Me.lblExcel.Name = "lblExcel"
        Me.lblExcel.Size = New System.Drawing.Size(64, 14)
        Me.lblExcel.Text = "Excel"
        '
        'cmdExcel
        '
        Me.cmdExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(64, 36)
        Me.cmdExcel.Text = "Excel"
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(64, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(64, 14)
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
        Me.cmdHelp.Size = New System.Drawing.Size(64, 36)
        Me.cmdHelp.Text = "Print table of users"
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(64, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(64, 14)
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
        Me.cmdCancel.Size = New System.Drawing.Size(64, 36)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'sepEnd
        '
        Me.sepEnd.Name = "sepEnd"
        Me.sepEnd.Size = New System.Drawing.Size(64, 6)
        '
        'Option10
        '
        Me.Option10.AutoSize = True
        Me.Option10.Location = New System.Drawing.Point(7, 1)
        Me.Option10.Name = "Option10"
        Me.Option10.Size = New System.Drawing.Size(120, 21)
        Me.Option10.TabIndex = 88
        Me.Option10.TabStop = True
        Me.Option10.Text = "Entrance block"
        Me.Option10.UseVisualStyleBackColor = True
        '
        'Option11
        '
        Me.Option11.AutoSize = True
        Me.Option11.Location = New System.Drawing.Point(166, 1)
        Me.Option11.Name = "Option11"
        Me.Option11.Size = New System.Drawing.Size(131, 21)
        Me.Option11.TabIndex = 89
        Me.Option11.TabStop = True
        Me.Option11.Text = "Production block"
        Me.Option11.UseVisualStyleBackColor = True
        '
        'Option12
        '
        Me.Option12.AutoSize = True
        Me.Option12.Location = New System.Drawing.Point(328, 1)
        Me.Option12.Name = "Option12"
        Me.Option12.Size = New System.Drawing.Size(141, 21)
        Me.Option12.TabIndex = 90
        Me.Option12.TabStop = True
        Me.Option12.Text = "Intermediary block"
        Me.Option12.UseVisualStyleBackColor = True
        '
        'Option13
        '
        Me.Option13.AutoSize = True
        Me.Option13.Location = New System.Drawing.Point(484, 1)
        Me.Option13.Name = "Option13"
        Me.Option13.Size = New System.Drawing.Size(106, 21)
        Me.Option13.TabIndex = 91
        Me.Option13.TabStop = True
        Me.Option13.Text = "Output block"
        Me.Option13.UseVisualStyleBackColor = True
        '
        'Frame10
        '
        Me.Frame10.BackColor = System.Drawing.SystemColors.Info
        Me.Frame10.Controls.Add(Me.Text17)
        Me.Frame10.Controls.Add(Me.Label17)
        Me.Frame10.Controls.Add(Me.Text16)
        Me.Frame10.Controls.Add(Me.Label16)
        Me.Frame10.Controls.Add(Me.Text15)
        Me.Frame10.Controls.Add(Me.Label15)
        Me.Frame10.Controls.Add(Me.Text14)
        Me.Frame10.Controls.Add(Me.Label14)
        Me.Frame10.Controls.Add(Me.Text13)
        Me.Frame10.Controls.Add(Me.Label13)
        Me.Frame10.Controls.Add(Me.Text12)
        Me.Frame10.Controls.Add(Me.Label12)
        Me.Frame10.Controls.Add(Me.Text11)
        Me.Frame10.Controls.Add(Me.Label11)
        Me.Frame10.Controls.Add(Me.Text10)
        Me.Frame10.Controls.Add(Me.Label10)
        Me.Frame10.Location = New System.Drawing.Point(1, 28)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.Size = New System.Drawing.Size(153, 369)
        Me.Frame10.TabIndex = 92
        Me.Frame10.TabStop = False
        '
        'Text17
        '
        Me.Text17.Location = New System.Drawing.Point(6, 336)
        Me.Text17.Name = "Text17"
        Me.Text17.Size = New System.Drawing.Size(138, 23)
        Me.Text17.TabIndex = 109
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 316)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(46, 17)
        Me.Label17.TabIndex = 108
        Me.Label17.Text = "Origin"
        '
        'Text16
        '
        Me.Text16.Location = New System.Drawing.Point(6, 293)
        Me.Text16.Name = "Text16"
        Me.Text16.Size = New System.Drawing.Size(138, 23)
        Me.Text16.TabIndex = 107
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 273)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(60, 17)
        Me.Label16.TabIndex = 106
        Me.Label16.Text = "Supplier"
        '
        'Text15
        '
        Me.Text15.Location = New System.Drawing.Point(6, 248)
        Me.Text15.Name = "Text15"
        Me.Text15.Size = New System.Drawing.Size(138, 23)
        Me.Text15.TabIndex = 105
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(4, 228)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(96, 17)
        Me.Label15.TabIndex = 104
        Me.Label15.Text = "Product name"
        '
        'Text14
        '
        Me.Text14.Location = New System.Drawing.Point(6, 207)
        Me.Text14.Name = "Text14"
        Me.Text14.Size = New System.Drawing.Size(138, 23)
        Me.Text14.TabIndex = 103
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 187)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(53, 17)
        Me.Label14.TabIndex = 102
        Me.Label14.Text = "No use"
        '
        'Text13
        '
        Me.Text13.Location = New System.Drawing.Point(6, 161)
        Me.Text13.Name = "Text13"
        Me.Text13.Size = New System.Drawing.Size(138, 23)
        Me.Text13.TabIndex = 101
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(4, 141)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(53, 17)
        Me.Label13.TabIndex = 100
        Me.Label13.Text = "No use"
        '
        'Text12
        '
        Me.Text12.Location = New System.Drawing.Point(6, 115)
        Me.Text12.Name = "Text12"
        Me.Text12.Size = New System.Drawing.Size(138, 23)
        Me.Text12.TabIndex = 99
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(3, 95)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(53, 17)
        Me.Label12.TabIndex = 98
        Me.Label12.Text = "No use"
        '
        'Text11
        '
        Me.Text11.Location = New System.Drawing.Point(6, 76)
        Me.Text11.Name = "Text11"
        Me.Text11.Size = New System.Drawing.Size(138, 23)
        Me.Text11.TabIndex = 97
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(4, 56)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(123, 17)
        Me.Label11.TabIndex = 96
        Me.Label11.Text = "Calculated volume"
        '
        'Text10
        '
        Me.Text10.Location = New System.Drawing.Point(6, 30)
        Me.Text10.Name = "Text10"
        Me.Text10.Size = New System.Drawing.Size(138, 23)
        Me.Text10.TabIndex = 95
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 10)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(115, 17)
        Me.Label10.TabIndex = 94
        Me.Label10.Text = "Expected volume"
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Info
        Me.Frame11.Controls.Add(Me.Text117)
        Me.Frame11.Controls.Add(Me.Label117)
        Me.Frame11.Controls.Add(Me.Text116)
        Me.Frame11.Controls.Add(Me.Label116)
        Me.Frame11.Controls.Add(Me.Text115)
        Me.Frame11.Controls.Add(Me.Label115)
        Me.Frame11.Controls.Add(Me.Text114)
        Me.Frame11.Controls.Add(Me.Label114)
        Me.Frame11.Controls.Add(Me.Text113)
        Me.Frame11.Controls.Add(Me.Label113)
        Me.Frame11.Controls.Add(Me.Text112)
        Me.Frame11.Controls.Add(Me.Label112)
        Me.Frame11.Controls.Add(Me.Text111)
        Me.Frame11.Controls.Add(Me.Label111)
        Me.Frame11.Controls.Add(Me.Text110)
        Me.Frame11.Controls.Add(Me.Label110)
        Me.Frame11.Location = New System.Drawing.Point(160, 28)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.Size = New System.Drawing.Size(153, 369)
        Me.Frame11.TabIndex = 93
        Me.Frame11.TabStop = False
        '
        'Text117
        '
        Me.Text117.Location = New System.Drawing.Point(6, 336)
        Me.Text117.Name = "Text117"
        Me.Text117.Size = New System.Drawing.Size(138, 23)
        Me.Text117.TabIndex = 109
        '
        'Label117
        '
        Me.Label117.AutoSize = True
        Me.Label117.Location = New System.Drawing.Point(6, 316)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(53, 17)
        Me.Label117.TabIndex = 108
        Me.Label117.Text = "No use"
        '
        'Text116
        '
        Me.Text116.Location = New System.Drawing.Point(6, 293)
        Me.Text116.Name = "Text116"
        Me.Text116.Size = New System.Drawing.Size(138, 23)
        Me.Text116.TabIndex = 107
        '
        'Label116
        '
        Me.Label116.AutoSize = True
        Me.Label116.Location = New System.Drawing.Point(6, 273)
        Me.Label116.Name = "Label116"
        Me.Label116.Size = New System.Drawing.Size(84, 17)
        Me.Label116.TabIndex = 106
        Me.Label116.Text = "City location"
        '
        'Text115
        '
        Me.Text115.Location = New System.Drawing.Point(6, 248)
        Me.Text115.Name = "Text115"
        Me.Text115.Size = New System.Drawing.Size(138, 23)
        Me.Text115.TabIndex = 105
        '
        'Label115
        '
        Me.Label115.AutoSize = True
        Me.Label115.Location = New System.Drawing.Point(4, 228)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(96, 17)
        Me.Label115.TabIndex = 104
        Me.Label115.Text = "Product name"
        '
        'Text114
        '
        Me.Text114.Location = New System.Drawing.Point(6, 207)
        Me.Text114.Name = "Text114"
        Me.Text114.Size = New System.Drawing.Size(138, 23)
        Me.Text114.TabIndex = 103
        '
        'Label114
        '
        Me.Label114.AutoSize = True
        Me.Label114.Location = New System.Drawing.Point(6, 187)
        Me.Label114.Name = "Label114"
        Me.Label114.Size = New System.Drawing.Size(126, 17)
        Me.Label114.TabIndex = 102
        Me.Label114.Text = "Non-used capacity"
        '
        'Text113
        '
        Me.Text113.Location = New System.Drawing.Point(6, 161)
        Me.Text113.Name = "Text113"
        Me.Text113.Size = New System.Drawing.Size(138, 23)
        Me.Text113.TabIndex = 101
        '
        'Label113
        '
        Me.Label113.AutoSize = True
        Me.Label113.Location = New System.Drawing.Point(4, 141)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(111, 17)
        Me.Label113.TabIndex = 100
        Me.Label113.Text = "Operational rate"
        '
        'Text112
        '
        Me.Text112.Location = New System.Drawing.Point(6, 115)
        Me.Text112.Name = "Text112"
        Me.Text112.Size = New System.Drawing.Size(138, 23)
        Me.Text112.TabIndex = 99
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(3, 95)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(37, 17)
        Me.Label112.TabIndex = 98
        Me.Label112.Text = "OEE"
        '
        'Text111
        '
        Me.Text111.Location = New System.Drawing.Point(6, 76)
        Me.Text111.Name = "Text111"
        Me.Text111.Size = New System.Drawing.Size(138, 23)
        Me.Text111.TabIndex = 97
        '
        'Label111
        '
        Me.Label111.AutoSize = True
        Me.Label111.Location = New System.Drawing.Point(4, 56)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(138, 17)
        Me.Label111.TabIndex = 96
        Me.Label111.Text = "Operational capacity"
        '
        'Text110
        '
        Me.Text110.Location = New System.Drawing.Point(6, 30)
        Me.Text110.Name = "Text110"
        Me.Text110.Size = New System.Drawing.Size(138, 23)
        Me.Text110.TabIndex = 95
        '
        'Label110
        '
        Me.Label110.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(6, 10)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(136, 17)
        Me.Label110.TabIndex = 94
        Me.Label110.Text = "Name plate capacity"
        '
        'Frame12
        '
        Me.Frame12.BackColor = System.Drawing.SystemColors.Info
        Me.Frame12.Controls.Add(Me.Text127)
        Me.Frame12.Controls.Add(Me.Label127)
        Me.Frame12.Controls.Add(Me.Text126)
        Me.Frame12.Controls.Add(Me.Label126)
        Me.Frame12.Controls.Add(Me.Text125)
        Me.Frame12.Controls.Add(Me.Label125)
        Me.Frame12.Controls.Add(Me.Text124)
        Me.Frame12.Controls.Add(Me.Label124)
        Me.Frame12.Controls.Add(Me.Text123)
        Me.Frame12.Controls.Add(Me.Label123)
        Me.Frame12.Controls.Add(Me.Text122)
        Me.Frame12.Controls.Add(Me.Label122)
        Me.Frame12.Controls.Add(Me.Text121)
        Me.Frame12.Controls.Add(Me.Label121)
        Me.Frame12.Controls.Add(Me.Text120)
        Me.Frame12.Controls.Add(Me.Label120)
        Me.Frame12.Location = New System.Drawing.Point(319, 28)
        Me.Frame12.Name = "Frame12"
        Me.Frame12.Size = New System.Drawing.Size(153, 369)
        Me.Frame12.TabIndex = 94
        Me.Frame12.TabStop = False
        '
        'Text127
        '
        Me.Text127.Location = New System.Drawing.Point(6, 336)
        Me.Text127.Name = "Text127"
        Me.Text127.Size = New System.Drawing.Size(138, 23)
        Me.Text127.TabIndex = 109
        '
        'Label127
        '
        Me.Label127.AutoSize = True
        Me.Label127.Location = New System.Drawing.Point(6, 316)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(53, 17)
        Me.Label127.TabIndex = 108
        Me.Label127.Text = "No use"
        '
        'Text126
        '
        Me.Text126.Location = New System.Drawing.Point(6, 293)
        Me.Text126.Name = "Text126"
        Me.Text126.Size = New System.Drawing.Size(138, 23)
        Me.Text126.TabIndex = 107
        '
        'Label126
        '
        Me.Label126.AutoSize = True
        Me.Label126.Location = New System.Drawing.Point(6, 273)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(53, 17)
        Me.Label126.TabIndex = 106
        Me.Label126.Text = "No use"
        '
        'Text125
        '
        Me.Text125.Location = New System.Drawing.Point(6, 248)
        Me.Text125.Name = "Text125"
        Me.Text125.Size = New System.Drawing.Size(138, 23)
        Me.Text125.TabIndex = 105
        '
        'Label125
        '
        Me.Label125.AutoSize = True
        Me.Label125.Location = New System.Drawing.Point(4, 228)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(96, 17)
        Me.Label125.TabIndex = 104
        Me.Label125.Text = "Product name"
        '
        'Text124
        '
        Me.Text124.Location = New System.Drawing.Point(6, 207)
        Me.Text124.Name = "Text124"
        Me.Text124.Size = New System.Drawing.Size(138, 23)
        Me.Text124.TabIndex = 103
        '
        'Label124
        '
        Me.Label124.AutoSize = True
        Me.Label124.Location = New System.Drawing.Point(6, 187)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(53, 17)
        Me.Label124.TabIndex = 102
        Me.Label124.Text = "No use"
        '
        'Text123
        '
        Me.Text123.Location = New System.Drawing.Point(6, 161)
        Me.Text123.Name = "Text123"
        Me.Text123.Size = New System.Drawing.Size(138, 23)
        Me.Text123.TabIndex = 101
        '
        'Label123
        '
        Me.Label123.AutoSize = True
        Me.Label123.Location = New System.Drawing.Point(4, 141)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(53, 17)
        Me.Label123.TabIndex = 100
        Me.Label123.Text = "No use"
        '
        'Text122
        '
        Me.Text122.Location = New System.Drawing.Point(6, 115)
        Me.Text122.Name = "Text122"
        Me.Text122.Size = New System.Drawing.Size(138, 23)
        Me.Text122.TabIndex = 99
        '
        'Label122
        '
        Me.Label122.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(3, 95)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(53, 17)
        Me.Label122.TabIndex = 98
        Me.Label122.Text = "No use"
        '
        'Text121
        '
        Me.Text121.Location = New System.Drawing.Point(6, 76)
        Me.Text121.Name = "Text121"
        Me.Text121.Size = New System.Drawing.Size(138, 23)
        Me.Text121.TabIndex = 97
        '
        'Label121
        '
        Me.Label121.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(4, 56)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(53, 17)
        Me.Label121.TabIndex = 96
        Me.Label121.Text = "No use"
        '
        'Text120
        '
        Me.Text120.Location = New System.Drawing.Point(6, 30)
        Me.Text120.Name = "Text120"
        Me.Text120.Size = New System.Drawing.Size(138, 23)
        Me.Text120.TabIndex = 95
        '
        'Label120
        '
        Me.Label120.AutoSize = True
        Me.Label120.Location = New System.Drawing.Point(6, 10)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(55, 17)
        Me.Label120.TabIndex = 94
        Me.Label120.Text = "Volume"
        '
        'Frame13
        '
        Me.Frame13.BackColor = System.Drawing.SystemColors.Info
        Me.Frame13.Controls.Add(Me.Text137)
        Me.Frame13.Controls.Add(Me.Label137)
        Me.Frame13.Controls.Add(Me.Text136)
        Me.Frame13.Controls.Add(Me.Label136)
        Me.Frame13.Controls.Add(Me.Text135)
        Me.Frame13.Controls.Add(Me.Label135)
        Me.Frame13.Controls.Add(Me.Text134)
        Me.Frame13.Controls.Add(Me.Label134)
        Me.Frame13.Controls.Add(Me.Text133)
        Me.Frame13.Controls.Add(Me.Label133)
        Me.Frame13.Controls.Add(Me.Text132)
        Me.Frame13.Controls.Add(Me.Label132)
        Me.Frame13.Controls.Add(Me.Text131)
        Me.Frame13.Controls.Add(Me.Label131)
        Me.Frame13.Controls.Add(Me.Text130)
        Me.Frame13.Controls.Add(Me.Label130)
        Me.Frame13.Location = New System.Drawing.Point(478, 28)
        Me.Frame13.Name = "Frame13"
        Me.Frame13.Size = New System.Drawing.Size(153, 369)
        Me.Frame13.TabIndex = 95
        Me.Frame13.TabStop = False
        '
        'Text137
        '
        Me.Text137.Location = New System.Drawing.Point(6, 336)
        Me.Text137.Name = "Text137"
        Me.Text137.Size = New System.Drawing.Size(138, 23)
        Me.Text137.TabIndex = 109
        '
        'Label137
        '
        Me.Label137.AutoSize = True
        Me.Label137.Location = New System.Drawing.Point(6, 316)
        Me.Label137.Name = "Label137"
        Me.Label137.Size = New System.Drawing.Size(79, 17)
        Me.Label137.TabIndex = 108
        Me.Label137.Text = "Destination"
        '
        'Text136
        '
        Me.Text136.Location = New System.Drawing.Point(6, 293)
        Me.Text136.Name = "Text136"
        Me.Text136.Size = New System.Drawing.Size(138, 23)
        Me.Text136.TabIndex = 107
        '
        'Label136
        '
        Me.Label136.AutoSize = True
        Me.Label136.Location = New System.Drawing.Point(6, 273)
        Me.Label136.Name = "Label136"
        Me.Label136.Size = New System.Drawing.Size(68, 17)
        Me.Label136.TabIndex = 106
        Me.Label136.Text = "Customer"
        '
        'Text135
        '
        Me.Text135.Location = New System.Drawing.Point(6, 248)
        Me.Text135.Name = "Text135"
        Me.Text135.Size = New System.Drawing.Size(138, 23)
        Me.Text135.TabIndex = 105
        '
        'Label135
        '
        Me.Label135.AutoSize = True
        Me.Label135.Location = New System.Drawing.Point(4, 228)
        Me.Label135.Name = "Label135"
        Me.Label135.Size = New System.Drawing.Size(96, 17)
        Me.Label135.TabIndex = 104
        Me.Label135.Text = "Product name"
        '
        'Text134
        '
        Me.Text134.Location = New System.Drawing.Point(6, 207)
        Me.Text134.Name = "Text134"
        Me.Text134.Size = New System.Drawing.Size(138, 23)
        Me.Text134.TabIndex = 103
        '
        'Label134
        '
        Me.Label134.AutoSize = True
        Me.Label134.Location = New System.Drawing.Point(6, 187)
        Me.Label134.Name = "Label134"
        Me.Label134.Size = New System.Drawing.Size(53, 17)
        Me.Label134.TabIndex = 102
        Me.Label134.Text = "No use"
        '
        'Text133
        '
        Me.Text133.Location = New System.Drawing.Point(6, 161)
        Me.Text133.Name = "Text133"
        Me.Text133.Size = New System.Drawing.Size(138, 23)
        Me.Text133.TabIndex = 101
        '
        'Label133
        '
        Me.Label133.AutoSize = True
        Me.Label133.Location = New System.Drawing.Point(4, 141)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(53, 17)
        Me.Label133.TabIndex = 100
        Me.Label133.Text = "No use"
        '
        'Text132
        '
        Me.Text132.Location = New System.Drawing.Point(6, 115)
        Me.Text132.Name = "Text132"
        Me.Text132.Size = New System.Drawing.Size(138, 23)
        Me.Text132.TabIndex = 99
        '
        'Label132
        '
        Me.Label132.AutoSize = True
        Me.Label132.Location = New System.Drawing.Point(3, 95)
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(53, 17)
        Me.Label132.TabIndex = 98
        Me.Label132.Text = "No use"
        '
        'Text131
        '
        Me.Text131.Location = New System.Drawing.Point(6, 76)
        Me.Text131.Name = "Text131"
        Me.Text131.Size = New System.Drawing.Size(138, 23)
        Me.Text131.TabIndex = 97
        '
        'Label131
        '
        Me.Label131.AutoSize = True
        Me.Label131.Location = New System.Drawing.Point(4, 56)
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(123, 17)
        Me.Label131.TabIndex = 96
        Me.Label131.Text = "Calculated volume"
        '
        'Text130
        '
        Me.Text130.Location = New System.Drawing.Point(6, 30)
        Me.Text130.Name = "Text130"
        Me.Text130.Size = New System.Drawing.Size(138, 23)
        Me.Text130.TabIndex = 95
        '
        'Label130
        '
        Me.Label130.AutoSize = True
        Me.Label130.Location = New System.Drawing.Point(6, 10)
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(115, 17)
        Me.Label130.TabIndex = 94
        Me.Label130.Text = "Expected volume"
        '
        'frmProd
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(697, 401)
        Me.Controls.Add(Me.Frame13)
        Me.Controls.Add(Me.Frame12)
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.Frame10)
        Me.Controls.Add(Me.Option13)
        Me.Controls.Add(Me.Option12)
        Me.Controls.Add(Me.Option11)
        Me.Controls.Add(Me.Option10)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmProd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmProd"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Frame10.ResumeLayout(False)
        Me.Frame10.PerformLayout()
        Me.Frame11.ResumeLayout(False)
        Me.Frame11.PerformLayout()
        Me.Frame12.ResumeLayout(False)
        Me.Frame12.PerformLayout()
        Me.Frame13.ResumeLayout(False)
        Me.Frame13.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExcel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepEnd As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Option10 As System.Windows.Forms.RadioButton
    Friend WithEvents Option11 As System.Windows.Forms.RadioButton
    Friend WithEvents Option12 As System.Windows.Forms.RadioButton
    Friend WithEvents Option13 As System.Windows.Forms.RadioButton
    Friend WithEvents Frame10 As System.Windows.Forms.GroupBox
    Friend WithEvents Text17 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Text16 As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Text15 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Text14 As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Text13 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Text12 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Text11 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Text10 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Frame11 As System.Windows.Forms.GroupBox
    Friend WithEvents Text117 As System.Windows.Forms.TextBox
    Friend WithEvents Label117 As System.Windows.Forms.Label
    Friend WithEvents Text116 As System.Windows.Forms.TextBox
    Friend WithEvents Label116 As System.Windows.Forms.Label
    Friend WithEvents Text115 As System.Windows.Forms.TextBox
    Friend WithEvents Label115 As System.Windows.Forms.Label
    Friend WithEvents Text114 As System.Windows.Forms.TextBox
    Friend WithEvents Label114 As System.Windows.Forms.Label
    Friend WithEvents Text113 As System.Windows.Forms.TextBox
    Friend WithEvents Label113 As System.Windows.Forms.Label
    Friend WithEvents Text112 As System.Windows.Forms.TextBox
    Friend WithEvents Label112 As System.Windows.Forms.Label
    Friend WithEvents Text111 As System.Windows.Forms.TextBox
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents Text110 As System.Windows.Forms.TextBox
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents Frame12 As System.Windows.Forms.GroupBox
    Friend WithEvents Text127 As System.Windows.Forms.TextBox
    Friend WithEvents Label127 As System.Windows.Forms.Label
    Friend WithEvents Text126 As System.Windows.Forms.TextBox
    Friend WithEvents Label126 As System.Windows.Forms.Label
    Friend WithEvents Text125 As System.Windows.Forms.TextBox
    Friend WithEvents Label125 As System.Windows.Forms.Label
    Friend WithEvents Text124 As System.Windows.Forms.TextBox
    Friend WithEvents Label124 As System.Windows.Forms.Label
    Friend WithEvents Text123 As System.Windows.Forms.TextBox
    Friend WithEvents Label123 As System.Windows.Forms.Label
    Friend WithEvents Text122 As System.Windows.Forms.TextBox
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents Text121 As System.Windows.Forms.TextBox
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents Text120 As System.Windows.Forms.TextBox
    Friend WithEvents Label120 As System.Windows.Forms.Label
    Friend WithEvents Frame13 As System.Windows.Forms.GroupBox
    Friend WithEvents Text137 As System.Windows.Forms.TextBox
    Friend WithEvents Label137 As System.Windows.Forms.Label
    Friend WithEvents Text136 As System.Windows.Forms.TextBox
    Friend WithEvents Label136 As System.Windows.Forms.Label
    Friend WithEvents Text135 As System.Windows.Forms.TextBox
    Friend WithEvents Label135 As System.Windows.Forms.Label
    Friend WithEvents Text134 As System.Windows.Forms.TextBox
    Friend WithEvents Label134 As System.Windows.Forms.Label
    Friend WithEvents Text133 As System.Windows.Forms.TextBox
    Friend WithEvents Label133 As System.Windows.Forms.Label
    Friend WithEvents Text132 As System.Windows.Forms.TextBox
    Friend WithEvents Label132 As System.Windows.Forms.Label
    Friend WithEvents Text131 As System.Windows.Forms.TextBox
    Friend WithEvents Label131 As System.Windows.Forms.Label
    Friend WithEvents Text130 As System.Windows.Forms.TextBox
    Friend WithEvents Label130 As System.Windows.Forms.Label
End Class
End Namespace
