Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUnits
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFlow = New System.Windows.Forms.Label()
        Me.cboFlow = New System.Windows.Forms.ComboBox()
        Me.lblSlash = New System.Windows.Forms.Label()
        Me.cboTime = New System.Windows.Forms.ComboBox()
        Me.lblConc = New System.Windows.Forms.Label()
        Me.cboConc = New System.Windows.Forms.ComboBox()
        Me.lblTemp = New System.Windows.Forms.Label()
        Me.cboTemp = New System.Windows.Forms.ComboBox()
        Me.lblPres = New System.Windows.Forms.Label()
        Me.cboPres = New System.Windows.Forms.ComboBox()
        Me.lblAtmPres = New System.Windows.Forms.Label()
        Me.txtAtmPres = New System.Windows.Forms.TextBox()
        Me.lblWetn = New System.Windows.Forms.Label()
        Me.cboWetn = New System.Windows.Forms.ComboBox()
        Me.lblHeat = New System.Windows.Forms.Label()
        Me.cboHeat = New System.Windows.Forms.ComboBox()
        Me.lblSpen = New System.Windows.Forms.Label()
        Me.cboSpen = New System.Windows.Forms.ComboBox()
        Me.lblLeng = New System.Windows.Forms.Label()
        Me.cboLeng = New System.Windows.Forms.ComboBox()
        Me.lblVolu = New System.Windows.Forms.Label()
        Me.cboVolu = New System.Windows.Forms.ComboBox()
        Me.lblDens = New System.Windows.Forms.Label()
        Me.cboDens = New System.Windows.Forms.ComboBox()
        Me.lblVisc = New System.Windows.Forms.Label()
        Me.cboVisc = New System.Windows.Forms.ComboBox()
        Me.lblHTC = New System.Windows.Forms.Label()
        Me.cboHTC = New System.Windows.Forms.ComboBox()
        Me.lblBalStep = New System.Windows.Forms.Label()
        Me.cboBalStep = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblFlow.Location = New System.Drawing.Point(12, 15) : Me.lblFlow.Size = New System.Drawing.Size(170, 20) : Me.lblFlow.Name = "lblFlow" : Me.lblFlow.Text = "Flow"
        Me.cboFlow.Location = New System.Drawing.Point(190, 12) : Me.cboFlow.Size = New System.Drawing.Size(100, 21) : Me.cboFlow.Name = "cboFlow" : Me.cboFlow.TabIndex = 0 : Me.cboFlow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblSlash.Location = New System.Drawing.Point(292, 15) : Me.lblSlash.Size = New System.Drawing.Size(12, 20) : Me.lblSlash.Name = "lblSlash" : Me.lblSlash.Text = "/"
        Me.cboTime.Location = New System.Drawing.Point(306, 12) : Me.cboTime.Size = New System.Drawing.Size(70, 21) : Me.cboTime.Name = "cboTime" : Me.cboTime.TabIndex = 1 : Me.cboTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblConc.Location = New System.Drawing.Point(12, 42) : Me.lblConc.Size = New System.Drawing.Size(170, 20) : Me.lblConc.Name = "lblConc" : Me.lblConc.Text = "Concentration"
        Me.cboConc.Location = New System.Drawing.Point(190, 39) : Me.cboConc.Size = New System.Drawing.Size(100, 21) : Me.cboConc.Name = "cboConc" : Me.cboConc.TabIndex = 2 : Me.cboConc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblTemp.Location = New System.Drawing.Point(12, 69) : Me.lblTemp.Size = New System.Drawing.Size(170, 20) : Me.lblTemp.Name = "lblTemp" : Me.lblTemp.Text = "Temperature"
        Me.cboTemp.Location = New System.Drawing.Point(190, 66) : Me.cboTemp.Size = New System.Drawing.Size(100, 21) : Me.cboTemp.Name = "cboTemp" : Me.cboTemp.TabIndex = 3 : Me.cboTemp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblPres.Location = New System.Drawing.Point(12, 96) : Me.lblPres.Size = New System.Drawing.Size(170, 20) : Me.lblPres.Name = "lblPres" : Me.lblPres.Text = "Pressure"
        Me.cboPres.Location = New System.Drawing.Point(190, 93) : Me.cboPres.Size = New System.Drawing.Size(100, 21) : Me.cboPres.Name = "cboPres" : Me.cboPres.TabIndex = 4 : Me.cboPres.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblAtmPres.Location = New System.Drawing.Point(12, 123) : Me.lblAtmPres.Size = New System.Drawing.Size(170, 20) : Me.lblAtmPres.Name = "lblAtmPres" : Me.lblAtmPres.Text = "Atmospheric pressure"
        Me.txtAtmPres.Location = New System.Drawing.Point(190, 120) : Me.txtAtmPres.Size = New System.Drawing.Size(100, 21) : Me.txtAtmPres.Name = "txtAtmPres" : Me.txtAtmPres.TabIndex = 5
        Me.lblWetn.Location = New System.Drawing.Point(12, 150) : Me.lblWetn.Size = New System.Drawing.Size(170, 20) : Me.lblWetn.Name = "lblWetn" : Me.lblWetn.Text = "Wetness"
        Me.cboWetn.Location = New System.Drawing.Point(190, 147) : Me.cboWetn.Size = New System.Drawing.Size(100, 21) : Me.cboWetn.Name = "cboWetn" : Me.cboWetn.TabIndex = 6 : Me.cboWetn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblHeat.Location = New System.Drawing.Point(12, 177) : Me.lblHeat.Size = New System.Drawing.Size(170, 20) : Me.lblHeat.Name = "lblHeat" : Me.lblHeat.Text = "Heat"
        Me.cboHeat.Location = New System.Drawing.Point(190, 174) : Me.cboHeat.Size = New System.Drawing.Size(100, 21) : Me.cboHeat.Name = "cboHeat" : Me.cboHeat.TabIndex = 7 : Me.cboHeat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblSpen.Location = New System.Drawing.Point(12, 204) : Me.lblSpen.Size = New System.Drawing.Size(170, 20) : Me.lblSpen.Name = "lblSpen" : Me.lblSpen.Text = "Specific energy"
        Me.cboSpen.Location = New System.Drawing.Point(190, 201) : Me.cboSpen.Size = New System.Drawing.Size(100, 21) : Me.cboSpen.Name = "cboSpen" : Me.cboSpen.TabIndex = 8 : Me.cboSpen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblLeng.Location = New System.Drawing.Point(12, 231) : Me.lblLeng.Size = New System.Drawing.Size(170, 20) : Me.lblLeng.Name = "lblLeng" : Me.lblLeng.Text = "Length"
        Me.cboLeng.Location = New System.Drawing.Point(190, 228) : Me.cboLeng.Size = New System.Drawing.Size(100, 21) : Me.cboLeng.Name = "cboLeng" : Me.cboLeng.TabIndex = 9 : Me.cboLeng.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblVolu.Location = New System.Drawing.Point(12, 258) : Me.lblVolu.Size = New System.Drawing.Size(170, 20) : Me.lblVolu.Name = "lblVolu" : Me.lblVolu.Text = "Volume"
        Me.cboVolu.Location = New System.Drawing.Point(190, 255) : Me.cboVolu.Size = New System.Drawing.Size(100, 21) : Me.cboVolu.Name = "cboVolu" : Me.cboVolu.TabIndex = 10 : Me.cboVolu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblDens.Location = New System.Drawing.Point(12, 285) : Me.lblDens.Size = New System.Drawing.Size(170, 20) : Me.lblDens.Name = "lblDens" : Me.lblDens.Text = "Density"
        Me.cboDens.Location = New System.Drawing.Point(190, 282) : Me.cboDens.Size = New System.Drawing.Size(100, 21) : Me.cboDens.Name = "cboDens" : Me.cboDens.TabIndex = 11 : Me.cboDens.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblVisc.Location = New System.Drawing.Point(12, 312) : Me.lblVisc.Size = New System.Drawing.Size(170, 20) : Me.lblVisc.Name = "lblVisc" : Me.lblVisc.Text = "Viscosity"
        Me.cboVisc.Location = New System.Drawing.Point(190, 309) : Me.cboVisc.Size = New System.Drawing.Size(100, 21) : Me.cboVisc.Name = "cboVisc" : Me.cboVisc.TabIndex = 12 : Me.cboVisc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblHTC.Location = New System.Drawing.Point(12, 339) : Me.lblHTC.Size = New System.Drawing.Size(170, 20) : Me.lblHTC.Name = "lblHTC" : Me.lblHTC.Text = "Heat transfer coefficient"
        Me.cboHTC.Location = New System.Drawing.Point(190, 336) : Me.cboHTC.Size = New System.Drawing.Size(100, 21) : Me.cboHTC.Name = "cboHTC" : Me.cboHTC.TabIndex = 13 : Me.cboHTC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblBalStep.Location = New System.Drawing.Point(12, 366) : Me.lblBalStep.Size = New System.Drawing.Size(170, 20) : Me.lblBalStep.Name = "lblBalStep" : Me.lblBalStep.Text = "Balance step [min]"
        Me.cboBalStep.Location = New System.Drawing.Point(190, 363) : Me.cboBalStep.Size = New System.Drawing.Size(100, 21) : Me.cboBalStep.Name = "cboBalStep" : Me.cboBalStep.TabIndex = 14 : Me.cboBalStep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmdOK.Location = New System.Drawing.Point(190, 400) : Me.cmdOK.Size = New System.Drawing.Size(90, 27) : Me.cmdOK.Name = "cmdOK" : Me.cmdOK.TabIndex = 15
        Me.cmdCancel.Location = New System.Drawing.Point(290, 400) : Me.cmdCancel.Size = New System.Drawing.Size(90, 27) : Me.cmdCancel.Name = "cmdCancel" : Me.cmdCancel.TabIndex = 16
        '
        'frmUnits
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(390, 440)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFlow, Me.cboFlow, Me.lblSlash, Me.cboTime, Me.lblConc, Me.cboConc, Me.lblTemp, Me.cboTemp, Me.lblPres, Me.cboPres, Me.lblAtmPres, Me.txtAtmPres, Me.lblWetn, Me.cboWetn, Me.lblHeat, Me.cboHeat, Me.lblSpen, Me.cboSpen, Me.lblLeng, Me.cboLeng, Me.lblVolu, Me.cboVolu, Me.lblDens, Me.cboDens, Me.lblVisc, Me.cboVisc, Me.lblHTC, Me.cboHTC, Me.lblBalStep, Me.cboBalStep, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUnits"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFlow As System.Windows.Forms.Label
    Friend WithEvents cboFlow As System.Windows.Forms.ComboBox
    Friend WithEvents lblSlash As System.Windows.Forms.Label
    Friend WithEvents cboTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblConc As System.Windows.Forms.Label
    Friend WithEvents cboConc As System.Windows.Forms.ComboBox
    Friend WithEvents lblTemp As System.Windows.Forms.Label
    Friend WithEvents cboTemp As System.Windows.Forms.ComboBox
    Friend WithEvents lblPres As System.Windows.Forms.Label
    Friend WithEvents cboPres As System.Windows.Forms.ComboBox
    Friend WithEvents lblAtmPres As System.Windows.Forms.Label
    Friend WithEvents txtAtmPres As System.Windows.Forms.TextBox
    Friend WithEvents lblWetn As System.Windows.Forms.Label
    Friend WithEvents cboWetn As System.Windows.Forms.ComboBox
    Friend WithEvents lblHeat As System.Windows.Forms.Label
    Friend WithEvents cboHeat As System.Windows.Forms.ComboBox
    Friend WithEvents lblSpen As System.Windows.Forms.Label
    Friend WithEvents cboSpen As System.Windows.Forms.ComboBox
    Friend WithEvents lblLeng As System.Windows.Forms.Label
    Friend WithEvents cboLeng As System.Windows.Forms.ComboBox
    Friend WithEvents lblVolu As System.Windows.Forms.Label
    Friend WithEvents cboVolu As System.Windows.Forms.ComboBox
    Friend WithEvents lblDens As System.Windows.Forms.Label
    Friend WithEvents cboDens As System.Windows.Forms.ComboBox
    Friend WithEvents lblVisc As System.Windows.Forms.Label
    Friend WithEvents cboVisc As System.Windows.Forms.ComboBox
    Friend WithEvents lblHTC As System.Windows.Forms.Label
    Friend WithEvents cboHTC As System.Windows.Forms.ComboBox
    Friend WithEvents lblBalStep As System.Windows.Forms.Label
    Friend WithEvents cboBalStep As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
