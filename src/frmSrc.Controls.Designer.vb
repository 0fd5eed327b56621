Namespace Torlafen.Net
Partial Class frmSrc
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents cmdOK As ToolStripButton
    Friend WithEvents sepOK As ToolStripSeparator
    Friend WithEvents cmdNew As ToolStripButton
    Friend WithEvents sepNew As ToolStripSeparator
    Friend WithEvents cmdSave As ToolStripButton
    Friend WithEvents sepSave As ToolStripSeparator
    Friend WithEvents cmdDelete As ToolStripButton
    Friend WithEvents sepDelete As ToolStripSeparator
    Friend WithEvents cmdExcel As ToolStripButton
    Friend WithEvents sepExcel As ToolStripSeparator
    Friend WithEvents cmdHelp As ToolStripButton
    Friend WithEvents sepHelp As ToolStripSeparator
    Friend WithEvents PHD As TabPage
    Friend WithEvents PIS As TabPage
    Friend WithEvents INS As TabPage
    Friend WithEvents TXT As TabPage
    Friend WithEvents DBF As TabPage
    Friend WithEvents XLS As TabPage
    Friend WithEvents MDB As TabPage
    Friend WithEvents SQL As TabPage
    Friend WithEvents ORA As TabPage
    Friend WithEvents tabSource As TabControl
    Friend WithEvents dbgSource As DataGridView
    Friend WithEvents lblCurrent As Label
    Friend WithEvents cmdPass As Button
    Friend WithEvents cmdPath As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdCheck As Button
    Friend WithEvents fraTimestamp As GroupBox
    Friend WithEvents optTimestamp1 As RadioButton
    Friend WithEvents optTimestamp2 As RadioButton
    Friend WithEvents optTimestamp0 As RadioButton
    Friend WithEvents fraSource As GroupBox
    Friend WithEvents cboSource6 As ComboBox
    Friend WithEvents cboSource5 As ComboBox
    Friend WithEvents cboSource4 As ComboBox
    Friend WithEvents cboSource3 As ComboBox
    Friend WithEvents cboSource2 As ComboBox
    Friend WithEvents cboSource1 As ComboBox
    Friend WithEvents lblQValue As Label
    Friend WithEvents txtSource36 As TextBox
    Friend WithEvents txtSource35 As TextBox
    Friend WithEvents txtSource34 As TextBox
    Friend WithEvents txtSource33 As TextBox
    Friend WithEvents txtSource32 As TextBox
    Friend WithEvents txtSource31 As TextBox
    Friend WithEvents txtSource30 As TextBox
    Friend WithEvents txtSource26 As TextBox
    Friend WithEvents txtSource25 As TextBox
    Friend WithEvents txtSource24 As TextBox
    Friend WithEvents txtSource23 As TextBox
    Friend WithEvents txtSource22 As TextBox
    Friend WithEvents txtSource21 As TextBox
End Class
End Namespace
