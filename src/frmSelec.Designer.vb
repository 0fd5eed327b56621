Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelec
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
        Me.components = New System.ComponentModel.Container
        Me.lvwTag0 = New System.Windows.Forms.ListView
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClip0 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClip1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwTag0
        '
        Me.lvwTag0.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwTag0.AutoArrange = False
        Me.lvwTag0.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lvwTag0.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lvwTag0.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lvwTag0.FullRowSelect = True
        Me.lvwTag0.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwTag0.Location = New System.Drawing.Point(0, 0)
        Me.lvwTag0.MultiSelect = False
        Me.lvwTag0.Name = "lvwTag0"
        Me.lvwTag0.Size = New System.Drawing.Size(372, 322)
        Me.lvwTag0.TabIndex = 0
        Me.lvwTag0.UseCompatibleStateImageBehavior = False
        Me.lvwTag0.View = System.Windows.Forms.View.Details
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClip0, Me.mnuClip1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(100, 48)
        '
        'mnuClip0
        '
        Me.mnuClip0.Name = "mnuClip0"
        Me.mnuClip0.Size = New System.Drawing.Size(99, 22)
        Me.mnuClip0.Text = "Tag"
        '
        'mnuClip1
        '
        Me.mnuClip1.Name = "mnuClip1"
        Me.mnuClip1.Size = New System.Drawing.Size(99, 22)
        Me.mnuClip1.Text = "Desc"
        '
        'frmSelec
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(371, 324)
        Me.Controls.Add(Me.lvwTag0)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelec"
        Me.ShowInTaskbar = False
        Me.Text = "frmSelec"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwTag0 As System.Windows.Forms.ListView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuClip0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClip1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
