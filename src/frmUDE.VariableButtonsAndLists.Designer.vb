Namespace Torlafen.Net
Partial Class frmUDE
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdLT As System.Windows.Forms.Button
    Friend WithEvents cmdEQ As System.Windows.Forms.Button
    Friend WithEvents cmdNE As System.Windows.Forms.Button
    Friend WithEvents cmdAND As System.Windows.Forms.Button
    Friend WithEvents cmdOR As System.Windows.Forms.Button
    Friend WithEvents cmdRight2 As System.Windows.Forms.Button
    Friend WithEvents cmdLeft2 As System.Windows.Forms.Button
    Friend WithEvents cmdEps As System.Windows.Forms.Button
    Friend WithEvents cmdHF As System.Windows.Forms.Button
    Friend WithEvents cmdX As System.Windows.Forms.Button
    Friend WithEvents cmdMWC As System.Windows.Forms.Button
    Friend WithEvents cmdV As System.Windows.Forms.Button
    Friend WithEvents cmdUE As System.Windows.Forms.Button
    Friend WithEvents cmdC As System.Windows.Forms.Button
    Friend WithEvents cmdP As System.Windows.Forms.Button
    Friend WithEvents cmdT As System.Windows.Forms.Button
    Friend WithEvents cmdMF As System.Windows.Forms.Button
    Friend WithEvents cmdSP As System.Windows.Forms.Button
    Friend WithEvents cmdS As System.Windows.Forms.Button
    Friend WithEvents cmdMW As System.Windows.Forms.Button
    Friend WithEvents cmdRE As System.Windows.Forms.Button
    Friend WithEvents cmdD As System.Windows.Forms.Button
    Friend WithEvents cmdHTC As System.Windows.Forms.Button
    Friend WithEvents cmdQ As System.Windows.Forms.Button
    Friend WithEvents cmdF As System.Windows.Forms.Button
    Friend WithEvents cmdST As System.Windows.Forms.Button
    Friend WithEvents cmdMDV As System.Windows.Forms.Button
    Friend WithEvents cmdAT As System.Windows.Forms.Button
    Friend WithEvents cmdMD As System.Windows.Forms.Button
    Friend WithEvents cmdStrp As System.Windows.Forms.Button
    Friend WithEvents lstEquation As System.Windows.Forms.ListBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents cmdCheck As System.Windows.Forms.Button
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents pctRight As System.Windows.Forms.PictureBox
    Friend WithEvents lblRHS2 As System.Windows.Forms.Label
    Friend WithEvents cmdCalcC As System.Windows.Forms.Button
    Friend WithEvents cmdCalc As System.Windows.Forms.Button
    Friend WithEvents cmdLMTD As System.Windows.Forms.Button
    Friend WithEvents cmdC2 As System.Windows.Forms.Button
    Friend WithEvents cmdMF2 As System.Windows.Forms.Button
    Friend WithEvents cmdTE As System.Windows.Forms.Button
    Friend WithEvents lblLimits As System.Windows.Forms.Label
    Friend WithEvents lblProperties As System.Windows.Forms.Label
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdHTC2 As System.Windows.Forms.Button
    Friend WithEvents lblModels As System.Windows.Forms.Label
    Friend WithEvents lstEquation2 As System.Windows.Forms.ListBox
    Friend WithEvents cmdDry As System.Windows.Forms.Button
End Class
End Namespace
