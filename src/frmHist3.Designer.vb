Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmHist3
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmHist3))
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
        Me.fraVal = New System.Windows.Forms.GroupBox()
        Me.optVal2 = New System.Windows.Forms.RadioButton()
        Me.optVal1 = New System.Windows.Forms.RadioButton()
        Me.optVal0 = New System.Windows.Forms.RadioButton()
        Me.fraSelect = New System.Windows.Forms.GroupBox()
        Me.lstGroup = New System.Windows.Forms.ListBox()
        Me.lblGroup = New System.Windows.Forms.Label()
        Me.optVal4 = New System.Windows.Forms.RadioButton()
        Me.optVal3 = New System.Windows.Forms.RadioButton()
        Me.fraStatus = New System.Windows.Forms.GroupBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.chkStatus = New System.Windows.Forms.CheckBox()
        Me.lstDates = New System.Windows.Forms.ListBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.cmdOpening = New System.Windows.Forms.ToolStripButton()
        Me.lblOpening2 = New System.Windows.Forms.Label()
        Me.lblOpening = New System.Windows.Forms.Label()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.cmdClosing = New System.Windows.Forms.ToolStripButton()
        Me.lblClosing2 = New System.Windows.Forms.Label()
        Me.lblClosing = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.fraVal.SuspendLayout()
        Me.fraSelect.SuspendLayout()
        Me.fraStatus.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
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
        Me.ToolStrip1.Location = New System.Drawing.Point(531, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(73, 406)
        Me.ToolStrip1.TabIndex = 109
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
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(155, 16)
        Me.lblTitle.TabIndex = 111
        Me.lblTitle.Text = "Select data for Excel:"
        '
        'fraVal
        '
        Me.fraVal.Controls.Add(Me.optVal2)
        Me.fraVal.Controls.Add(Me.optVal1)
        Me.fraVal.Controls.Add(Me.optVal0)
        Me.fraVal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraVal.Location = New System.Drawing.Point(12, 28)
        Me.fraVal.Name = "fraVal"
        Me.fraVal.Size = New System.Drawing.Size(155, 85)
        Me.fraVal.TabIndex = 112
        Me.fraVal.TabStop = False
        Me.fraVal.Text = "Sort of values"
        '
        'optVal2
        '
        Me.optVal2.AutoSize = True
        Me.optVal2.Location = New System.Drawing.Point(13, 61)
        Me.optVal2.Name = "optVal2"
        Me.optVal2.Size = New System.Drawing.Size(90, 17)
        Me.optVal2.TabIndex = 2
        Me.optVal2.TabStop = True
        Me.optVal2.Text = "RadioButton3"
        Me.optVal2.UseVisualStyleBackColor = True
        '
        'optVal1
        '
        Me.optVal1.AutoSize = True
        Me.optVal1.Location = New System.Drawing.Point(13, 42)
        Me.optVal1.Name = "optVal1"
        Me.optVal1.Size = New System.Drawing.Size(90, 17)
        Me.optVal1.TabIndex = 1
        Me.optVal1.TabStop = True
        Me.optVal1.Text = "RadioButton2"
        Me.optVal1.UseVisualStyleBackColor = True
        '
        'optVal0
        '
        Me.optVal0.AutoSize = True
        Me.optVal0.Location = New System.Drawing.Point(13, 23)
        Me.optVal0.Name = "optVal0"
        Me.optVal0.Size = New System.Drawing.Size(90, 17)
        Me.optVal0.TabIndex = 0
        Me.optVal0.TabStop = True
        Me.optVal0.Text = "RadioButton1"
        Me.optVal0.UseVisualStyleBackColor = True
        '
        'fraSelect
        '
        Me.fraSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraSelect.Controls.Add(Me.lstGroup)
        Me.fraSelect.Controls.Add(Me.lblGroup)
        Me.fraSelect.Controls.Add(Me.optVal4)
        Me.fraSelect.Controls.Add(Me.optVal3)
        Me.fraSelect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraSelect.Location = New System.Drawing.Point(12, 119)
        Me.fraSelect.Name = "fraSelect"
        Me.fraSelect.Size = New System.Drawing.Size(155, 274)
        Me.fraSelect.TabIndex = 113
        Me.fraSelect.TabStop = False
        Me.fraSelect.Text = "Selection"
        '
        'lstGroup
        '
        Me.lstGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstGroup.FormattingEnabled = True
        Me.lstGroup.ItemHeight = 16
        Me.lstGroup.Location = New System.Drawing.Point(11, 80)
        Me.lstGroup.Name = "lstGroup"
        Me.lstGroup.Size = New System.Drawing.Size(138, 180)
        Me.lstGroup.TabIndex = 208
        '
        'lblGroup
        '
        Me.lblGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblGroup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblGroup.Location = New System.Drawing.Point(11, 60)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(138, 21)
        Me.lblGroup.TabIndex = 207
        Me.lblGroup.Text = "Group"
        '
        'optVal4
        '
        Me.optVal4.AutoSize = True
        Me.optVal4.Location = New System.Drawing.Point(13, 37)
        Me.optVal4.Name = "optVal4"
        Me.optVal4.Size = New System.Drawing.Size(90, 17)
        Me.optVal4.TabIndex = 2
        Me.optVal4.TabStop = True
        Me.optVal4.Text = "RadioButton5"
        Me.optVal4.UseVisualStyleBackColor = True
        '
        'optVal3
        '
        Me.optVal3.AutoSize = True
        Me.optVal3.Location = New System.Drawing.Point(13, 21)
        Me.optVal3.Name = "optVal3"
        Me.optVal3.Size = New System.Drawing.Size(90, 17)
        Me.optVal3.TabIndex = 1
        Me.optVal3.TabStop = True
        Me.optVal3.Text = "RadioButton4"
        Me.optVal3.UseVisualStyleBackColor = True
        '
        'fraStatus
        '
        Me.fraStatus.Controls.Add(Me.txtStatus)
        Me.fraStatus.Controls.Add(Me.chkStatus)
        Me.fraStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraStatus.Location = New System.Drawing.Point(380, 172)
        Me.fraStatus.Name = "fraStatus"
        Me.fraStatus.Size = New System.Drawing.Size(137, 73)
        Me.fraStatus.TabIndex = 113
        Me.fraStatus.TabStop = False
        Me.fraStatus.Text = "Qmin/Qcrit"
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(58, 33)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(70, 22)
        Me.txtStatus.TabIndex = 1
        '
        'chkStatus
        '
        Me.chkStatus.AutoSize = True
        Me.chkStatus.Location = New System.Drawing.Point(10, 32)
        Me.chkStatus.Name = "chkStatus"
        Me.chkStatus.Size = New System.Drawing.Size(38, 17)
        Me.chkStatus.TabIndex = 0
        Me.chkStatus.Text = "<="
        Me.chkStatus.UseVisualStyleBackColor = True
        '
        'lstDates
        '
        Me.lstDates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstDates.FormattingEnabled = True
        Me.lstDates.ItemHeight = 16
        Me.lstDates.Location = New System.Drawing.Point(187, 53)
        Me.lstDates.Name = "lstDates"
        Me.lstDates.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDates.Size = New System.Drawing.Size(177, 340)
        Me.lstDates.TabIndex = 114
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOpening})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip2.Location = New System.Drawing.Point(493, 57)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(24, 20)
        Me.ToolStrip2.TabIndex = 202
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'cmdOpening
        '
        Me.cmdOpening.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOpening.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOpening.Image = CType(resources.GetObject("cmdOpening.Image"), System.Drawing.Image)
        Me.cmdOpening.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdOpening.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOpening.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpening.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdOpening.Name = "cmdOpening"
        Me.cmdOpening.Size = New System.Drawing.Size(23, 20)
        Me.cmdOpening.Text = "ToolStripButton2"
        '
        'lblOpening2
        '
        Me.lblOpening2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblOpening2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblOpening2.Location = New System.Drawing.Point(380, 55)
        Me.lblOpening2.Name = "lblOpening2"
        Me.lblOpening2.Size = New System.Drawing.Size(137, 23)
        Me.lblOpening2.TabIndex = 201
        Me.lblOpening2.Text = "dd.mm.yyyy"
        '
        'lblOpening
        '
        Me.lblOpening.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblOpening.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOpening.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblOpening.Location = New System.Drawing.Point(380, 34)
        Me.lblOpening.Name = "lblOpening"
        Me.lblOpening.Size = New System.Drawing.Size(137, 21)
        Me.lblOpening.TabIndex = 200
        Me.lblOpening.Text = "Since"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdClosing})
        Me.ToolStrip3.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolStrip3.Location = New System.Drawing.Point(491, 114)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(24, 20)
        Me.ToolStrip3.TabIndex = 205
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'cmdClosing
        '
        Me.cmdClosing.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdClosing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdClosing.Image = CType(resources.GetObject("cmdClosing.Image"), System.Drawing.Image)
        Me.cmdClosing.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdClosing.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdClosing.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClosing.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdClosing.Name = "cmdClosing"
        Me.cmdClosing.Size = New System.Drawing.Size(23, 20)
        Me.cmdClosing.Text = "ToolStripButton2"
        '
        'lblClosing2
        '
        Me.lblClosing2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblClosing2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblClosing2.Location = New System.Drawing.Point(380, 113)
        Me.lblClosing2.Name = "lblClosing2"
        Me.lblClosing2.Size = New System.Drawing.Size(137, 23)
        Me.lblClosing2.TabIndex = 204
        Me.lblClosing2.Text = "dd.mm.yyyy"
        '
        'lblClosing
        '
        Me.lblClosing.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblClosing.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClosing.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblClosing.Location = New System.Drawing.Point(380, 92)
        Me.lblClosing.Name = "lblClosing"
        Me.lblClosing.Size = New System.Drawing.Size(137, 21)
        Me.lblClosing.TabIndex = 203
        Me.lblClosing.Text = "Date"
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDate.Location = New System.Drawing.Point(187, 34)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(177, 21)
        Me.lblDate.TabIndex = 206
        Me.lblDate.Text = "Period (Beginning)"
        '
        'frmHist3
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(602, 405)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Controls.Add(Me.lblClosing2)
        Me.Controls.Add(Me.lblClosing)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.lblOpening2)
        Me.Controls.Add(Me.lblOpening)
        Me.Controls.Add(Me.lstDates)
        Me.Controls.Add(Me.fraSelect)
        Me.Controls.Add(Me.fraStatus)
        Me.Controls.Add(Me.fraVal)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmHist3"
        Me.ShowInTaskbar = False
        Me.Text = "frmHist3"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.fraVal.ResumeLayout(False)
        Me.fraVal.PerformLayout()
        Me.fraSelect.ResumeLayout(False)
        Me.fraSelect.PerformLayout()
        Me.fraStatus.ResumeLayout(False)
        Me.fraStatus.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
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
    Friend WithEvents fraVal As GroupBox
    Friend WithEvents fraSelect As GroupBox
    Friend WithEvents fraStatus As GroupBox
    Friend WithEvents lstDates As ListBox
    Friend WithEvents optVal2 As RadioButton
    Friend WithEvents optVal1 As RadioButton
    Friend WithEvents optVal0 As RadioButton
    Friend WithEvents lstGroup As ListBox
    Friend WithEvents lblGroup As Label
    Friend WithEvents optVal4 As RadioButton
    Friend WithEvents optVal3 As RadioButton
    Friend WithEvents txtStatus As TextBox
    Friend WithEvents chkStatus As CheckBox
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents cmdOpening As ToolStripButton
    Friend WithEvents lblOpening2 As Label
    Friend WithEvents lblOpening As Label
    Friend WithEvents ToolStrip3 As ToolStrip
    Friend WithEvents cmdClosing As ToolStripButton
    Friend WithEvents lblClosing2 As Label
    Friend WithEvents lblClosing As Label
    Friend WithEvents lblDate As Label
End Class
End Namespace
