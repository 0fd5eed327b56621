Namespace Torlafen.Net
Partial Class frmFchC
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Friend WithEvents Text61 As System.Windows.Forms.TextBox
	Friend WithEvents Label61 As System.Windows.Forms.Label
	Friend WithEvents Text60 As System.Windows.Forms.TextBox
	Friend WithEvents Label60 As System.Windows.Forms.Label
	Friend WithEvents Text43 As System.Windows.Forms.TextBox
	Friend WithEvents Label43 As System.Windows.Forms.Label
	Friend WithEvents Text42 As System.Windows.Forms.TextBox
	Friend WithEvents Label42 As System.Windows.Forms.Label
	Friend WithEvents Text41 As System.Windows.Forms.TextBox
	Friend WithEvents Label41 As System.Windows.Forms.Label
	Friend WithEvents Text40 As System.Windows.Forms.TextBox
	Friend WithEvents Label40 As System.Windows.Forms.Label
	Friend WithEvents Text34 As System.Windows.Forms.TextBox
	Friend WithEvents Label34 As System.Windows.Forms.Label
	Friend WithEvents Text33 As System.Windows.Forms.TextBox
	Friend WithEvents Label33 As System.Windows.Forms.Label
	Friend WithEvents Text32 As System.Windows.Forms.TextBox
	Friend WithEvents Label32 As System.Windows.Forms.Label
	Friend WithEvents Text31 As System.Windows.Forms.TextBox
	Friend WithEvents Label31 As System.Windows.Forms.Label
	Friend WithEvents Text30 As System.Windows.Forms.TextBox
	Friend WithEvents Label30 As System.Windows.Forms.Label
	Friend WithEvents lblTitle6 As System.Windows.Forms.Label
	Friend WithEvents lblTitle4 As System.Windows.Forms.Label
	Friend WithEvents lblTitle5 As System.Windows.Forms.Label
	Friend WithEvents lblTitle3 As System.Windows.Forms.Label
	Friend WithEvents lblUnitsA5 As System.Windows.Forms.Label
	Friend WithEvents lblSumaUnit As System.Windows.Forms.Label
	Friend WithEvents lblUnits5 As System.Windows.Forms.Label
	Friend WithEvents lblUnits3 As System.Windows.Forms.Label
	Friend WithEvents lblUnits34 As System.Windows.Forms.Label
	Friend WithEvents lblUnits33 As System.Windows.Forms.Label
	Friend WithEvents lblUnits32 As System.Windows.Forms.Label
	Friend WithEvents lblUnits31 As System.Windows.Forms.Label
	Friend WithEvents lblUnits41 As System.Windows.Forms.Label
	Friend WithEvents lblUnits40 As System.Windows.Forms.Label
	Friend WithEvents lblUnits61 As System.Windows.Forms.Label
	Friend WithEvents lblUnits62 As System.Windows.Forms.Label
	Friend WithEvents lblUnits63 As System.Windows.Forms.Label
	Friend WithEvents lblUnits30 As System.Windows.Forms.Label
	Friend WithEvents lblUnits34B As System.Windows.Forms.Label
	Friend WithEvents lblUnits33B As System.Windows.Forms.Label
	Friend WithEvents lblUnits32B As System.Windows.Forms.Label
	Friend WithEvents Text25 As System.Windows.Forms.TextBox
	Friend WithEvents Label25 As System.Windows.Forms.Label
	Friend WithEvents Text24 As System.Windows.Forms.TextBox
	Friend WithEvents Label24 As System.Windows.Forms.Label
	Friend WithEvents Text22 As System.Windows.Forms.TextBox
	Friend WithEvents Label22 As System.Windows.Forms.Label
	Friend WithEvents Text21 As System.Windows.Forms.TextBox
	Friend WithEvents Label21 As System.Windows.Forms.Label
	Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
	Friend WithEvents lblHelpBar As System.Windows.Forms.Label
	Friend WithEvents optCalculateB5 As System.Windows.Forms.RadioButton
#End Region 
End Class
End Namespace
