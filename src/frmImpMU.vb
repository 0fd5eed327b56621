' Replaces one import tag unit with another across the balance data held in BDT. The user picks
' the old unit in a frmSelec dialog, then a new unit from a list limited by the old unit's
' variable type. Both text boxes refuse typing, so their values come only from SEL.SelID after a
' selection. OK calls UpdateImportUnit and, if it fails, puts back the copy of BDT taken before
' the call. Loading the form starts a fresh G_Excel instance, and closing the form quits it.
Namespace Torlafen.Net
Public Class frmImpMU
    '=============================================================================
    '               Updating Import tag units
    '=============================================================================
    Private L_Activated As Boolean
    Private L_BookPath As String
    Private L_JustBook As String
    '---------------------------------------------------------------------

    Private Sub frmImpMU_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CursorWait2Current()
        L_Activated = False
        ' Quits any running Excel before creating a new one, so only one instance is held in
        ' G_Excel.
        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)
        FrmChanged = False
        txtOldUnit.Text = ""
        txtNewUnit.Text = ""
        QuitExcel()
        CreateExcel(G_Excel, "")

        SetHelpID(Me, 111)
        SetControls()
        DescForm()
        L_Activated = True
        CenterToParent()
        CursorDefault2Current()
        ' Reads the VB Err object after all load steps; any nonzero error number cancels the
        ' dialog.
        G_LoadErr = Err.Number <> 0
        If G_LoadErr Then
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        ' Without an Excel instance the import update cannot run, so an error is shown and the
        ' dialog is cancelled.
        If IsNothing(G_Excel) Then
            ShowError(Msg(802, -1), GetTaskCapt(False, True))
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If

    End Sub

    Private Sub frmImpMU_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        QuitExcel()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim UpdateOK As Boolean
        Dim OldBDT As TypeBDT
        Dim DstNam() As String = {}

        CursorWait2Current()
        ' Snapshot of BDT, restored at the end if the update fails or is not attempted.
        OldBDT = CloneObj(BDT)

        ' An empty new unit, or one equal to the old unit, leaves UpdateOK False, so the error
        ' message is shown and BDT is restored.
        If txtNewUnit.Text <> "" AndAlso txtNewUnit.Text <> txtOldUnit.Text Then     'New unit to be set
            ' A return value of 0 means success; any other value counts as failure.
            UpdateOK = (UpdateImportUnit(txtOldUnit.Text, txtNewUnit.Text) = 0)
        Else
            ErrBeep()
        End If

        If UpdateOK Then FrmChanged = True

        CursorDefault2Current()

        If UpdateOK Then
            ShowInfo(Msg(2071, -1), GetTaskCapt(False, True))
        Else
            ShowError(Msg(1163, -1) & vbCrLf & Msg(422, -1), GetTaskCapt(False, True))
            BDT = CloneObj(OldBDT)
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdOldUnit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOldUnit.Click
        SEL.DstTP = "TIU-"              'Import tag unit
        SEL.SelID = txtOldUnit.Text

        Dim Frm As New frmSelec, Solw As Windows.Forms.DialogResult
        Solw = Frm.ShowDialog()
        If Solw = Windows.Forms.DialogResult.Cancel Then Exit Sub       'Exit if nothing selected

        Dim Prev As String = ""
        ' The new-unit list is filtered by the old unit's variable type, so a new unit of another
        ' type is cleared when the old unit's type changes.
        If GetVarType(SEL.SelID, Prev) <> GetVarType(txtOldUnit.Text, Prev) Then txtNewUnit.Text = ""
        txtOldUnit.Text = SEL.SelID
        SetControls()
    End Sub

    Private Sub cmdNewUnit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewUnit.Click
        Dim VarTP As String, Prev As String = ""

        VarTP = GetVarType(txtOldUnit.Text, Prev)

        ' The selector filter is the variable type code with "U" appended.
        SEL.DstTP = VarTP & "U"         'Unit for variable type
        SEL.SelID = txtOldUnit.Text

        Dim Frm As New frmSelec, Solw As Windows.Forms.DialogResult
        Solw = Frm.ShowDialog()
        If Solw = Windows.Forms.DialogResult.Cancel Then Exit Sub        'Exit if nothing selected

        txtNewUnit.Text = SEL.SelID
        SetControls()

    End Sub

    Private Sub txtOldSource_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOldUnit.KeyPress
        ErrBeep()
        ' Setting KeyChar to ChrW(0) swallows the key, so the box can only be filled through the
        ' selector buttons.
        e.KeyChar = ChrW(0)
    End Sub

    Private Sub txtOldSource_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOldUnit.TextChanged
    End Sub

    Private Sub txtNewSource_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNewUnit.TextChanged
    End Sub

    Private Sub txtNewSource_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewUnit.KeyPress
        ErrBeep()
        e.KeyChar = ChrW(0)
    End Sub

    Sub DescForm()
        Me.Text = GetTaskCapt(False, True) & " [" & Msg(2066, -1) & "]"
        lblTitle.Text = Msg(154, -1) & ": "
        lblOldUnit.Text = Msg(1823, -1)     'Old unit
        lblNewUnit.Text = Msg(1822, -1)     'New unit

        cmdOK.Text = Msg(616, -1)         'Accept changes
        cmdCancel.Text = Msg(619, -1)
        cmdHelp.Text = Msg(643, -1)       'Help
    End Sub

    Sub SetControls()
        ' The new unit can be picked only after an old unit exists, because its list depends on
        ' the old unit's type; OK needs both.
        cmdNewUnit.Enabled = (txtOldUnit.Text <> "")
        cmdOK.Enabled = False
        If txtOldUnit.Text <> "" AndAlso txtNewUnit.Text <> "" Then
            cmdOK.Enabled = True
        Else
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then     'ESC is pressed
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then    'F1 is pressed
            cmdHelp.PerformClick()
        End If
        ' Escape and F1 are turned into Cancel and Help clicks, and the key still goes on to the
        ' base handling.
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Sets the selector filter SEL.DstTP and the preselected SEL.SelID for listing units of a
    ''' given variable type code.
    ''' </summary>
    Sub PrepareListingUnits(ByVal VarTP As String)
        Dim Prev As String = "", AuxTP As String = ""

        Select Case VarTP
            Case "S"            'Stream; VarTP can carry value P<index>, N<index> or M<index>
                Dim StrmPos As Integer

                ' The stream is found by looking up the ID in column 0 of the current grid row
                ' within BDT.Strm.ID.
                StrmPos = GetVectorIdx(1, Grid2D(GridRow, 0), BDT.Strm.ID)
                SEL.DstTP = GetStrmSymbol(StrmPos)
                Prev = SEL.SelID
                ' With no preset unit or no stream symbol, a base unit is used: the heat flow unit
                ' when EnS is 1, otherwise the stream unit for the stream's flow basis.
                If SEL.SelID = "" Or SEL.DstTP = "" Then      'Define baseis unit
                    If BDT.EnS(StrmPos) = 1 Then
                        Prev = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                    Else
                        Prev = GetStreamUnit(SEL.DstTP, BDT.FlowBas(StrmPos), False)
                    End If
                End If
                ' Balance basis 4 always lists "CTU" units; otherwise the filter gets a "U*"
                ' suffix when IsEachDtbNameOK(0) is true, else "U".
                If BDT.BalBas <> 4 Then
                    If Not IsEachDtbNameOK(0) Then
                        SEL.DstTP = SEL.DstTP & "U"
                    Else
                        SEL.DstTP = SEL.DstTP & "U*"   'Regarded like several types of units
                    End If
                Else
                    SEL.DstTP = "CTU" 'Mass - weight basis mode (% dry weight) 
                End If
                SEL.SelID = Prev
            Case "C"     'Leaching solution
                SEL.DstTP = "CU"
                SEL.SelID = BDT.U.Conc
            ' Only Prev is set here, so the length unit is preselected only if SEL.SelID is empty
            ' at the end.
            Case "EPS"
                SEL.DstTP = "LU"
                Prev = BDT.U.Leng     'Particle size
            Case "V"            'Auxiliary values
                ' An empty SelID or "1" counts as no preset; if the user does not choose an
                ' auxiliary type, the method exits with SEL left as it was.
                If SEL.SelID = "" Or SEL.SelID = "1" Then    'if no unit is preset
                    AuxTP = "U"
                    If Not IsAuxTypeSelected(AuxTP, Prev) Then Exit Sub     'if user could not choose
                    SEL.DstTP = AuxTP
                    SEL.SelID = Prev
                End If
                ' When DstTP is still "U", the generic "AU*" list is used; otherwise the auxiliary
                ' type is worked out from SelID.
                If SEL.DstTP <> "U" Then
                    AuxTP = GetAuxType(SEL.SelID, 0)
                    SEL.DstTP = AuxTP & "U*"
                Else
                    SEL.DstTP = "AU*"
                End If
            Case Else
                SEL.DstTP = VarTP & "U"
        End Select

        ' Falls back to the base unit gathered in Prev when nothing was preselected.
        If SEL.SelID = "" Then SEL.SelID = Prev
    End Sub

End Class
End Namespace
