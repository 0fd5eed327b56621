Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrow
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuRM0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRM5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBrow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFile5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstFile = New System.Windows.Forms.ListBox()
        Me.MenuStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBrow})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(695, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRM0, Me.mnuRM1, Me.mnuRM2, Me.mnuRM3, Me.ToolStripSeparator2, Me.mnuRM5})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(190, 120)
        '
        'mnuRM0
        '
        Me.mnuRM0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mnuRM0.Name = "mnuRM0"
        Me.mnuRM0.Size = New System.Drawing.Size(189, 22)
        Me.mnuRM0.Text = "Print"
        '
        'mnuRM1
        '
        Me.mnuRM1.Name = "mnuRM1"
        Me.mnuRM1.Size = New System.Drawing.Size(189, 22)
        Me.mnuRM1.Text = "Print selection"
        '
        'mnuRM2
        '
        Me.mnuRM2.Name = "mnuRM2"
        Me.mnuRM2.Size = New System.Drawing.Size(189, 22)
        Me.mnuRM2.Text = "To clipboard"
        '
        'mnuRM3
        '
        Me.mnuRM3.Name = "mnuRM3"
        Me.mnuRM3.Size = New System.Drawing.Size(189, 22)
        Me.mnuRM3.Text = "Selection to clipboard"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(186, 6)
        '
        'mnuRM5
        '
        Me.mnuRM5.Name = "mnuRM5"
        Me.mnuRM5.Size = New System.Drawing.Size(189, 22)
        Me.mnuRM5.Text = "Close"
        '
        'mnuBrow
        '
        Me.mnuBrow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile0, Me.mnuFile1, Me.mnuFile2, Me.mnuFile3, Me.ToolStripSeparator1, Me.mnuFile5})
        Me.mnuBrow.Name = "mnuBrow"
        Me.mnuBrow.Size = New System.Drawing.Size(37, 20)
        Me.mnuBrow.Text = "File"
        '
        'mnuFile0
        '
        Me.mnuFile0.Name = "mnuFile0"
        Me.mnuFile0.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnuFile0.Size = New System.Drawing.Size(189, 22)
        Me.mnuFile0.Text = "Print"
        '
        'mnuFile1
        '
        Me.mnuFile1.Name = "mnuFile1"
        Me.mnuFile1.Size = New System.Drawing.Size(189, 22)
        Me.mnuFile1.Text = "Print selection"
        '
        'mnuFile2
        '
        Me.mnuFile2.Name = "mnuFile2"
        Me.mnuFile2.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuFile2.Size = New System.Drawing.Size(189, 22)
        Me.mnuFile2.Text = "To clipboard"
        '
        'mnuFile3
        '
        Me.mnuFile3.Name = "mnuFile3"
        Me.mnuFile3.Size = New System.Drawing.Size(189, 22)
        Me.mnuFile3.Text = "Selection to clipboard"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(186, 6)
        '
        'mnuFile5
        '
        Me.mnuFile5.Name = "mnuFile5"
        Me.mnuFile5.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.mnuFile5.Size = New System.Drawing.Size(189, 22)
        Me.mnuFile5.Text = "Exit"
        '
        'lstFile
        '
        Me.lstFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFile.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstFile.Font = New System.Drawing.Font("Courier New", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstFile.FormattingEnabled = True
        Me.lstFile.ItemHeight = 16
        Me.lstFile.Location = New System.Drawing.Point(0, 27)
        Me.lstFile.Name = "lstFile"
        Me.lstFile.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstFile.Size = New System.Drawing.Size(695, 420)
        Me.lstFile.TabIndex = 1
        '
        'frmBrow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(695, 462)
        Me.Controls.Add(Me.lstFile)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmBrow"
        Me.ShowInTaskbar = False
        Me.Text = "frmBrow"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuBrow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFile5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lstFile As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRM0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRM5 As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
