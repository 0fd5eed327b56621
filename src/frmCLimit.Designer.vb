Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCLimit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCLimit))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblStream = New System.Windows.Forms.Label()
        Me.lblStream2 = New System.Windows.Forms.Label()
        Me.lblComponent = New System.Windows.Forms.Label()
        Me.lblComponent2 = New System.Windows.Forms.Label()
        Me.fraLimit = New System.Windows.Forms.GroupBox()
        Me.cboLimit1 = New System.Windows.Forms.ComboBox()
        Me.cboLimit0 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.optLimit1 = New System.Windows.Forms.RadioButton()
        Me.optLimit0 = New System.Windows.Forms.RadioButton()
        Me.fraLimit.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(197, 182)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(94, 30)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(94, 182)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(94, 30)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Text = "&OK"
        '
        'lblStream
        '
        Me.lblStream.AutoSize = True
        Me.lblStream.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStream.Location = New System.Drawing.Point(12, 9)
        Me.lblStream.Name = "lblStream"
        Me.lblStream.Size = New System.Drawing.Size(51, 16)
        Me.lblStream.TabIndex = 52
        Me.lblStream.Text = "Stream"
        '
        'lblStream2
        '
        Me.lblStream2.AutoSize = True
        Me.lblStream2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblStream2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblStream2.Location = New System.Drawing.Point(119, 9)
        Me.lblStream2.Name = "lblStream2"
        Me.lblStream2.Size = New System.Drawing.Size(45, 15)
        Me.lblStream2.TabIndex = 51
        Me.lblStream2.Text = "Name"
        '
        'lblComponent
        '
        Me.lblComponent.AutoSize = True
        Me.lblComponent.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblComponent.Location = New System.Drawing.Point(12, 25)
        Me.lblComponent.Name = "lblComponent"
        Me.lblComponent.Size = New System.Drawing.Size(77, 16)
        Me.lblComponent.TabIndex = 50
        Me.lblComponent.Text = "Component"
        '
        'lblComponent2
        '
        Me.lblComponent2.AutoSize = True
        Me.lblComponent2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblComponent2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblComponent2.Location = New System.Drawing.Point(119, 26)
        Me.lblComponent2.Name = "lblComponent2"
        Me.lblComponent2.Size = New System.Drawing.Size(45, 15)
        Me.lblComponent2.TabIndex = 49
        Me.lblComponent2.Text = "Name"
        '
        'fraLimit
        '
        Me.fraLimit.Controls.Add(Me.cboLimit1)
        Me.fraLimit.Controls.Add(Me.cboLimit0)
        Me.fraLimit.Controls.Add(Me.Label1)
        Me.fraLimit.Controls.Add(Me.Label0)
        Me.fraLimit.Controls.Add(Me.optLimit1)
        Me.fraLimit.Controls.Add(Me.optLimit0)
        Me.fraLimit.Location = New System.Drawing.Point(15, 60)
        Me.fraLimit.Name = "fraLimit"
        Me.fraLimit.Size = New System.Drawing.Size(366, 96)
        Me.fraLimit.TabIndex = 53
        Me.fraLimit.TabStop = False
        Me.fraLimit.Text = "Select or type"
        '
        'cboLimit1
        '
        Me.cboLimit1.FormattingEnabled = True
        Me.cboLimit1.Location = New System.Drawing.Point(182, 56)
        Me.cboLimit1.Name = "cboLimit1"
        Me.cboLimit1.Size = New System.Drawing.Size(121, 24)
        Me.cboLimit1.TabIndex = 57
        '
        'cboLimit0
        '
        Me.cboLimit0.FormattingEnabled = True
        Me.cboLimit0.Location = New System.Drawing.Point(182, 30)
        Me.cboLimit0.Name = "cboLimit0"
        Me.cboLimit0.Size = New System.Drawing.Size(121, 24)
        Me.cboLimit0.TabIndex = 56
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(309, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(20, 16)
        Me.Label1.TabIndex = 54
        Me.Label1.Text = "%"
        '
        'Label0
        '
        Me.Label0.AutoSize = True
        Me.Label0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label0.Location = New System.Drawing.Point(309, 33)
        Me.Label0.Name = "Label0"
        Me.Label0.Size = New System.Drawing.Size(20, 16)
        Me.Label0.TabIndex = 53
        Me.Label0.Text = "%"
        '
        'optLimit1
        '
        Me.optLimit1.AutoSize = True
        Me.optLimit1.Location = New System.Drawing.Point(15, 57)
        Me.optLimit1.Name = "optLimit1"
        Me.optLimit1.Size = New System.Drawing.Size(89, 17)
        Me.optLimit1.TabIndex = 2
        Me.optLimit1.TabStop = True
        Me.optLimit1.Text = "Max.value <="
        Me.optLimit1.UseVisualStyleBackColor = True
        '
        'optLimit0
        '
        Me.optLimit0.AutoSize = True
        Me.optLimit0.Location = New System.Drawing.Point(15, 31)
        Me.optLimit0.Name = "optLimit0"
        Me.optLimit0.Size = New System.Drawing.Size(86, 17)
        Me.optLimit0.TabIndex = 1
        Me.optLimit0.TabStop = True
        Me.optLimit0.Text = "Min.value >="
        Me.optLimit0.UseVisualStyleBackColor = True
        '
        'frmCLimit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(393, 233)
        Me.Controls.Add(Me.fraLimit)
        Me.Controls.Add(Me.lblStream)
        Me.Controls.Add(Me.lblStream2)
        Me.Controls.Add(Me.lblComponent)
        Me.Controls.Add(Me.lblComponent2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCLimit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmCLimit"
        Me.fraLimit.ResumeLayout(False)
        Me.fraLimit.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents lblStream As Label
    Friend WithEvents lblStream2 As Label
    Friend WithEvents lblComponent As Label
    Friend WithEvents lblComponent2 As Label
    Friend WithEvents fraLimit As GroupBox
    Friend WithEvents cboLimit1 As ComboBox
    Friend WithEvents cboLimit0 As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label0 As Label
    Friend WithEvents optLimit1 As RadioButton
    Friend WithEvents optLimit0 As RadioButton
End Class
End Namespace
