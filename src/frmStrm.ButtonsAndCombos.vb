' Lets the user edit one stream in a form, through its buttons, grids and combo boxes, and decides
' whether the edits are kept or rolled back. BDT_Old holds the snapshot taken before editing. The
' OK and closing paths both compare BDT against that snapshot after evening out the stream's InV
' value, then either flag the change and reset solver state or restore BDT from the snapshot. The
' stream-type, mixture and dependency handlers check their preconditions first; on refusal they
' undo the user's selection (reverting to L_PrevStrmType) or restore C from a clone. They share
' IgnoreClick, which stops handlers from reacting while other code is changing selections, along
' with L_MasterStrm and PAR_Old.
Namespace Torlafen.Net
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    '----- Form Level Variables

    Private Sub frmStrm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' An OK result is only set at the end of cmdOK_Click, after validation and change
        ' detection, so closing then goes ahead without comparing or restoring anything.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        '1. Form was closed with 'Cancel'
        If Not Me.cmdOK.Enabled Then
            'no actions or changes were performed -> revert to original
            BDT = CType(CloneObj(BDT_Old), TypeBDT)
            Exit Sub
        End If

        '2. Form was closed otherwise
        'now check if there have been changes in the data by the user
        'if yes, show message box and ask if these changes are to be discarded
        If M02_Declar.PAR.wMode = EnuWMode.Transfer Then Exit Sub

        Dim IsAccept As Boolean
        ' The grids that matter for the current stream type are checked before AcceptStrm. The
        ' concentration grid counts only for non-energy streams that are their own master
        ' (MS(VarIdx) equals VarIdx) and have more than one C entry. Pipe and pump grids count
        ' only for Hyd streams.
        IsAccept = IsGridAccepted(grdRate, "S")
        If Not CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value) = StrmTp.Enc Then
            If M02_Declar.BDT.MS(M02_Declar.PAR.VarIdx) = M02_Declar.PAR.VarIdx And M02_Declar.BDT.C.n > 1 Then IsAccept = IsGridAccepted(grdConc, "C")
        End If
        If CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value) = StrmTp.Hyd Then
            IsAccept = IsGridAccepted(grdPipe, "PIPE")
            IsAccept = IsGridAccepted(grdPump, "PUMP")
        End If
        AcceptStrm()
        'temporarily get rid of trailing zeros etc. that have no effect on data
        '(but have an effect on the compared data)
        Dim wInVal As Double = M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx)
        ' Both the current and the old InV are pushed through CSng, Str and Val, so digits beyond
        ' Single precision don't count as a change; for example, 2.000000001 and 2 both become 2.
        M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx) = Val(Str(CSng(M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx))))
        Dim wInVal_Old As Double = BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx)
        BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx) = Val(Str(CSng(BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx))))
        ' This must run between the rounding above and the restore below; wInVal and wInVal_Old
        ' keep the exact Double values, so the rounding never reaches the stored data.
        M02_Declar.TSK.TaskChanged = M33_Tests.IsBDTChanged(BDT_Old)                        'data have been changed by the user
        'and restore it
        M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx) = wInVal
        BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx) = wInVal_Old

        If M02_Declar.TSK.TaskChanged Then
            ' Any answer other than Yes sets DialogResult to None and cancels the close event, so
            ' the form stays open with the edits intact.
            If Not MsgBox(M11_DESC2.Msg(894) & vbCrLf & M11_DESC2.Msg(938),
                          MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                          L_Title & ": " & M02_Declar.PAR.NameZ) = MsgBoxResult.Yes Then    'user has selected No, let him return to the form
                DialogResult = Windows.Forms.DialogResult.None
                e.Cancel = True
                Exit Sub
            End If
        End If

        'revert to original
        BDT = CType(CloneObj(BDT_Old), TypeBDT)
        ' After the revert, TaskChanged goes back to TaskChangedOld; the comparison result above
        ' was only used to decide whether to ask.
        M02_Declar.FrmCanceled = True                                                   'task was canceled by user
        M02_Declar.TSK.TaskChanged = M02_Declar.TaskChangedOld
    End Sub

    ''' <summary>
    ''' Commits pending grid edits, validates, handles a zero MErr, then detects changes and sets
    ''' DialogResult to OK, which lets the close go ahead.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim VarIdx As Integer = M02_Declar.BDT.MS(M02_Declar.PAR.VarIdx)
        Dim MatVal As Double = Nothing
        '------------------------------------------------------------------------

        If Not IsNothing(grdRate.CurrentCell) Then
            ' Any value typed but not yet committed is copied from EditedFormattedValue into
            ' Value, so IsStrmOK, IsModelOK and AcceptStrm see it. Only grids that have a current
            ' cell are handled, and the rate, pipe and pump grids are treated as single-row grids.
            With grdRate.Rows(0)
                For i As Integer = 0 To grdRate.Rows(0).Cells.Count - 1
                    .Cells(i).Value = .Cells(i).EditedFormattedValue
                Next
            End With
        End If
        If Not IsNothing(grdConc.CurrentCell) Then
            ' The concentration grid has one row per component, so only the row holding the
            ' current cell is committed.
            Dim cRow As Integer = grdConc.CurrentCell.RowIndex
            With grdConc.Rows(cRow)
                For i As Integer = 0 To grdConc.Rows(cRow).Cells.Count - 1
                    .Cells(i).Value = .Cells(i).EditedFormattedValue
                Next
            End With
        End If
        If Not IsNothing(grdPipe.CurrentCell) Then
            With grdPipe.Rows(0)
                For i As Integer = 0 To grdPipe.Rows(0).Cells.Count - 1
                    .Cells(i).Value = .Cells(i).EditedFormattedValue
                Next
            End With
        End If
        If Not IsNothing(grdPump.CurrentCell) Then
            With grdPump.Rows(0)
                For i As Integer = 0 To grdPump.Rows(0).Cells.Count - 1
                    .Cells(i).Value = .Cells(i).EditedFormattedValue
                Next
            End With
        End If

        '=== CHECK IF CONDITIONS (IF ANY) ARE ADHERED ===============================
        If Not IsStrmOK() Then Exit Sub   'will force user to return to the form
        ' If either check fails, the handler leaves DialogResult unset, so the form does not
        ' close.
        If Not IsModelOK() Then Exit Sub   'will force user to return to the form

        'check Merr-value and act if zero
        If Rate2D(0, 2) = ValTP.n Then
            ' For a rate of type ValTP.n, column 3 must parse as a number; if it doesn't, the
            ' handler only beeps and the form stays open.
            If IsAppDbl(Rate2D(0, 3), MatVal) Then
                Dim Msg As String
                Msg = grdRate.Columns(0).HeaderText & " '" & Rate2D(0, 0) & "':" & vbCrLf
                If IsEQZero(MatVal) Then
                    ' A zero value is accepted only when the stream has a non-empty ImpRef and the
                    ' user confirms. Without ImpRef, an error is shown and focus goes back to the
                    ' value cell.
                    If Not M02_Declar.BDT.Strm.ImpRef(M02_Declar.PAR.VarIdx) = "" Then
                        Msg += M11_DESC2.Msg(952) & ": """ & M02_Declar.BDT.Strm.ImpRef(M02_Declar.PAR.VarIdx) & """" & vbCrLf & vbCrLf
                        Msg += grdRate.Columns(2).HeaderText & ": """ & Rate2D(0, 2) & """" & vbCrLf
                        Msg += grdRate.Columns(3).HeaderText & ":  " & Rate2D(0, 3) & " " & lblMVal1.Text & vbCrLf & vbCrLf
                        Msg += PrunedText(M11_DESC2.Msg(1623), "&") + " ?"
                        ErrBeep()
                        If Not MsgBox(Msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, lblMVal.Text) = vbYes Then Exit Sub 'user has selected No, let him return to the form
                        ' Whatever zero text was typed, such as "0.000", is replaced by "0".
                        Rate2D(0, 3) = "0"
                    Else
                        Msg += M11_DESC2.Msg(5) + grdRate.Columns(3).HeaderText & "' !" & vbCrLf & vbCrLf
                        Msg += M11_DESC2.Msg(7) & " " & M11_DESC2.Msg(8) & "."
                        ShowError(Msg, "")
                        grdRate.Rows(0).Cells(3).Selected = True
                        grdRate.Focus()
                        Exit Sub
                    End If
                End If
            Else
                ErrBeep()
                Exit Sub
            End If
        End If

        '=== FORMALLY FULFILL THE CRITERIA FOR CHANGES =================================
        AcceptStrm()
        ' IgnoreClick stays True after this handler; the combo and check-box handlers test it
        ' first and return, so selection changes raised while the form closes do no work.
        IgnoreClick = True                                                                  'suppress double-click processing
        '-----------------------------------------------------------------------
        'Decide if form changed
        'temporarily get rid of trailing zeros etc. that have no effect on data
        '(but have an effect on the compared data)
        Dim wInVal As Double = M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx)
        ' Uses the same rounding and restore steps as the closing handler, so results below Single
        ' precision don't mark the task as changed.
        M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx) = Val(Str(CSng(M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx))))
        Dim wInVal_Old As Double = BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx)
        BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx) = Val(Str(CSng(BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx))))
        M02_Declar.TSK.TaskChanged = M33_Tests.IsBDTChanged(BDT_Old)                               'data have been changed by the user
        'and restore it
        M02_Declar.BDT.Strm.InV(M02_Declar.PAR.VarIdx) = wInVal
        BDT_Old.Strm.InV(M02_Declar.PAR.VarIdx) = wInVal_Old

        '-----------------------------------------------------------------------
        'initialise the empty entries of newly added components in all streams
        For i As Integer = 1 To M02_Declar.BDT.Strm.n
            ' Components added during this session have indices from BDT_Old.C.n + 1 to BDT.C.n.
            ' For example, with 3 old and 5 current components, j runs 4 to 5 in every stream.
            ' Entries with an empty Tp get ValTP.f with InV and MErr set to 0. This happens after
            ' TaskChanged is computed, so these defaults play no part in the comparison.
            For j As Integer = BDT_Old.C.n + 1 To M02_Declar.BDT.C.n
                If M02_Declar.BDT.C.Tp(i, j) = "" Then
                    M02_Declar.BDT.C.Tp(i, j) = ValTP.f
                    M02_Declar.BDT.C.InV(i, j) = 0
                    M02_Declar.BDT.C.MErr(i, j) = 0
                End If
            Next
        Next
        '-----------------------------------------------------------------------

        If M02_Declar.TSK.TaskChanged Then
            ' The solved state is cleared and the solver variables are re-initialised only when a
            ' change was detected; an unchanged OK leaves both alone.
            M02_Declar.FrmChanged = True
            M02_Declar.BDT.Solved = False
            InitSolverVariables()
        End If

        ' Setting DialogResult closes the form; the closing handler then returns at its first
        ' check.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The closing handler decides from cmdOK.Enabled whether to restore silently or to compare
        ' and ask.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' PAR is saved, pointed at this stream for frmImp, and restored straight after Show. Show is
    ''' modeless and returns at once, so only what frmImp reads while loading within Show sees the
    ''' changed PAR.
    ''' </summary>
    Private Sub cmdImports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImports.Click
        '==== Save current values ========================
        PAR_Old = CType(CloneObj(PAR), TypePAR)
        ' AcceptStrm runs first so that frmImp works with the values currently on the form.
        AcceptStrm()                                                                        'set the changed values (stream = master)
        '==== Set PAR-values for SelectImports() ========================
        PAR.TabIdx = 1
        PAR.VarTP = "S"                                                                     'set stream
        ' The stream is looked up by NameZ; if no position above 0 is found, no import form is
        ' opened and PAR is still restored.
        PAR.VarIdx = GetVarPos(PAR.VarTP, PAR.NameZ, "")
        If PAR.VarIdx > 0 Then
            Dim o As New frmImp
            o.Show(Me)
        End If
        PAR = CType(CloneObj(PAR_Old), TypePAR)
    End Sub

    Private Sub cmdExports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExports.Click
        ' Works like the import button, except that VarIdx is left as it is and frmExp is always
        ' shown.
        PAR_Old = CType(CloneObj(PAR), TypePAR)
        AcceptStrm()                                                                        'set the changed values (stream = master)
        PAR.VarTP = "S"                                                                     'set stream
        PAR.VarIdx = PAR.VarIdx
        Dim o As New frmExp
        o.Show(Me)
        PAR = CType(CloneObj(PAR_Old), TypePAR)
    End Sub

    Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        ' Shows where stream VarIdx is used.
        WhereVarUsed("S", PAR.VarIdx)
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The form's Tag string serves as the help ID.
        ShowHelpByID(Me, CStr(Me.Tag))
    End Sub

    ''' <summary>
    ''' Each stream type has its own preconditions. On refusal, the handler shows an error and
    ''' resets SelectedIndex to L_PrevStrmType. Because that change raises this event again, the
    ''' previous type's setup runs once more, and that nested call stores L_PrevStrmType.
    ''' </summary>
    Private Sub cboStrmType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStrmType.SelectedIndexChanged
        If M02_Declar.IgnoreClick Then Exit Sub                     'suppress double-click processing

        Dim wVarIdx As Integer = M02_Declar.PAR.VarIdx
        Select Case CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value)
            '-------------------------------------------------------------------------------------------------
            Case StrmTp.Mat                                         'material stream
                ResizeStrapAndDiam(1)
                MoveComment()
                SetStreamMat()
                '-----------------------------------------------------------------------------------------
            Case StrmTp.Enc                                         'energy stream
                If M02_Declar.IgnoreClick Then Exit Sub                     'suppress double-click processing
                ' An energy stream is refused when NDS for this stream is above 0, or when it is a
                ' hot or cold stream.
                If M02_Declar.BDT.NDS(wVarIdx) > 0 Then
                    Dim Msg As String = M11_DESC2.Msg(76) & vbCrLf & M11_DESC2.Msg(77)
                    ShowError(Msg, GetTaskCapt(, True))
                    cboStrmType.SelectedIndex = L_PrevStrmType
                    Exit Sub
                ElseIf IsHotStream(wVarIdx) Or IsColdStream(wVarIdx) Then
                    Dim Msg As String = M11_DESC2.Msg(215) & vbCrLf & M11_DESC2.Msg(216)
                    ShowError(Msg, GetTaskCapt(, True))
                    cboStrmType.SelectedIndex = L_PrevStrmType
                    Exit Sub
                End If
                ResizeStrapAndDiam(1)
                MoveComment()
                SetStreamEn()
                '-----------------------------------------------------------------------------------------
            Case StrmTp.Hyd                                         'pipe stream
                If M02_Declar.IgnoreClick Then Exit Sub                     'suppress double-click processing
                ' A Hyd stream needs both SN1 and SN2 to be non-zero.
                If M02_Declar.BDT.SN1(wVarIdx) = 0 Or
                   M02_Declar.BDT.SN2(wVarIdx) = 0 Then
                    Dim Msg As String = M11_DESC2.Msg(141) & vbCrLf & M11_DESC2.Msg(142)
                    ShowError(Msg, GetTaskCapt(, True))
                    cboStrmType.SelectedIndex = L_PrevStrmType
                    Exit Sub
                ElseIf IsHotStream(wVarIdx) Or IsColdStream(wVarIdx) Then
                End If
                ' When Eps.n is 0, IsVarMissing("EPS") is called; the count is then checked again,
                ' and if it is still 0 the type change is undone. T is handled the same way below.
                If M02_Declar.BDT.Eps.n = 0 Then
                    If IsVarMissing("EPS") Then
                    End If
                End If
                If M02_Declar.BDT.Eps.n = 0 Then
                    cboStrmType.SelectedIndex = L_PrevStrmType
                    Exit Sub
                End If
                If M02_Declar.BDT.T.n = 0 Then
                    If IsVarMissing("T") Then
                    End If
                End If
                If M02_Declar.BDT.T.n = 0 Then
                    cboStrmType.SelectedIndex = L_PrevStrmType
                    Exit Sub
                End If
                ResizeStrapAndDiam(1)
                MoveComment()
                SetStreamHy()
                SetTooltipText(chkDens, M11_DESC2.Msg(1222))
                '-----------------------------------------------------------------------------------------
            Case StrmTp.Sto                                         'stock stream
                If M02_Declar.IgnoreClick Then Exit Sub                     'suppress double-click processing
                Dim ProperStock As Integer = 0
                ' A Sto stream is allowed only with SDir 1 and just SN1 set, or with SDir -1 and
                ' just SN2 set; any other combination, including both nodes set, is refused. The
                ' count comes from the one node that is set.
                If M02_Declar.GUI.SDir(wVarIdx) = 1 And M02_Declar.BDT.SN1(wVarIdx) <> 0 And M02_Declar.BDT.SN2(wVarIdx) = 0 Then
                    ProperStock = StockStreamsSNodeCount(M02_Declar.BDT.SN1(wVarIdx)) 'only SN1 directed if source stock
                ElseIf M02_Declar.GUI.SDir(wVarIdx) = -1 And M02_Declar.BDT.SN1(wVarIdx) = 0 And M02_Declar.BDT.SN2(wVarIdx) <> 0 Then
                    ProperStock = StockStreamsSNodeCount(M02_Declar.BDT.SN2(wVarIdx))  'only SN2 directed if sink stock
                Else
                    Dim Msg As String = M11_DESC2.Msg(1736) & vbCrLf & M11_DESC2.Msg(1737)
                    ShowError(Msg, GetTaskCapt(, True))
                    cboStrmType.SelectedIndex = L_PrevStrmType
                    Exit Sub
                End If
                ' When StS for this stream is 1, the count is reduced by one, so a node count of 2
                ' gives 1.
                If M02_Declar.BDT.StS(wVarIdx) = 1 Then
                    ProperStock = ProperStock - 1
                End If
                If ProperStock > 0 Then
                End If
                ResizeStrapAndDiam(1)
                MoveComment()
                SetStreamSt()
        End Select
        ' Reached only when no case exited early, including types with no case, so L_PrevStrmType
        ' always holds the last accepted selection.
        L_PrevStrmType = cboStrmType.SelectedIndex
    End Sub

    ''' <summary>
    ''' Loads the selected mixture's components from RFCH.ACCDB, adjusts the concentration base, and
    ''' replaces this stream's concentrations with the mixture's values. Components the stream lacks
    ''' are added, and everything is rolled back if the user declines or a runtime error occurs.
    ''' </summary>
    Private Sub cboMixture_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMixture.SelectedIndexChanged
        Dim DblVal As Double
        If M02_Declar.IgnoreClick Then Exit Sub                                                                     'prevent double-click processing

        Dim MsgText As String = "", MsgTitle As String = ""                                                         'for message and title text
        Dim Data2D(,) As String = New String(-1, -1) {}

        '=== CHECK IF CONDITIONS (IF ANY) ARE ADHERED ===============================
        CheckCurComps(MsgText)                                                                                      'check current component selection
        ' Any text returned by CheckCurComps stops the mixture from being applied.
        If Not MsgText = "" Then
            ErrBeep()
            MsgTitle = GetTaskCapt(, True)
            MsgBox(MsgText, MsgBoxStyle.Exclamation, MsgTitle)
            Exit Sub
        End If

        '================================================================================
        'MIXTURE  %W / CP LIST
        Dim MixtureID As String = CType(cboMixture.SelectedItem, KeyValuePair(Of String, String)).Key
        Dim MixtureTX As String = CType(cboMixture.SelectedItem, KeyValuePair(Of String, String)).Value
        Dim SQL As String = GetMixCompsSQL(MixtureID, "", "")

        ' Each row of Data2D holds the component's position, ID and %W, in that order.
        FileToArray(M02_Declar.PathTo.Data, "RFCH.ACCDB", SQL, Data2D)                                              'Local array [Pos, ID, %W]
        '================================================================================
        ''changing the basis to that of the components
        Dim CBasItem As Integer = CType(cboCBase.SelectedItem, clsItemMembers).Value
        Dim HasWater As Boolean
        ' Steam is looked for first and Water only if Steam is not found; either one is enough.
        HasWater = M82_Libra.GetRowIdx(0, "Steam", Data2D, 1) > -1
        If Not HasWater Then
            HasWater = M82_Libra.GetRowIdx(0, "Water", Data2D, 1) > -1
        End If
        'either Steam or Water is used
        If HasWater Then
            ' With water present, base 10 or 11 becomes 0 or 1 (for example 11 becomes 1). The new
            ' base is stored in ConcBas of the master stream, and the combo is re-synced to it.
            Select Case CBasItem
                Case 10, 11
                    CBasItem -= 10
                    L_MasterStrm = M02_Declar.BDT.MS(M02_Declar.PAR.VarIdx)
                    M02_Declar.BDT.ConcBas(L_MasterStrm) = CBasItem
                    cboCBase.SelectedIndex = GetCBaseIdx(L_MasterStrm)
                Case Else
                    'keep it
            End Select
        End If
        '------------------------------------------------------------------------------
        Select Case CBasItem
            ' Bases 2, 3 and 12 become 1. Because this runs after the water step, a base of 12
            ' becomes 1 whether or not water is present.
            Case 2, 3, 12
                CBasItem = 1
                L_MasterStrm = M02_Declar.BDT.MS(M02_Declar.PAR.VarIdx)
                M02_Declar.BDT.ConcBas(L_MasterStrm) = CBasItem
                cboCBase.SelectedIndex = GetCBaseIdx(L_MasterStrm)
            Case Else
                'keep it
        End Select
        '================================================================================
        'Insert numeric values into the concentration table and assign type
        Dim i As Integer
        ' If the query returns no rows, UBound gives -1, the arrays below are empty and the loops
        ' don't run.
        Dim UBnd As Integer = UBound(Data2D, 1)

        Dim CompID(UBnd) As String
        Dim CompPos(UBnd) As Integer
        Dim MWCompVal(UBnd) As Double
        Dim ConcVal(UBnd) As Double
        Dim FCompVal(UBnd) As Double
        Dim CompMW(UBnd) As Double
        Dim TotalMW As Double = 0
        For i = 0 To UBnd
            CompID(i) = Data2D(i, 1)
            ' A %W that does not parse stays 0, so that component adds nothing to TotalMW.
            If IsAppDbl(Data2D(i, 2), DblVal) Then 'concentration in %W
                MWCompVal(i) = DblVal
            End If
            CompPos(i) = CInt(Data2D(i, 0))
            CompMW(i) = GetCompTabMW(CStr(CompPos(i)))
            ' TotalMW is the sum of %W times molecular weight. For example, 50 %W at MW 18 and 50
            ' %W at MW 44 give 900 + 2200 = 3100.
            TotalMW = TotalMW + MWCompVal(i) * CompMW(i)
        Next
        '------------------------------------------------------------------------------
        Dim CBasTxt As String = GetSubstring(lblCVal1.Text, "[", "]")
        'the mixture given in %w
        For i = 0 To UBnd
            ' Base 0 scales each component by its share of TotalMW, so the example gives 900/3100
            ' ≈ 0.290 and 2200/3100 ≈ 0.710. Base 1 takes %W as it is. Any other base beeps and
            ' ends the loop, leaving the remaining values at 0. With TotalMW at 0, the Double
            ' division gives NaN rather than an exception.
            Select Case CBasItem
                Case 0
                    ConcVal(i) = (MWCompVal(i) * CompMW(i)) / TotalMW
                Case 1
                    ConcVal(i) = MWCompVal(i)
                Case Else
                    ErrBeep()
                    Exit For
            End Select
            ' Each value is converted from "%/100" to the unit shown in brackets in lblCVal1.
            ConcVal(i) = RecalcC("%/100", CBasTxt, ConcVal(i))       'conversion from %/100 to the displayed unit
        Next
        '================================================================================
        'insert the numerical values in the basic data
        Dim wName As String = ""                                                                    'current name of respective component
        Dim DBName As String = ""                                                                   'names of the added components
        Dim BDTVar As TypeC = Nothing                                                               'for safety reasons; backup computation-variable
        ' From here on, any runtime error jumps to Catch_Conc, which restores C from BDTVar.
        On Error GoTo Catch_Conc                                                                    'backup of C in case of error

        BDTVar = CType(CloneObj(M02_Declar.BDT.C), TypeC)
        Dim wVarIdx As Integer = M02_Declar.PAR.VarIdx
        DBName = ""
        i = 0
        ' Tp, InV and MErr are reset for every component index from 0 to C.n in this stream's row,
        ' so components not in the mixture end up at ValTP.f with 0.
        For j As Integer = 0 To M02_Declar.BDT.C.n
            M02_Declar.BDT.C.Tp(wVarIdx, j) = ValTP.f
            M02_Declar.BDT.C.InV(wVarIdx, j) = 0
            M02_Declar.BDT.C.MErr(wVarIdx, j) = 0                                               'delete everything but the xtp's
        Next

        For j As Integer = 0 To UBnd

            ' A component is matched to the stored ones by DtbID; a result of 0 or less means it
            ' has to be added.
            Dim CPos As Integer = GetVectorIdx(1, CompID(j), M02_Declar.BDT.C.DtbID)            'search stored comps
            If CPos > 0 Then
                wName = M02_Declar.BDT.C.ID(CPos)
            Else                                                                                'prepare for adding a component
                DBName = DBName + vbCrLf + CompID(j)
                i = i + 1

                ' The count is raised and the arrays grown before anything is written, because the
                ' new component then sits at the highest index C.n. The variable i counts the
                ' added components and DBName collects their IDs.
                EnhanceVarCount("C")                                                            'add new variable to the C list
                UpdateArrays()                                                                  'enhance the BDT arrays as well

                FreeName("C", wName)                                                            'get the first free name
                CPos = M02_Declar.BDT.C.n                                                       'this is the highest index
                M02_Declar.BDT.C.ID(CPos) = wName
                M02_Declar.BDT.C.Desc(CPos) = CompID(j) + " ( " + MixtureTX + " )"
                M02_Declar.BDT.C.DtbID(CPos) = CompID(j)
                M02_Declar.BDT.C.DtbTp(CPos) = 0
                M02_Declar.BDT.C.DtbPos(CPos) = CompPos(j)
                M02_Declar.BDT.C.MW(CPos) = CompMW(j)
            End If
            M02_Declar.BDT.C.Tp(wVarIdx, CPos) = ValTP.f
            M02_Declar.BDT.C.InV(wVarIdx, CPos) = ConcVal(j)
            M02_Declar.BDT.C.MErr(wVarIdx, CPos) = 0
        Next
        MsgText = ""
        ' An empty DBName means every mixture component already existed; otherwise the message
        ' reports how many were added, for example "(+2)".
        If DBName = "" Then
            MsgText = M11_DESC2.Msg(170) & ": " & M11_DESC2.Msg(894)                        'no more components added
        Else
            MsgText = M11_DESC2.Msg(408) & ": " & M11_DESC2.Msg(894) & "  (+" & CStr(i) & ")"
            MsgText = MsgText & vbCrLf & M11_DESC2.Msg(170) & ": " & M11_DESC2.Msg(894)
        End If

        MsgText = MsgText & vbCrLf & vbCrLf & M11_DESC2.Msg(895)
        Dim vbButton As MsgBoxStyle = MsgBoxStyle.Question + MsgBoxStyle.YesNo
        MsgTitle = M11_DESC2.Msg(132) & " """ & M02_Declar.BDT.Strm.ID(wVarIdx) & """:"
        ' Answering No restores C from the clone taken before the clearing, which removes both the
        ' new values and any added components from C.
        If MsgBox(MsgText, vbButton, MsgTitle) = vbYes Then
        Else
            M02_Declar.BDT.C = CType(CloneObj(BDTVar), TypeC)
            Exit Sub
        End If

        'now fill the grid accordingly
        GridInto_Conc(wVarIdx, Conc2D)
        ' The grid, the layout and the sum label are refreshed only after the user has confirmed.
        FillStrm_Conc()

        ' The layout sizes the concentration grid for the component count after this mixture.
        frmStrm_Resize(Nothing, Nothing)

        Dim InputSum As Double = GetInputConcSum()
        ' The label shows the sum of the entered concentrations after Round4.
        lblCSum2.Text = Round4(InputSum)

        ApplyMixture()
        MoveCombosAndUnits()

' Normal completion also reaches this label; Err.Number is then 0 and C is left unchanged.
Catch_Conc:
        If Err.Number <> 0 Then M02_Declar.BDT.C = CType(CloneObj(BDTVar), TypeC)

    End Sub

    Private Sub chkDepend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDepend.CheckedChanged

    End Sub

    ''' <summary>
    ''' Switches the stream between its own concentrations and those of a master stream. A checked
    ''' box is refused when no master candidates exist or when NDS for this stream is above 0.
    ''' </summary>
    Private Sub chkDepend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDepend.Click
        If M02_Declar.IgnoreClick Then Exit Sub                     'suppress double-click processing

        Dim Data2D(,) As String = New String(-1, -1) {}
        ' MStrm_Array fills Data2D with the candidate master streams; an empty first entry counts
        ' as having none.
        MStrm_Array(M02_Declar.PAR.VarIdx, Data2D)                                          'user-defined streams

        If chkDepend.CheckState = CheckState.Checked And (M02_Declar.BDT.Strm.n < 1 Or Data2D(0, 0) = "") Then
            ShowError(M11_DESC2.Msg(314), GetTaskCapt(, True))
            chkDepend.CheckState = CheckState.Unchecked
        End If
        Data2D = Nothing

        If chkDepend.CheckState = CheckState.Checked And M02_Declar.BDT.NDS(M02_Declar.PAR.VarIdx) > 0 Then
            ShowError(M11_DESC2.Msg(315), GetTaskCapt(, True))
            chkDepend.CheckState = CheckState.Unchecked
        End If

        ' When unchecked, the master controls are hidden and only columns 3 and 4 of the
        ' concentration grid are editable; the grid is filled from L_MasterStrm.
        If chkDepend.CheckState = CheckState.Unchecked Then
            lblMaster.Visible = False
            cmdMaster.Visible = False
            grdConc.Columns(0).ReadOnly = True
            grdConc.Columns(1).ReadOnly = True
            grdConc.Columns(3).ReadOnly = False
            grdConc.Columns(4).ReadOnly = False
            GridInto_Conc(L_MasterStrm, Conc2D)

            L_DependStrm = False

        ElseIf chkDepend.CheckState = CheckState.Checked Then
            ' When no master is set, or the master is this stream, the master is looked up by the
            ' label text. If that fails too, stream 1 is used; for example, a label that matches
            ' no stream ID gives 0 and then 1.
            If L_MasterStrm = 0 Or L_MasterStrm = M02_Declar.PAR.VarIdx Then
                L_MasterStrm = GetVectorIdx(1, lblMaster.Text, M02_Declar.BDT.Strm.ID)
            End If
            If L_MasterStrm = 0 Then L_MasterStrm = 1                                           'if nothing is found
            GridInto_Conc(L_MasterStrm, Conc2D)

            L_DependStrm = True

            ' The label is set with IgnoreClick raised, so no other handler reacts during the
            ' update.
            IgnoreClick = True
            lblMaster.Text = M02_Declar.BDT.Strm.ID(L_MasterStrm)
            IgnoreClick = False
            lblMaster.Visible = True
            cmdMaster.Visible = True
            grdConc.Columns(0).ReadOnly = True
            grdConc.Columns(1).ReadOnly = True
            grdConc.Columns(3).ReadOnly = True
            grdConc.Columns(4).ReadOnly = True
        End If

        Dim addVarFlag As Boolean = (chkDepend.CheckState = CheckState.Unchecked)
        ApplyMixture()
    End Sub

    ''' <summary>
    ''' Opens frmSelec modally to choose the master stream; on OK the label, L_MasterStrm and the
    ''' concentration grid follow the chosen SelID, and on any other result nothing changes.
    ''' </summary>
    Private Sub cmdMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMaster.Click
        'Selection of the master/computation variable
        M02_Declar.SEL.DstTP = "MS"                                                        'destination VarTP
        M02_Declar.SEL.SelPos = M02_Declar.PAR.VarIdx
        Dim o As New frmSelec
        Dim Result As System.Windows.Forms.DialogResult = o.ShowDialog
        If Result = Windows.Forms.DialogResult.OK Then
            lblMaster.Text = M02_Declar.SEL.SelID
            L_MasterStrm = GetVectorIdx(1, M02_Declar.SEL.SelID, M02_Declar.BDT.Strm.ID)
            GridInto_Conc(L_MasterStrm, Conc2D)
        End If
    End Sub

    Private Sub cboMBase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMBase.SelectedIndexChanged
        ' Does nothing while no stream type is selected.
        If cboStrmType.SelectedIndex < 0 Then Exit Sub
        If M02_Declar.IgnoreClick Then Exit Sub                     'suppress double-click processing

        Dim StrmType As Integer = CType(cboStrmType.SelectedItem, clsItemMembers).Value
        Dim Idx As Integer
        Dim SP As String = GetStrmSymbol2(StrmType)
        ' These four types override the symbol from GetStrmSymbol2; any other type keeps it. Idx
        ' stays 0 when no base is selected.
        Select Case StrmType
            Case StrmTp.Mat
                SP = "MF"
            Case StrmTp.Enc
                SP = "HF"
            Case StrmTp.Hyd
                SP = "MF"
            Case StrmTp.Sto
                SP = "M"
        End Select

        If cboMBase.SelectedIndex > -1 Then Idx = cboMBase.SelectedIndex

        lblMVal1.Text = GetStreamUnit(SP, Idx)

        ' Stored rates are converted only for streams with HyS equal to 1; for other streams, only
        ' the unit labels change.
        If M02_Declar.BDT.HyS(M02_Declar.PAR.VarIdx) = 1 Then
            'change the pump unit
            lblPump2.Text = GetPumpUnit(Idx)

            'change the respective mass flow
            Dim CurSymbol As String = GetStreamUnit(SP, Idx, False)
            ' lblMVal1.Tag holds the unit symbol that the stored rate is in, and a conversion runs
            ' only when that symbol differs from the new one.
            If lblMVal1.Tag.ToString <> CurSymbol Then
                ' Val gives 0 for text that does not start with a number.
                Dim OldRate As Double = Val(Rate2D(0, 3))
                Dim vbError As Boolean
                Dim NewRate As Double
                RecalcStreamFlow(M02_Declar.PAR.VarIdx, lblMVal1.Tag.ToString, CurSymbol, OldRate, NewRate, vbError)
                ' On a failed conversion the Tag is not updated, so the next change of base still
                ' converts from the old unit.
                If vbError Then
                    'keep the old value
                    ErrBeep()
                Else
                    'write it into the stream
                    WritePumpCurve(M02_Declar.PAR.VarIdx, OldRate, NewRate)
                    ' The pump curve, the stream rate and then the pump head are written from the
                    ' same old and new rates before the Tag takes the new symbol.
                    WriteStreamRate(M02_Declar.PAR.VarIdx, OldRate, NewRate)
                    WritePumpHead(M02_Declar.PAR.VarIdx)
                    'update the lblMVal1.Tag
                    lblMVal1.Tag = CurSymbol
                End If
            End If
        End If

        MoveCombosAndUnits()
    End Sub


    Private Sub cboMBase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMBase.Click
    End Sub

    Private Sub cboCBase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCBase.Click
        ' The water items are rebuilt only after a base selection change has set the Tag to "1".
        ' These handlers never reset it, so every later click rebuilds them.
        If cboCBase.Tag.ToString = "1" Then
            SetWaterItems()
            lblWater.Text = GetWaterCaption()
        End If
    End Sub

    Private Sub cboCBase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCBase.SelectedIndexChanged
        lblWater.Text = GetWaterCaption()
        ' Marks that a base has been selected, which enables the water-item refresh in the click
        ' handler.
        cboCBase.Tag = "1"
    End Sub

End Class
End Namespace
