Namespace Torlafen.Net
Partial Class frmStrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepOK As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepCancel As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdImports As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepImports As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExports As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepExports As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepHelp As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fraSort As System.Windows.Forms.GroupBox
    Friend WithEvents cboStrmType As System.Windows.Forms.ComboBox
    Friend WithEvents chkDepend As System.Windows.Forms.CheckBox
    Friend WithEvents fraDens As System.Windows.Forms.GroupBox
    Friend WithEvents chkDens As System.Windows.Forms.CheckBox
    Friend WithEvents fraVisc As System.Windows.Forms.GroupBox
    Friend WithEvents chkVisc As System.Windows.Forms.CheckBox
    Friend WithEvents lblStrmName As System.Windows.Forms.Label
    Friend WithEvents lblIntoNode1 As System.Windows.Forms.Label
    Friend WithEvents lblIntoNode As System.Windows.Forms.Label
    Friend WithEvents lblFromNode1 As System.Windows.Forms.Label
    Friend WithEvents lblFromNode As System.Windows.Forms.Label
    Friend WithEvents lblStrmName1 As System.Windows.Forms.Label
    Friend WithEvents lblMVal As System.Windows.Forms.Label
    Friend WithEvents lblMVal1 As System.Windows.Forms.Label
    Friend WithEvents cboMBase As System.Windows.Forms.ComboBox
    Friend WithEvents cboCBase As System.Windows.Forms.ComboBox
    Friend WithEvents lblCVal As System.Windows.Forms.Label
    Friend WithEvents lblCVal1 As System.Windows.Forms.Label
    Friend WithEvents grdRate As System.Windows.Forms.DataGridView
    Friend WithEvents lblMCalc1 As System.Windows.Forms.Label
    Friend WithEvents lblMCalc2 As System.Windows.Forms.Label
    Friend WithEvents lblMaster As System.Windows.Forms.Label
    Friend WithEvents cmdMaster As System.Windows.Forms.Button
    Friend WithEvents grdConc As System.Windows.Forms.DataGridView
    Friend WithEvents lblPipe As System.Windows.Forms.Label
    Friend WithEvents chkReduct As System.Windows.Forms.CheckBox
    Friend WithEvents lblPump As System.Windows.Forms.Label
    Friend WithEvents lblPump1 As System.Windows.Forms.Label
    Friend WithEvents chkSteam As System.Windows.Forms.CheckBox
    Friend WithEvents chkComment As System.Windows.Forms.CheckBox
    Friend WithEvents chkWater As System.Windows.Forms.CheckBox
    Friend WithEvents chkDiam As System.Windows.Forms.CheckBox
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblWater As Label
    Friend WithEvents txtWater As TextBox
    Friend WithEvents cmdWater As Button
    Friend WithEvents grdPipe As DataGridView
    Friend WithEvents grdPump As DataGridView
    Friend WithEvents cmdDens1 As Button
    Friend WithEvents txtDens1 As TextBox
End Class
End Namespace
