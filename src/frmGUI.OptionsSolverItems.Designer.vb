Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuDesc1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDesc2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDesc3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessories7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAccessories9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessoriesUE0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccessoriesUE1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOptions6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSolver2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSolver8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSolver15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSolver19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolverExport0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolverExport1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVariants4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuVariants8 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
