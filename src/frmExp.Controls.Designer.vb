Namespace Torlafen.Net
Partial Class frmExp
    Inherits System.Windows.Forms.Form

    Friend WithEvents grdImp As DataGridView
    Friend WithEvents tabImp As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOK As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblCancel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblExcel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents fraExclVals As System.Windows.Forms.GroupBox
    Friend WithEvents lblExclude As System.Windows.Forms.ToolStripLabel
    Friend WithEvents fraExclTags As System.Windows.Forms.GroupBox
    Friend WithEvents chkExclValue2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclValue1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclValue0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclValue3 As System.Windows.Forms.CheckBox
    Friend WithEvents lblTask As System.Windows.Forms.Label
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents grdImpC As DataGridView
    Friend WithEvents chkExclVariable0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclVariable1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclVariable2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExclVariableC As System.Windows.Forms.CheckBox
    Friend WithEvents lblExclVariable As System.Windows.Forms.Label
    Friend WithEvents sbrHelp As System.Windows.Forms.StatusStrip
    Friend WithEvents lblVariable As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblValue As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents C1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C2 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C7 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C8 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents C11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C12 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C17 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents C18 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents lblCBase As Label
    Friend WithEvents cboCbase As ComboBox
End Class
End Namespace
