Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuTaskImport0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskImport1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskImport3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskImport2ToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaskImport4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaskImport6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskImport7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaskImport9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskHistory0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskHistory1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskHistory2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskHistory3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskHistory5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaskHistory6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskReports0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskReports1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaskReports3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents mnuProgramAdmin0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProgramAdmin5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProgramAdmin8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProgramAdmin13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProgramAdmin15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin16 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lblTitle2 As System.Windows.Forms.Label
    Friend WithEvents mnuTask23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTask24 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramHelp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblDrag0 As System.Windows.Forms.Label
    Friend WithEvents vsbGui As System.Windows.Forms.VScrollBar
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRM0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM3 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
