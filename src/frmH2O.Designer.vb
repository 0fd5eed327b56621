Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmH2O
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmH2O))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.fraData = New System.Windows.Forms.GroupBox()
        Me.cboX = New System.Windows.Forms.ComboBox()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.trbX = New System.Windows.Forms.TrackBar()
        Me.cboP = New System.Windows.Forms.ComboBox()
        Me.txtP = New System.Windows.Forms.TextBox()
        Me.trbP = New System.Windows.Forms.TrackBar()
        Me.cboT = New System.Windows.Forms.ComboBox()
        Me.txtT = New System.Windows.Forms.TextBox()
        Me.trbT = New System.Windows.Forms.TrackBar()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblP = New System.Windows.Forms.Label()
        Me.optF1 = New System.Windows.Forms.RadioButton()
        Me.optF2 = New System.Windows.Forms.RadioButton()
        Me.optF3 = New System.Windows.Forms.RadioButton()
        Me.lblF = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.lblT = New System.Windows.Forms.Label()
        Me.fraResults = New System.Windows.Forms.GroupBox()
        Me.lblU11 = New System.Windows.Forms.Label()
        Me.lblV11 = New System.Windows.Forms.Label()
        Me.lbl11 = New System.Windows.Forms.Label()
        Me.lblU9 = New System.Windows.Forms.Label()
        Me.lblV9 = New System.Windows.Forms.Label()
        Me.lbl9 = New System.Windows.Forms.Label()
        Me.lblU8 = New System.Windows.Forms.Label()
        Me.lblV8 = New System.Windows.Forms.Label()
        Me.lbl8 = New System.Windows.Forms.Label()
        Me.lblU7 = New System.Windows.Forms.Label()
        Me.lblV7 = New System.Windows.Forms.Label()
        Me.lbl7 = New System.Windows.Forms.Label()
        Me.lblU6 = New System.Windows.Forms.Label()
        Me.lblV6 = New System.Windows.Forms.Label()
        Me.lbl6 = New System.Windows.Forms.Label()
        Me.lblU5 = New System.Windows.Forms.Label()
        Me.lblV5 = New System.Windows.Forms.Label()
        Me.lbl5 = New System.Windows.Forms.Label()
        Me.lblU4 = New System.Windows.Forms.Label()
        Me.lblV4 = New System.Windows.Forms.Label()
        Me.lbl4 = New System.Windows.Forms.Label()
        Me.lblU3 = New System.Windows.Forms.Label()
        Me.lblV3 = New System.Windows.Forms.Label()
        Me.lbl3 = New System.Windows.Forms.Label()
        Me.lblU2 = New System.Windows.Forms.Label()
        Me.lblV2 = New System.Windows.Forms.Label()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.lblU1 = New System.Windows.Forms.Label()
        Me.lblV1 = New System.Windows.Forms.Label()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.lblU0 = New System.Windows.Forms.Label()
        Me.lblV0 = New System.Windows.Forms.Label()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.lbl0 = New System.Windows.Forms.Label()
        Me.lblU10 = New System.Windows.Forms.Label()
        Me.lblV10 = New System.Windows.Forms.Label()
        Me.lbl10 = New System.Windows.Forms.Label()
        Me.fraData.SuspendLayout()
        CType(Me.trbX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.fraResults.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.ForeColor = System.Drawing.Color.Blue
        Me.lblTitle.Name = "lblTitle"
        '
        'fraData
        '
        Me.fraData.Controls.Add(Me.cboX)
        Me.fraData.Controls.Add(Me.txtX)
        Me.fraData.Controls.Add(Me.trbX)
        Me.fraData.Controls.Add(Me.cboP)
        Me.fraData.Controls.Add(Me.txtP)
        Me.fraData.Controls.Add(Me.trbP)
        Me.fraData.Controls.Add(Me.cboT)
        Me.fraData.Controls.Add(Me.txtT)
        Me.fraData.Controls.Add(Me.trbT)
        Me.fraData.Controls.Add(Me.lblX)
        Me.fraData.Controls.Add(Me.lblP)
        Me.fraData.Controls.Add(Me.optF1)
        Me.fraData.Controls.Add(Me.optF2)
        Me.fraData.Controls.Add(Me.optF3)
        Me.fraData.Controls.Add(Me.lblF)
        Me.fraData.Controls.Add(Me.GroupBox1)
        Me.fraData.Controls.Add(Me.lblT)
        Me.fraData.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.fraData, "fraData")
        Me.fraData.Name = "fraData"
        Me.fraData.TabStop = False
        '
        'cboX
        '
        resources.ApplyResources(Me.cboX, "cboX")
        Me.cboX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboX.FormattingEnabled = True
        Me.cboX.Name = "cboX"
        '
        'txtX
        '
        resources.ApplyResources(Me.txtX, "txtX")
        Me.txtX.Name = "txtX"
        '
        'trbX
        '
        resources.ApplyResources(Me.trbX, "trbX")
        Me.trbX.BackColor = System.Drawing.SystemColors.Control
        Me.trbX.LargeChange = 10
        Me.trbX.Maximum = 100
        Me.trbX.Name = "trbX"
        Me.trbX.TickFrequency = 10
        Me.trbX.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboP
        '
        resources.ApplyResources(Me.cboP, "cboP")
        Me.cboP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboP.FormattingEnabled = True
        Me.cboP.Name = "cboP"
        '
        'txtP
        '
        resources.ApplyResources(Me.txtP, "txtP")
        Me.txtP.Name = "txtP"
        '
        'trbP
        '
        resources.ApplyResources(Me.trbP, "trbP")
        Me.trbP.BackColor = System.Drawing.SystemColors.Control
        Me.trbP.LargeChange = 10
        Me.trbP.Maximum = 100
        Me.trbP.Name = "trbP"
        Me.trbP.TickFrequency = 10
        Me.trbP.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboT
        '
        resources.ApplyResources(Me.cboT, "cboT")
        Me.cboT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboT.FormattingEnabled = True
        Me.cboT.Name = "cboT"
        '
        'txtT
        '
        resources.ApplyResources(Me.txtT, "txtT")
        Me.txtT.Name = "txtT"
        '
        'trbT
        '
        resources.ApplyResources(Me.trbT, "trbT")
        Me.trbT.BackColor = System.Drawing.SystemColors.Control
        Me.trbT.LargeChange = 10
        Me.trbT.Maximum = 100
        Me.trbT.Name = "trbT"
        Me.trbT.TickFrequency = 10
        Me.trbT.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblX
        '
        resources.ApplyResources(Me.lblX, "lblX")
        Me.lblX.Name = "lblX"
        '
        'lblP
        '
        resources.ApplyResources(Me.lblP, "lblP")
        Me.lblP.Name = "lblP"
        '
        'optF1
        '
        resources.ApplyResources(Me.optF1, "optF1")
        Me.optF1.Name = "optF1"
        Me.optF1.TabStop = True
        Me.optF1.UseVisualStyleBackColor = True
        '
        'optF2
        '
        resources.ApplyResources(Me.optF2, "optF2")
        Me.optF2.Name = "optF2"
        Me.optF2.TabStop = True
        Me.optF2.UseVisualStyleBackColor = True
        '
        'optF3
        '
        resources.ApplyResources(Me.optF3, "optF3")
        Me.optF3.Name = "optF3"
        Me.optF3.TabStop = True
        Me.optF3.UseVisualStyleBackColor = True
        '
        'lblF
        '
        resources.ApplyResources(Me.lblF, "lblF")
        Me.lblF.Name = "lblF"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ComboBox1
        '
        resources.ApplyResources(Me.ComboBox1, "ComboBox1")
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Name = "ComboBox1"
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'lblT
        '
        resources.ApplyResources(Me.lblT, "lblT")
        Me.lblT.Name = "lblT"
        '
        'fraResults
        '
        Me.fraResults.Controls.Add(Me.lblU10)
        Me.fraResults.Controls.Add(Me.lblV10)
        Me.fraResults.Controls.Add(Me.lbl10)
        Me.fraResults.Controls.Add(Me.lblU11)
        Me.fraResults.Controls.Add(Me.lblV11)
        Me.fraResults.Controls.Add(Me.lbl11)
        Me.fraResults.Controls.Add(Me.lblU9)
        Me.fraResults.Controls.Add(Me.lblV9)
        Me.fraResults.Controls.Add(Me.lbl9)
        Me.fraResults.Controls.Add(Me.lblU8)
        Me.fraResults.Controls.Add(Me.lblV8)
        Me.fraResults.Controls.Add(Me.lbl8)
        Me.fraResults.Controls.Add(Me.lblU7)
        Me.fraResults.Controls.Add(Me.lblV7)
        Me.fraResults.Controls.Add(Me.lbl7)
        Me.fraResults.Controls.Add(Me.lblU6)
        Me.fraResults.Controls.Add(Me.lblV6)
        Me.fraResults.Controls.Add(Me.lbl6)
        Me.fraResults.Controls.Add(Me.lblU5)
        Me.fraResults.Controls.Add(Me.lblV5)
        Me.fraResults.Controls.Add(Me.lbl5)
        Me.fraResults.Controls.Add(Me.lblU4)
        Me.fraResults.Controls.Add(Me.lblV4)
        Me.fraResults.Controls.Add(Me.lbl4)
        Me.fraResults.Controls.Add(Me.lblU3)
        Me.fraResults.Controls.Add(Me.lblV3)
        Me.fraResults.Controls.Add(Me.lbl3)
        Me.fraResults.Controls.Add(Me.lblU2)
        Me.fraResults.Controls.Add(Me.lblV2)
        Me.fraResults.Controls.Add(Me.lbl2)
        Me.fraResults.Controls.Add(Me.lblU1)
        Me.fraResults.Controls.Add(Me.lblV1)
        Me.fraResults.Controls.Add(Me.lbl1)
        Me.fraResults.Controls.Add(Me.lblU0)
        Me.fraResults.Controls.Add(Me.lblV0)
        Me.fraResults.Controls.Add(Me.cmdExcel)
        Me.fraResults.Controls.Add(Me.GroupBox3)
        Me.fraResults.Controls.Add(Me.lbl0)
        Me.fraResults.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.fraResults, "fraResults")
        Me.fraResults.Name = "fraResults"
        Me.fraResults.TabStop = False
        '
        'lblU11
        '
        resources.ApplyResources(Me.lblU11, "lblU11")
        Me.lblU11.Name = "lblU11"
        '
        'lblV11
        '
        Me.lblV11.BackColor = System.Drawing.SystemColors.Window
        Me.lblV11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV11, "lblV11")
        Me.lblV11.Name = "lblV11"
        '
        'lbl11
        '
        resources.ApplyResources(Me.lbl11, "lbl11")
        Me.lbl11.Name = "lbl11"
        '
        'lblU9
        '
        resources.ApplyResources(Me.lblU9, "lblU9")
        Me.lblU9.Name = "lblU9"
        '
        'lblV9
        '
        Me.lblV9.BackColor = System.Drawing.SystemColors.Window
        Me.lblV9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV9, "lblV9")
        Me.lblV9.Name = "lblV9"
        '
        'lbl9
        '
        resources.ApplyResources(Me.lbl9, "lbl9")
        Me.lbl9.Name = "lbl9"
        '
        'lblU8
        '
        resources.ApplyResources(Me.lblU8, "lblU8")
        Me.lblU8.Name = "lblU8"
        '
        'lblV8
        '
        Me.lblV8.BackColor = System.Drawing.SystemColors.Window
        Me.lblV8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV8, "lblV8")
        Me.lblV8.Name = "lblV8"
        '
        'lbl8
        '
        resources.ApplyResources(Me.lbl8, "lbl8")
        Me.lbl8.Name = "lbl8"
        '
        'lblU7
        '
        resources.ApplyResources(Me.lblU7, "lblU7")
        Me.lblU7.Name = "lblU7"
        '
        'lblV7
        '
        Me.lblV7.BackColor = System.Drawing.SystemColors.Window
        Me.lblV7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV7, "lblV7")
        Me.lblV7.Name = "lblV7"
        '
        'lbl7
        '
        resources.ApplyResources(Me.lbl7, "lbl7")
        Me.lbl7.Name = "lbl7"
        '
        'lblU6
        '
        resources.ApplyResources(Me.lblU6, "lblU6")
        Me.lblU6.Name = "lblU6"
        '
        'lblV6
        '
        Me.lblV6.BackColor = System.Drawing.SystemColors.Window
        Me.lblV6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV6, "lblV6")
        Me.lblV6.Name = "lblV6"
        '
        'lbl6
        '
        resources.ApplyResources(Me.lbl6, "lbl6")
        Me.lbl6.Name = "lbl6"
        '
        'lblU5
        '
        resources.ApplyResources(Me.lblU5, "lblU5")
        Me.lblU5.Name = "lblU5"
        '
        'lblV5
        '
        Me.lblV5.BackColor = System.Drawing.SystemColors.Window
        Me.lblV5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV5, "lblV5")
        Me.lblV5.Name = "lblV5"
        '
        'lbl5
        '
        resources.ApplyResources(Me.lbl5, "lbl5")
        Me.lbl5.Name = "lbl5"
        '
        'lblU4
        '
        resources.ApplyResources(Me.lblU4, "lblU4")
        Me.lblU4.Name = "lblU4"
        '
        'lblV4
        '
        Me.lblV4.BackColor = System.Drawing.SystemColors.Window
        Me.lblV4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV4, "lblV4")
        Me.lblV4.Name = "lblV4"
        '
        'lbl4
        '
        resources.ApplyResources(Me.lbl4, "lbl4")
        Me.lbl4.Name = "lbl4"
        '
        'lblU3
        '
        resources.ApplyResources(Me.lblU3, "lblU3")
        Me.lblU3.Name = "lblU3"
        '
        'lblV3
        '
        Me.lblV3.BackColor = System.Drawing.SystemColors.Window
        Me.lblV3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV3, "lblV3")
        Me.lblV3.Name = "lblV3"
        '
        'lbl3
        '
        resources.ApplyResources(Me.lbl3, "lbl3")
        Me.lbl3.Name = "lbl3"
        '
        'lblU2
        '
        resources.ApplyResources(Me.lblU2, "lblU2")
        Me.lblU2.Name = "lblU2"
        '
        'lblV2
        '
        Me.lblV2.BackColor = System.Drawing.SystemColors.Window
        Me.lblV2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV2, "lblV2")
        Me.lblV2.Name = "lblV2"
        '
        'lbl2
        '
        resources.ApplyResources(Me.lbl2, "lbl2")
        Me.lbl2.Name = "lbl2"
        '
        'lblU1
        '
        resources.ApplyResources(Me.lblU1, "lblU1")
        Me.lblU1.Name = "lblU1"
        '
        'lblV1
        '
        Me.lblV1.BackColor = System.Drawing.SystemColors.Window
        Me.lblV1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV1, "lblV1")
        Me.lblV1.Name = "lblV1"
        '
        'lbl1
        '
        resources.ApplyResources(Me.lbl1, "lbl1")
        Me.lbl1.Name = "lbl1"
        '
        'lblU0
        '
        resources.ApplyResources(Me.lblU0, "lblU0")
        Me.lblU0.Name = "lblU0"
        '
        'lblV0
        '
        Me.lblV0.BackColor = System.Drawing.SystemColors.Window
        Me.lblV0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV0, "lblV0")
        Me.lblV0.Name = "lblV0"
        '
        'cmdExcel
        '
        resources.ApplyResources(Me.cmdExcel, "cmdExcel")
        Me.cmdExcel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.ComboBox2)
        Me.GroupBox3.Controls.Add(Me.TextBox2)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'ComboBox2
        '
        resources.ApplyResources(Me.ComboBox2, "ComboBox2")
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Name = "ComboBox2"
        '
        'TextBox2
        '
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.Name = "TextBox2"
        '
        'lbl0
        '
        resources.ApplyResources(Me.lbl0, "lbl0")
        Me.lbl0.Name = "lbl0"
        '
        'lblU10
        '
        resources.ApplyResources(Me.lblU10, "lblU10")
        Me.lblU10.Name = "lblU10"
        '
        'lblV10
        '
        Me.lblV10.BackColor = System.Drawing.SystemColors.Window
        Me.lblV10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblV10, "lblV10")
        Me.lblV10.Name = "lblV10"
        '
        'lbl10
        '
        resources.ApplyResources(Me.lbl10, "lbl10")
        Me.lbl10.Name = "lbl10"
        '
        'frmH2O
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.fraResults)
        Me.Controls.Add(Me.fraData)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmH2O"
        Me.ShowInTaskbar = False
        Me.fraData.ResumeLayout(False)
        Me.fraData.PerformLayout()
        CType(Me.trbX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.fraResults.ResumeLayout(False)
        Me.fraResults.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents fraData As System.Windows.Forms.GroupBox
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblP As System.Windows.Forms.Label
    Friend WithEvents optF1 As System.Windows.Forms.RadioButton
    Friend WithEvents optF2 As System.Windows.Forms.RadioButton
    Friend WithEvents optF3 As System.Windows.Forms.RadioButton
    Friend WithEvents lblF As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblT As System.Windows.Forms.Label
    Friend WithEvents fraResults As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents lbl0 As System.Windows.Forms.Label
    Friend WithEvents lblV0 As System.Windows.Forms.Label
    Friend WithEvents cmdExcel As System.Windows.Forms.Button
    Friend WithEvents lblU11 As System.Windows.Forms.Label
    Friend WithEvents lblV11 As System.Windows.Forms.Label
    Friend WithEvents lbl11 As System.Windows.Forms.Label
    Friend WithEvents lblU9 As System.Windows.Forms.Label
    Friend WithEvents lblV9 As System.Windows.Forms.Label
    Friend WithEvents lbl9 As System.Windows.Forms.Label
    Friend WithEvents lblU8 As System.Windows.Forms.Label
    Friend WithEvents lblV8 As System.Windows.Forms.Label
    Friend WithEvents lbl8 As System.Windows.Forms.Label
    Friend WithEvents lblU7 As System.Windows.Forms.Label
    Friend WithEvents lblV7 As System.Windows.Forms.Label
    Friend WithEvents lbl7 As System.Windows.Forms.Label
    Friend WithEvents lblU6 As System.Windows.Forms.Label
    Friend WithEvents lblV6 As System.Windows.Forms.Label
    Friend WithEvents lbl6 As System.Windows.Forms.Label
    Friend WithEvents lblU5 As System.Windows.Forms.Label
    Friend WithEvents lblV5 As System.Windows.Forms.Label
    Friend WithEvents lbl5 As System.Windows.Forms.Label
    Friend WithEvents lblU4 As System.Windows.Forms.Label
    Friend WithEvents lblV4 As System.Windows.Forms.Label
    Friend WithEvents lbl4 As System.Windows.Forms.Label
    Friend WithEvents lblU3 As System.Windows.Forms.Label
    Friend WithEvents lblV3 As System.Windows.Forms.Label
    Friend WithEvents lbl3 As System.Windows.Forms.Label
    Friend WithEvents lblU2 As System.Windows.Forms.Label
    Friend WithEvents lblV2 As System.Windows.Forms.Label
    Friend WithEvents lbl2 As System.Windows.Forms.Label
    Friend WithEvents lblU1 As System.Windows.Forms.Label
    Friend WithEvents lblV1 As System.Windows.Forms.Label
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents lblU0 As System.Windows.Forms.Label
    Friend WithEvents trbT As System.Windows.Forms.TrackBar
    Friend WithEvents cboT As System.Windows.Forms.ComboBox
    Friend WithEvents txtT As System.Windows.Forms.TextBox
    Friend WithEvents cboX As System.Windows.Forms.ComboBox
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents trbX As System.Windows.Forms.TrackBar
    Friend WithEvents cboP As System.Windows.Forms.ComboBox
    Friend WithEvents txtP As System.Windows.Forms.TextBox
    Friend WithEvents trbP As System.Windows.Forms.TrackBar
    Friend WithEvents lblU10 As System.Windows.Forms.Label
    Friend WithEvents lblV10 As System.Windows.Forms.Label
    Friend WithEvents lbl10 As System.Windows.Forms.Label
End Class
End Namespace
