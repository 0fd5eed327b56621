Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmYld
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmYld))
        Me.tabRep = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Frame20 = New System.Windows.Forms.GroupBox
        Me.chkPlusMsrd0 = New System.Windows.Forms.CheckBox
        Me.optClose0 = New System.Windows.Forms.RadioButton
        Me.optPeriod0 = New System.Windows.Forms.RadioButton
        Me.Frame10 = New System.Windows.Forms.GroupBox
        Me.optPubl0 = New System.Windows.Forms.RadioButton
        Me.optPriv0 = New System.Windows.Forms.RadioButton
        Me.cmdClosing0 = New System.Windows.Forms.Button
        Me.lblClosing20 = New System.Windows.Forms.Label
        Me.lblClosing0 = New System.Windows.Forms.Label
        Me.cmdOpening0 = New System.Windows.Forms.Button
        Me.lblOpening20 = New System.Windows.Forms.Label
        Me.lblOpening0 = New System.Windows.Forms.Label
        Me.lblPath0 = New System.Windows.Forms.Label
        Me.lstDates0 = New System.Windows.Forms.ListBox
        Me.lblDates0 = New System.Windows.Forms.Label
        Me.lstSheets0 = New System.Windows.Forms.ListBox
        Me.lblSheets0 = New System.Windows.Forms.Label
        Me.lstBooks0 = New System.Windows.Forms.ListBox
        Me.lblBooks0 = New System.Windows.Forms.Label
        Me.lblTitle0 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lstSheets1 = New System.Windows.Forms.ListBox
        Me.lblSheets1 = New System.Windows.Forms.Label
        Me.lstBooks1 = New System.Windows.Forms.ListBox
        Me.lblBooks1 = New System.Windows.Forms.Label
        Me.Frame11 = New System.Windows.Forms.GroupBox
        Me.optPubl1 = New System.Windows.Forms.RadioButton
        Me.optPriv1 = New System.Windows.Forms.RadioButton
        Me.lblTitle1 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.lblDesc = New System.Windows.Forms.Label
        Me.lblNode = New System.Windows.Forms.Label
        Me.lblQuantities = New System.Windows.Forms.Label
        Me.lvwTag0 = New System.Windows.Forms.ListView
        Me.cmdDown = New System.Windows.Forms.Button
        Me.cmdUp = New System.Windows.Forms.Button
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.lstGM = New System.Windows.Forms.ListBox
        Me.cboGroup = New System.Windows.Forms.ComboBox
        Me.lblGroup = New System.Windows.Forms.Label
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator
        Me.lblNew = New System.Windows.Forms.ToolStripLabel
        Me.cmdNew = New System.Windows.Forms.ToolStripButton
        Me.sepNew = New System.Windows.Forms.ToolStripSeparator
        Me.lblOK = New System.Windows.Forms.ToolStripLabel
        Me.cmdOK = New System.Windows.Forms.ToolStripButton
        Me.sepOK = New System.Windows.Forms.ToolStripSeparator
        Me.lblEdit = New System.Windows.Forms.ToolStripLabel
        Me.cmdEdit = New System.Windows.Forms.ToolStripButton
        Me.sepEdit = New System.Windows.Forms.ToolStripSeparator
        Me.lblSave = New System.Windows.Forms.ToolStripLabel
        Me.cmdSave = New System.Windows.Forms.ToolStripButton
        Me.sepSave = New System.Windows.Forms.ToolStripSeparator
        Me.lblDelete = New System.Windows.Forms.ToolStripLabel
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton
        Me.sepDelete = New System.Windows.Forms.ToolStripSeparator
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tabRep.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Frame20.SuspendLayout()
        Me.Frame10.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Frame11.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabRep
        '
        Me.tabRep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabRep.Controls.Add(Me.TabPage1)
        Me.tabRep.Controls.Add(Me.TabPage2)
        Me.tabRep.Controls.Add(Me.TabPage3)
        Me.tabRep.Location = New System.Drawing.Point(0, 0)
        Me.tabRep.Name = "tabRep"
        Me.tabRep.SelectedIndex = 0
        Me.tabRep.Size = New System.Drawing.Size(802, 445)
        Me.tabRep.TabIndex = 23
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage1.Controls.Add(Me.Frame20)
        Me.TabPage1.Controls.Add(Me.Frame10)
        Me.TabPage1.Controls.Add(Me.cmdClosing0)
        Me.TabPage1.Controls.Add(Me.lblClosing20)
        Me.TabPage1.Controls.Add(Me.lblClosing0)
        Me.TabPage1.Controls.Add(Me.cmdOpening0)
        Me.TabPage1.Controls.Add(Me.lblOpening20)
        Me.TabPage1.Controls.Add(Me.lblOpening0)
        Me.TabPage1.Controls.Add(Me.lblPath0)
        Me.TabPage1.Controls.Add(Me.lstDates0)
        Me.TabPage1.Controls.Add(Me.lblDates0)
        Me.TabPage1.Controls.Add(Me.lstSheets0)
        Me.TabPage1.Controls.Add(Me.lblSheets0)
        Me.TabPage1.Controls.Add(Me.lstBooks0)
        Me.TabPage1.Controls.Add(Me.lblBooks0)
        Me.TabPage1.Controls.Add(Me.lblTitle0)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(794, 416)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1-Create"
        '
        'Frame20
        '
        Me.Frame20.Controls.Add(Me.chkPlusMsrd0)
        Me.Frame20.Controls.Add(Me.optClose0)
        Me.Frame20.Controls.Add(Me.optPeriod0)
        Me.Frame20.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame20.Location = New System.Drawing.Point(480, 241)
        Me.Frame20.Name = "Frame20"
        Me.Frame20.Size = New System.Drawing.Size(151, 138)
        Me.Frame20.TabIndex = 195
        Me.Frame20.TabStop = False
        Me.Frame20.Text = "What to report:"
        '
        'chkPlusMsrd0
        '
        Me.chkPlusMsrd0.Location = New System.Drawing.Point(11, 77)
        Me.chkPlusMsrd0.Name = "chkPlusMsrd0"
        Me.chkPlusMsrd0.Size = New System.Drawing.Size(134, 53)
        Me.chkPlusMsrd0.TabIndex = 4
        Me.chkPlusMsrd0.Text = "Plus measured values"
        Me.chkPlusMsrd0.UseVisualStyleBackColor = True
        '
        'optClose0
        '
        Me.optClose0.AutoSize = True
        Me.optClose0.Location = New System.Drawing.Point(11, 51)
        Me.optClose0.Name = "optClose0"
        Me.optClose0.Size = New System.Drawing.Size(124, 20)
        Me.optClose0.TabIndex = 3
        Me.optClose0.TabStop = True
        Me.optClose0.Text = "Plus closing day"
        Me.optClose0.UseVisualStyleBackColor = True
        '
        'optPeriod0
        '
        Me.optPeriod0.AutoSize = True
        Me.optPeriod0.Location = New System.Drawing.Point(11, 30)
        Me.optPeriod0.Name = "optPeriod0"
        Me.optPeriod0.Size = New System.Drawing.Size(93, 20)
        Me.optPeriod0.TabIndex = 2
        Me.optPeriod0.TabStop = True
        Me.optPeriod0.Text = "period only"
        Me.optPeriod0.UseVisualStyleBackColor = True
        '
        'Frame10
        '
        Me.Frame10.Controls.Add(Me.optPubl0)
        Me.Frame10.Controls.Add(Me.optPriv0)
        Me.Frame10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame10.Location = New System.Drawing.Point(481, 141)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.Size = New System.Drawing.Size(151, 73)
        Me.Frame10.TabIndex = 194
        Me.Frame10.TabStop = False
        Me.Frame10.Text = "Reports:"
        '
        'optPubl0
        '
        Me.optPubl0.AutoSize = True
        Me.optPubl0.Location = New System.Drawing.Point(10, 42)
        Me.optPubl0.Name = "optPubl0"
        Me.optPubl0.Size = New System.Drawing.Size(62, 20)
        Me.optPubl0.TabIndex = 1
        Me.optPubl0.TabStop = True
        Me.optPubl0.Text = "public"
        Me.optPubl0.UseVisualStyleBackColor = True
        '
        'optPriv0
        '
        Me.optPriv0.AutoSize = True
        Me.optPriv0.Location = New System.Drawing.Point(10, 21)
        Me.optPriv0.Name = "optPriv0"
        Me.optPriv0.Size = New System.Drawing.Size(67, 20)
        Me.optPriv0.TabIndex = 0
        Me.optPriv0.TabStop = True
        Me.optPriv0.Text = "private"
        Me.optPriv0.UseVisualStyleBackColor = True
        '
        'cmdClosing0
        '
        Me.cmdClosing0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClosing0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdClosing0.Image = CType(resources.GetObject("cmdClosing0.Image"), System.Drawing.Image)
        Me.cmdClosing0.Location = New System.Drawing.Point(757, 100)
        Me.cmdClosing0.Name = "cmdClosing0"
        Me.cmdClosing0.Size = New System.Drawing.Size(20, 19)
        Me.cmdClosing0.TabIndex = 193
        Me.cmdClosing0.UseVisualStyleBackColor = False
        '
        'lblClosing20
        '
        Me.lblClosing20.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblClosing20.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing20.Location = New System.Drawing.Point(480, 98)
        Me.lblClosing20.Name = "lblClosing20"
        Me.lblClosing20.Size = New System.Drawing.Size(153, 22)
        Me.lblClosing20.TabIndex = 192
        Me.lblClosing20.Text = "dd.mm.yyyy"
        '
        'lblClosing0
        '
        Me.lblClosing0.BackColor = System.Drawing.SystemColors.Control
        Me.lblClosing0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing0.Location = New System.Drawing.Point(480, 77)
        Me.lblClosing0.Name = "lblClosing0"
        Me.lblClosing0.Size = New System.Drawing.Size(153, 21)
        Me.lblClosing0.TabIndex = 191
        Me.lblClosing0.Text = "Closing date"
        '
        'cmdOpening0
        '
        Me.cmdOpening0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpening0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdOpening0.Image = CType(resources.GetObject("cmdOpening0.Image"), System.Drawing.Image)
        Me.cmdOpening0.Location = New System.Drawing.Point(757, 45)
        Me.cmdOpening0.Name = "cmdOpening0"
        Me.cmdOpening0.Size = New System.Drawing.Size(20, 19)
        Me.cmdOpening0.TabIndex = 190
        Me.cmdOpening0.UseVisualStyleBackColor = False
        '
        'lblOpening20
        '
        Me.lblOpening20.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblOpening20.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening20.Location = New System.Drawing.Point(480, 43)
        Me.lblOpening20.Name = "lblOpening20"
        Me.lblOpening20.Size = New System.Drawing.Size(153, 22)
        Me.lblOpening20.TabIndex = 189
        Me.lblOpening20.Text = "dd.mm.yyyy"
        '
        'lblOpening0
        '
        Me.lblOpening0.BackColor = System.Drawing.SystemColors.Control
        Me.lblOpening0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening0.Location = New System.Drawing.Point(480, 22)
        Me.lblOpening0.Name = "lblOpening0"
        Me.lblOpening0.Size = New System.Drawing.Size(153, 21)
        Me.lblOpening0.TabIndex = 188
        Me.lblOpening0.Text = "Opening date"
        '
        'lblPath0
        '
        Me.lblPath0.AutoSize = True
        Me.lblPath0.Location = New System.Drawing.Point(12, 391)
        Me.lblPath0.Name = "lblPath0"
        Me.lblPath0.Size = New System.Drawing.Size(38, 16)
        Me.lblPath0.TabIndex = 187
        Me.lblPath0.Text = "Path:"
        '
        'lstDates0
        '
        Me.lstDates0.FormattingEnabled = True
        Me.lstDates0.ItemHeight = 16
        Me.lstDates0.Location = New System.Drawing.Point(311, 43)
        Me.lstDates0.Name = "lstDates0"
        Me.lstDates0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDates0.Size = New System.Drawing.Size(159, 340)
        Me.lstDates0.TabIndex = 186
        '
        'lblDates0
        '
        Me.lblDates0.BackColor = System.Drawing.SystemColors.Control
        Me.lblDates0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDates0.Location = New System.Drawing.Point(311, 22)
        Me.lblDates0.Name = "lblDates0"
        Me.lblDates0.Size = New System.Drawing.Size(159, 21)
        Me.lblDates0.TabIndex = 185
        Me.lblDates0.Text = "Date"
        '
        'lstSheets0
        '
        Me.lstSheets0.FormattingEnabled = True
        Me.lstSheets0.ItemHeight = 16
        Me.lstSheets0.Location = New System.Drawing.Point(158, 43)
        Me.lstSheets0.Name = "lstSheets0"
        Me.lstSheets0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstSheets0.Size = New System.Drawing.Size(156, 340)
        Me.lstSheets0.TabIndex = 184
        '
        'lblSheets0
        '
        Me.lblSheets0.BackColor = System.Drawing.SystemColors.Control
        Me.lblSheets0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSheets0.Location = New System.Drawing.Point(158, 22)
        Me.lblSheets0.Name = "lblSheets0"
        Me.lblSheets0.Size = New System.Drawing.Size(156, 21)
        Me.lblSheets0.TabIndex = 183
        Me.lblSheets0.Text = "Sheet"
        '
        'lstBooks0
        '
        Me.lstBooks0.FormattingEnabled = True
        Me.lstBooks0.ItemHeight = 16
        Me.lstBooks0.Location = New System.Drawing.Point(8, 43)
        Me.lstBooks0.Name = "lstBooks0"
        Me.lstBooks0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstBooks0.Size = New System.Drawing.Size(153, 340)
        Me.lstBooks0.TabIndex = 182
        '
        'lblBooks0
        '
        Me.lblBooks0.BackColor = System.Drawing.SystemColors.Control
        Me.lblBooks0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBooks0.Location = New System.Drawing.Point(8, 22)
        Me.lblBooks0.Name = "lblBooks0"
        Me.lblBooks0.Size = New System.Drawing.Size(153, 21)
        Me.lblBooks0.TabIndex = 181
        Me.lblBooks0.Text = "Book"
        '
        'lblTitle0
        '
        Me.lblTitle0.AutoSize = True
        Me.lblTitle0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle0.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle0.Location = New System.Drawing.Point(5, 2)
        Me.lblTitle0.Name = "lblTitle0"
        Me.lblTitle0.Size = New System.Drawing.Size(91, 16)
        Me.lblTitle0.TabIndex = 180
        Me.lblTitle0.Text = "New reports"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage2.Controls.Add(Me.lstSheets1)
        Me.TabPage2.Controls.Add(Me.lblSheets1)
        Me.TabPage2.Controls.Add(Me.lstBooks1)
        Me.TabPage2.Controls.Add(Me.lblBooks1)
        Me.TabPage2.Controls.Add(Me.Frame11)
        Me.TabPage2.Controls.Add(Me.lblTitle1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(650, 416)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2-Open"
        '
        'lstSheets1
        '
        Me.lstSheets1.FormattingEnabled = True
        Me.lstSheets1.ItemHeight = 16
        Me.lstSheets1.Location = New System.Drawing.Point(217, 48)
        Me.lstSheets1.Name = "lstSheets1"
        Me.lstSheets1.Size = New System.Drawing.Size(156, 340)
        Me.lstSheets1.TabIndex = 199
        '
        'lblSheets1
        '
        Me.lblSheets1.BackColor = System.Drawing.SystemColors.Control
        Me.lblSheets1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSheets1.Location = New System.Drawing.Point(217, 27)
        Me.lblSheets1.Name = "lblSheets1"
        Me.lblSheets1.Size = New System.Drawing.Size(156, 21)
        Me.lblSheets1.TabIndex = 198
        Me.lblSheets1.Text = "Sheet"
        '
        'lstBooks1
        '
        Me.lstBooks1.FormattingEnabled = True
        Me.lstBooks1.ItemHeight = 16
        Me.lstBooks1.Location = New System.Drawing.Point(67, 48)
        Me.lstBooks1.Name = "lstBooks1"
        Me.lstBooks1.Size = New System.Drawing.Size(153, 340)
        Me.lstBooks1.TabIndex = 197
        '
        'lblBooks1
        '
        Me.lblBooks1.BackColor = System.Drawing.SystemColors.Control
        Me.lblBooks1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBooks1.Location = New System.Drawing.Point(67, 27)
        Me.lblBooks1.Name = "lblBooks1"
        Me.lblBooks1.Size = New System.Drawing.Size(153, 21)
        Me.lblBooks1.TabIndex = 196
        Me.lblBooks1.Text = "Book"
        '
        'Frame11
        '
        Me.Frame11.Controls.Add(Me.optPubl1)
        Me.Frame11.Controls.Add(Me.optPriv1)
        Me.Frame11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame11.Location = New System.Drawing.Point(429, 48)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.Size = New System.Drawing.Size(151, 73)
        Me.Frame11.TabIndex = 195
        Me.Frame11.TabStop = False
        Me.Frame11.Text = "Reports:"
        '
        'optPubl1
        '
        Me.optPubl1.AutoSize = True
        Me.optPubl1.Location = New System.Drawing.Point(10, 42)
        Me.optPubl1.Name = "optPubl1"
        Me.optPubl1.Size = New System.Drawing.Size(62, 20)
        Me.optPubl1.TabIndex = 1
        Me.optPubl1.TabStop = True
        Me.optPubl1.Text = "public"
        Me.optPubl1.UseVisualStyleBackColor = True
        '
        'optPriv1
        '
        Me.optPriv1.AutoSize = True
        Me.optPriv1.Location = New System.Drawing.Point(10, 21)
        Me.optPriv1.Name = "optPriv1"
        Me.optPriv1.Size = New System.Drawing.Size(67, 20)
        Me.optPriv1.TabIndex = 0
        Me.optPriv1.TabStop = True
        Me.optPriv1.Text = "private"
        Me.optPriv1.UseVisualStyleBackColor = True
        '
        'lblTitle1
        '
        Me.lblTitle1.AutoSize = True
        Me.lblTitle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle1.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle1.Location = New System.Drawing.Point(5, 2)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(115, 16)
        Me.lblTitle1.TabIndex = 181
        Me.lblTitle1.Text = "Viewing reports"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage3.Controls.Add(Me.lblDesc)
        Me.TabPage3.Controls.Add(Me.lblNode)
        Me.TabPage3.Controls.Add(Me.lblQuantities)
        Me.TabPage3.Controls.Add(Me.lvwTag0)
        Me.TabPage3.Controls.Add(Me.cmdDown)
        Me.TabPage3.Controls.Add(Me.cmdUp)
        Me.TabPage3.Controls.Add(Me.cmdRemove)
        Me.TabPage3.Controls.Add(Me.cmdAdd)
        Me.TabPage3.Controls.Add(Me.lstGM)
        Me.TabPage3.Controls.Add(Me.cboGroup)
        Me.TabPage3.Controls.Add(Me.lblGroup)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(650, 416)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "3-Templates"
        '
        'lblDesc
        '
        Me.lblDesc.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblDesc.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblDesc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.Location = New System.Drawing.Point(143, 21)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(264, 21)
        Me.lblDesc.TabIndex = 192
        Me.lblDesc.Text = "Description"
        '
        'lblNode
        '
        Me.lblNode.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblNode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblNode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNode.Location = New System.Drawing.Point(5, 21)
        Me.lblNode.Name = "lblNode"
        Me.lblNode.Size = New System.Drawing.Size(142, 21)
        Me.lblNode.TabIndex = 191
        Me.lblNode.Text = "Node"
        '
        'lblQuantities
        '
        Me.lblQuantities.AutoSize = True
        Me.lblQuantities.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblQuantities.ForeColor = System.Drawing.Color.Blue
        Me.lblQuantities.Location = New System.Drawing.Point(5, 2)
        Me.lblQuantities.Name = "lblQuantities"
        Me.lblQuantities.Size = New System.Drawing.Size(96, 16)
        Me.lblQuantities.TabIndex = 190
        Me.lblQuantities.Text = "List of nodes"
        '
        'lvwTag0
        '
        Me.lvwTag0.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwTag0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lvwTag0.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lvwTag0.FullRowSelect = True
        Me.lvwTag0.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwTag0.Location = New System.Drawing.Point(5, 43)
        Me.lvwTag0.MultiSelect = False
        Me.lvwTag0.Name = "lvwTag0"
        Me.lvwTag0.Size = New System.Drawing.Size(402, 348)
        Me.lvwTag0.TabIndex = 189
        Me.lvwTag0.UseCompatibleStateImageBehavior = False
        Me.lvwTag0.View = System.Windows.Forms.View.Details
        '
        'cmdDown
        '
        Me.cmdDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDown.BackColor = System.Drawing.Color.White
        Me.cmdDown.Image = CType(resources.GetObject("cmdDown.Image"), System.Drawing.Image)
        Me.cmdDown.Location = New System.Drawing.Point(619, 125)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(27, 26)
        Me.cmdDown.TabIndex = 188
        Me.cmdDown.UseVisualStyleBackColor = False
        '
        'cmdUp
        '
        Me.cmdUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUp.BackColor = System.Drawing.Color.White
        Me.cmdUp.Image = CType(resources.GetObject("cmdUp.Image"), System.Drawing.Image)
        Me.cmdUp.Location = New System.Drawing.Point(619, 93)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(27, 26)
        Me.cmdUp.TabIndex = 187
        Me.cmdUp.UseVisualStyleBackColor = False
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.BackColor = System.Drawing.Color.White
        Me.cmdRemove.Image = CType(resources.GetObject("cmdRemove.Image"), System.Drawing.Image)
        Me.cmdRemove.Location = New System.Drawing.Point(619, 43)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(27, 26)
        Me.cmdRemove.TabIndex = 186
        Me.cmdRemove.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.Color.White
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(419, 43)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(27, 26)
        Me.cmdAdd.TabIndex = 185
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'lstGM
        '
        Me.lstGM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstGM.FormattingEnabled = True
        Me.lstGM.ItemHeight = 16
        Me.lstGM.Location = New System.Drawing.Point(455, 43)
        Me.lstGM.Name = "lstGM"
        Me.lstGM.Size = New System.Drawing.Size(158, 340)
        Me.lstGM.TabIndex = 184
        '
        'cboGroup
        '
        Me.cboGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cboGroup.FormattingEnabled = True
        Me.cboGroup.Location = New System.Drawing.Point(455, 21)
        Me.cboGroup.Name = "cboGroup"
        Me.cboGroup.Size = New System.Drawing.Size(159, 21)
        Me.cboGroup.TabIndex = 183
        '
        'lblGroup
        '
        Me.lblGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblGroup.AutoSize = True
        Me.lblGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblGroup.ForeColor = System.Drawing.Color.Blue
        Me.lblGroup.Location = New System.Drawing.Point(452, 2)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(86, 16)
        Me.lblGroup.TabIndex = 182
        Me.lblGroup.Text = "Macronode"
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblCancel, Me.cmdCancel, Me.sepCancel, Me.lblNew, Me.cmdNew, Me.sepNew, Me.lblOK, Me.cmdOK, Me.sepOK, Me.lblEdit, Me.cmdEdit, Me.sepEdit, Me.lblSave, Me.cmdSave, Me.sepSave, Me.lblDelete, Me.cmdDelete, Me.sepDelete, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(808, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 445)
        Me.ToolStrip1.TabIndex = 24
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(75, 14)
        Me.lblCancel.Text = "Close:"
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
        'lblNew
        '
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblNew.Size = New System.Drawing.Size(75, 14)
        Me.lblNew.Text = "New"
        Me.lblNew.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdNew
        '
        Me.cmdNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(75, 36)
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdNew.ToolTipText = "New"
        '
        'sepNew
        '
        Me.sepNew.Name = "sepNew"
        Me.sepNew.Size = New System.Drawing.Size(75, 6)
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(75, 14)
        Me.lblOK.Text = "Save:"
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
        'lblEdit
        '
        Me.lblEdit.Name = "lblEdit"
        Me.lblEdit.Size = New System.Drawing.Size(75, 14)
        Me.lblEdit.Text = "Edit"
        '
        'cmdEdit
        '
        Me.cmdEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdEdit.Image = CType(resources.GetObject("cmdEdit.Image"), System.Drawing.Image)
        Me.cmdEdit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(75, 36)
        Me.cmdEdit.ToolTipText = "Save"
        '
        'sepEdit
        '
        Me.sepEdit.Name = "sepEdit"
        Me.sepEdit.Size = New System.Drawing.Size(75, 6)
        '
        'lblSave
        '
        Me.lblSave.Name = "lblSave"
        Me.lblSave.Size = New System.Drawing.Size(75, 14)
        Me.lblSave.Text = "Rename"
        '
        'cmdSave
        '
        Me.cmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 36)
        Me.cmdSave.Text = "Save"
        '
        'sepSave
        '
        Me.sepSave.Name = "sepSave"
        Me.sepSave.Size = New System.Drawing.Size(75, 6)
        '
        'lblDelete
        '
        Me.lblDelete.Name = "lblDelete"
        Me.lblDelete.Size = New System.Drawing.Size(75, 14)
        Me.lblDelete.Text = "Delete"
        '
        'cmdDelete
        '
        Me.cmdDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 36)
        '
        'sepDelete
        '
        Me.sepDelete.Name = "sepDelete"
        Me.sepDelete.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdHelp.Text = "ToolStripButton1"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
        '
        'frmYld
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(884, 443)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.tabRep)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmYld"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmYld"
        Me.tabRep.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Frame20.ResumeLayout(False)
        Me.Frame20.PerformLayout()
        Me.Frame10.ResumeLayout(False)
        Me.Frame10.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.Frame11.ResumeLayout(False)
        Me.Frame11.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabRep As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepOK As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblSave As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepSave As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblDelete As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepDelete As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents lblNode As System.Windows.Forms.Label
    Friend WithEvents lblQuantities As System.Windows.Forms.Label
    Friend WithEvents lvwTag0 As System.Windows.Forms.ListView
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lstGM As System.Windows.Forms.ListBox
    Friend WithEvents cboGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblGroup As System.Windows.Forms.Label
    Friend WithEvents lblNew As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepNew As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblEdit As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepEdit As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lstDates0 As System.Windows.Forms.ListBox
    Friend WithEvents lblDates0 As System.Windows.Forms.Label
    Friend WithEvents lstSheets0 As System.Windows.Forms.ListBox
    Friend WithEvents lblSheets0 As System.Windows.Forms.Label
    Friend WithEvents lstBooks0 As System.Windows.Forms.ListBox
    Friend WithEvents lblBooks0 As System.Windows.Forms.Label
    Friend WithEvents lblTitle0 As System.Windows.Forms.Label
    Friend WithEvents lblTitle1 As System.Windows.Forms.Label
    Friend WithEvents Frame20 As System.Windows.Forms.GroupBox
    Friend WithEvents Frame10 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClosing0 As System.Windows.Forms.Button
    Friend WithEvents lblClosing20 As System.Windows.Forms.Label
    Friend WithEvents lblClosing0 As System.Windows.Forms.Label
    Friend WithEvents cmdOpening0 As System.Windows.Forms.Button
    Friend WithEvents lblOpening20 As System.Windows.Forms.Label
    Friend WithEvents lblOpening0 As System.Windows.Forms.Label
    Friend WithEvents lblPath0 As System.Windows.Forms.Label
    Friend WithEvents chkPlusMsrd0 As System.Windows.Forms.CheckBox
    Friend WithEvents optClose0 As System.Windows.Forms.RadioButton
    Friend WithEvents optPeriod0 As System.Windows.Forms.RadioButton
    Friend WithEvents optPubl0 As System.Windows.Forms.RadioButton
    Friend WithEvents optPriv0 As System.Windows.Forms.RadioButton
    Friend WithEvents lstSheets1 As System.Windows.Forms.ListBox
    Friend WithEvents lblSheets1 As System.Windows.Forms.Label
    Friend WithEvents lstBooks1 As System.Windows.Forms.ListBox
    Friend WithEvents lblBooks1 As System.Windows.Forms.Label
    Friend WithEvents Frame11 As System.Windows.Forms.GroupBox
    Friend WithEvents optPubl1 As System.Windows.Forms.RadioButton
    Friend WithEvents optPriv1 As System.Windows.Forms.RadioButton
End Class
End Namespace
