Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")>
Partial Class frmDocs
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDocs))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOK = New System.Windows.Forms.ToolStripLabel()
        Me.Command1 = New System.Windows.Forms.ToolStripButton()
        Me.Separator105 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.Command2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.Option27 = New System.Windows.Forms.RadioButton()
        Me.Option26 = New System.Windows.Forms.RadioButton()
        Me.Option25 = New System.Windows.Forms.RadioButton()
        Me.Option24 = New System.Windows.Forms.RadioButton()
        Me.Option23 = New System.Windows.Forms.RadioButton()
        Me.Option22 = New System.Windows.Forms.RadioButton()
        Me.Option21 = New System.Windows.Forms.RadioButton()
        Me.Option20 = New System.Windows.Forms.RadioButton()
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.ToolStrip1.SuspendLayout()
        Me.Frame2.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOK, Me.Command1, Me.Separator105, Me.lblHelp, Me.cmdHelp, Me.ToolStripSeparator1, Me.lblCancel, Me.Command2, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(477, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(77, 327)
        Me.ToolStrip1.TabIndex = 89
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOK
        '
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(75, 14)
        Me.lblOK.Text = "Accept:"
        Me.lblOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Command1
        '
        Me.Command1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Command1.Image = CType(resources.GetObject("Command1.Image"), System.Drawing.Image)
        Me.Command1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Command1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(75, 36)
        Me.Command1.Text = "Run"
        Me.Command1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Separator105
        '
        Me.Separator105.Name = "Separator105"
        Me.Separator105.Size = New System.Drawing.Size(75, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(75, 14)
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
        Me.cmdHelp.Size = New System.Drawing.Size(75, 36)
        Me.cmdHelp.Text = "Print table of users"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(75, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(75, 14)
        Me.lblCancel.Text = "Cancel:"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Command2
        '
        Me.Command2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Command2.Image = CType(resources.GetObject("Command2.Image"), System.Drawing.Image)
        Me.Command2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Command2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Command2.Name = "Command2"
        Me.Command2.Size = New System.Drawing.Size(75, 36)
        Me.Command2.Text = "Cancel"
        Me.Command2.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(75, 6)
        '
        'Frame2
        '
        Me.Frame2.Controls.Add(Me.Option27)
        Me.Frame2.Controls.Add(Me.Option26)
        Me.Frame2.Controls.Add(Me.Option25)
        Me.Frame2.Controls.Add(Me.Option24)
        Me.Frame2.Controls.Add(Me.Option23)
        Me.Frame2.Controls.Add(Me.Option22)
        Me.Frame2.Controls.Add(Me.Option21)
        Me.Frame2.Controls.Add(Me.Option20)
        Me.Frame2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.Frame2.Location = New System.Drawing.Point(3, 0)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Size = New System.Drawing.Size(137, 311)
        Me.Frame2.TabIndex = 90
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Types"
        '
        'Option27
        '
        Me.Option27.AutoSize = True
        Me.Option27.Location = New System.Drawing.Point(23, 248)
        Me.Option27.Name = "Option27"
        Me.Option27.Size = New System.Drawing.Size(56, 21)
        Me.Option27.TabIndex = 100
        Me.Option27.TabStop = True
        Me.Option27.Text = "CHM"
        Me.Option27.UseVisualStyleBackColor = True
        '
        'Option26
        '
        Me.Option26.AutoSize = True
        Me.Option26.Location = New System.Drawing.Point(23, 221)
        Me.Option26.Name = "Option26"
        Me.Option26.Size = New System.Drawing.Size(53, 21)
        Me.Option26.TabIndex = 99
        Me.Option26.TabStop = True
        Me.Option26.Text = "HLP"
        Me.Option26.UseVisualStyleBackColor = True
        '
        'Option25
        '
        Me.Option25.AutoSize = True
        Me.Option25.Location = New System.Drawing.Point(25, 194)
        Me.Option25.Name = "Option25"
        Me.Option25.Size = New System.Drawing.Size(64, 21)
        Me.Option25.TabIndex = 98
        Me.Option25.TabStop = True
        Me.Option25.Text = "HTML"
        Me.Option25.UseVisualStyleBackColor = True
        '
        'Option24
        '
        Me.Option24.AutoSize = True
        Me.Option24.Location = New System.Drawing.Point(23, 167)
        Me.Option24.Name = "Option24"
        Me.Option24.Size = New System.Drawing.Size(52, 21)
        Me.Option24.TabIndex = 97
        Me.Option24.TabStop = True
        Me.Option24.Text = "XLS"
        Me.Option24.UseVisualStyleBackColor = True
        '
        'Option23
        '
        Me.Option23.AutoSize = True
        Me.Option23.Location = New System.Drawing.Point(23, 140)
        Me.Option23.Name = "Option23"
        Me.Option23.Size = New System.Drawing.Size(53, 21)
        Me.Option23.TabIndex = 96
        Me.Option23.TabStop = True
        Me.Option23.Text = "TXT"
        Me.Option23.UseVisualStyleBackColor = True
        '
        'Option22
        '
        Me.Option22.AutoSize = True
        Me.Option22.Location = New System.Drawing.Point(25, 113)
        Me.Option22.Name = "Option22"
        Me.Option22.Size = New System.Drawing.Size(56, 21)
        Me.Option22.TabIndex = 95
        Me.Option22.TabStop = True
        Me.Option22.Text = "DOC"
        Me.Option22.UseVisualStyleBackColor = True
        '
        'Option21
        '
        Me.Option21.AutoSize = True
        Me.Option21.Location = New System.Drawing.Point(25, 86)
        Me.Option21.Name = "Option21"
        Me.Option21.Size = New System.Drawing.Size(53, 21)
        Me.Option21.TabIndex = 94
        Me.Option21.TabStop = True
        Me.Option21.Text = "PDF"
        Me.Option21.UseVisualStyleBackColor = True
        '
        'Option20
        '
        Me.Option20.AutoSize = True
        Me.Option20.Location = New System.Drawing.Point(25, 34)
        Me.Option20.Name = "Option20"
        Me.Option20.Size = New System.Drawing.Size(41, 21)
        Me.Option20.TabIndex = 93
        Me.Option20.TabStop = True
        Me.Option20.Text = "All"
        Me.Option20.UseVisualStyleBackColor = True
        '
        'List1
        '
        Me.List1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.List1.FormattingEnabled = True
        Me.List1.ItemHeight = 16
        Me.List1.Location = New System.Drawing.Point(146, 4)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(328, 308)
        Me.List1.TabIndex = 91
        '
        'frmDocs
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(552, 323)
        Me.ControlBox = False
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MaximizeBox = False
        Me.Name = "frmDocs"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmDocs"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents lblOK As ToolStripLabel
    Friend WithEvents Command1 As ToolStripButton
    Friend WithEvents Separator105 As ToolStripSeparator
    Friend WithEvents lblHelp As ToolStripLabel
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lblCancel As ToolStripLabel
    Friend WithEvents Command2 As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Frame2 As GroupBox
    Friend WithEvents Option26 As RadioButton
    Friend WithEvents Option25 As RadioButton
    Friend WithEvents Option24 As RadioButton
    Friend WithEvents Option23 As RadioButton
    Friend WithEvents Option22 As RadioButton
    Friend WithEvents Option21 As RadioButton
    Friend WithEvents Option20 As RadioButton
    Friend WithEvents List1 As ListBox
    Friend WithEvents Option27 As RadioButton
End Class
End Namespace
