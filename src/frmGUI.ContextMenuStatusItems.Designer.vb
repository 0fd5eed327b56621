Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuRM4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRM5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRM18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRM22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskYields0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskYields1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskYields2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTaskYields3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTaskHistory4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramAdmin4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblRecon As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblUser As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents hsbGui As System.Windows.Forms.HScrollBar
    Friend WithEvents HorizMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuSystem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemImage0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemImage1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemImage2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemImage3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemLayout0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemLayout1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAccessories11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuSolver17 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVariSolver2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVariSolver8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver9 As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
