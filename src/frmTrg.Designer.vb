Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrg))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.fraValues = New System.Windows.Forms.GroupBox()
        Me.lblCode2 = New System.Windows.Forms.Label()
        Me.lblDelim2 = New System.Windows.Forms.Label()
        Me.cboDelim2 = New System.Windows.Forms.ComboBox()
        Me.txtCode20 = New System.Windows.Forms.TextBox()
        Me.lblVal0 = New System.Windows.Forms.Label()
        Me.txtCode21 = New System.Windows.Forms.TextBox()
        Me.lblVal1 = New System.Windows.Forms.Label()
        Me.txtCode22 = New System.Windows.Forms.TextBox()
        Me.lblVal2 = New System.Windows.Forms.Label()
        Me.optPrefix2 = New System.Windows.Forms.RadioButton()
        Me.optSuffix2 = New System.Windows.Forms.RadioButton()
        Me.fraVariables = New System.Windows.Forms.GroupBox()
        Me.txtCode110 = New System.Windows.Forms.TextBox()
        Me.lblQty10 = New System.Windows.Forms.Label()
        Me.txtCode111 = New System.Windows.Forms.TextBox()
        Me.lblQty11 = New System.Windows.Forms.Label()
        Me.txtCode112 = New System.Windows.Forms.TextBox()
        Me.lblQty12 = New System.Windows.Forms.Label()
        Me.txtCode19 = New System.Windows.Forms.TextBox()
        Me.lblQty9 = New System.Windows.Forms.Label()
        Me.txtCode16 = New System.Windows.Forms.TextBox()
        Me.lblQty6 = New System.Windows.Forms.Label()
        Me.txtCode17 = New System.Windows.Forms.TextBox()
        Me.lblQty7 = New System.Windows.Forms.Label()
        Me.txtCode18 = New System.Windows.Forms.TextBox()
        Me.lblQty8 = New System.Windows.Forms.Label()
        Me.txtCode13 = New System.Windows.Forms.TextBox()
        Me.lblQty3 = New System.Windows.Forms.Label()
        Me.txtCode14 = New System.Windows.Forms.TextBox()
        Me.lblQty4 = New System.Windows.Forms.Label()
        Me.txtCode15 = New System.Windows.Forms.TextBox()
        Me.lblQty5 = New System.Windows.Forms.Label()
        Me.lblCode1 = New System.Windows.Forms.Label()
        Me.txtCode10 = New System.Windows.Forms.TextBox()
        Me.lblQty0 = New System.Windows.Forms.Label()
        Me.txtCode11 = New System.Windows.Forms.TextBox()
        Me.lblQty1 = New System.Windows.Forms.Label()
        Me.txtCode12 = New System.Windows.Forms.TextBox()
        Me.lblQty2 = New System.Windows.Forms.Label()
        Me.lblDelim1 = New System.Windows.Forms.Label()
        Me.cboDelim1 = New System.Windows.Forms.ComboBox()
        Me.optPrefix1 = New System.Windows.Forms.RadioButton()
        Me.optSuffix1 = New System.Windows.Forms.RadioButton()
        Me.fraSources = New System.Windows.Forms.GroupBox()
        Me.lblColumn2 = New System.Windows.Forms.Label()
        Me.lblTable2 = New System.Windows.Forms.Label()
        Me.lblBasis2 = New System.Windows.Forms.Label()
        Me.lblFormat2 = New System.Windows.Forms.Label()
        Me.lblType2 = New System.Windows.Forms.Label()
        Me.lblColumn1 = New System.Windows.Forms.Label()
        Me.lblTable1 = New System.Windows.Forms.Label()
        Me.lblBasis1 = New System.Windows.Forms.Label()
        Me.lblFormat1 = New System.Windows.Forms.Label()
        Me.lblType1 = New System.Windows.Forms.Label()
        Me.lstSources = New System.Windows.Forms.ListBox()
        Me.fraTargets = New System.Windows.Forms.GroupBox()
        Me.txtTable4 = New System.Windows.Forms.TextBox()
        Me.lblColumn4 = New System.Windows.Forms.Label()
        Me.lblBasis4 = New System.Windows.Forms.Label()
        Me.lblFormat4 = New System.Windows.Forms.Label()
        Me.lblType4 = New System.Windows.Forms.Label()
        Me.lblColumn3 = New System.Windows.Forms.Label()
        Me.lblTable3 = New System.Windows.Forms.Label()
        Me.lblBasis3 = New System.Windows.Forms.Label()
        Me.lblFormat3 = New System.Windows.Forms.Label()
        Me.lblType3 = New System.Windows.Forms.Label()
        Me.lstTargets = New System.Windows.Forms.ListBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.cmdPlus = New System.Windows.Forms.ToolStripButton()
        Me.cmdMinus = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.cmdCSV = New System.Windows.Forms.ToolStripButton()
        Me.lblCSV = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.fraValues.SuspendLayout()
        Me.fraVariables.SuspendLayout()
        Me.fraSources.SuspendLayout()
        Me.fraTargets.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(10, 4)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(213, 16)
        Me.lblTitle.TabIndex = 104
        Me.lblTitle.Text = "Defining tag names for export:"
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOK, Me.Separator105, Me.cmdHelp, Me.ToolStripSeparator1, Me.cmdCancel, Me.ToolStripSeparator2, Me.cmdExcel})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(809, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 467)
        Me.ToolStrip1.TabIndex = 105
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 50)
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdHelp.Size = New System.Drawing.Size(75, 50)
        Me.cmdHelp.Text = "&Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 50)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
        '
        'cmdExcel
        '
        Me.cmdExcel.AutoSize = False
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(76, 50)
        Me.cmdExcel.Text = "Excel"
        Me.cmdExcel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'fraValues
        '
        Me.fraValues.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.fraValues.Controls.Add(Me.lblCode2)
        Me.fraValues.Controls.Add(Me.lblDelim2)
        Me.fraValues.Controls.Add(Me.cboDelim2)
        Me.fraValues.Controls.Add(Me.txtCode20)
        Me.fraValues.Controls.Add(Me.lblVal0)
        Me.fraValues.Controls.Add(Me.txtCode21)
        Me.fraValues.Controls.Add(Me.lblVal1)
        Me.fraValues.Controls.Add(Me.txtCode22)
        Me.fraValues.Controls.Add(Me.lblVal2)
        Me.fraValues.Controls.Add(Me.optPrefix2)
        Me.fraValues.Controls.Add(Me.optSuffix2)
        Me.fraValues.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraValues.Location = New System.Drawing.Point(507, 313)
        Me.fraValues.Margin = New System.Windows.Forms.Padding(4)
        Me.fraValues.Name = "fraValues"
        Me.fraValues.Padding = New System.Windows.Forms.Padding(4)
        Me.fraValues.Size = New System.Drawing.Size(231, 138)
        Me.fraValues.TabIndex = 170
        Me.fraValues.TabStop = False
        Me.fraValues.Text = "Types of values"
        '
        'lblCode2
        '
        Me.lblCode2.AutoSize = True
        Me.lblCode2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCode2.Location = New System.Drawing.Point(115, 10)
        Me.lblCode2.Name = "lblCode2"
        Me.lblCode2.Size = New System.Drawing.Size(48, 15)
        Me.lblCode2.TabIndex = 194
        Me.lblCode2.Text = "Symbol"
        '
        'lblDelim2
        '
        Me.lblDelim2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lblDelim2.AutoSize = True
        Me.lblDelim2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDelim2.Location = New System.Drawing.Point(138, 92)
        Me.lblDelim2.Name = "lblDelim2"
        Me.lblDelim2.Size = New System.Drawing.Size(57, 15)
        Me.lblDelim2.TabIndex = 193
        Me.lblDelim2.Text = "Delimiter"
        '
        'cboDelim2
        '
        Me.cboDelim2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cboDelim2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelim2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboDelim2.FormattingEnabled = True
        Me.cboDelim2.Location = New System.Drawing.Point(141, 111)
        Me.cboDelim2.Name = "cboDelim2"
        Me.cboDelim2.Size = New System.Drawing.Size(61, 21)
        Me.cboDelim2.TabIndex = 192
        '
        'txtCode20
        '
        Me.txtCode20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode20.Location = New System.Drawing.Point(118, 30)
        Me.txtCode20.Name = "txtCode20"
        Me.txtCode20.Size = New System.Drawing.Size(61, 20)
        Me.txtCode20.TabIndex = 191
        '
        'lblVal0
        '
        Me.lblVal0.AutoSize = True
        Me.lblVal0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVal0.Location = New System.Drawing.Point(5, 34)
        Me.lblVal0.Name = "lblVal0"
        Me.lblVal0.Size = New System.Drawing.Size(54, 13)
        Me.lblVal0.TabIndex = 190
        Me.lblVal0.Text = "Measured"
        '
        'txtCode21
        '
        Me.txtCode21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode21.Location = New System.Drawing.Point(118, 49)
        Me.txtCode21.Name = "txtCode21"
        Me.txtCode21.Size = New System.Drawing.Size(61, 20)
        Me.txtCode21.TabIndex = 189
        '
        'lblVal1
        '
        Me.lblVal1.AutoSize = True
        Me.lblVal1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVal1.Location = New System.Drawing.Point(5, 53)
        Me.lblVal1.Name = "lblVal1"
        Me.lblVal1.Size = New System.Drawing.Size(61, 13)
        Me.lblVal1.TabIndex = 188
        Me.lblVal1.Text = "Reconciled"
        '
        'txtCode22
        '
        Me.txtCode22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode22.Location = New System.Drawing.Point(118, 68)
        Me.txtCode22.Name = "txtCode22"
        Me.txtCode22.Size = New System.Drawing.Size(61, 20)
        Me.txtCode22.TabIndex = 187
        '
        'lblVal2
        '
        Me.lblVal2.AutoSize = True
        Me.lblVal2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblVal2.Location = New System.Drawing.Point(5, 71)
        Me.lblVal2.Name = "lblVal2"
        Me.lblVal2.Size = New System.Drawing.Size(34, 13)
        Me.lblVal2.TabIndex = 186
        Me.lblVal2.Text = "Errors"
        '
        'optPrefix2
        '
        Me.optPrefix2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optPrefix2.AutoSize = True
        Me.optPrefix2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optPrefix2.Location = New System.Drawing.Point(8, 97)
        Me.optPrefix2.Name = "optPrefix2"
        Me.optPrefix2.Size = New System.Drawing.Size(61, 17)
        Me.optPrefix2.TabIndex = 1
        Me.optPrefix2.TabStop = True
        Me.optPrefix2.Text = "As pref."
        Me.optPrefix2.UseVisualStyleBackColor = True
        '
        'optSuffix2
        '
        Me.optSuffix2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSuffix2.AutoSize = True
        Me.optSuffix2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optSuffix2.Location = New System.Drawing.Point(8, 114)
        Me.optSuffix2.Name = "optSuffix2"
        Me.optSuffix2.Size = New System.Drawing.Size(57, 17)
        Me.optSuffix2.TabIndex = 0
        Me.optSuffix2.TabStop = True
        Me.optSuffix2.Text = "As suf."
        Me.optSuffix2.UseVisualStyleBackColor = True
        '
        'fraVariables
        '
        Me.fraVariables.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.fraVariables.Controls.Add(Me.txtCode110)
        Me.fraVariables.Controls.Add(Me.lblQty10)
        Me.fraVariables.Controls.Add(Me.txtCode111)
        Me.fraVariables.Controls.Add(Me.lblQty11)
        Me.fraVariables.Controls.Add(Me.txtCode112)
        Me.fraVariables.Controls.Add(Me.lblQty12)
        Me.fraVariables.Controls.Add(Me.txtCode19)
        Me.fraVariables.Controls.Add(Me.lblQty9)
        Me.fraVariables.Controls.Add(Me.txtCode16)
        Me.fraVariables.Controls.Add(Me.lblQty6)
        Me.fraVariables.Controls.Add(Me.txtCode17)
        Me.fraVariables.Controls.Add(Me.lblQty7)
        Me.fraVariables.Controls.Add(Me.txtCode18)
        Me.fraVariables.Controls.Add(Me.lblQty8)
        Me.fraVariables.Controls.Add(Me.txtCode13)
        Me.fraVariables.Controls.Add(Me.lblQty3)
        Me.fraVariables.Controls.Add(Me.txtCode14)
        Me.fraVariables.Controls.Add(Me.lblQty4)
        Me.fraVariables.Controls.Add(Me.txtCode15)
        Me.fraVariables.Controls.Add(Me.lblQty5)
        Me.fraVariables.Controls.Add(Me.lblCode1)
        Me.fraVariables.Controls.Add(Me.txtCode10)
        Me.fraVariables.Controls.Add(Me.lblQty0)
        Me.fraVariables.Controls.Add(Me.txtCode11)
        Me.fraVariables.Controls.Add(Me.lblQty1)
        Me.fraVariables.Controls.Add(Me.txtCode12)
        Me.fraVariables.Controls.Add(Me.lblQty2)
        Me.fraVariables.Controls.Add(Me.lblDelim1)
        Me.fraVariables.Controls.Add(Me.cboDelim1)
        Me.fraVariables.Controls.Add(Me.optPrefix1)
        Me.fraVariables.Controls.Add(Me.optSuffix1)
        Me.fraVariables.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraVariables.Location = New System.Drawing.Point(507, 19)
        Me.fraVariables.Margin = New System.Windows.Forms.Padding(4)
        Me.fraVariables.Name = "fraVariables"
        Me.fraVariables.Padding = New System.Windows.Forms.Padding(4)
        Me.fraVariables.Size = New System.Drawing.Size(231, 292)
        Me.fraVariables.TabIndex = 171
        Me.fraVariables.TabStop = False
        Me.fraVariables.Text = "Types of variables"
        '
        'txtCode110
        '
        Me.txtCode110.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode110.Location = New System.Drawing.Point(118, 196)
        Me.txtCode110.Name = "txtCode110"
        Me.txtCode110.Size = New System.Drawing.Size(61, 20)
        Me.txtCode110.TabIndex = 222
        '
        'lblQty10
        '
        Me.lblQty10.AutoSize = True
        Me.lblQty10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty10.Location = New System.Drawing.Point(7, 198)
        Me.lblQty10.Name = "lblQty10"
        Me.lblQty10.Size = New System.Drawing.Size(61, 13)
        Me.lblQty10.TabIndex = 221
        Me.lblQty10.Text = "Heat duties"
        '
        'txtCode111
        '
        Me.txtCode111.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode111.Location = New System.Drawing.Point(118, 213)
        Me.txtCode111.Name = "txtCode111"
        Me.txtCode111.Size = New System.Drawing.Size(61, 20)
        Me.txtCode111.TabIndex = 220
        '
        'lblQty11
        '
        Me.lblQty11.AutoSize = True
        Me.lblQty11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty11.Location = New System.Drawing.Point(7, 216)
        Me.lblQty11.Name = "lblQty11"
        Me.lblQty11.Size = New System.Drawing.Size(87, 13)
        Me.lblQty11.TabIndex = 219
        Me.lblQty11.Text = "Reaction extents"
        '
        'txtCode112
        '
        Me.txtCode112.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode112.Location = New System.Drawing.Point(118, 230)
        Me.txtCode112.Name = "txtCode112"
        Me.txtCode112.Size = New System.Drawing.Size(61, 20)
        Me.txtCode112.TabIndex = 218
        '
        'lblQty12
        '
        Me.lblQty12.AutoSize = True
        Me.lblQty12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty12.Location = New System.Drawing.Point(7, 232)
        Me.lblQty12.Name = "lblQty12"
        Me.lblQty12.Size = New System.Drawing.Size(54, 13)
        Me.lblQty12.TabIndex = 217
        Me.lblQty12.Text = "Rel.status"
        '
        'txtCode19
        '
        Me.txtCode19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode19.Location = New System.Drawing.Point(118, 178)
        Me.txtCode19.Name = "txtCode19"
        Me.txtCode19.Size = New System.Drawing.Size(61, 20)
        Me.txtCode19.TabIndex = 216
        '
        'lblQty9
        '
        Me.lblQty9.AutoSize = True
        Me.lblQty9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty9.Location = New System.Drawing.Point(7, 180)
        Me.lblQty9.Name = "lblQty9"
        Me.lblQty9.Size = New System.Drawing.Size(53, 13)
        Me.lblQty9.TabIndex = 215
        Me.lblQty9.Text = "HT Coeff."
        '
        'txtCode16
        '
        Me.txtCode16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode16.Location = New System.Drawing.Point(118, 127)
        Me.txtCode16.Name = "txtCode16"
        Me.txtCode16.Size = New System.Drawing.Size(61, 20)
        Me.txtCode16.TabIndex = 214
        '
        'lblQty6
        '
        Me.lblQty6.AutoSize = True
        Me.lblQty6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty6.Location = New System.Drawing.Point(7, 129)
        Me.lblQty6.Name = "lblQty6"
        Me.lblQty6.Size = New System.Drawing.Size(60, 13)
        Me.lblQty6.TabIndex = 213
        Me.lblQty6.Text = "Wetnesses"
        '
        'txtCode17
        '
        Me.txtCode17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode17.Location = New System.Drawing.Point(118, 144)
        Me.txtCode17.Name = "txtCode17"
        Me.txtCode17.Size = New System.Drawing.Size(61, 20)
        Me.txtCode17.TabIndex = 212
        '
        'lblQty7
        '
        Me.lblQty7.AutoSize = True
        Me.lblQty7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty7.Location = New System.Drawing.Point(7, 147)
        Me.lblQty7.Name = "lblQty7"
        Me.lblQty7.Size = New System.Drawing.Size(72, 13)
        Me.lblQty7.TabIndex = 211
        Me.lblQty7.Text = "Roughnesses"
        '
        'txtCode18
        '
        Me.txtCode18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode18.Location = New System.Drawing.Point(118, 161)
        Me.txtCode18.Name = "txtCode18"
        Me.txtCode18.Size = New System.Drawing.Size(61, 20)
        Me.txtCode18.TabIndex = 210
        '
        'lblQty8
        '
        Me.lblQty8.AutoSize = True
        Me.lblQty8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty8.Location = New System.Drawing.Point(7, 163)
        Me.lblQty8.Name = "lblQty8"
        Me.lblQty8.Size = New System.Drawing.Size(53, 13)
        Me.lblQty8.TabIndex = 209
        Me.lblQty8.Text = "Auxiliaries"
        '
        'txtCode13
        '
        Me.txtCode13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode13.Location = New System.Drawing.Point(118, 76)
        Me.txtCode13.Name = "txtCode13"
        Me.txtCode13.Size = New System.Drawing.Size(61, 20)
        Me.txtCode13.TabIndex = 208
        '
        'lblQty3
        '
        Me.lblQty3.AutoSize = True
        Me.lblQty3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty3.Location = New System.Drawing.Point(5, 80)
        Me.lblQty3.Name = "lblQty3"
        Me.lblQty3.Size = New System.Drawing.Size(66, 13)
        Me.lblQty3.TabIndex = 207
        Me.lblQty3.Text = "Mass stocks"
        '
        'txtCode14
        '
        Me.txtCode14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode14.Location = New System.Drawing.Point(118, 93)
        Me.txtCode14.Name = "txtCode14"
        Me.txtCode14.Size = New System.Drawing.Size(61, 20)
        Me.txtCode14.TabIndex = 206
        '
        'lblQty4
        '
        Me.lblQty4.AutoSize = True
        Me.lblQty4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty4.Location = New System.Drawing.Point(5, 96)
        Me.lblQty4.Name = "lblQty4"
        Me.lblQty4.Size = New System.Drawing.Size(72, 13)
        Me.lblQty4.TabIndex = 205
        Me.lblQty4.Text = "Temperatures"
        '
        'txtCode15
        '
        Me.txtCode15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode15.Location = New System.Drawing.Point(118, 110)
        Me.txtCode15.Name = "txtCode15"
        Me.txtCode15.Size = New System.Drawing.Size(61, 20)
        Me.txtCode15.TabIndex = 204
        '
        'lblQty5
        '
        Me.lblQty5.AutoSize = True
        Me.lblQty5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty5.Location = New System.Drawing.Point(5, 111)
        Me.lblQty5.Name = "lblQty5"
        Me.lblQty5.Size = New System.Drawing.Size(53, 13)
        Me.lblQty5.TabIndex = 203
        Me.lblQty5.Text = "Pressures"
        '
        'lblCode1
        '
        Me.lblCode1.AutoSize = True
        Me.lblCode1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCode1.Location = New System.Drawing.Point(117, 14)
        Me.lblCode1.Name = "lblCode1"
        Me.lblCode1.Size = New System.Drawing.Size(41, 13)
        Me.lblCode1.TabIndex = 202
        Me.lblCode1.Text = "Symbol"
        '
        'txtCode10
        '
        Me.txtCode10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode10.Location = New System.Drawing.Point(118, 27)
        Me.txtCode10.Name = "txtCode10"
        Me.txtCode10.Size = New System.Drawing.Size(61, 20)
        Me.txtCode10.TabIndex = 201
        Me.txtCode10.Text = "F"
        '
        'lblQty0
        '
        Me.lblQty0.AutoSize = True
        Me.lblQty0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty0.Location = New System.Drawing.Point(5, 31)
        Me.lblQty0.Name = "lblQty0"
        Me.lblQty0.Size = New System.Drawing.Size(52, 13)
        Me.lblQty0.TabIndex = 200
        Me.lblQty0.Text = "Flowrates"
        '
        'txtCode11
        '
        Me.txtCode11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode11.Location = New System.Drawing.Point(118, 43)
        Me.txtCode11.Name = "txtCode11"
        Me.txtCode11.Size = New System.Drawing.Size(61, 20)
        Me.txtCode11.TabIndex = 199
        Me.txtCode11.Text = "C"
        '
        'lblQty1
        '
        Me.lblQty1.AutoSize = True
        Me.lblQty1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty1.Location = New System.Drawing.Point(5, 48)
        Me.lblQty1.Name = "lblQty1"
        Me.lblQty1.Size = New System.Drawing.Size(78, 13)
        Me.lblQty1.TabIndex = 198
        Me.lblQty1.Text = "Concentrations"
        '
        'txtCode12
        '
        Me.txtCode12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtCode12.Location = New System.Drawing.Point(118, 59)
        Me.txtCode12.Name = "txtCode12"
        Me.txtCode12.Size = New System.Drawing.Size(61, 20)
        Me.txtCode12.TabIndex = 197
        '
        'lblQty2
        '
        Me.lblQty2.AutoSize = True
        Me.lblQty2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQty2.Location = New System.Drawing.Point(5, 64)
        Me.lblQty2.Name = "lblQty2"
        Me.lblQty2.Size = New System.Drawing.Size(57, 13)
        Me.lblQty2.TabIndex = 196
        Me.lblQty2.Text = "Heat flows"
        '
        'lblDelim1
        '
        Me.lblDelim1.AutoSize = True
        Me.lblDelim1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDelim1.Location = New System.Drawing.Point(137, 251)
        Me.lblDelim1.Name = "lblDelim1"
        Me.lblDelim1.Size = New System.Drawing.Size(57, 15)
        Me.lblDelim1.TabIndex = 194
        Me.lblDelim1.Text = "Delimiter"
        '
        'cboDelim1
        '
        Me.cboDelim1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelim1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboDelim1.FormattingEnabled = True
        Me.cboDelim1.Location = New System.Drawing.Point(140, 266)
        Me.cboDelim1.Name = "cboDelim1"
        Me.cboDelim1.Size = New System.Drawing.Size(63, 21)
        Me.cboDelim1.TabIndex = 121
        '
        'optPrefix1
        '
        Me.optPrefix1.AutoSize = True
        Me.optPrefix1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optPrefix1.Location = New System.Drawing.Point(10, 251)
        Me.optPrefix1.Name = "optPrefix1"
        Me.optPrefix1.Size = New System.Drawing.Size(61, 17)
        Me.optPrefix1.TabIndex = 1
        Me.optPrefix1.TabStop = True
        Me.optPrefix1.Text = "As pref."
        Me.optPrefix1.UseVisualStyleBackColor = True
        '
        'optSuffix1
        '
        Me.optSuffix1.AutoSize = True
        Me.optSuffix1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.optSuffix1.Location = New System.Drawing.Point(10, 267)
        Me.optSuffix1.Name = "optSuffix1"
        Me.optSuffix1.Size = New System.Drawing.Size(57, 17)
        Me.optSuffix1.TabIndex = 0
        Me.optSuffix1.TabStop = True
        Me.optSuffix1.Text = "As suf."
        Me.optSuffix1.UseVisualStyleBackColor = True
        '
        'fraSources
        '
        Me.fraSources.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraSources.Controls.Add(Me.lblColumn2)
        Me.fraSources.Controls.Add(Me.lblTable2)
        Me.fraSources.Controls.Add(Me.lblBasis2)
        Me.fraSources.Controls.Add(Me.lblFormat2)
        Me.fraSources.Controls.Add(Me.lblType2)
        Me.fraSources.Controls.Add(Me.lblColumn1)
        Me.fraSources.Controls.Add(Me.lblTable1)
        Me.fraSources.Controls.Add(Me.lblBasis1)
        Me.fraSources.Controls.Add(Me.lblFormat1)
        Me.fraSources.Controls.Add(Me.lblType1)
        Me.fraSources.Controls.Add(Me.lstSources)
        Me.fraSources.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraSources.Location = New System.Drawing.Point(13, 19)
        Me.fraSources.Margin = New System.Windows.Forms.Padding(4)
        Me.fraSources.Name = "fraSources"
        Me.fraSources.Padding = New System.Windows.Forms.Padding(4)
        Me.fraSources.Size = New System.Drawing.Size(175, 433)
        Me.fraSources.TabIndex = 172
        Me.fraSources.TabStop = False
        Me.fraSources.Text = "List of sources"
        '
        'lblColumn2
        '
        Me.lblColumn2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblColumn2.AutoSize = True
        Me.lblColumn2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColumn2.ForeColor = System.Drawing.Color.Blue
        Me.lblColumn2.Location = New System.Drawing.Point(75, 400)
        Me.lblColumn2.Name = "lblColumn2"
        Me.lblColumn2.Size = New System.Drawing.Size(44, 15)
        Me.lblColumn2.TabIndex = 184
        Me.lblColumn2.Text = "Values"
        '
        'lblTable2
        '
        Me.lblTable2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTable2.AutoSize = True
        Me.lblTable2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTable2.ForeColor = System.Drawing.Color.Blue
        Me.lblTable2.Location = New System.Drawing.Point(75, 380)
        Me.lblTable2.Name = "lblTable2"
        Me.lblTable2.Size = New System.Drawing.Size(63, 15)
        Me.lblTable2.TabIndex = 183
        Me.lblTable2.Text = "Measured"
        '
        'lblBasis2
        '
        Me.lblBasis2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBasis2.AutoSize = True
        Me.lblBasis2.ForeColor = System.Drawing.Color.Blue
        Me.lblBasis2.Location = New System.Drawing.Point(75, 357)
        Me.lblBasis2.Name = "lblBasis2"
        Me.lblBasis2.Size = New System.Drawing.Size(38, 16)
        Me.lblBasis2.TabIndex = 182
        Me.lblBasis2.Text = "Daily"
        '
        'lblFormat2
        '
        Me.lblFormat2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFormat2.AutoSize = True
        Me.lblFormat2.ForeColor = System.Drawing.Color.Blue
        Me.lblFormat2.Location = New System.Drawing.Point(75, 340)
        Me.lblFormat2.Name = "lblFormat2"
        Me.lblFormat2.Size = New System.Drawing.Size(61, 16)
        Me.lblFormat2.TabIndex = 181
        Me.lblFormat2.Text = "Common"
        '
        'lblType2
        '
        Me.lblType2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblType2.AutoSize = True
        Me.lblType2.ForeColor = System.Drawing.Color.Blue
        Me.lblType2.Location = New System.Drawing.Point(75, 315)
        Me.lblType2.Name = "lblType2"
        Me.lblType2.Size = New System.Drawing.Size(47, 16)
        Me.lblType2.TabIndex = 180
        Me.lblType2.Text = "Oracle"
        '
        'lblColumn1
        '
        Me.lblColumn1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblColumn1.AutoSize = True
        Me.lblColumn1.Location = New System.Drawing.Point(7, 400)
        Me.lblColumn1.Name = "lblColumn1"
        Me.lblColumn1.Size = New System.Drawing.Size(52, 16)
        Me.lblColumn1.TabIndex = 179
        Me.lblColumn1.Text = "Column"
        '
        'lblTable1
        '
        Me.lblTable1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTable1.AutoSize = True
        Me.lblTable1.Location = New System.Drawing.Point(7, 380)
        Me.lblTable1.Name = "lblTable1"
        Me.lblTable1.Size = New System.Drawing.Size(43, 16)
        Me.lblTable1.TabIndex = 178
        Me.lblTable1.Text = "Table"
        '
        'lblBasis1
        '
        Me.lblBasis1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBasis1.AutoSize = True
        Me.lblBasis1.Location = New System.Drawing.Point(7, 357)
        Me.lblBasis1.Name = "lblBasis1"
        Me.lblBasis1.Size = New System.Drawing.Size(41, 16)
        Me.lblBasis1.TabIndex = 177
        Me.lblBasis1.Text = "Basis"
        '
        'lblFormat1
        '
        Me.lblFormat1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFormat1.AutoSize = True
        Me.lblFormat1.Location = New System.Drawing.Point(7, 340)
        Me.lblFormat1.Name = "lblFormat1"
        Me.lblFormat1.Size = New System.Drawing.Size(49, 16)
        Me.lblFormat1.TabIndex = 176
        Me.lblFormat1.Text = "Format"
        '
        'lblType1
        '
        Me.lblType1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblType1.AutoSize = True
        Me.lblType1.Location = New System.Drawing.Point(7, 315)
        Me.lblType1.Name = "lblType1"
        Me.lblType1.Size = New System.Drawing.Size(39, 16)
        Me.lblType1.TabIndex = 175
        Me.lblType1.Text = "Type"
        '
        'lstSources
        '
        Me.lstSources.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSources.ForeColor = System.Drawing.Color.Blue
        Me.lstSources.FormattingEnabled = True
        Me.lstSources.ItemHeight = 16
        Me.lstSources.Location = New System.Drawing.Point(7, 21)
        Me.lstSources.Name = "lstSources"
        Me.lstSources.Size = New System.Drawing.Size(159, 276)
        Me.lstSources.TabIndex = 174
        '
        'fraTargets
        '
        Me.fraTargets.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.fraTargets.Controls.Add(Me.txtTable4)
        Me.fraTargets.Controls.Add(Me.lblColumn4)
        Me.fraTargets.Controls.Add(Me.lblBasis4)
        Me.fraTargets.Controls.Add(Me.lblFormat4)
        Me.fraTargets.Controls.Add(Me.lblType4)
        Me.fraTargets.Controls.Add(Me.lblColumn3)
        Me.fraTargets.Controls.Add(Me.lblTable3)
        Me.fraTargets.Controls.Add(Me.lblBasis3)
        Me.fraTargets.Controls.Add(Me.lblFormat3)
        Me.fraTargets.Controls.Add(Me.lblType3)
        Me.fraTargets.Controls.Add(Me.lstTargets)
        Me.fraTargets.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraTargets.Location = New System.Drawing.Point(311, 24)
        Me.fraTargets.Margin = New System.Windows.Forms.Padding(4)
        Me.fraTargets.Name = "fraTargets"
        Me.fraTargets.Padding = New System.Windows.Forms.Padding(4)
        Me.fraTargets.Size = New System.Drawing.Size(175, 428)
        Me.fraTargets.TabIndex = 185
        Me.fraTargets.TabStop = False
        Me.fraTargets.Text = "List of targets"
        '
        'txtTable4
        '
        Me.txtTable4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTable4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtTable4.Location = New System.Drawing.Point(78, 372)
        Me.txtTable4.Name = "txtTable4"
        Me.txtTable4.Size = New System.Drawing.Size(89, 20)
        Me.txtTable4.TabIndex = 185
        '
        'lblColumn4
        '
        Me.lblColumn4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblColumn4.AutoSize = True
        Me.lblColumn4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblColumn4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblColumn4.Location = New System.Drawing.Point(75, 395)
        Me.lblColumn4.Name = "lblColumn4"
        Me.lblColumn4.Size = New System.Drawing.Size(44, 15)
        Me.lblColumn4.TabIndex = 184
        Me.lblColumn4.Text = "Values"
        '
        'lblBasis4
        '
        Me.lblBasis4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBasis4.AutoSize = True
        Me.lblBasis4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblBasis4.Location = New System.Drawing.Point(75, 352)
        Me.lblBasis4.Name = "lblBasis4"
        Me.lblBasis4.Size = New System.Drawing.Size(38, 16)
        Me.lblBasis4.TabIndex = 182
        Me.lblBasis4.Text = "Daily"
        '
        'lblFormat4
        '
        Me.lblFormat4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFormat4.AutoSize = True
        Me.lblFormat4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblFormat4.Location = New System.Drawing.Point(75, 335)
        Me.lblFormat4.Name = "lblFormat4"
        Me.lblFormat4.Size = New System.Drawing.Size(61, 16)
        Me.lblFormat4.TabIndex = 181
        Me.lblFormat4.Text = "Common"
        '
        'lblType4
        '
        Me.lblType4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblType4.AutoSize = True
        Me.lblType4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblType4.Location = New System.Drawing.Point(75, 310)
        Me.lblType4.Name = "lblType4"
        Me.lblType4.Size = New System.Drawing.Size(47, 16)
        Me.lblType4.TabIndex = 180
        Me.lblType4.Text = "Oracle"
        '
        'lblColumn3
        '
        Me.lblColumn3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblColumn3.AutoSize = True
        Me.lblColumn3.Location = New System.Drawing.Point(7, 395)
        Me.lblColumn3.Name = "lblColumn3"
        Me.lblColumn3.Size = New System.Drawing.Size(52, 16)
        Me.lblColumn3.TabIndex = 179
        Me.lblColumn3.Text = "Column"
        '
        'lblTable3
        '
        Me.lblTable3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTable3.AutoSize = True
        Me.lblTable3.Location = New System.Drawing.Point(7, 375)
        Me.lblTable3.Name = "lblTable3"
        Me.lblTable3.Size = New System.Drawing.Size(43, 16)
        Me.lblTable3.TabIndex = 178
        Me.lblTable3.Text = "Table"
        '
        'lblBasis3
        '
        Me.lblBasis3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBasis3.AutoSize = True
        Me.lblBasis3.Location = New System.Drawing.Point(7, 352)
        Me.lblBasis3.Name = "lblBasis3"
        Me.lblBasis3.Size = New System.Drawing.Size(41, 16)
        Me.lblBasis3.TabIndex = 177
        Me.lblBasis3.Text = "Basis"
        '
        'lblFormat3
        '
        Me.lblFormat3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFormat3.AutoSize = True
        Me.lblFormat3.Location = New System.Drawing.Point(7, 335)
        Me.lblFormat3.Name = "lblFormat3"
        Me.lblFormat3.Size = New System.Drawing.Size(49, 16)
        Me.lblFormat3.TabIndex = 176
        Me.lblFormat3.Text = "Format"
        '
        'lblType3
        '
        Me.lblType3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblType3.AutoSize = True
        Me.lblType3.Location = New System.Drawing.Point(7, 310)
        Me.lblType3.Name = "lblType3"
        Me.lblType3.Size = New System.Drawing.Size(39, 16)
        Me.lblType3.TabIndex = 175
        Me.lblType3.Text = "Type"
        '
        'lstTargets
        '
        Me.lstTargets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTargets.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lstTargets.FormattingEnabled = True
        Me.lstTargets.ItemHeight = 16
        Me.lstTargets.Location = New System.Drawing.Point(7, 21)
        Me.lstTargets.Name = "lstTargets"
        Me.lstTargets.Size = New System.Drawing.Size(159, 276)
        Me.lstTargets.TabIndex = 174
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdPlus, Me.cmdMinus})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip2.Location = New System.Drawing.Point(256, 133)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(37, 78)
        Me.ToolStrip2.TabIndex = 188
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'cmdPlus
        '
        Me.cmdPlus.BackColor = System.Drawing.SystemColors.HighlightText
        Me.cmdPlus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPlus.Image = CType(resources.GetObject("cmdPlus.Image"), System.Drawing.Image)
        Me.cmdPlus.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdPlus.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPlus.Name = "cmdPlus"
        Me.cmdPlus.Size = New System.Drawing.Size(36, 36)
        Me.cmdPlus.Text = "ToolStripButton1"
        '
        'cmdMinus
        '
        Me.cmdMinus.BackColor = System.Drawing.Color.White
        Me.cmdMinus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdMinus.Image = CType(resources.GetObject("cmdMinus.Image"), System.Drawing.Image)
        Me.cmdMinus.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdMinus.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdMinus.Name = "cmdMinus"
        Me.cmdMinus.Size = New System.Drawing.Size(36, 36)
        Me.cmdMinus.Text = "ToolStripButton2"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdCSV})
        Me.ToolStrip3.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip3.Location = New System.Drawing.Point(717, 1)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(21, 20)
        Me.ToolStrip3.TabIndex = 189
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'cmdCSV
        '
        Me.cmdCSV.AutoSize = False
        Me.cmdCSV.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCSV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCSV.Image = CType(resources.GetObject("cmdCSV.Image"), System.Drawing.Image)
        Me.cmdCSV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCSV.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.cmdCSV.Name = "cmdCSV"
        Me.cmdCSV.Size = New System.Drawing.Size(20, 18)
        Me.cmdCSV.Text = "ToolStripButton1"
        '
        'lblCSV
        '
        Me.lblCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCSV.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCSV.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCSV.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCSV.Location = New System.Drawing.Point(565, -1)
        Me.lblCSV.Name = "lblCSV"
        Me.lblCSV.Size = New System.Drawing.Size(209, 21)
        Me.lblCSV.TabIndex = 190
        '
        'frmTrg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(884, 460)
        Me.Controls.Add(Me.lblCSV)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.fraTargets)
        Me.Controls.Add(Me.fraSources)
        Me.Controls.Add(Me.fraVariables)
        Me.Controls.Add(Me.fraValues)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.lblTitle)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmTrg"
        Me.ShowInTaskbar = False
        Me.Text = "frmTrg"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraValues.ResumeLayout(False)
        Me.fraValues.PerformLayout()
        Me.fraVariables.ResumeLayout(False)
        Me.fraVariables.PerformLayout()
        Me.fraSources.ResumeLayout(False)
        Me.fraSources.PerformLayout()
        Me.fraTargets.ResumeLayout(False)
        Me.fraTargets.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTitle As Label
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents Separator105 As ToolStripSeparator
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents fraValues As GroupBox
    Friend WithEvents optPrefix2 As RadioButton
    Friend WithEvents optSuffix2 As RadioButton
    Friend WithEvents fraVariables As GroupBox
    Friend WithEvents optPrefix1 As RadioButton
    Friend WithEvents optSuffix1 As RadioButton
    Friend WithEvents fraSources As GroupBox
    Friend WithEvents lblColumn2 As Label
    Friend WithEvents lblTable2 As Label
    Friend WithEvents lblBasis2 As Label
    Friend WithEvents lblFormat2 As Label
    Friend WithEvents lblType2 As Label
    Friend WithEvents lblColumn1 As Label
    Friend WithEvents lblTable1 As Label
    Friend WithEvents lblBasis1 As Label
    Friend WithEvents lblFormat1 As Label
    Friend WithEvents lblType1 As Label
    Friend WithEvents lstSources As ListBox
    Friend WithEvents fraTargets As GroupBox
    Friend WithEvents txtTable4 As TextBox
    Friend WithEvents lblColumn4 As Label
    Friend WithEvents lblBasis4 As Label
    Friend WithEvents lblFormat4 As Label
    Friend WithEvents lblType4 As Label
    Friend WithEvents lblColumn3 As Label
    Friend WithEvents lblTable3 As Label
    Friend WithEvents lblBasis3 As Label
    Friend WithEvents lblFormat3 As Label
    Friend WithEvents lblType3 As Label
    Friend WithEvents lstTargets As ListBox
    Friend WithEvents txtCode20 As TextBox
    Friend WithEvents lblVal0 As Label
    Friend WithEvents txtCode21 As TextBox
    Friend WithEvents lblVal1 As Label
    Friend WithEvents txtCode22 As TextBox
    Friend WithEvents lblVal2 As Label
    Friend WithEvents lblDelim2 As Label
    Friend WithEvents cboDelim2 As ComboBox
    Friend WithEvents lblDelim1 As Label
    Friend WithEvents cboDelim1 As ComboBox
    Friend WithEvents lblCode2 As Label
    Friend WithEvents txtCode110 As TextBox
    Friend WithEvents lblQty10 As Label
    Friend WithEvents txtCode111 As TextBox
    Friend WithEvents lblQty11 As Label
    Friend WithEvents txtCode112 As TextBox
    Friend WithEvents lblQty12 As Label
    Friend WithEvents txtCode19 As TextBox
    Friend WithEvents lblQty9 As Label
    Friend WithEvents txtCode16 As TextBox
    Friend WithEvents lblQty6 As Label
    Friend WithEvents txtCode17 As TextBox
    Friend WithEvents lblQty7 As Label
    Friend WithEvents txtCode18 As TextBox
    Friend WithEvents lblQty8 As Label
    Friend WithEvents txtCode13 As TextBox
    Friend WithEvents lblQty3 As Label
    Friend WithEvents txtCode14 As TextBox
    Friend WithEvents lblQty4 As Label
    Friend WithEvents txtCode15 As TextBox
    Friend WithEvents lblQty5 As Label
    Friend WithEvents lblCode1 As Label
    Friend WithEvents txtCode10 As TextBox
    Friend WithEvents lblQty0 As Label
    Friend WithEvents txtCode11 As TextBox
    Friend WithEvents lblQty1 As Label
    Friend WithEvents txtCode12 As TextBox
    Friend WithEvents lblQty2 As Label
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents cmdPlus As ToolStripButton
    Friend WithEvents cmdMinus As ToolStripButton
    Friend WithEvents ToolStrip3 As ToolStrip
    Friend WithEvents cmdCSV As ToolStripButton
    Friend WithEvents lblCSV As Label
    Friend WithEvents cmdExcel As ToolStripButton
End Class
End Namespace
