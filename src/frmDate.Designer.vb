Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDate))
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
        Me.lblHead = New System.Windows.Forms.Label()
        Me.lblHour = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblMinutes = New System.Windows.Forms.Label()
        Me.Calendar1 = New System.Windows.Forms.MonthCalendar()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblYear2 = New System.Windows.Forms.Label()
        Me.lblHour2 = New System.Windows.Forms.Label()
        Me.lblMinutes2 = New System.Windows.Forms.Label()
        Me.lblDate2 = New System.Windows.Forms.Label()
        Me.cmdPlus1 = New System.Windows.Forms.Button()
        Me.cmdPlusBig1 = New System.Windows.Forms.Button()
        Me.cmdMinusBig1 = New System.Windows.Forms.Button()
        Me.cmdMinus1 = New System.Windows.Forms.Button()
        Me.cmdRightBigM = New System.Windows.Forms.Button()
        Me.cmdLeftBigM = New System.Windows.Forms.Button()
        Me.cmdRightBig = New System.Windows.Forms.Button()
        Me.cmdLeftBig = New System.Windows.Forms.Button()
        Me.cmdRightM = New System.Windows.Forms.Button()
        Me.cmdLeftM = New System.Windows.Forms.Button()
        Me.cmdRight = New System.Windows.Forms.Button()
        Me.cmdLeft = New System.Windows.Forms.Button()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.cmdOK, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.cmdCancel, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(375, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(79, 264)
        Me.ToolStrip1.TabIndex = 84
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(77, 14)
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
        Me.cmdOK.Size = New System.Drawing.Size(77, 36)
        Me.cmdOK.Text = "Run"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(77, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(77, 14)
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
        Me.cmdHelp.Size = New System.Drawing.Size(77, 36)
        Me.cmdHelp.Text = "Print table of users"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(77, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(77, 14)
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
        Me.cmdCancel.Size = New System.Drawing.Size(77, 36)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(77, 6)
        '
        'lblHead
        '
        Me.lblHead.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHead.Location = New System.Drawing.Point(10, 7)
        Me.lblHead.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Size = New System.Drawing.Size(175, 16)
        Me.lblHead.TabIndex = 138
        Me.lblHead.Text = "Datum"
        Me.lblHead.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblHour
        '
        Me.lblHour.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHour.Location = New System.Drawing.Point(199, 41)
        Me.lblHour.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHour.Name = "lblHour"
        Me.lblHour.Size = New System.Drawing.Size(162, 16)
        Me.lblHour.TabIndex = 142
        Me.lblHour.Text = "Hodina"
        Me.lblHour.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDate.ForeColor = System.Drawing.Color.Purple
        Me.lblDate.Location = New System.Drawing.Point(199, 201)
        Me.lblDate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(162, 20)
        Me.lblDate.TabIndex = 143
        Me.lblDate.Text = "Výsledný čas"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblMinutes
        '
        Me.lblMinutes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMinutes.Location = New System.Drawing.Point(199, 103)
        Me.lblMinutes.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.Size = New System.Drawing.Size(162, 16)
        Me.lblMinutes.TabIndex = 144
        Me.lblMinutes.Text = "Minuta"
        Me.lblMinutes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Calendar1
        '
        Me.Calendar1.BackColor = System.Drawing.SystemColors.Window
        Me.Calendar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Calendar1.Location = New System.Drawing.Point(13, 62)
        Me.Calendar1.Margin = New System.Windows.Forms.Padding(12, 11, 12, 11)
        Me.Calendar1.MaxSelectionCount = 1
        Me.Calendar1.Name = "Calendar1"
        Me.Calendar1.TabIndex = 155
        Me.Calendar1.TitleBackColor = System.Drawing.SystemColors.Desktop
        '
        'lblTime
        '
        Me.lblTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTime.Location = New System.Drawing.Point(203, 7)
        Me.lblTime.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(162, 16)
        Me.lblTime.TabIndex = 159
        Me.lblTime.Text = "Čas"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblYear2
        '
        Me.lblYear2.BackColor = System.Drawing.SystemColors.Desktop
        Me.lblYear2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYear2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblYear2.ForeColor = System.Drawing.SystemColors.Window
        Me.lblYear2.Location = New System.Drawing.Point(14, 24)
        Me.lblYear2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblYear2.Name = "lblYear2"
        Me.lblYear2.Size = New System.Drawing.Size(162, 35)
        Me.lblYear2.TabIndex = 162
        Me.lblYear2.Text = "2012"
        Me.lblYear2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHour2
        '
        Me.lblHour2.BackColor = System.Drawing.SystemColors.Desktop
        Me.lblHour2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHour2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHour2.ForeColor = System.Drawing.SystemColors.Window
        Me.lblHour2.Location = New System.Drawing.Point(199, 62)
        Me.lblHour2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHour2.Name = "lblHour2"
        Me.lblHour2.Size = New System.Drawing.Size(162, 35)
        Me.lblHour2.TabIndex = 163
        Me.lblHour2.Text = "24"
        Me.lblHour2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMinutes2
        '
        Me.lblMinutes2.BackColor = System.Drawing.SystemColors.Desktop
        Me.lblMinutes2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMinutes2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMinutes2.ForeColor = System.Drawing.SystemColors.Window
        Me.lblMinutes2.Location = New System.Drawing.Point(199, 123)
        Me.lblMinutes2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMinutes2.Name = "lblMinutes2"
        Me.lblMinutes2.Size = New System.Drawing.Size(162, 35)
        Me.lblMinutes2.TabIndex = 164
        Me.lblMinutes2.Text = "06"
        Me.lblMinutes2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDate2
        '
        Me.lblDate2.BackColor = System.Drawing.SystemColors.Desktop
        Me.lblDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDate2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDate2.ForeColor = System.Drawing.Color.White
        Me.lblDate2.Location = New System.Drawing.Point(199, 221)
        Me.lblDate2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDate2.Name = "lblDate2"
        Me.lblDate2.Size = New System.Drawing.Size(162, 25)
        Me.lblDate2.TabIndex = 165
        Me.lblDate2.Text = "08.07.2012 00:24"
        Me.lblDate2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdPlus1
        '
        Me.cmdPlus1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPlus1.Image = CType(resources.GetObject("cmdPlus1.Image"), System.Drawing.Image)
        Me.cmdPlus1.Location = New System.Drawing.Point(121, 34)
        Me.cmdPlus1.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPlus1.Name = "cmdPlus1"
        Me.cmdPlus1.Size = New System.Drawing.Size(23, 16)
        Me.cmdPlus1.TabIndex = 166
        Me.cmdPlus1.UseVisualStyleBackColor = False
        '
        'cmdPlusBig1
        '
        Me.cmdPlusBig1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPlusBig1.Image = CType(resources.GetObject("cmdPlusBig1.Image"), System.Drawing.Image)
        Me.cmdPlusBig1.Location = New System.Drawing.Point(148, 34)
        Me.cmdPlusBig1.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPlusBig1.Name = "cmdPlusBig1"
        Me.cmdPlusBig1.Size = New System.Drawing.Size(23, 16)
        Me.cmdPlusBig1.TabIndex = 167
        Me.cmdPlusBig1.UseVisualStyleBackColor = False
        '
        'cmdMinusBig1
        '
        Me.cmdMinusBig1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMinusBig1.Image = CType(resources.GetObject("cmdMinusBig1.Image"), System.Drawing.Image)
        Me.cmdMinusBig1.Location = New System.Drawing.Point(20, 34)
        Me.cmdMinusBig1.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdMinusBig1.Name = "cmdMinusBig1"
        Me.cmdMinusBig1.Size = New System.Drawing.Size(23, 16)
        Me.cmdMinusBig1.TabIndex = 169
        Me.cmdMinusBig1.UseVisualStyleBackColor = False
        '
        'cmdMinus1
        '
        Me.cmdMinus1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMinus1.Image = CType(resources.GetObject("cmdMinus1.Image"), System.Drawing.Image)
        Me.cmdMinus1.Location = New System.Drawing.Point(46, 34)
        Me.cmdMinus1.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdMinus1.Name = "cmdMinus1"
        Me.cmdMinus1.Size = New System.Drawing.Size(23, 16)
        Me.cmdMinus1.TabIndex = 168
        Me.cmdMinus1.UseVisualStyleBackColor = False
        '
        'cmdRightBigM
        '
        Me.cmdRightBigM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRightBigM.Image = CType(resources.GetObject("cmdRightBigM.Image"), System.Drawing.Image)
        Me.cmdRightBigM.Location = New System.Drawing.Point(334, 133)
        Me.cmdRightBigM.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdRightBigM.Name = "cmdRightBigM"
        Me.cmdRightBigM.Size = New System.Drawing.Size(23, 16)
        Me.cmdRightBigM.TabIndex = 177
        Me.cmdRightBigM.UseVisualStyleBackColor = False
        '
        'cmdLeftBigM
        '
        Me.cmdLeftBigM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLeftBigM.Image = CType(resources.GetObject("cmdLeftBigM.Image"), System.Drawing.Image)
        Me.cmdLeftBigM.Location = New System.Drawing.Point(206, 133)
        Me.cmdLeftBigM.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdLeftBigM.Name = "cmdLeftBigM"
        Me.cmdLeftBigM.Size = New System.Drawing.Size(23, 16)
        Me.cmdLeftBigM.TabIndex = 176
        Me.cmdLeftBigM.UseVisualStyleBackColor = False
        '
        'cmdRightBig
        '
        Me.cmdRightBig.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRightBig.Image = CType(resources.GetObject("cmdRightBig.Image"), System.Drawing.Image)
        Me.cmdRightBig.Location = New System.Drawing.Point(333, 72)
        Me.cmdRightBig.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdRightBig.Name = "cmdRightBig"
        Me.cmdRightBig.Size = New System.Drawing.Size(23, 16)
        Me.cmdRightBig.TabIndex = 175
        Me.cmdRightBig.UseVisualStyleBackColor = False
        '
        'cmdLeftBig
        '
        Me.cmdLeftBig.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLeftBig.Image = CType(resources.GetObject("cmdLeftBig.Image"), System.Drawing.Image)
        Me.cmdLeftBig.Location = New System.Drawing.Point(206, 72)
        Me.cmdLeftBig.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdLeftBig.Name = "cmdLeftBig"
        Me.cmdLeftBig.Size = New System.Drawing.Size(23, 16)
        Me.cmdLeftBig.TabIndex = 174
        Me.cmdLeftBig.UseVisualStyleBackColor = False
        '
        'cmdRightM
        '
        Me.cmdRightM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRightM.Image = CType(resources.GetObject("cmdRightM.Image"), System.Drawing.Image)
        Me.cmdRightM.Location = New System.Drawing.Point(306, 133)
        Me.cmdRightM.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdRightM.Name = "cmdRightM"
        Me.cmdRightM.Size = New System.Drawing.Size(23, 16)
        Me.cmdRightM.TabIndex = 173
        Me.cmdRightM.UseVisualStyleBackColor = False
        '
        'cmdLeftM
        '
        Me.cmdLeftM.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLeftM.Image = CType(resources.GetObject("cmdLeftM.Image"), System.Drawing.Image)
        Me.cmdLeftM.Location = New System.Drawing.Point(237, 133)
        Me.cmdLeftM.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdLeftM.Name = "cmdLeftM"
        Me.cmdLeftM.Size = New System.Drawing.Size(23, 16)
        Me.cmdLeftM.TabIndex = 172
        Me.cmdLeftM.UseVisualStyleBackColor = False
        '
        'cmdRight
        '
        Me.cmdRight.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRight.Image = CType(resources.GetObject("cmdRight.Image"), System.Drawing.Image)
        Me.cmdRight.Location = New System.Drawing.Point(305, 72)
        Me.cmdRight.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdRight.Name = "cmdRight"
        Me.cmdRight.Size = New System.Drawing.Size(23, 16)
        Me.cmdRight.TabIndex = 171
        Me.cmdRight.UseVisualStyleBackColor = False
        '
        'cmdLeft
        '
        Me.cmdLeft.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLeft.Image = CType(resources.GetObject("cmdLeft.Image"), System.Drawing.Image)
        Me.cmdLeft.Location = New System.Drawing.Point(237, 72)
        Me.cmdLeft.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdLeft.Name = "cmdLeft"
        Me.cmdLeft.Size = New System.Drawing.Size(23, 16)
        Me.cmdLeft.TabIndex = 170
        Me.cmdLeft.UseVisualStyleBackColor = False
        '
        'frmDate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(456, 264)
        Me.Controls.Add(Me.cmdRightBigM)
        Me.Controls.Add(Me.cmdLeftBigM)
        Me.Controls.Add(Me.cmdRightBig)
        Me.Controls.Add(Me.cmdLeftBig)
        Me.Controls.Add(Me.cmdRightM)
        Me.Controls.Add(Me.cmdLeftM)
        Me.Controls.Add(Me.cmdRight)
        Me.Controls.Add(Me.cmdLeft)
        Me.Controls.Add(Me.cmdMinusBig1)
        Me.Controls.Add(Me.cmdMinus1)
        Me.Controls.Add(Me.cmdPlusBig1)
        Me.Controls.Add(Me.cmdPlus1)
        Me.Controls.Add(Me.lblDate2)
        Me.Controls.Add(Me.lblMinutes2)
        Me.Controls.Add(Me.lblHour2)
        Me.Controls.Add(Me.lblYear2)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.Calendar1)
        Me.Controls.Add(Me.lblMinutes)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblHour)
        Me.Controls.Add(Me.lblHead)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmDate"
        Me.ShowInTaskbar = False
        Me.Text = "frmDate"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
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
    Friend WithEvents lblHead As System.Windows.Forms.Label
    Friend WithEvents lblHour As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblMinutes As System.Windows.Forms.Label
    Friend WithEvents Calendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents lblYear2 As System.Windows.Forms.Label
    Friend WithEvents lblHour2 As System.Windows.Forms.Label
    Friend WithEvents lblMinutes2 As System.Windows.Forms.Label
    Friend WithEvents lblDate2 As System.Windows.Forms.Label
    Friend WithEvents cmdPlus1 As System.Windows.Forms.Button
    Friend WithEvents cmdPlusBig1 As System.Windows.Forms.Button
    Friend WithEvents cmdMinusBig1 As System.Windows.Forms.Button
    Friend WithEvents cmdMinus1 As System.Windows.Forms.Button
    Friend WithEvents cmdRightBigM As System.Windows.Forms.Button
    Friend WithEvents cmdLeftBigM As System.Windows.Forms.Button
    Friend WithEvents cmdRightBig As System.Windows.Forms.Button
    Friend WithEvents cmdLeftBig As System.Windows.Forms.Button
    Friend WithEvents cmdRightM As System.Windows.Forms.Button
    Friend WithEvents cmdLeftM As System.Windows.Forms.Button
    Friend WithEvents cmdRight As System.Windows.Forms.Button
    Friend WithEvents cmdLeft As System.Windows.Forms.Button
End Class
End Namespace
