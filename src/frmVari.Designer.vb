Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVari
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVari))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdOpen = New System.Windows.Forms.ToolStripButton()
        Me.Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdNew = New System.Windows.Forms.ToolStripButton()
        Me.Separator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdUpdate = New System.Windows.Forms.ToolStripButton()
        Me.Separator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton()
        Me.Separator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Separator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClear = New System.Windows.Forms.ToolStripButton()
        Me.Separator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Separator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCompare = New System.Windows.Forms.ToolStripButton()
        Me.Separator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.Separator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.Separator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.Separator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.txtHeader = New System.Windows.Forms.TextBox()
        Me.cboParam = New System.Windows.Forms.ComboBox()
        Me.lblID = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblParam = New System.Windows.Forms.Label()
        Me.lblPar0 = New System.Windows.Forms.Label()
        Me.lblPar1 = New System.Windows.Forms.Label()
        Me.lblPar2 = New System.Windows.Forms.Label()
        Me.lblPar = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Separator105, Me.cmdOpen, Me.Separator1, Me.Separator2, Me.cmdNew, Me.Separator3, Me.cmdUpdate, Me.Separator4, Me.cmdDelete, Me.Separator5, Me.Separator6, Me.cmdClear, Me.Separator8, Me.Separator7, Me.cmdCompare, Me.Separator9, Me.cmdHelp, Me.Separator10, Me.Separator11, Me.cmdClose, Me.Separator12})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(573, -1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(107, 483)
        Me.ToolStrip1.TabIndex = 22
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(105, 6)
        '
        'cmdOpen
        '
        Me.cmdOpen.AutoSize = False
        Me.cmdOpen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdOpen.Image = CType(resources.GetObject("cmdOpen.Image"), System.Drawing.Image)
        Me.cmdOpen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(95, 44)
        Me.cmdOpen.Text = "Open"
        Me.cmdOpen.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        Me.Separator1.Size = New System.Drawing.Size(105, 6)
        '
        'Separator2
        '
        Me.Separator2.Name = "Separator2"
        Me.Separator2.Size = New System.Drawing.Size(105, 6)
        '
        'cmdNew
        '
        Me.cmdNew.AutoSize = False
        Me.cmdNew.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(95, 44)
        Me.cmdNew.Text = "New"
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'Separator3
        '
        Me.Separator3.Name = "Separator3"
        Me.Separator3.Size = New System.Drawing.Size(105, 6)
        '
        'cmdUpdate
        '
        Me.cmdUpdate.AutoSize = False
        Me.cmdUpdate.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdUpdate.Image = CType(resources.GetObject("cmdUpdate.Image"), System.Drawing.Image)
        Me.cmdUpdate.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(95, 44)
        Me.cmdUpdate.Text = "Save"
        Me.cmdUpdate.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdUpdate.ToolTipText = "Save"
        '
        'Separator4
        '
        Me.Separator4.Name = "Separator4"
        Me.Separator4.Size = New System.Drawing.Size(105, 6)
        '
        'cmdDelete
        '
        Me.cmdDelete.AutoSize = False
        Me.cmdDelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(95, 44)
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdDelete.ToolTipText = "Delete"
        '
        'Separator5
        '
        Me.Separator5.Name = "Separator5"
        Me.Separator5.Size = New System.Drawing.Size(105, 6)
        '
        'Separator6
        '
        Me.Separator6.Name = "Separator6"
        Me.Separator6.Size = New System.Drawing.Size(105, 6)
        '
        'cmdClear
        '
        Me.cmdClear.AutoSize = False
        Me.cmdClear.BackColor = System.Drawing.SystemColors.Info
        Me.cmdClear.Image = CType(resources.GetObject("cmdClear.Image"), System.Drawing.Image)
        Me.cmdClear.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(95, 44)
        Me.cmdClear.Text = "Cle&an"
        Me.cmdClear.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdClear.ToolTipText = "Remove input values"
        '
        'Separator8
        '
        Me.Separator8.Name = "Separator8"
        Me.Separator8.Size = New System.Drawing.Size(105, 6)
        '
        'Separator7
        '
        Me.Separator7.Name = "Separator7"
        Me.Separator7.Size = New System.Drawing.Size(105, 6)
        '
        'cmdCompare
        '
        Me.cmdCompare.AutoSize = False
        Me.cmdCompare.Image = CType(resources.GetObject("cmdCompare.Image"), System.Drawing.Image)
        Me.cmdCompare.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdCompare.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCompare.Name = "cmdCompare"
        Me.cmdCompare.Size = New System.Drawing.Size(95, 44)
        Me.cmdCompare.Text = "Excel"
        Me.cmdCompare.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdCompare.ToolTipText = "Excel"
        '
        'Separator9
        '
        Me.Separator9.Name = "Separator9"
        Me.Separator9.Size = New System.Drawing.Size(105, 6)
        '
        'cmdHelp
        '
        Me.cmdHelp.AutoSize = False
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(95, 44)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdHelp.ToolTipText = "Help"
        '
        'Separator10
        '
        Me.Separator10.Name = "Separator10"
        Me.Separator10.Size = New System.Drawing.Size(105, 6)
        '
        'Separator11
        '
        Me.Separator11.Name = "Separator11"
        Me.Separator11.Size = New System.Drawing.Size(105, 6)
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = False
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(92, 45)
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdClose.ToolTipText = "Exit"
        '
        'Separator12
        '
        Me.Separator12.Name = "Separator12"
        Me.Separator12.Size = New System.Drawing.Size(105, 6)
        '
        'List1
        '
        Me.List1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.List1.FormattingEnabled = True
        Me.List1.ItemHeight = 16
        Me.List1.Location = New System.Drawing.Point(11, 149)
        Me.List1.Margin = New System.Windows.Forms.Padding(4)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(558, 292)
        Me.List1.TabIndex = 23
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(8, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(221, 20)
        Me.lblTitle.TabIndex = 24
        Me.lblTitle.Text = "Administration of task variants"
        '
        'txtID
        '
        Me.txtID.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtID.Location = New System.Drawing.Point(10, 121)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(61, 23)
        Me.txtID.TabIndex = 25
        '
        'txtHeader
        '
        Me.txtHeader.Location = New System.Drawing.Point(69, 121)
        Me.txtHeader.Name = "txtHeader"
        Me.txtHeader.Size = New System.Drawing.Size(376, 23)
        Me.txtHeader.TabIndex = 26
        '
        'cboParam
        '
        Me.cboParam.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cboParam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParam.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboParam.FormattingEnabled = True
        Me.cboParam.Location = New System.Drawing.Point(448, 121)
        Me.cboParam.Name = "cboParam"
        Me.cboParam.Size = New System.Drawing.Size(121, 24)
        Me.cboParam.TabIndex = 27
        '
        'lblID
        '
        Me.lblID.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblID.Location = New System.Drawing.Point(10, 99)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(61, 22)
        Me.lblID.TabIndex = 28
        Me.lblID.Text = "Index"
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHeader.Location = New System.Drawing.Point(69, 99)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(376, 22)
        Me.lblHeader.TabIndex = 29
        Me.lblHeader.Text = "Description"
        '
        'lblParam
        '
        Me.lblParam.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblParam.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblParam.Location = New System.Drawing.Point(448, 99)
        Me.lblParam.Name = "lblParam"
        Me.lblParam.Size = New System.Drawing.Size(121, 22)
        Me.lblParam.TabIndex = 30
        Me.lblParam.Text = "Kind (data)"
        '
        'lblPar0
        '
        Me.lblPar0.AutoSize = True
        Me.lblPar0.Location = New System.Drawing.Point(60, 37)
        Me.lblPar0.Name = "lblPar0"
        Me.lblPar0.Size = New System.Drawing.Size(199, 17)
        Me.lblPar0.TabIndex = 31
        Me.lblPar0.Text = "A - Raw values from base task"
        '
        'lblPar1
        '
        Me.lblPar1.AutoSize = True
        Me.lblPar1.Location = New System.Drawing.Point(60, 54)
        Me.lblPar1.Name = "lblPar1"
        Me.lblPar1.Size = New System.Drawing.Size(334, 17)
        Me.lblPar1.TabIndex = 32
        Me.lblPar1.Text = "B - Calculated non-measured values from base task"
        '
        'lblPar2
        '
        Me.lblPar2.AutoSize = True
        Me.lblPar2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPar2.Location = New System.Drawing.Point(60, 71)
        Me.lblPar2.Name = "lblPar2"
        Me.lblPar2.Size = New System.Drawing.Size(351, 16)
        Me.lblPar2.TabIndex = 33
        Me.lblPar2.Text = "C  -  Both reconciled and calculated values from base task"
        '
        'lblPar
        '
        Me.lblPar.AutoSize = True
        Me.lblPar.Location = New System.Drawing.Point(8, 37)
        Me.lblPar.Name = "lblPar"
        Me.lblPar.Size = New System.Drawing.Size(40, 17)
        Me.lblPar.TabIndex = 34
        Me.lblPar.Text = "Kind:"
        '
        'frmVari
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(680, 479)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblPar)
        Me.Controls.Add(Me.lblPar2)
        Me.Controls.Add(Me.lblPar1)
        Me.Controls.Add(Me.lblPar0)
        Me.Controls.Add(Me.lblParam)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.cboParam)
        Me.Controls.Add(Me.txtHeader)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmVari"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmVari"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCompare As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeader As System.Windows.Forms.TextBox
    Friend WithEvents cboParam As System.Windows.Forms.ComboBox
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblParam As System.Windows.Forms.Label
    Friend WithEvents cmdOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Separator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblPar0 As System.Windows.Forms.Label
    Friend WithEvents lblPar1 As System.Windows.Forms.Label
    Friend WithEvents lblPar2 As System.Windows.Forms.Label
    Friend WithEvents lblPar As System.Windows.Forms.Label
    Friend WithEvents Separator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Separator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Separator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Separator8 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
