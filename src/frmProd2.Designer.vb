Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProd2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProd2))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.sepHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.lblHelp = New System.Windows.Forms.ToolStripLabel()
        Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
        Me.sepCancel = New System.Windows.Forms.ToolStripSeparator()
        Me.lblCancel = New System.Windows.Forms.ToolStripLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.sepEnd = New System.Windows.Forms.ToolStripSeparator()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.Text132 = New System.Windows.Forms.TextBox()
        Me.Text122 = New System.Windows.Forms.TextBox()
        Me.Text112 = New System.Windows.Forms.TextBox()
        Me.Text131 = New System.Windows.Forms.TextBox()
        Me.Text121 = New System.Windows.Forms.TextBox()
        Me.Text111 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        Me.Frame1.SuspendLayout()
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
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sepHelp, Me.lblHelp, Me.cmdHelp, Me.sepCancel, Me.lblCancel, Me.cmdCancel, Me.sepEnd})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(506, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(80, 142)
        Me.ToolStrip1.TabIndex = 88
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'sepHelp
        '
        Me.sepHelp.Name = "sepHelp"
        Me.sepHelp.Size = New System.Drawing.Size(78, 6)
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(78, 14)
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
        Me.cmdHelp.Size = New System.Drawing.Size(78, 36)
        Me.cmdHelp.Text = "Print table of users"
        '
        'sepCancel
        '
        Me.sepCancel.Name = "sepCancel"
        Me.sepCancel.Size = New System.Drawing.Size(78, 6)
        '
        'lblCancel
        '
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblCancel.Size = New System.Drawing.Size(78, 14)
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
        Me.cmdCancel.Size = New System.Drawing.Size(78, 36)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'sepEnd
        '
        Me.sepEnd.Name = "sepEnd"
        Me.sepEnd.Size = New System.Drawing.Size(78, 6)
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.Label12)
        Me.Frame1.Controls.Add(Me.Label11)
        Me.Frame1.Controls.Add(Me.Label130)
        Me.Frame1.Controls.Add(Me.Label120)
        Me.Frame1.Controls.Add(Me.Label110)
        Me.Frame1.Controls.Add(Me.Text132)
        Me.Frame1.Controls.Add(Me.Text122)
        Me.Frame1.Controls.Add(Me.Text112)
        Me.Frame1.Controls.Add(Me.Text131)
        Me.Frame1.Controls.Add(Me.Text121)
        Me.Frame1.Controls.Add(Me.Text111)
        Me.Frame1.Controls.Add(Me.Label10)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Location = New System.Drawing.Point(2, 0)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(501, 135)
        Me.Frame1.TabIndex = 89
        Me.Frame1.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(18, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(463, 22)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Label3"
        '
        'Label12
        '
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label12.Location = New System.Drawing.Point(18, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(113, 22)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "Label7"
        '
        'Label11
        '
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label11.Location = New System.Drawing.Point(18, 57)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(113, 22)
        Me.Label11.TabIndex = 11
        Me.Label11.Text = "Label6"
        '
        'Label130
        '
        Me.Label130.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label130.Location = New System.Drawing.Point(365, 36)
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(116, 22)
        Me.Label130.TabIndex = 10
        Me.Label130.Text = "Label5"
        '
        'Label120
        '
        Me.Label120.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label120.Location = New System.Drawing.Point(248, 36)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(116, 22)
        Me.Label120.TabIndex = 9
        Me.Label120.Text = "Label4"
        '
        'Label110
        '
        Me.Label110.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label110.Location = New System.Drawing.Point(131, 36)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(116, 22)
        Me.Label110.TabIndex = 8
        Me.Label110.Text = "Label3"
        '
        'Text132
        '
        Me.Text132.Location = New System.Drawing.Point(365, 80)
        Me.Text132.Name = "Text132"
        Me.Text132.Size = New System.Drawing.Size(116, 23)
        Me.Text132.TabIndex = 7
        '
        'Text122
        '
        Me.Text122.Location = New System.Drawing.Point(248, 80)
        Me.Text122.Name = "Text122"
        Me.Text122.Size = New System.Drawing.Size(116, 23)
        Me.Text122.TabIndex = 6
        '
        'Text112
        '
        Me.Text112.Location = New System.Drawing.Point(131, 80)
        Me.Text112.Name = "Text112"
        Me.Text112.Size = New System.Drawing.Size(116, 23)
        Me.Text112.TabIndex = 5
        '
        'Text131
        '
        Me.Text131.Location = New System.Drawing.Point(365, 57)
        Me.Text131.Name = "Text131"
        Me.Text131.Size = New System.Drawing.Size(116, 23)
        Me.Text131.TabIndex = 4
        '
        'Text121
        '
        Me.Text121.Location = New System.Drawing.Point(248, 58)
        Me.Text121.Name = "Text121"
        Me.Text121.Size = New System.Drawing.Size(116, 23)
        Me.Text121.TabIndex = 3
        '
        'Text111
        '
        Me.Text111.Location = New System.Drawing.Point(131, 58)
        Me.Text111.Name = "Text111"
        Me.Text111.Size = New System.Drawing.Size(116, 23)
        Me.Text111.TabIndex = 2
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label10.Location = New System.Drawing.Point(18, 36)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(113, 22)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Label1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(15, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Label2"
        '
        'frmProd2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(582, 140)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmProd2"
        Me.Text = "frmProd2"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents sepHelp As ToolStripSeparator
    Friend WithEvents lblHelp As ToolStripLabel
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents sepCancel As ToolStripSeparator
    Friend WithEvents lblCancel As ToolStripLabel
    Friend WithEvents cmdCancel As ToolStripButton
    Friend WithEvents sepEnd As ToolStripSeparator
    Friend WithEvents Frame1 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label130 As Label
    Friend WithEvents Label120 As Label
    Friend WithEvents Label110 As Label
    Friend WithEvents Text132 As TextBox
    Friend WithEvents Text122 As TextBox
    Friend WithEvents Text112 As TextBox
    Friend WithEvents Text131 As TextBox
    Friend WithEvents Text121 As TextBox
    Friend WithEvents Text111 As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label2 As Label
End Class
End Namespace
