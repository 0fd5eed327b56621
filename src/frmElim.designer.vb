Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmElim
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmElim))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmdStart = New System.Windows.Forms.ToolStripButton()
        Me.sepAccept = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAccept = New System.Windows.Forms.ToolStripButton()
        Me.sepBack = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdBack = New System.Windows.Forms.ToolStripButton()
        Me.sepExcel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdExcel = New System.Windows.Forms.ToolStripButton()
        Me.sepStop = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdStop = New System.Windows.Forms.ToolStripButton()
        Me.sepCorrel = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCorrel = New System.Windows.Forms.ToolStripButton()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepClose = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Elim1 = New System.Windows.Forms.Panel()
        Me.lblResults9 = New System.Windows.Forms.Label()
        Me.lblResults5 = New System.Windows.Forms.Label()
        Me.lblResults8 = New System.Windows.Forms.Label()
        Me.lblResults4 = New System.Windows.Forms.Label()
        Me.lblResults7 = New System.Windows.Forms.Label()
        Me.lblResults6 = New System.Windows.Forms.Label()
        Me.lblResults3 = New System.Windows.Forms.Label()
        Me.lblResults2 = New System.Windows.Forms.Label()
        Me.lstResults = New System.Windows.Forms.ListBox()
        Me.lblResults = New System.Windows.Forms.Label()
        Me.Elim0 = New System.Windows.Forms.Panel()
        Me.lblElim2 = New System.Windows.Forms.Label()
        Me.lblSuspect2 = New System.Windows.Forms.Label()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdRemoveAll = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdAddAll = New System.Windows.Forms.Button()
        Me.lstSelec = New System.Windows.Forms.ListBox()
        Me.lstSuspect = New System.Windows.Forms.ListBox()
        Me.lblSuspect = New System.Windows.Forms.Label()
        Me.lblElim = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.Elim1.SuspendLayout()
        Me.Elim0.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdStart, Me.sepAccept, Me.cmdAccept, Me.sepBack, Me.cmdBack, Me.sepExcel, Me.cmdExcel, Me.sepStop, Me.cmdStop, Me.sepCorrel, Me.cmdCorrel, Me.sepHelp, Me.cmdHelp, Me.sepClose, Me.cmdClose, Me.Separator105})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(723, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 435)
        Me.ToolStrip1.TabIndex = 25
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdStart
        '
        Me.cmdStart.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdStart.Image = CType(resources.GetObject("cmdStart.Image"), System.Drawing.Image)
        Me.cmdStart.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(75, 50)
        Me.cmdStart.Text = "Start"
        Me.cmdStart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdStart.ToolTipText = "New"
        '
        'sepAccept
        '
        Me.sepAccept.Name = "sepAccept"
        Me.sepAccept.Size = New System.Drawing.Size(75, 6)
        '
        'cmdAccept
        '
        Me.cmdAccept.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdAccept.Image = CType(resources.GetObject("cmdAccept.Image"), System.Drawing.Image)
        Me.cmdAccept.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdAccept.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAccept.Name = "cmdAccept"
        Me.cmdAccept.Size = New System.Drawing.Size(75, 50)
        Me.cmdAccept.Text = "Accept"
        Me.cmdAccept.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdAccept.ToolTipText = "Save"
        '
        'sepBack
        '
        Me.sepBack.Name = "sepBack"
        Me.sepBack.Size = New System.Drawing.Size(75, 6)
        '
        'cmdBack
        '
        Me.cmdBack.Image = CType(resources.GetObject("cmdBack.Image"), System.Drawing.Image)
        Me.cmdBack.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(75, 50)
        Me.cmdBack.Text = "Back"
        Me.cmdBack.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdBack.ToolTipText = "Delete"
        '
        'sepExcel
        '
        Me.sepExcel.Name = "sepExcel"
        Me.sepExcel.Size = New System.Drawing.Size(75, 6)
        '
        'cmdExcel
        '
        Me.cmdExcel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdExcel.Image = CType(resources.GetObject("cmdExcel.Image"), System.Drawing.Image)
        Me.cmdExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(75, 38)
        Me.cmdExcel.Text = "Excel"
        Me.cmdExcel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdExcel.ToolTipText = "Excel"
        '
        'sepStop
        '
        Me.sepStop.Name = "sepStop"
        Me.sepStop.Size = New System.Drawing.Size(75, 6)
        '
        'cmdStop
        '
        Me.cmdStop.Image = CType(resources.GetObject("cmdStop.Image"), System.Drawing.Image)
        Me.cmdStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 38)
        Me.cmdStop.Text = "Interrupt"
        Me.cmdStop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepCorrel
        '
        Me.sepCorrel.Name = "sepCorrel"
        Me.sepCorrel.Size = New System.Drawing.Size(75, 6)
        '
        'cmdCorrel
        '
        Me.cmdCorrel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdCorrel.Image = CType(resources.GetObject("cmdCorrel.Image"), System.Drawing.Image)
        Me.cmdCorrel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCorrel.Name = "cmdCorrel"
        Me.cmdCorrel.Size = New System.Drawing.Size(75, 38)
        Me.cmdCorrel.Text = "Correlation"
        Me.cmdCorrel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCorrel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(75, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(75, 38)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdHelp.ToolTipText = "Help"
        '
        'sepClose
        '
        Me.sepClose.Name = "sepClose"
        Me.sepClose.Size = New System.Drawing.Size(75, 6)
        '
        'cmdClose
        '
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 50)
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClose.ToolTipText = "Exit"
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 414)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(722, 20)
        Me.ProgressBar1.TabIndex = 27
        '
        'Elim1
        '
        Me.Elim1.BackColor = System.Drawing.SystemColors.Info
        Me.Elim1.Controls.Add(Me.lblResults9)
        Me.Elim1.Controls.Add(Me.lblResults5)
        Me.Elim1.Controls.Add(Me.lblResults8)
        Me.Elim1.Controls.Add(Me.lblResults4)
        Me.Elim1.Controls.Add(Me.lblResults7)
        Me.Elim1.Controls.Add(Me.lblResults6)
        Me.Elim1.Controls.Add(Me.lblResults3)
        Me.Elim1.Controls.Add(Me.lblResults2)
        Me.Elim1.Controls.Add(Me.lstResults)
        Me.Elim1.Controls.Add(Me.lblResults)
        Me.Elim1.Location = New System.Drawing.Point(36, 3)
        Me.Elim1.Name = "Elim1"
        Me.Elim1.Size = New System.Drawing.Size(717, 413)
        Me.Elim1.TabIndex = 28
        '
        'lblResults9
        '
        Me.lblResults9.AutoSize = True
        Me.lblResults9.BackColor = System.Drawing.SystemColors.Info
        Me.lblResults9.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults9.ForeColor = System.Drawing.Color.Black
        Me.lblResults9.Location = New System.Drawing.Point(6, 392)
        Me.lblResults9.Name = "lblResults9"
        Me.lblResults9.Size = New System.Drawing.Size(31, 16)
        Me.lblResults9.TabIndex = 201
        Me.lblResults9.Text = """?"""
        '
        'lblResults5
        '
        Me.lblResults5.AutoSize = True
        Me.lblResults5.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults5.ForeColor = System.Drawing.Color.Black
        Me.lblResults5.Location = New System.Drawing.Point(517, 360)
        Me.lblResults5.Name = "lblResults5"
        Me.lblResults5.Size = New System.Drawing.Size(47, 16)
        Me.lblResults5.TabIndex = 199
        Me.lblResults5.Text = "Value"
        '
        'lblResults8
        '
        Me.lblResults8.AutoSize = True
        Me.lblResults8.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults8.ForeColor = System.Drawing.Color.Black
        Me.lblResults8.Location = New System.Drawing.Point(517, 376)
        Me.lblResults8.Name = "lblResults8"
        Me.lblResults8.Size = New System.Drawing.Size(47, 16)
        Me.lblResults8.TabIndex = 198
        Me.lblResults8.Text = "Value"
        '
        'lblResults4
        '
        Me.lblResults4.AutoSize = True
        Me.lblResults4.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults4.ForeColor = System.Drawing.Color.Black
        Me.lblResults4.Location = New System.Drawing.Point(365, 360)
        Me.lblResults4.Name = "lblResults4"
        Me.lblResults4.Size = New System.Drawing.Size(95, 16)
        Me.lblResults4.TabIndex = 197
        Me.lblResults4.Text = "Best status"
        '
        'lblResults7
        '
        Me.lblResults7.AutoSize = True
        Me.lblResults7.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults7.ForeColor = System.Drawing.Color.Black
        Me.lblResults7.Location = New System.Drawing.Point(365, 376)
        Me.lblResults7.Name = "lblResults7"
        Me.lblResults7.Size = New System.Drawing.Size(127, 16)
        Me.lblResults7.TabIndex = 196
        Me.lblResults7.Text = "Previous status"
        '
        'lblResults6
        '
        Me.lblResults6.AutoSize = True
        Me.lblResults6.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults6.ForeColor = System.Drawing.Color.Black
        Me.lblResults6.Location = New System.Drawing.Point(6, 376)
        Me.lblResults6.Name = "lblResults6"
        Me.lblResults6.Size = New System.Drawing.Size(239, 16)
        Me.lblResults6.TabIndex = 195
        Me.lblResults6.Text = "Degrees of freedom - previous"
        '
        'lblResults3
        '
        Me.lblResults3.AutoSize = True
        Me.lblResults3.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults3.ForeColor = System.Drawing.Color.Black
        Me.lblResults3.Location = New System.Drawing.Point(6, 360)
        Me.lblResults3.Name = "lblResults3"
        Me.lblResults3.Size = New System.Drawing.Size(231, 16)
        Me.lblResults3.TabIndex = 194
        Me.lblResults3.Text = "Degrees of freedom - current"
        '
        'lblResults2
        '
        Me.lblResults2.AutoSize = True
        Me.lblResults2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults2.ForeColor = System.Drawing.Color.Black
        Me.lblResults2.Location = New System.Drawing.Point(6, 45)
        Me.lblResults2.Name = "lblResults2"
        Me.lblResults2.Size = New System.Drawing.Size(71, 16)
        Me.lblResults2.TabIndex = 193
        Me.lblResults2.Text = "Type ..."
        '
        'lstResults
        '
        Me.lstResults.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstResults.FormattingEnabled = True
        Me.lstResults.ItemHeight = 16
        Me.lstResults.Location = New System.Drawing.Point(6, 65)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(691, 292)
        Me.lstResults.TabIndex = 192
        '
        'lblResults
        '
        Me.lblResults.AutoSize = True
        Me.lblResults.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblResults.ForeColor = System.Drawing.Color.Blue
        Me.lblResults.Location = New System.Drawing.Point(6, 8)
        Me.lblResults.Name = "lblResults"
        Me.lblResults.Size = New System.Drawing.Size(164, 17)
        Me.lblResults.TabIndex = 184
        Me.lblResults.Text = "Results of elimination"
        '
        'Elim0
        '
        Me.Elim0.BackColor = System.Drawing.SystemColors.Info
        Me.Elim0.Controls.Add(Me.lblElim2)
        Me.Elim0.Controls.Add(Me.Elim1)
        Me.Elim0.Controls.Add(Me.lblSuspect2)
        Me.Elim0.Controls.Add(Me.cmdRemove)
        Me.Elim0.Controls.Add(Me.cmdRemoveAll)
        Me.Elim0.Controls.Add(Me.cmdAdd)
        Me.Elim0.Controls.Add(Me.cmdAddAll)
        Me.Elim0.Controls.Add(Me.lstSelec)
        Me.Elim0.Controls.Add(Me.lstSuspect)
        Me.Elim0.Controls.Add(Me.lblSuspect)
        Me.Elim0.Controls.Add(Me.lblElim)
        Me.Elim0.Location = New System.Drawing.Point(0, 1)
        Me.Elim0.Name = "Elim0"
        Me.Elim0.Size = New System.Drawing.Size(720, 413)
        Me.Elim0.TabIndex = 29
        '
        'lblElim2
        '
        Me.lblElim2.AutoSize = True
        Me.lblElim2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblElim2.ForeColor = System.Drawing.Color.Black
        Me.lblElim2.Location = New System.Drawing.Point(514, 40)
        Me.lblElim2.Name = "lblElim2"
        Me.lblElim2.Size = New System.Drawing.Size(71, 16)
        Me.lblElim2.TabIndex = 186
        Me.lblElim2.Text = "Type ..."
        '
        'lblSuspect2
        '
        Me.lblSuspect2.AutoSize = True
        Me.lblSuspect2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSuspect2.ForeColor = System.Drawing.Color.Black
        Me.lblSuspect2.Location = New System.Drawing.Point(3, 45)
        Me.lblSuspect2.Name = "lblSuspect2"
        Me.lblSuspect2.Size = New System.Drawing.Size(71, 16)
        Me.lblSuspect2.TabIndex = 185
        Me.lblSuspect2.Text = "Type ..."
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.BackColor = System.Drawing.Color.White
        Me.cmdRemove.Image = CType(resources.GetObject("cmdRemove.Image"), System.Drawing.Image)
        Me.cmdRemove.Location = New System.Drawing.Point(471, 202)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(34, 34)
        Me.cmdRemove.TabIndex = 184
        Me.cmdRemove.UseVisualStyleBackColor = False
        '
        'cmdRemoveAll
        '
        Me.cmdRemoveAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemoveAll.BackColor = System.Drawing.Color.White
        Me.cmdRemoveAll.Image = CType(resources.GetObject("cmdRemoveAll.Image"), System.Drawing.Image)
        Me.cmdRemoveAll.Location = New System.Drawing.Point(471, 242)
        Me.cmdRemoveAll.Name = "cmdRemoveAll"
        Me.cmdRemoveAll.Size = New System.Drawing.Size(34, 34)
        Me.cmdRemoveAll.TabIndex = 183
        Me.cmdRemoveAll.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.Color.White
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(471, 105)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(34, 34)
        Me.cmdAdd.TabIndex = 182
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdAddAll
        '
        Me.cmdAddAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddAll.BackColor = System.Drawing.Color.White
        Me.cmdAddAll.Image = CType(resources.GetObject("cmdAddAll.Image"), System.Drawing.Image)
        Me.cmdAddAll.Location = New System.Drawing.Point(471, 65)
        Me.cmdAddAll.Name = "cmdAddAll"
        Me.cmdAddAll.Size = New System.Drawing.Size(34, 34)
        Me.cmdAddAll.TabIndex = 181
        Me.cmdAddAll.UseVisualStyleBackColor = False
        '
        'lstSelec
        '
        Me.lstSelec.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstSelec.FormattingEnabled = True
        Me.lstSelec.ItemHeight = 16
        Me.lstSelec.Location = New System.Drawing.Point(517, 65)
        Me.lstSelec.Name = "lstSelec"
        Me.lstSelec.Size = New System.Drawing.Size(190, 340)
        Me.lstSelec.TabIndex = 180
        '
        'lstSuspect
        '
        Me.lstSuspect.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstSuspect.FormattingEnabled = True
        Me.lstSuspect.ItemHeight = 16
        Me.lstSuspect.Location = New System.Drawing.Point(3, 65)
        Me.lstSuspect.Name = "lstSuspect"
        Me.lstSuspect.Size = New System.Drawing.Size(457, 340)
        Me.lstSuspect.TabIndex = 179
        '
        'lblSuspect
        '
        Me.lblSuspect.AutoSize = True
        Me.lblSuspect.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSuspect.ForeColor = System.Drawing.Color.Blue
        Me.lblSuspect.Location = New System.Drawing.Point(3, 8)
        Me.lblSuspect.Name = "lblSuspect"
        Me.lblSuspect.Size = New System.Drawing.Size(176, 17)
        Me.lblSuspect.TabIndex = 178
        Me.lblSuspect.Text = "Suspect measurements"
        '
        'lblElim
        '
        Me.lblElim.AutoSize = True
        Me.lblElim.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblElim.ForeColor = System.Drawing.Color.Blue
        Me.lblElim.Location = New System.Drawing.Point(514, 3)
        Me.lblElim.Name = "lblElim"
        Me.lblElim.Size = New System.Drawing.Size(110, 17)
        Me.lblElim.TabIndex = 177
        Me.lblElim.Text = "To elimination"
        '
        'frmElim
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(800, 435)
        Me.ControlBox = False
        Me.Controls.Add(Me.Elim0)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmElim"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmElim"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Elim1.ResumeLayout(False)
        Me.Elim1.PerformLayout()
        Me.Elim0.ResumeLayout(False)
        Me.Elim0.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepAccept As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdAccept As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepBack As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExcel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepStop As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCorrel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCorrel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepClose As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Elim1 As System.Windows.Forms.Panel
    Friend WithEvents lblResults5 As System.Windows.Forms.Label
    Friend WithEvents lblResults8 As System.Windows.Forms.Label
    Friend WithEvents lblResults4 As System.Windows.Forms.Label
    Friend WithEvents lblResults7 As System.Windows.Forms.Label
    Friend WithEvents lblResults6 As System.Windows.Forms.Label
    Friend WithEvents lblResults3 As System.Windows.Forms.Label
    Friend WithEvents lblResults2 As System.Windows.Forms.Label
    Friend WithEvents lstResults As System.Windows.Forms.ListBox
    Friend WithEvents lblResults As System.Windows.Forms.Label
    Friend WithEvents Elim0 As System.Windows.Forms.Panel
    Friend WithEvents lblElim2 As System.Windows.Forms.Label
    Friend WithEvents lblSuspect2 As System.Windows.Forms.Label
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAll As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdAddAll As System.Windows.Forms.Button
    Friend WithEvents lstSelec As System.Windows.Forms.ListBox
    Friend WithEvents lstSuspect As System.Windows.Forms.ListBox
    Friend WithEvents lblSuspect As System.Windows.Forms.Label
    Friend WithEvents lblElim As System.Windows.Forms.Label
    Friend WithEvents lblResults9 As System.Windows.Forms.Label
End Class
End Namespace
