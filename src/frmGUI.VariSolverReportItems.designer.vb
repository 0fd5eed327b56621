Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuVariSolver10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVariSolver22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver26 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVariSolver28 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver29 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver210 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver212 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver213 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblProgress As ClsLabelWithBar2
    Friend WithEvents sbrHelp As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemZoom6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAccessoriesUE2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRM16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemData2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemData3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolverReport0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSolverReport3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolverReport4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolverReport5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystem15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystem16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pctDesc1 As System.Windows.Forms.Panel
    Friend WithEvents optComp0 As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCloseDesc1 As System.Windows.Forms.Button
    Friend WithEvents mnuSolverReport2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuSolver11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOptions10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVariSolver11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariSolver211 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
