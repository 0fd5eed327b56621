Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImpST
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImpST))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.cmdOK = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblOldSource = New System.Windows.Forms.Label()
        Me.lblNewSource = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lblSheet = New System.Windows.Forms.Label()
        Me.lblblOldColumn = New System.Windows.Forms.Label()
        Me.lblNewColumn = New System.Windows.Forms.Label()
        Me.txtOldSource = New System.Windows.Forms.TextBox()
        Me.txtNewSource = New System.Windows.Forms.TextBox()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.cboSheet = New System.Windows.Forms.ComboBox()
        Me.cboOldColumn = New System.Windows.Forms.ComboBox()
        Me.cboNewColumn = New System.Windows.Forms.ComboBox()
        Me.cmdOldSource = New System.Windows.Forms.Button()
        Me.cmdNewSource = New System.Windows.Forms.Button()
        Me.cmdPath = New System.Windows.Forms.Button()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.ToolStripSeparator7, Me.lblCancel, Me.cmdCancel, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator6})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(483, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 338)
        Me.ToolStrip1.TabIndex = 23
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
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(75, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Size = New System.Drawing.Size(75, 14)
        Me.lblCancel.Text = "Cancel"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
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
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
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
        Me.cmdHelp.ToolTipText = "Help"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(75, 6)
        '
        'lblTitle2
        '
        Me.lblTitle2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTitle2.AutoSize = True
        Me.lblTitle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle2.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle2.Location = New System.Drawing.Point(12, 144)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.Size = New System.Drawing.Size(153, 17)
        Me.lblTitle2.TabIndex = 32
        Me.lblTitle2.Text = "Updating tag names"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(171, 17)
        Me.lblTitle.TabIndex = 31
        Me.lblTitle.Text = "Updating source name"
        '
        'lblOldSource
        '
        Me.lblOldSource.AutoSize = True
        Me.lblOldSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblOldSource.Location = New System.Drawing.Point(29, 57)
        Me.lblOldSource.Name = "lblOldSource"
        Me.lblOldSource.Size = New System.Drawing.Size(81, 17)
        Me.lblOldSource.TabIndex = 33
        Me.lblOldSource.Text = "Old source:"
        '
        'lblNewSource
        '
        Me.lblNewSource.AutoSize = True
        Me.lblNewSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblNewSource.Location = New System.Drawing.Point(29, 86)
        Me.lblNewSource.Name = "lblNewSource"
        Me.lblNewSource.Size = New System.Drawing.Size(86, 17)
        Me.lblNewSource.TabIndex = 34
        Me.lblNewSource.Text = "New source:"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblFile.Location = New System.Drawing.Point(29, 191)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(67, 17)
        Me.lblFile.TabIndex = 35
        Me.lblFile.Text = "Excel file:"
        '
        'lblSheet
        '
        Me.lblSheet.AutoSize = True
        Me.lblSheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblSheet.Location = New System.Drawing.Point(29, 238)
        Me.lblSheet.Name = "lblSheet"
        Me.lblSheet.Size = New System.Drawing.Size(84, 17)
        Me.lblSheet.TabIndex = 36
        Me.lblSheet.Text = "Sheet name"
        '
        'lblblOldColumn
        '
        Me.lblblOldColumn.AutoSize = True
        Me.lblblOldColumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblblOldColumn.Location = New System.Drawing.Point(29, 264)
        Me.lblblOldColumn.Name = "lblblOldColumn"
        Me.lblblOldColumn.Size = New System.Drawing.Size(137, 17)
        Me.lblblOldColumn.TabIndex = 37
        Me.lblblOldColumn.Text = "Column with old tags"
        '
        'lblNewColumn
        '
        Me.lblNewColumn.AutoSize = True
        Me.lblNewColumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblNewColumn.Location = New System.Drawing.Point(29, 291)
        Me.lblNewColumn.Name = "lblNewColumn"
        Me.lblNewColumn.Size = New System.Drawing.Size(147, 17)
        Me.lblNewColumn.TabIndex = 38
        Me.lblNewColumn.Text = "Column with new tags:"
        '
        'txtOldSource
        '
        Me.txtOldSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtOldSource.Location = New System.Drawing.Point(257, 57)
        Me.txtOldSource.Name = "txtOldSource"
        Me.txtOldSource.Size = New System.Drawing.Size(184, 21)
        Me.txtOldSource.TabIndex = 39
        '
        'txtNewSource
        '
        Me.txtNewSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtNewSource.Location = New System.Drawing.Point(257, 86)
        Me.txtNewSource.Name = "txtNewSource"
        Me.txtNewSource.Size = New System.Drawing.Size(184, 21)
        Me.txtNewSource.TabIndex = 40
        '
        'txtFile
        '
        Me.txtFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtFile.Location = New System.Drawing.Point(154, 185)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(281, 21)
        Me.txtFile.TabIndex = 41
        '
        'cboSheet
        '
        Me.cboSheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.cboSheet.FormattingEnabled = True
        Me.cboSheet.Location = New System.Drawing.Point(257, 232)
        Me.cboSheet.Name = "cboSheet"
        Me.cboSheet.Size = New System.Drawing.Size(195, 23)
        Me.cboSheet.TabIndex = 42
        '
        'cboOldColumn
        '
        Me.cboOldColumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.cboOldColumn.FormattingEnabled = True
        Me.cboOldColumn.Location = New System.Drawing.Point(257, 258)
        Me.cboOldColumn.Name = "cboOldColumn"
        Me.cboOldColumn.Size = New System.Drawing.Size(195, 23)
        Me.cboOldColumn.TabIndex = 43
        '
        'cboNewColumn
        '
        Me.cboNewColumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.cboNewColumn.FormattingEnabled = True
        Me.cboNewColumn.Location = New System.Drawing.Point(257, 285)
        Me.cboNewColumn.Name = "cboNewColumn"
        Me.cboNewColumn.Size = New System.Drawing.Size(195, 23)
        Me.cboNewColumn.TabIndex = 44
        '
        'cmdOldSource
        '
        Me.cmdOldSource.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOldSource.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOldSource.Image = CType(resources.GetObject("cmdOldSource.Image"), System.Drawing.Image)
        Me.cmdOldSource.Location = New System.Drawing.Point(435, 57)
        Me.cmdOldSource.Name = "cmdOldSource"
        Me.cmdOldSource.Size = New System.Drawing.Size(17, 20)
        Me.cmdOldSource.TabIndex = 60
        Me.cmdOldSource.UseVisualStyleBackColor = False
        '
        'cmdNewSource
        '
        Me.cmdNewSource.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdNewSource.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdNewSource.Image = CType(resources.GetObject("cmdNewSource.Image"), System.Drawing.Image)
        Me.cmdNewSource.Location = New System.Drawing.Point(435, 86)
        Me.cmdNewSource.Name = "cmdNewSource"
        Me.cmdNewSource.Size = New System.Drawing.Size(17, 20)
        Me.cmdNewSource.TabIndex = 61
        Me.cmdNewSource.UseVisualStyleBackColor = False
        '
        'cmdPath
        '
        Me.cmdPath.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdPath.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPath.Image = CType(resources.GetObject("cmdPath.Image"), System.Drawing.Image)
        Me.cmdPath.Location = New System.Drawing.Point(435, 185)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(17, 20)
        Me.cmdPath.TabIndex = 62
        Me.cmdPath.UseVisualStyleBackColor = False
        '
        'frmImpST
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(557, 335)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.cmdNewSource)
        Me.Controls.Add(Me.cmdOldSource)
        Me.Controls.Add(Me.cboNewColumn)
        Me.Controls.Add(Me.cboOldColumn)
        Me.Controls.Add(Me.cboSheet)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.txtNewSource)
        Me.Controls.Add(Me.txtOldSource)
        Me.Controls.Add(Me.lblNewColumn)
        Me.Controls.Add(Me.lblblOldColumn)
        Me.Controls.Add(Me.lblSheet)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.lblNewSource)
        Me.Controls.Add(Me.lblOldSource)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmImpST"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmImp3"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator105 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblOldSource As System.Windows.Forms.Label
    Friend WithEvents lblNewSource As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents lblSheet As System.Windows.Forms.Label
    Friend WithEvents lblblOldColumn As System.Windows.Forms.Label
    Friend WithEvents lblNewColumn As System.Windows.Forms.Label
    Friend WithEvents txtOldSource As System.Windows.Forms.TextBox
    Friend WithEvents txtNewSource As System.Windows.Forms.TextBox
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents cboSheet As System.Windows.Forms.ComboBox
    Friend WithEvents cboOldColumn As System.Windows.Forms.ComboBox
    Friend WithEvents cboNewColumn As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOldSource As System.Windows.Forms.Button
    Friend WithEvents cmdNewSource As System.Windows.Forms.Button
    Friend WithEvents cmdPath As System.Windows.Forms.Button
End Class
End Namespace
