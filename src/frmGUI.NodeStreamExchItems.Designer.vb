Namespace Torlafen.Net
    Partial Class frmGUI
        Inherits System.Windows.Forms.Form

        Friend WithEvents mnuSystemData1 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes0 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes1 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes2 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes3 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes4 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents mnuNodes6 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes7 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents mnuNodes9 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes10 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes11 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes12 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes14 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes15 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuNodes16 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams0 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams1 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams2 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams3 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams4 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams5 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams6 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents mnuStreams8 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams9 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams10 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents mnuStreams12 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams13 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuStreams14 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers0 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers1 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers2 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers3 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers4 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents mnuExchangers6 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers7 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers8 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers9 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents mnuExchangers11 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers12 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuExchangers13 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuDesc0 As System.Windows.Forms.ToolStripMenuItem
    End Class
End Namespace
