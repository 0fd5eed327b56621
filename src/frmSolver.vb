' Solver options dialog for the current task. On load it reads the model counts in BDT and the
' settings in SLV and CFG to preset and enable the balance check boxes, the variant, the residue,
' the SQP step count and the iteration mode. On Run it copies the choices into SLV, writes each
' changed value to the task's .CFG file, and resolves the chosen variant into BDT.Vari. The global
' IgnoreClick must stay set while Load fills the controls, so that the check-box handlers skip
' SetControls. FrmCanceled records whether the dialog ended through OK, and ProcessDialogKey
' routes Enter, Escape and F1 to the three buttons.
Namespace Torlafen.Net
Public Class frmSolver

    ' --- PRIVATE VARIABLES ---
    Dim CFG_Old As New TypeCFG        ' old configuration
    ' -------------------------------------------------------------------
    '                   Form_Load()
    ' -------------------------------------------------------------------
    Private Sub frmSolver_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' --- PRIVATE VARIABLES ---
        Dim i As Integer

        CursorWait2Current()                                    ' change cursor status
        FrmChanged = False                                      ' FALSE = no form changes
        FrmCanceled = False                                     ' FALSE = not cancelled
        SetFontObj(Me, CFG.Charset, CFG.FName, 0)               ' fonts set
        DescForm()                                              ' form description
        ' Raised before any Checked value is assigned, so the CheckedChanged handlers exit early;
        ' it is cleared again only at the end of Load.
        IgnoreClick = True                                      ' control click event
        FillVariants(cboVariant, 2, True)                       ' filling the list of variants
        ' Clears the selection first, so that a branch below whose lookup finds nothing still
        ' leaves a defined state.
        cboVariant.SelectedIndex = -1
        If cboVariant.Items.Count = 1 Then                      ' only one variant
            cboVariant.SelectedIndex = 0
        Else
            ' With two or more variants: outside variant mode, ID 0 selects the first item and a
            ' nonzero ID selects its own item. In variant mode, ID 0 is forced to 1, and a nonzero
            ' ID also disables the combo so the variant cannot change.
            If BDT.Vari.ID = 0 And G_VariMode = False Then
                cboVariant.SelectedIndex = 0                    ' L_VARIANT0
            ElseIf G_VariMode = False Then
                cboVariant.SelectedIndex = GetObjectIdx2(Str(BDT.Vari.ID), cboVariant)
            ElseIf BDT.Vari.ID = 0 Then                         ' for the calculated variant
                BDT.Vari.ID = 1
                cboVariant.SelectedIndex = GetObjectIdx2(Str(BDT.Vari.ID), cboVariant)
            Else
                cboVariant.SelectedIndex = GetObjectIdx2(Str(BDT.Vari.ID), cboVariant)
                cboVariant.Enabled = False
            End If
        End If
        chkComponents.Checked = False                           ' component balancing
        ' Component balancing is offered only when the model has more than one component (BDT.C.n
        ' > 1).
        If BDT.C.n > 1 Then
            chkComponents.Checked = True
        Else
            chkComponents.Enabled = False
        End If
        chkNoNorm.Checked = False                               ' without normalization
        ' The no-normalization box is offered exactly when component balancing is offered.
        chkNoNorm.Enabled = chkComponents.Enabled
        chkHeat.Checked = False                                 ' heat balance
        chkKinetic.Checked = False
        ' Heat balance is offered when any of BDT.nEnS, BDT.HNode.n or BDT.Exch.n is positive.
        If BDT.nEnS > 0 Or BDT.HNode.n > 0 Or BDT.Exch.n > 0 Then
            chkHeat.Checked = True                              ' heat balance
        Else
            chkHeat.Enabled = False
        End If
        ' Kinetic energy needs GetDiamCount() > 0 and is then only as enabled as the heat box. It
        ' starts checked only when BDT.HNode.n > 0.
        If GetDiamCount() > 0 Then
            If BDT.HNode.n > 0 Then chkKinetic.Checked = True
            chkKinetic.Enabled = chkHeat.Enabled
        Else
            chkKinetic.Enabled = False
        End If
        chkUsers.Checked = False                                ' users' equations
        If UsedUDECount() > 0 Then
            chkUsers.Checked = True
        Else
            chkUsers.Enabled = False
        End If
        chkHydraulic.Checked = False                            ' hydraulics
        ' The hydraulic box is never disabled here. It starts checked when BDT.nHyS or
        ' BDT.Node.nHyN is positive.
        If BDT.nHyS > 0 Or BDT.Node.nHyN > 0 Then chkHydraulic.Checked = True
        Dim mVector(8) As String                                ' residue (hydraulics)
        mVector(0) = "100"
        mVector(1) = "10"
        mVector(2) = "1"
        mVector(3) = "0.1"
        mVector(4) = "0.01"
        mVector(5) = "0.001"
        mVector(6) = "0.0001"
        mVector(7) = "0.00001"
        mVector(8) = "0.000001"
        AddVectorItems(cboResidue, mVector)
        ' The combo already holds the display strings. The array is rewritten through Val and Str
        ' into the same text form that Str(W_QNH) produces, so GetItemPosition can match the
        ' stored residue by text.
        For i = 0 To UBound(mVector)
            mVector(i) = Str(Val(mVector(i)))
        Next i
        Dim W_QNH As Double = SLV.QNH
        Dim W_SQP As Integer = SLV.SQP
        Dim W_SQPD As Integer = SLV.SQPD
        ' A residue of zero or less falls back to entry 5, that is 0.001.
        If W_QNH <= 0 Then W_QNH = Val(mVector(5))
        cboResidue.SelectedIndex = GetItemPosition(0, PutDot(Str(W_QNH)), mVector)
        chkQuadratic.Checked = (W_SQPD = 1)                     ' quadratic programming
        ' ReDim without Preserve discards the residue strings and reuses the array for the SQP
        ' choices 1 to 3.
        ReDim mVector(2)                                        ' SQP
        mVector(0) = "1"
        mVector(1) = "2"
        mVector(2) = "3"
        AddVectorItems(cboSQP, mVector)
        ' Clamping to 1 keeps the lookup inside the list; a stored 0 selects "1".
        If W_SQP < 1 Then W_SQP = 1
        cboSQP.SelectedIndex = GetItemPosition(0, Trim(W_SQP.ToString), mVector)
        Erase mVector
        ' SLV.IterMax and SLV.IterTwice are reloaded from CFG on every load, which undoes the
        ' IterMax = 1 that a previous "just one" run left in SLV.
        optDefault.Checked = True                               ' NO. of iterations
        SLV.IterMax = CFG.IterMax
        SLV.IterTwice = CFG.IterTwice
        If SLV.IterTwice > 0 Then optTwice.Checked = True
        IgnoreClick = False
        CursorDefault2Current()

    End Sub

    ' ------------------------------------------------------------------------
    '                                   Form_FormClosed()
    ' ------------------------------------------------------------------------
    Private Sub frmSolver_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Every close that did not set DialogResult to OK counts as cancelled, including the
        ' window's close box.
        FrmCanceled = (DialogResult <> DialogResult.OK)
    End Sub

    ' -------------------------------------------------------------------
    '                   Form_QueryUnload()
    ' -------------------------------------------------------------------
    Private Sub frmSolver_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    ' ------------------------------------------------------------------------
    '                       cmdOK_Click()
    ' ------------------------------------------------------------------------
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        ' --- PRIVATE VARIABLES ---
        Dim W_Iter As Integer                                   ' number of iterations
        Dim W_QNH As Double                                     ' residue
        Dim W_SQP As Integer                                    ' SQP - number of steps
        Dim W_Variant As String = ""                            ' variant

        ' CInt(True) is -1 in VB, so Math.Abs turns a checked box into 1 and an unchecked one into
        ' 0 in the lines below.
        G_MonteCarlo = False
        SLV.BilSlo = Math.Abs(CInt(chkComponents.Checked))      ' component balancing
        SLV.BilTep = Math.Abs(CInt(chkHeat.Checked))            ' heat balance
        ' BilKin ends as 1 only when the heat balance is on, the kinetic box is enabled and it is
        ' checked.
        SLV.BilKin = 0

        ' including the kinetic energy
        If (SLV.BilTep = 1 And chkKinetic.Enabled) Then If (chkKinetic.Checked) Then SLV.BilKin = 1

        SLV.UzivVyp = Math.Abs(CInt(chkUsers.Checked))          ' user-defined equations
        SLV.HydrVyp = Math.Abs(CInt(chkHydraulic.Checked))      ' hydraulic calculations
        SLV.BezNorm = Math.Abs(CInt(chkNoNorm.Checked))         ' without normalization
        ' residue (using hydraulic equations)
        If (IsAppDbl(cboResidue.Text, W_QNH)) Then
            ' Reached only when IsAppDbl accepts the combo text into W_QNH. Unaccepted text leaves
            ' SLV.QNH as it was and does not stop the run.
            If (W_QNH <> SLV.QNH) Then
                ' SLV.QNH is updated only after the write succeeds, so a failed write is tried
                ' again on the next Run while the dialog stays open.
                If Not (CFG_To(WRK.Path + WRK.JustName + ".CFG", "SOLVER", "QNH", Str(W_QNH))) Then
                    ' On a failed write the dialog stays open. The Bil*, UzivVyp, HydrVyp and
                    ' BezNorm values assigned above remain in SLV.
                    ShowError(Msg(790, -1), "")
                    Exit Sub
                End If
                SLV.QNH = W_QNH                                 ' setting variables
            End If
        End If
        ' quadratic programming
        If (SLV.SQPD <> Math.Abs(CInt(chkQuadratic.Checked))) Then
            ' The file is written only when the box differs from SLV.SQPD, so an unchanged setting
            ' causes no write.
            If Not (CFG_To(WRK.Path + WRK.JustName + ".CFG", "SOLVER", "SQPD", Str(Math.Abs(CInt(chkQuadratic.Checked))))) Then
                ShowError(Msg(790, -1), "")
                Exit Sub
            End If
            SLV.SQPD = Math.Abs(CInt(chkQuadratic.Checked))     ' setting variables
        End If
        ' SQP - number of steps
        If (SLV.SQP <> Val(cboSQP.Text)) Then
            ' Val of empty or non-numeric text is 0, which is clamped to 1. The comparison above
            ' uses the unclamped value, so such text still leads to a write of 1 when SLV.SQP
            ' differs from 0.
            W_SQP = CInt(Val(cboSQP.Text))
            If W_SQP < 1 Then W_SQP = 1
            If Not (CFG_To(WRK.Path + WRK.JustName + ".CFG", "SOLVER", "SQP", Str(W_SQP))) Then
                ShowError(Msg(790, -1), "")
                Exit Sub
            End If
            SLV.SQP = W_SQP                                     ' setting variables
        End If
        ' number of iterations
        If (optDefault.Checked = True) Then
            ' Default maps to 0 and Twice to 1 in ITERTWICE. Just one maps to -1, which is never
            ' written and sets SLV for this run only; the next Load restores the values from CFG.
            W_Iter = 0
        ElseIf (optTwice.Checked = True) Then
            W_Iter = 1
        Else
            W_Iter = -1                                         ' just one
            SLV.IterMax = 1                                     ' setting variables
            SLV.IterTwice = 0
        End If
        ' The -1 case skips the file write.
        If (W_Iter = -1) Then
        ElseIf (SLV.IterTwice <> W_Iter) Then
            If Not (CFG_To(WRK.Path + WRK.JustName + ".CFG", "SOLVER", "ITERTWICE", Str(W_Iter))) Then
                ShowError(Msg(790, -1), "")
                Exit Sub
            End If
            SLV.IterTwice = W_Iter                              ' setting variables
        End If
        ' variant
        BDT.Vari.ID = CInt(Val(cboVariant.SelectedValue))       ' setting variables
        ' Val of a non-numeric SelectedValue gives 0, which leaves Desc and Param untouched. For a
        ' positive ID, IsVariantsRead fills Desc and W_Variant. On failure the variant falls back
        ' to ID 0 with an empty description, and on success W_Variant becomes Param.
        If (BDT.Vari.ID > 0) Then
            If Not (IsVariantsRead(BDT.Vari.ID, BDT.Vari.Desc, W_Variant)) Then
                BDT.Vari.ID = 0
                BDT.Vari.Desc = ""
                BDT.Vari.Param = 0
            Else
                BDT.Vari.Param = CInt(Val(W_Variant))
            End If
        End If
        UnloadForm(Me)
        ' Set here explicitly; FormClosed derives it again from DialogResult.
        FrmCanceled = False
        DialogResult = DialogResult.OK

    End Sub

    ' ------------------------------------------------------------------------
    '                       cmdCancel_Click()
    ' ------------------------------------------------------------------------
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        UnloadForm(Me)
        ' Cancel writes nothing to SLV or the .CFG file.
        FrmCanceled = True
    End Sub

    ' ------------------------------------------------------------------------
    '                       cmdHelp_Click()
    ' ------------------------------------------------------------------------
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' The form's Tag text serves as the help key.
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    ' ------------------------------------------------------------------------
    '                       heat balance
    ' ------------------------------------------------------------------------
    Private Sub chkHeat_CheckedChanged(sender As Object, e As EventArgs) Handles chkHeat.CheckedChanged
        ' True only while Load is filling the controls.
        If IgnoreClick Then Exit Sub
        SetControls()                                           ' controls
    End Sub

    ' ------------------------------------------------------------------------
    '                       hydraulic calculations
    ' ------------------------------------------------------------------------
    Private Sub chkHydraulic_CheckedChanged(sender As Object, e As EventArgs) Handles chkHydraulic.CheckedChanged
        If IgnoreClick Then Exit Sub
        SetControls()                                           ' controls
    End Sub

    ' ------------------------------------------------------------------------
    '                       SetControls()
    ' ------------------------------------------------------------------------
    Private Sub SetControls()
        ' Called only from the heat and hydraulic handlers after Load. The residue combo and its
        ' label are usable only while hydraulic calculation is checked.
        cboResidue.Enabled = chkHydraulic.Checked               ' hydraulic residue
        lblResidue.Enabled = cboResidue.Enabled
        ' After loading, the kinetic box follows the heat box when diameters exist, because the
        ' handlers ignore changes only while IgnoreClick is set.
        chkKinetic.Enabled = chkHeat.Checked And GetDiamCount() > 0  ' kinetic energy
    End Sub

    ' ------------------------------------------------------------------------
    '                       DescForm()
    ' ------------------------------------------------------------------------
    Sub DescForm()
        ' The caption is the task caption followed by message 944 in brackets.
        Me.Text = GetTaskCapt(False, True) + " [" + Msg(944, -1) + "]"     ' Solver
        lblVariant.Text = Msg(2059, -1)                         ' variant
        chkComponents.Text = Msg(920, -1)                       ' component balance
        chkHeat.Text = Msg(916, -1)                             ' heat balance
        chkKinetic.Text = Msg(1225, -1)                         ' kinetic energy
        chkHydraulic.Text = Msg(917, -1)                        ' hydraulic calculation
        chkUsers.Text = Msg(1223, -1)                           ' user-defined equations
        chkNoNorm.Text = Msg(955, -1)                           ' normalization
        chkQuadratic.Text = Msg(921, -1)                        ' quadratic programming
        lblResidue.Text = Msg(922, -1)                          ' residue
        lblSQP.Text = Msg(2010, -1)                             ' SQP - number of steps
        fraIterations.Text = Msg(1600, -1)                      ' number of iterations
        ' The labels show the iteration counts; with CFG.IterMax = 50 the options read "(50)" and
        ' "(100)".
        optDefault.Text = Msg(1601, -1) & " (" & CFG.IterMax & ")"  ' default
        optTwice.Text = Msg(1602, -1) & " (" & (2 * CFG.IterMax) & ")"    ' twice the default
        optJustOne.Text = Msg(2351, -1)                         ' Just 1
        SetHelpID(Me, 22)                                       ' Vypocitat
        cmdOK.ToolTipText = PrunedText(Msg(571, -1), "&")       ' Run
        cmdCancel.ToolTipText = Msg(23, -1)                     ' cancel
        cmdHelp.ToolTipText = Msg(962, -1)                      ' help
        cmdOK.Text = Msg(2046, -1)                              ' Run
        cmdCancel.Text = Msg(2047, -1)                          ' Close
        ' Removes the "&" access-key marker from the help button's text.
        cmdHelp.Text = Msg(643, -1).Replace("&", "")            ' Help
    End Sub

    ' ------------------------------------------------------------------------
    '                       ProcessDialogKey() - Function Key
    ' ------------------------------------------------------------------------
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Enter runs, Escape closes and F1 opens help. The base ProcessDialogKey still runs
        ' afterwards for every key, these included.
        If (keyData = Keys.Return) Then
            cmdOK.PerformClick()
        ElseIf (keyData = Keys.Escape) Then
            cmdCancel.PerformClick()
        ElseIf (keyData = Keys.F1) Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
