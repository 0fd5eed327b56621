Namespace Torlafen.Net
''' <summary>
''' Units of the task (BDT.U), its atmospheric pressure and balance step. Task_Create opens it
''' for a new task (PAR.VarTP "N"), Options > units for the open task; that caller converts the
''' task's values when the units have changed. OK sets FrmChanged.
''' </summary>
Public Class frmUnits
    ' Absolute pressure unit in which txtAtmPres shows the atmospheric pressure.
    Private L_PresUnit As String = ""

    Private Sub frmUnits_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo L0
        CursorWait2Current()
        FrmChanged = False
        Font = GetFontObj(Font, CFG.Charset, CFG.FName)
        DefaultUnits()
        Dim TimeUnit As String = ""
        Dim AmountUnit As String = GetMassUnit(BDT.U.Flow, TimeUnit)
        FillUnits(cboFlow, AmountUnit, "M", "ML", "VL", "CT")
        FillUnits(cboTime, TimeUnit, "TM")
        FillUnits(cboConc, BDT.U.Conc, "C")
        FillUnits(cboTemp, BDT.U.Temp, "T")
        FillUnits(cboPres, BDT.U.Pres, "P")
        FillUnits(cboWetn, BDT.U.Wetn, "X")
        FillUnits(cboHeat, BDT.U.Heat, "H")
        FillUnits(cboSpen, BDT.U.Spen, "SE")
        FillUnits(cboLeng, BDT.U.Leng, "L")
        FillUnits(cboVolu, BDT.U.Volu, "VL")
        FillUnits(cboDens, BDT.U.Dens, "D")
        FillUnits(cboVisc, BDT.U.Visc, "DV")
        FillUnits(cboHTC, BDT.U.HTC, "HTC")
        L_PresUnit = GetAbsPresUt(BDT.U.Pres)
        txtAtmPres.Text = Trim(Str(BDT.AtmPres))
        cboBalStep.Items.Clear()
        cboBalStep.Items.AddRange(New Object() {"60", "1440"})
        If BDT.BalStep <> 60 And BDT.BalStep <> 1440 Then cboBalStep.Items.Add(Trim(Str(BDT.BalStep)))
        cboBalStep.SelectedIndex = cboBalStep.FindStringExact(Trim(Str(BDT.BalStep)))
        DescForm()
L0:
        CursorDefault2Current()
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Lists every unit of the given kinds (GetOneUnit) and selects Current; a unit that is not
    ''' in the lists is added.
    ''' </summary>
    Private Sub FillUnits(ByVal cbo As ComboBox, ByVal Current As String, ByVal ParamArray Kinds() As String)
        cbo.Items.Clear()
        For Each Kind As String In Kinds
            Dim i As Integer = 1
            Do While GetOneUnit(Kind, i) <> ""
                If cbo.FindStringExact(GetOneUnit(Kind, i)) < 0 Then cbo.Items.Add(GetOneUnit(Kind, i))
                i += 1
            Loop
        Next
        Current = UCase(Trim(Current & ""))
        If Current <> "" AndAlso cbo.FindStringExact(Current) < 0 Then cbo.Items.Add(Current)
        cbo.SelectedIndex = cbo.FindStringExact(Current)
    End Sub

    Private Sub cboPres_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPres.SelectedIndexChanged
        ' The atmospheric pressure keeps its value in the absolute form of the new unit.
        Dim NewUnit As String = GetAbsPresUt(cboPres.Text)
        Dim AtmPres As Double
        If L_PresUnit <> "" AndAlso NewUnit <> L_PresUnit AndAlso IsAppDbl(txtAtmPres.Text, AtmPres) Then
            txtAtmPres.Text = Trim(Str(RecalcP(L_PresUnit, NewUnit, AtmPres)))
        End If
        L_PresUnit = NewUnit
        lblAtmPres.Text = "Atmospheric pressure [" & L_PresUnit & "]"
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim AtmPres As Double
        If Not IsAppDbl(txtAtmPres.Text, AtmPres) OrElse AtmPres <= 0 Then
            ErrBeep()
            txtAtmPres.Focus()
            Exit Sub
        End If
        BDT.U.Flow = cboFlow.Text & "/" & cboTime.Text
        BDT.U.Conc = cboConc.Text
        BDT.U.Temp = cboTemp.Text
        BDT.U.Pres = cboPres.Text
        BDT.U.Wetn = cboWetn.Text
        BDT.U.Heat = cboHeat.Text
        BDT.U.Spen = cboSpen.Text
        BDT.U.Leng = cboLeng.Text
        BDT.U.Volu = cboVolu.Text
        BDT.U.Dens = cboDens.Text
        BDT.U.Visc = cboVisc.Text
        BDT.U.HTC = cboHTC.Text
        BDT.AtmPres = AtmPres
        BDT.BalStep = CInt(Val(cboBalStep.Text))
        ' The balance basis and its amount unit follow the flow unit.
        DefaultUnits()
        FrmChanged = True
        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        FrmChanged = False
        DialogResult = DialogResult.Cancel
    End Sub

    Sub DescForm()
        Text = "Units"
        If PAR.VarTP <> "N" Then Text = GetTaskCapt(True, False) & ": " & Text
        lblAtmPres.Text = "Atmospheric pressure [" & L_PresUnit & "]"
        cmdOK.Text = Msg(616, -1).Replace("&", "")
        cmdCancel.Text = Msg(619, -1).Replace("&", "")
    End Sub
End Class
End Namespace
