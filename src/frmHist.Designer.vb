Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHist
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHist))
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblAdd = New System.Windows.Forms.Label()
        Me.grdDates = New System.Windows.Forms.DataGridView()
        Me.lblAddRem = New System.Windows.Forms.Label()
        Me.lblAddDate = New System.Windows.Forms.Label()
        Me.lblAddRem2 = New System.Windows.Forms.Label()
        Me.lblAddDate2 = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.cmdAddDate2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.grdDates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(541, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(73, 461)
        Me.ToolStrip1.TabIndex = 107
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(71, 14)
        Me.lblOK.Text = "Start"
        Me.lblOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cmdOK
        '
        Me.cmdOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(71, 36)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(71, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(71, 14)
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
        Me.cmdHelp.Size = New System.Drawing.Size(71, 36)
        Me.cmdHelp.Text = "Print table of users"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(71, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(71, 14)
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
        Me.cmdCancel.Size = New System.Drawing.Size(71, 36)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(71, 6)
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(9, 93)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(142, 16)
        Me.lblTitle.TabIndex = 109
        Me.lblTitle.Text = "Database contents:"
        '
        'lblAdd
        '
        Me.lblAdd.AutoSize = True
        Me.lblAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAdd.ForeColor = System.Drawing.Color.Blue
        Me.lblAdd.Location = New System.Drawing.Point(9, 12)
        Me.lblAdd.Name = "lblAdd"
        Me.lblAdd.Size = New System.Drawing.Size(188, 16)
        Me.lblAdd.TabIndex = 110
        Me.lblAdd.Text = "Enter data characteristics:"
        '
        'grdDates
        '
        Me.grdDates.AllowUserToAddRows = False
        Me.grdDates.AllowUserToDeleteRows = False
        Me.grdDates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdDates.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdDates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdDates.Location = New System.Drawing.Point(12, 112)
        Me.grdDates.Name = "grdDates"
        Me.grdDates.ReadOnly = True
        Me.grdDates.RowHeadersVisible = False
        Me.grdDates.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdDates.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDates.Size = New System.Drawing.Size(523, 335)
        Me.grdDates.TabIndex = 111
        '
        'lblAddRem
        '
        Me.lblAddRem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAddRem.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblAddRem.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAddRem.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAddRem.Location = New System.Drawing.Point(148, 28)
        Me.lblAddRem.Name = "lblAddRem"
        Me.lblAddRem.Size = New System.Drawing.Size(369, 21)
        Me.lblAddRem.TabIndex = 196
        Me.lblAddRem.Text = "Remark"
        '
        'lblAddDate
        '
        Me.lblAddDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblAddDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAddDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAddDate.Location = New System.Drawing.Point(12, 28)
        Me.lblAddDate.Name = "lblAddDate"
        Me.lblAddDate.Size = New System.Drawing.Size(137, 21)
        Me.lblAddDate.TabIndex = 195
        Me.lblAddDate.Text = "Date"
        '
        'lblAddRem2
        '
        Me.lblAddRem2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAddRem2.BackColor = System.Drawing.Color.White
        Me.lblAddRem2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAddRem2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblAddRem2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAddRem2.Location = New System.Drawing.Point(148, 49)
        Me.lblAddRem2.Name = "lblAddRem2"
        Me.lblAddRem2.Size = New System.Drawing.Size(369, 21)
        Me.lblAddRem2.TabIndex = 198
        '
        'lblAddDate2
        '
        Me.lblAddDate2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblAddDate2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAddDate2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAddDate2.Location = New System.Drawing.Point(12, 49)
        Me.lblAddDate2.Name = "lblAddDate2"
        Me.lblAddDate2.Size = New System.Drawing.Size(137, 21)
        Me.lblAddDate2.TabIndex = 197
        Me.lblAddDate2.Text = "dd.MM.yyyy HH:mm"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAddDate2})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip2.Location = New System.Drawing.Point(126, 50)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(24, 20)
        Me.ToolStrip2.TabIndex = 199
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'cmdAddDate2
        '
        Me.cmdAddDate2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdAddDate2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdAddDate2.Image = CType(resources.GetObject("cmdAddDate2.Image"), System.Drawing.Image)
        Me.cmdAddDate2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAddDate2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdAddDate2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddDate2.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdAddDate2.Name = "cmdAddDate2"
        Me.cmdAddDate2.Size = New System.Drawing.Size(23, 20)
        Me.cmdAddDate2.Text = "ToolStripButton2"
        '
        'frmHist
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(613, 459)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.lblAddRem2)
        Me.Controls.Add(Me.lblAddDate2)
        Me.Controls.Add(Me.lblAddRem)
        Me.Controls.Add(Me.lblAddDate)
        Me.Controls.Add(Me.grdDates)
        Me.Controls.Add(Me.lblAdd)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmHist"
        Me.ShowInTaskbar = False
        Me.Text = "frmHist"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.grdDates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents lblOK As ToolStripLabel
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents Separator105 As ToolStripSeparator
    Friend WithEvents lblHelp As ToolStripLabel
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lblCancel As ToolStripLabel
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblAdd As Label
    Friend WithEvents grdDates As DataGridView
    Friend WithEvents lblAddRem As Label
    Friend WithEvents lblAddDate As Label
    Friend WithEvents lblAddRem2 As Label
    Friend WithEvents lblAddDate2 As Label
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents cmdAddDate2 As ToolStripButton
End Class
End Namespace
