Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRep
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRep))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdExit = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.lblNew = New System.Windows.Forms.ToolStripLabel()
        Me.cmdNew = New System.Windows.Forms.ToolStripButton()
        Me.sepNew = New System.Windows.Forms.ToolStripSeparator()
        Me.lblEdit = New System.Windows.Forms.ToolStripLabel()
        Me.cmdEdit = New System.Windows.Forms.ToolStripButton()
        Me.sepEdit = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCheck = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCheck = New System.Windows.Forms.ToolStripButton()
        Me.sepCheck = New System.Windows.Forms.ToolStripSeparator()
        Me.lblDelete = New System.Windows.Forms.ToolStripLabel()
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton()
        Me.sepDelete = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tabRep = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Frame20 = New System.Windows.Forms.GroupBox()
        Me.chkName0 = New System.Windows.Forms.CheckBox()
        Me.Frame10 = New System.Windows.Forms.GroupBox()
        Me.optPubl0 = New System.Windows.Forms.RadioButton()
        Me.optPriv0 = New System.Windows.Forms.RadioButton()
        Me.cmdClosing0 = New System.Windows.Forms.Button()
        Me.lblClosing20 = New System.Windows.Forms.Label()
        Me.lblClosing0 = New System.Windows.Forms.Label()
        Me.cmdOpening0 = New System.Windows.Forms.Button()
        Me.lblOpening20 = New System.Windows.Forms.Label()
        Me.lblOpening0 = New System.Windows.Forms.Label()
        Me.lblPath0 = New System.Windows.Forms.Label()
        Me.lstDates0 = New System.Windows.Forms.ListBox()
        Me.lblDates0 = New System.Windows.Forms.Label()
        Me.lstSheets0 = New System.Windows.Forms.ListBox()
        Me.lblSheets0 = New System.Windows.Forms.Label()
        Me.lstBooks0 = New System.Windows.Forms.ListBox()
        Me.lblBooks0 = New System.Windows.Forms.Label()
        Me.lblTitle0 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblPath1 = New System.Windows.Forms.Label()
        Me.Frame21 = New System.Windows.Forms.GroupBox()
        Me.optCoded1 = New System.Windows.Forms.RadioButton()
        Me.optAll1 = New System.Windows.Forms.RadioButton()
        Me.lstSheets1 = New System.Windows.Forms.ListBox()
        Me.lblSheets1 = New System.Windows.Forms.Label()
        Me.lstBooks1 = New System.Windows.Forms.ListBox()
        Me.lblBooks1 = New System.Windows.Forms.Label()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.optPubl1 = New System.Windows.Forms.RadioButton()
        Me.optPriv1 = New System.Windows.Forms.RadioButton()
        Me.lblTitle1 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lblPath2 = New System.Windows.Forms.Label()
        Me.lstSheets2 = New System.Windows.Forms.ListBox()
        Me.lblSheets2 = New System.Windows.Forms.Label()
        Me.lstBooks2 = New System.Windows.Forms.ListBox()
        Me.lblBooks2 = New System.Windows.Forms.Label()
        Me.Frame12 = New System.Windows.Forms.GroupBox()
        Me.optPubl2 = New System.Windows.Forms.RadioButton()
        Me.optPriv2 = New System.Windows.Forms.RadioButton()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.tabRep.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Frame20.SuspendLayout()
        Me.Frame10.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Frame21.SuspendLayout()
        Me.Frame11.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Frame12.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblCancel, Me.cmdExit, Me.sepCancel, Me.lblNew, Me.cmdNew, Me.sepNew, Me.lblEdit, Me.cmdEdit, Me.sepEdit, Me.lblCheck, Me.cmdCheck, Me.sepCheck, Me.lblDelete, Me.cmdDelete, Me.sepDelete, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(664, -1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 445)
        Me.ToolStrip1.TabIndex = 26
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(75, 14)
        Me.lblCancel.Text = "Close"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdExit
        '
        Me.cmdExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdExit.Image = CType(resources.GetObject("cmdExit.Image"), System.Drawing.Image)
        Me.cmdExit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(75, 36)
        Me.cmdExit.Text = "Cancel"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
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
        Me.cmdNew.Size = New System.Drawing.Size(75, 33)
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdNew.ToolTipText = "New"
        '
        'sepNew
        '
        Me.sepNew.Name = "sepNew"
        Me.sepNew.Size = New System.Drawing.Size(75, 6)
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
        'lblCheck
        '
        Me.lblCheck.Name = "lblCheck"
        Me.lblCheck.Size = New System.Drawing.Size(75, 14)
        Me.lblCheck.Text = "Check"
        '
        'cmdCheck
        '
        Me.cmdCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCheck.Image = CType(resources.GetObject("cmdCheck.Image"), System.Drawing.Image)
        Me.cmdCheck.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(75, 36)
        Me.cmdCheck.Text = "Save"
        '
        'sepCheck
        '
        Me.sepCheck.Name = "sepCheck"
        Me.sepCheck.Size = New System.Drawing.Size(75, 6)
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
        'tabRep
        '
        Me.tabRep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabRep.Controls.Add(Me.TabPage1)
        Me.tabRep.Controls.Add(Me.TabPage2)
        Me.tabRep.Controls.Add(Me.TabPage3)
        Me.tabRep.Location = New System.Drawing.Point(0, -1)
        Me.tabRep.Name = "tabRep"
        Me.tabRep.SelectedIndex = 0
        Me.tabRep.Size = New System.Drawing.Size(658, 445)
        Me.tabRep.TabIndex = 25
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
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(650, 419)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1-Create"
        '
        'Frame20
        '
        Me.Frame20.Controls.Add(Me.chkName0)
        Me.Frame20.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame20.Location = New System.Drawing.Point(480, 300)
        Me.Frame20.Name = "Frame20"
        Me.Frame20.Size = New System.Drawing.Size(151, 78)
        Me.Frame20.TabIndex = 195
        Me.Frame20.TabStop = False
        Me.Frame20.Text = "Naming reports:"
        '
        'chkName0
        '
        Me.chkName0.Location = New System.Drawing.Point(9, 19)
        Me.chkName0.Name = "chkName0"
        Me.chkName0.Size = New System.Drawing.Size(134, 53)
        Me.chkName0.TabIndex = 4
        Me.chkName0.Text = "Append closing date of period"
        Me.chkName0.UseVisualStyleBackColor = True
        '
        'Frame10
        '
        Me.Frame10.Controls.Add(Me.optPubl0)
        Me.Frame10.Controls.Add(Me.optPriv0)
        Me.Frame10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame10.Location = New System.Drawing.Point(480, 172)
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
        Me.optPubl0.Size = New System.Drawing.Size(53, 17)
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
        Me.optPriv0.Size = New System.Drawing.Size(57, 17)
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
        Me.cmdClosing0.Location = New System.Drawing.Point(613, 111)
        Me.cmdClosing0.Name = "cmdClosing0"
        Me.cmdClosing0.Size = New System.Drawing.Size(20, 19)
        Me.cmdClosing0.TabIndex = 193
        Me.cmdClosing0.UseVisualStyleBackColor = False
        '
        'lblClosing20
        '
        Me.lblClosing20.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblClosing20.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing20.Location = New System.Drawing.Point(480, 109)
        Me.lblClosing20.Name = "lblClosing20"
        Me.lblClosing20.Size = New System.Drawing.Size(153, 22)
        Me.lblClosing20.TabIndex = 192
        Me.lblClosing20.Text = "dd.mm.yyyy"
        '
        'lblClosing0
        '
        Me.lblClosing0.BackColor = System.Drawing.SystemColors.Control
        Me.lblClosing0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing0.Location = New System.Drawing.Point(480, 88)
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
        Me.cmdOpening0.Location = New System.Drawing.Point(613, 56)
        Me.cmdOpening0.Name = "cmdOpening0"
        Me.cmdOpening0.Size = New System.Drawing.Size(20, 19)
        Me.cmdOpening0.TabIndex = 190
        Me.cmdOpening0.UseVisualStyleBackColor = False
        '
        'lblOpening20
        '
        Me.lblOpening20.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblOpening20.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening20.Location = New System.Drawing.Point(480, 54)
        Me.lblOpening20.Name = "lblOpening20"
        Me.lblOpening20.Size = New System.Drawing.Size(153, 22)
        Me.lblOpening20.TabIndex = 189
        Me.lblOpening20.Text = "dd.mm.yyyy"
        '
        'lblOpening0
        '
        Me.lblOpening0.BackColor = System.Drawing.SystemColors.Control
        Me.lblOpening0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening0.Location = New System.Drawing.Point(480, 33)
        Me.lblOpening0.Name = "lblOpening0"
        Me.lblOpening0.Size = New System.Drawing.Size(153, 21)
        Me.lblOpening0.TabIndex = 188
        Me.lblOpening0.Text = "Opening date"
        '
        'lblPath0
        '
        Me.lblPath0.AutoSize = True
        Me.lblPath0.Location = New System.Drawing.Point(6, 391)
        Me.lblPath0.Name = "lblPath0"
        Me.lblPath0.Size = New System.Drawing.Size(32, 13)
        Me.lblPath0.TabIndex = 187
        Me.lblPath0.Text = "Path:"
        '
        'lstDates0
        '
        Me.lstDates0.FormattingEnabled = True
        Me.lstDates0.Location = New System.Drawing.Point(311, 52)
        Me.lstDates0.Name = "lstDates0"
        Me.lstDates0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDates0.Size = New System.Drawing.Size(159, 329)
        Me.lstDates0.TabIndex = 186
        '
        'lblDates0
        '
        Me.lblDates0.BackColor = System.Drawing.SystemColors.Control
        Me.lblDates0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDates0.Location = New System.Drawing.Point(311, 32)
        Me.lblDates0.Name = "lblDates0"
        Me.lblDates0.Size = New System.Drawing.Size(159, 21)
        Me.lblDates0.TabIndex = 185
        Me.lblDates0.Text = "Date"
        '
        'lstSheets0
        '
        Me.lstSheets0.FormattingEnabled = True
        Me.lstSheets0.Location = New System.Drawing.Point(158, 52)
        Me.lstSheets0.Name = "lstSheets0"
        Me.lstSheets0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstSheets0.Size = New System.Drawing.Size(156, 329)
        Me.lstSheets0.TabIndex = 184
        '
        'lblSheets0
        '
        Me.lblSheets0.BackColor = System.Drawing.SystemColors.Control
        Me.lblSheets0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSheets0.Location = New System.Drawing.Point(158, 32)
        Me.lblSheets0.Name = "lblSheets0"
        Me.lblSheets0.Size = New System.Drawing.Size(156, 21)
        Me.lblSheets0.TabIndex = 183
        Me.lblSheets0.Text = "Sheet"
        '
        'lstBooks0
        '
        Me.lstBooks0.FormattingEnabled = True
        Me.lstBooks0.Location = New System.Drawing.Point(8, 52)
        Me.lstBooks0.Name = "lstBooks0"
        Me.lstBooks0.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstBooks0.Size = New System.Drawing.Size(153, 329)
        Me.lstBooks0.TabIndex = 182
        '
        'lblBooks0
        '
        Me.lblBooks0.BackColor = System.Drawing.SystemColors.Control
        Me.lblBooks0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBooks0.Location = New System.Drawing.Point(8, 32)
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
        Me.lblTitle0.Location = New System.Drawing.Point(5, 11)
        Me.lblTitle0.Name = "lblTitle0"
        Me.lblTitle0.Size = New System.Drawing.Size(90, 16)
        Me.lblTitle0.TabIndex = 180
        Me.lblTitle0.Text = "New reports"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage2.Controls.Add(Me.lblPath1)
        Me.TabPage2.Controls.Add(Me.Frame21)
        Me.TabPage2.Controls.Add(Me.lstSheets1)
        Me.TabPage2.Controls.Add(Me.lblSheets1)
        Me.TabPage2.Controls.Add(Me.lstBooks1)
        Me.TabPage2.Controls.Add(Me.lblBooks1)
        Me.TabPage2.Controls.Add(Me.Frame11)
        Me.TabPage2.Controls.Add(Me.lblTitle1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(650, 419)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2-Open"
        '
        'lblPath1
        '
        Me.lblPath1.AutoSize = True
        Me.lblPath1.Location = New System.Drawing.Point(6, 390)
        Me.lblPath1.Name = "lblPath1"
        Me.lblPath1.Size = New System.Drawing.Size(32, 13)
        Me.lblPath1.TabIndex = 201
        Me.lblPath1.Text = "Path:"
        '
        'Frame21
        '
        Me.Frame21.Controls.Add(Me.optCoded1)
        Me.Frame21.Controls.Add(Me.optAll1)
        Me.Frame21.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame21.Location = New System.Drawing.Point(382, 167)
        Me.Frame21.Name = "Frame21"
        Me.Frame21.Size = New System.Drawing.Size(160, 85)
        Me.Frame21.TabIndex = 200
        Me.Frame21.TabStop = False
        Me.Frame21.Text = "Reports:"
        '
        'optCoded1
        '
        Me.optCoded1.AutoSize = True
        Me.optCoded1.Location = New System.Drawing.Point(10, 42)
        Me.optCoded1.Name = "optCoded1"
        Me.optCoded1.Size = New System.Drawing.Size(126, 17)
        Me.optCoded1.TabIndex = 1
        Me.optCoded1.TabStop = True
        Me.optCoded1.Text = "&With added date only"
        Me.optCoded1.UseVisualStyleBackColor = True
        '
        'optAll1
        '
        Me.optAll1.AutoSize = True
        Me.optAll1.Location = New System.Drawing.Point(10, 21)
        Me.optAll1.Name = "optAll1"
        Me.optAll1.Size = New System.Drawing.Size(70, 17)
        Me.optAll1.TabIndex = 0
        Me.optAll1.TabStop = True
        Me.optAll1.Text = "all groups"
        Me.optAll1.UseVisualStyleBackColor = True
        '
        'lstSheets1
        '
        Me.lstSheets1.FormattingEnabled = True
        Me.lstSheets1.Location = New System.Drawing.Point(158, 53)
        Me.lstSheets1.Name = "lstSheets1"
        Me.lstSheets1.Size = New System.Drawing.Size(156, 329)
        Me.lstSheets1.TabIndex = 199
        '
        'lblSheets1
        '
        Me.lblSheets1.BackColor = System.Drawing.SystemColors.Control
        Me.lblSheets1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSheets1.Location = New System.Drawing.Point(158, 32)
        Me.lblSheets1.Name = "lblSheets1"
        Me.lblSheets1.Size = New System.Drawing.Size(156, 21)
        Me.lblSheets1.TabIndex = 198
        Me.lblSheets1.Text = "Sheet"
        '
        'lstBooks1
        '
        Me.lstBooks1.FormattingEnabled = True
        Me.lstBooks1.Location = New System.Drawing.Point(8, 53)
        Me.lstBooks1.Name = "lstBooks1"
        Me.lstBooks1.Size = New System.Drawing.Size(153, 329)
        Me.lstBooks1.TabIndex = 197
        '
        'lblBooks1
        '
        Me.lblBooks1.BackColor = System.Drawing.SystemColors.Control
        Me.lblBooks1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBooks1.Location = New System.Drawing.Point(8, 32)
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
        Me.Frame11.Location = New System.Drawing.Point(382, 53)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.Size = New System.Drawing.Size(160, 73)
        Me.Frame11.TabIndex = 195
        Me.Frame11.TabStop = False
        Me.Frame11.Text = "Reports:"
        '
        'optPubl1
        '
        Me.optPubl1.AutoSize = True
        Me.optPubl1.Location = New System.Drawing.Point(10, 42)
        Me.optPubl1.Name = "optPubl1"
        Me.optPubl1.Size = New System.Drawing.Size(53, 17)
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
        Me.optPriv1.Size = New System.Drawing.Size(57, 17)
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
        Me.lblTitle1.Location = New System.Drawing.Point(5, 11)
        Me.lblTitle1.Name = "lblTitle1"
        Me.lblTitle1.Size = New System.Drawing.Size(114, 16)
        Me.lblTitle1.TabIndex = 181
        Me.lblTitle1.Text = "Viewing reports"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Info
        Me.TabPage3.Controls.Add(Me.lblPath2)
        Me.TabPage3.Controls.Add(Me.lstSheets2)
        Me.TabPage3.Controls.Add(Me.lblSheets2)
        Me.TabPage3.Controls.Add(Me.lstBooks2)
        Me.TabPage3.Controls.Add(Me.lblBooks2)
        Me.TabPage3.Controls.Add(Me.Frame12)
        Me.TabPage3.Controls.Add(Me.lblTitle2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(650, 419)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "3-Templates"
        '
        'lblPath2
        '
        Me.lblPath2.AutoSize = True
        Me.lblPath2.Location = New System.Drawing.Point(6, 390)
        Me.lblPath2.Name = "lblPath2"
        Me.lblPath2.Size = New System.Drawing.Size(32, 13)
        Me.lblPath2.TabIndex = 206
        Me.lblPath2.Text = "Path:"
        '
        'lstSheets2
        '
        Me.lstSheets2.FormattingEnabled = True
        Me.lstSheets2.Location = New System.Drawing.Point(158, 53)
        Me.lstSheets2.Name = "lstSheets2"
        Me.lstSheets2.Size = New System.Drawing.Size(156, 329)
        Me.lstSheets2.TabIndex = 205
        '
        'lblSheets2
        '
        Me.lblSheets2.BackColor = System.Drawing.SystemColors.Control
        Me.lblSheets2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSheets2.Location = New System.Drawing.Point(158, 32)
        Me.lblSheets2.Name = "lblSheets2"
        Me.lblSheets2.Size = New System.Drawing.Size(156, 21)
        Me.lblSheets2.TabIndex = 204
        Me.lblSheets2.Text = "Sheet"
        '
        'lstBooks2
        '
        Me.lstBooks2.FormattingEnabled = True
        Me.lstBooks2.Location = New System.Drawing.Point(8, 53)
        Me.lstBooks2.Name = "lstBooks2"
        Me.lstBooks2.Size = New System.Drawing.Size(153, 329)
        Me.lstBooks2.TabIndex = 203
        '
        'lblBooks2
        '
        Me.lblBooks2.BackColor = System.Drawing.SystemColors.Control
        Me.lblBooks2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBooks2.Location = New System.Drawing.Point(8, 32)
        Me.lblBooks2.Name = "lblBooks2"
        Me.lblBooks2.Size = New System.Drawing.Size(153, 21)
        Me.lblBooks2.TabIndex = 202
        Me.lblBooks2.Text = "Book"
        '
        'Frame12
        '
        Me.Frame12.Controls.Add(Me.optPubl2)
        Me.Frame12.Controls.Add(Me.optPriv2)
        Me.Frame12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Frame12.Location = New System.Drawing.Point(382, 53)
        Me.Frame12.Name = "Frame12"
        Me.Frame12.Size = New System.Drawing.Size(160, 73)
        Me.Frame12.TabIndex = 201
        Me.Frame12.TabStop = False
        Me.Frame12.Text = "Reports:"
        '
        'optPubl2
        '
        Me.optPubl2.AutoSize = True
        Me.optPubl2.Location = New System.Drawing.Point(10, 42)
        Me.optPubl2.Name = "optPubl2"
        Me.optPubl2.Size = New System.Drawing.Size(53, 17)
        Me.optPubl2.TabIndex = 1
        Me.optPubl2.TabStop = True
        Me.optPubl2.Text = "public"
        Me.optPubl2.UseVisualStyleBackColor = True
        '
        'optPriv2
        '
        Me.optPriv2.AutoSize = True
        Me.optPriv2.Location = New System.Drawing.Point(10, 21)
        Me.optPriv2.Name = "optPriv2"
        Me.optPriv2.Size = New System.Drawing.Size(57, 17)
        Me.optPriv2.TabIndex = 0
        Me.optPriv2.TabStop = True
        Me.optPriv2.Text = "private"
        Me.optPriv2.UseVisualStyleBackColor = True
        '
        'lblTitle2
        '
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle2.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle2.Location = New System.Drawing.Point(5, 11)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(114, 16)
        Me.lblTitle2.TabIndex = 200
        Me.lblTitle2.Text = "Viewing reports"
        '
        'frmRep
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(740, 443)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.tabRep)
        Me.MaximizeBox = False
        Me.Name = "frmRep"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Excel reports"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.tabRep.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Frame20.ResumeLayout(False)
        Me.Frame10.ResumeLayout(False)
        Me.Frame10.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.Frame21.ResumeLayout(False)
        Me.Frame21.PerformLayout()
        Me.Frame11.ResumeLayout(False)
        Me.Frame11.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.Frame12.ResumeLayout(False)
        Me.Frame12.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblNew As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepNew As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblEdit As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepEdit As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCheck As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCheck As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblDelete As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepDelete As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tabRep As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Frame20 As System.Windows.Forms.GroupBox
    Friend WithEvents chkName0 As System.Windows.Forms.CheckBox
    Friend WithEvents Frame10 As System.Windows.Forms.GroupBox
    Friend WithEvents optPubl0 As System.Windows.Forms.RadioButton
    Friend WithEvents optPriv0 As System.Windows.Forms.RadioButton
    Friend WithEvents cmdClosing0 As System.Windows.Forms.Button
    Friend WithEvents lblClosing20 As System.Windows.Forms.Label
    Friend WithEvents lblClosing0 As System.Windows.Forms.Label
    Friend WithEvents cmdOpening0 As System.Windows.Forms.Button
    Friend WithEvents lblOpening20 As System.Windows.Forms.Label
    Friend WithEvents lblOpening0 As System.Windows.Forms.Label
    Friend WithEvents lblPath0 As System.Windows.Forms.Label
    Friend WithEvents lstDates0 As System.Windows.Forms.ListBox
    Friend WithEvents lblDates0 As System.Windows.Forms.Label
    Friend WithEvents lstSheets0 As System.Windows.Forms.ListBox
    Friend WithEvents lblSheets0 As System.Windows.Forms.Label
    Friend WithEvents lstBooks0 As System.Windows.Forms.ListBox
    Friend WithEvents lblBooks0 As System.Windows.Forms.Label
    Friend WithEvents lblTitle0 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstSheets1 As System.Windows.Forms.ListBox
    Friend WithEvents lblSheets1 As System.Windows.Forms.Label
    Friend WithEvents lstBooks1 As System.Windows.Forms.ListBox
    Friend WithEvents lblBooks1 As System.Windows.Forms.Label
    Friend WithEvents Frame11 As System.Windows.Forms.GroupBox
    Friend WithEvents optPubl1 As System.Windows.Forms.RadioButton
    Friend WithEvents optPriv1 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTitle1 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstSheets2 As System.Windows.Forms.ListBox
    Friend WithEvents lblSheets2 As System.Windows.Forms.Label
    Friend WithEvents lstBooks2 As System.Windows.Forms.ListBox
    Friend WithEvents lblBooks2 As System.Windows.Forms.Label
    Friend WithEvents Frame12 As System.Windows.Forms.GroupBox
    Friend WithEvents optPubl2 As System.Windows.Forms.RadioButton
    Friend WithEvents optPriv2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents Frame21 As System.Windows.Forms.GroupBox
    Friend WithEvents optCoded1 As System.Windows.Forms.RadioButton
    Friend WithEvents optAll1 As System.Windows.Forms.RadioButton
    Friend WithEvents lblPath1 As System.Windows.Forms.Label
    Friend WithEvents lblPath2 As System.Windows.Forms.Label
End Class
End Namespace
