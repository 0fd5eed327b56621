Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuProgram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNodes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStreams As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExchangers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDesc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInterrupt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramHelp0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgramHelp1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProgram6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTask3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTask6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTask8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTask11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTask18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTask22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystem18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemZoom0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemZoom1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemZoom2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemZoom4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemPrint0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemPrint1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData0 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
