' Loads one stream, selected by PAR.VarIdx, from the shared BDT data into this form's combo boxes,
' check boxes, text boxes and grids, and validates keystrokes typed into the pump grid. FillStrm
' is the entry point and its order matters: it first builds the combo lists, then derives the
' check states, then builds string arrays for the rate, concentration, pipe and pump grids.
' SetStream then picks the stream type and its control layout, and the FillStrm_ calls copy the
' arrays into the grids. IgnoreClick is raised for the whole load and while pickers write results
' back. The picker methods exchange their query and answer with frmSelec through the shared SEL
' record.
Namespace Torlafen.Net
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets arrow-style navigation leave the pump grid. Moving past its first position jumps to the
    ''' bottom-right cell of grdPipe, and moving past its last position jumps to the top-left cell
    ''' of grdRate. The pump cell's selection is cleared first so that only one grid shows a
    ''' highlighted cell.
    ''' </summary>
    Private Sub grdPump_KeyDown(sender As Object, e As KeyEventArgs) Handles grdPump.KeyDown
        Dim IsFirstRow_, IsLastRow_ As Boolean

        ' The two flags are read straight after this call and decide which neighbouring grid, if
        ' any, takes focus. Neither branch runs when both stay False.
        Grid_KeyDownAcross(grdPump, 0, e, L_ColIdx, IsFirstRow_, IsLastRow_)

        If IsFirstRow_ Then
            Dim cell As DataGridViewCell = grdPump.CurrentCell
            grdPump.Rows(cell.RowIndex).Cells(cell.ColumnIndex).Selected = False
            cell = Nothing

            ' The last row and last column of grdPipe are used, so focus enters at the far end,
            ' mirroring the forward move into grdRate's first cell.
            grdPipe.Rows(grdPipe.Rows.Count - 1).Cells(grdPipe.Columns.Count - 1).Selected = True
            grdPipe.CurrentCell = grdPipe.Rows(grdPipe.Rows.Count - 1).Cells(grdPipe.Columns.Count - 1)

            FocusPipe()
        ElseIf IsLastRow_ Then
            Dim cell As DataGridViewCell = grdPump.CurrentCell
            grdPump.Rows(cell.RowIndex).Cells(cell.ColumnIndex).Selected = False
            cell = Nothing

            grdRate.Rows(0).Cells(0).Selected = True
            grdRate.CurrentCell = grdRate.Rows(0).Cells(0)

            FocusRate()
        End If
    End Sub
    Private Sub grdPump_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdPump.KeyPress

    End Sub

    ''' <summary>
    ''' Fires each time a pump cell enters edit mode. The grid can hand back the same editing
    ''' TextBox again, so every handler is removed before it is added, which keeps exactly one
    ''' subscription per event instead of multiplying them.
    ''' </summary>
    Private Sub grdPump_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdPump.EditingControlShowing
        ' The editing control is cast straight to TextBox and kept in L_EditPump, so the KeyUp
        ' handler can move its caret after reverting text.
        L_EditPump = DirectCast(e.Control, TextBox)

        If Not L_EditPump Is Nothing Then
            RemoveHandler L_EditPump.KeyDown, New KeyEventHandler(AddressOf L_EditPump_KeyDown)
            RemoveHandler L_EditPump.KeyPress, New KeyPressEventHandler(AddressOf L_EditPump_KeyPress)
            RemoveHandler L_EditPump.KeyUp, New KeyEventHandler(AddressOf L_EditPump_KeyUp)
            AddHandler L_EditPump.KeyDown, New KeyEventHandler(AddressOf L_EditPump_KeyDown)
            AddHandler L_EditPump.KeyPress, New KeyPressEventHandler(AddressOf L_EditPump_KeyPress)
            AddHandler L_EditPump.KeyUp, New KeyEventHandler(AddressOf L_EditPump_KeyUp)
        End If
    End Sub

    ''' <summary>
    ''' Takes a snapshot before the key changes the text. L_KeyDownTxt is the value that KeyUp
    ''' restores when the new text fails validation.
    ''' </summary>
    Private Sub L_EditPump_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        L_ColIdx = grdPump.CurrentCell.ColumnIndex
        L_RowIdx = grdPump.CurrentCell.RowIndex
        L_KeyDownTxt = grdPump.CurrentCell.EditedFormattedValue.ToString
    End Sub

    Private Sub L_EditPump_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAsc As Integer = Asc(e.KeyChar)
        ' Backspace always passes unfiltered, so the user can delete characters from any column.
        If KeyAsc = Keys.Back Then Exit Sub
        Dim CurrentText As String = grdPump.CurrentCell.EditedFormattedValue.ToString
        ' Column 0 holds the pump count and uses the "I" filter; columns 1 to 4 hold the four pump
        ' parameters and use the "V" filter, matching the layout built by GridInto_Pump. Any other
        ' column leaves the key untouched.
        Select Case grdPump.CurrentCell.ColumnIndex
            Case 0
                AllowedKeys("I", KeyAsc)
            Case 1 To 4
                AllowedKeys("V", KeyAsc)
            Case Else
                Exit Sub
        End Select
        ' Writes KeyAsc back into the event, so the character the cell receives is whatever KeyAsc
        ' holds after the filter call.
        e.KeyChar = Chr(KeyAsc)
    End Sub

    ''' <summary>
    ''' Second line of validation after KeyPress: the whole edited text is checked. If it fails, the
    ''' grid beeps, the cell reverts to the KeyDown snapshot and the caret is placed at its end with
    ''' no selection. For example, a paste that yields invalid text is undone in one step.
    ''' </summary>
    Private Sub L_EditPump_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        L_KeyUpTxt = grdPump.CurrentCell.EditedFormattedValue.ToString
        Select Case grdPump.CurrentCell.ColumnIndex
            Case 0 To 4
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdPump.CurrentCell.Value = L_KeyDownTxt
                    grdPump.RefreshEdit()

                    L_EditPump.SelectionLength = 0
                    L_EditPump.SelectionStart = L_KeyDownTxt.Length
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Opens the picker for one of the four model-related text boxes. Index 0 to 3 chooses the
    ''' filter pattern in SEL.DstTP and seeds SEL.SelID with the current text; frmSelec reads both
    ''' and leaves its answer in SEL.SelID. Any other Index skips both Select blocks, and the dialog
    ''' then shows whatever SEL already held.
    ''' </summary>
    Private Sub Model_Click(Index As Integer)

        Select Case Index
            Case 0
                SEL.DstTP = "PM*"
                SEL.SelID = txtModel0.Text
            Case 1
                SEL.DstTP = "T*"
                SEL.SelID = txtModel1.Text
            Case 2
                SEL.DstTP = "P*"
                SEL.SelID = txtModel2.Text
            Case 3
                SEL.DstTP = "X*"
                SEL.SelID = txtModel3.Text
        End Select

        Dim frmSl As New frmSelec
        Dim result = frmSl.ShowDialog

        If result = System.Windows.Forms.DialogResult.OK Then
            Select Case Index
                Case 0
                    txtModel0.Text = SEL.SelID
                Case 1
                    txtModel1.Text = SEL.SelID
                Case 2
                    txtModel2.Text = SEL.SelID
                Case 3
                    txtModel3.Text = SEL.SelID
            End Select

            ' IgnoreClick is saved and restored rather than reset to False. A picker called while
            ' IgnoreClick is already True therefore leaves it True, and ticking chkModel here runs
            ' under the guard either way.
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            chkModel.CheckState = System.Windows.Forms.CheckState.Checked
            IgnoreClick = IgnoreClickOld
        End If
    End Sub

    ''' <summary>
    ''' Same picker flow as Model_Click, for the two density sources. Index 0 uses filter "V" and
    ''' index 1 uses "UF". On OK, the option button of the chosen source is checked as well, so the
    ''' text box and the option button stay in step.
    ''' </summary>
    Private Sub Dens_Click(Index As Integer)
        Select Case Index
            Case 0
                SEL.DstTP = "V"
                SEL.SelID = txtDens0.Text
            Case 1
                SEL.DstTP = "UF"
                SEL.SelID = txtDens1.Text
        End Select

        Dim frmSl As New frmSelec
        Dim result = frmSl.ShowDialog

        If result = System.Windows.Forms.DialogResult.OK Then
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True

            Select Case Index
                Case 0
                    txtDens0.Text = SEL.SelID
                    optDens0.Checked = True
                Case 1
                    txtDens1.Text = SEL.SelID
                    optDens1.Checked = True
            End Select

            chkDens.CheckState = System.Windows.Forms.CheckState.Checked
            IgnoreClick = IgnoreClickOld
        End If
    End Sub

    ''' <summary>
    ''' Same flow as Dens_Click, applied to the viscosity text boxes, option buttons and chkVisc.
    ''' </summary>
    Private Sub Visc_Click(Index As Integer)
        Select Case Index
            Case 0
                SEL.DstTP = "V"
                SEL.SelID = txtVisc0.Text
            Case 1
                SEL.DstTP = "UF"
                SEL.SelID = txtVisc1.Text
        End Select

        Dim frmSl As New frmSelec
        Dim result = frmSl.ShowDialog

        If result = System.Windows.Forms.DialogResult.OK Then
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True

            Select Case Index
                Case 0
                    txtVisc0.Text = SEL.SelID
                    optVisc0.Checked = True
                Case 1
                    txtVisc1.Text = SEL.SelID
                    optVisc1.Checked = True
            End Select

            chkVisc.CheckState = System.Windows.Forms.CheckState.Checked
            IgnoreClick = IgnoreClickOld
        End If
    End Sub
    ''' <summary>
    ''' Builds one row per component, with six columns: ID, description, value type, value, error
    ''' and the UDE ID for the stream at MasterPos. BDT.C is 1-based, so component i goes to row
    ''' i-1. When there are no components, the array still has one empty row because of the initial
    ''' ReDim.
    ''' </summary>
    Private Sub GridInto_Conc(MasterPos As Integer, ByRef Arr2D(,) As String)
        Dim i, j As Integer
        Dim txt As String
        Dim Con As Double

        ReDim Arr2D(0, 5)
        If BDT.C.n > 0 Then
            ReDim Arr2D(BDT.C.n - 1, 5)
        End If

        For i = 1 To BDT.C.n
            Arr2D(i - 1, 0) = BDT.C.ID(i)

            Arr2D(i - 1, 1) = BDT.C.Desc(i)
            ' The type is upper-cased here, so the comparisons against ValTP.f and ValTP.z below
            ' see the upper-case form.
            Arr2D(i - 1, 2) = UCase(BDT.C.Tp(MasterPos, i))
            Arr2D(i - 1, 3) = PutDot(Trim(CSng(BDT.C.InV(MasterPos, i)).ToString))
            Arr2D(i - 1, 4) = PutDot(GetErrStr(BDT.C.Tp(MasterPos, i), BDT.C.MErr(MasterPos, i)))

            j = BDT.PrepC(MasterPos, i).UDE
            ' If() turns a Nothing ID into an empty string, so the grid never receives Nothing.
            Arr2D(i - 1, 5) = If(BDT.UDE.ID(j), "")

            txt = Trim(Arr2D(i - 1, 2))

            ' A blank type or one equal to ValTP.f is normalised to ValTP.f, and its error text is
            ' cleared, because no error is shown for that type.
            If txt = "" Or txt = ValTP.f Then
                Arr2D(i - 1, 2) = ValTP.f
                Arr2D(i - 1, 4) = ""
            End If

            ' A ValTP.z entry is shown as ValTP.f with no error but keeps its stored value.
            ' GridInto_Rate handles the same type differently, forcing the value to "0".
            If txt = ValTP.z Then
                Arr2D(i - 1, 2) = ValTP.f
                Arr2D(i - 1, 4) = ""
            End If

            ' With a single component, the value is forced to the full amount: "100" by default,
            ' or 1/uFactC when GetFraction leaves uFactC positive. For example, uFactC = 0.001
            ' gives CLng(1000) and " 1000"; Str keeps its leading space here.
            If BDT.C.n = 1 Then
                Con = GetFraction(BDT.U.Conc, 0, uFactC)
                Arr2D(i - 1, 3) = "100"
                If uFactC > 0 Then Arr2D(i - 1, 3) = Str(CLng(1 / uFactC))
            End If
        Next i

        ' The finished array goes through RemoveZeroConc before FillStrm uses it.
        RemoveZeroConc(Arr2D)
    End Sub
    ''' <summary>
    ''' One-row pipe array with five columns: length and diameter as numbers, then three IDs looked
    ''' up through index arrays stored per stream. Trim removes the leading space that Str puts
    ''' before non-negative numbers.
    ''' </summary>
    Public Sub GridInto_Pipe(ByRef Arr2D(,) As String)
        ReDim Arr2D(0, 4)
        Arr2D(0, 0) = Trim(Str(BDT.LPipe(PAR.VarIdx)))
        Arr2D(0, 1) = Trim(Str(BDT.DPipe(PAR.VarIdx)))
        Arr2D(0, 2) = BDT.Eps.ID(BDT.EpsPipe(PAR.VarIdx))
        Arr2D(0, 3) = BDT.T.ID(BDT.T1Pipe(PAR.VarIdx))
        Arr2D(0, 4) = BDT.T.ID(BDT.T2Pipe(PAR.VarIdx))
    End Sub
    ''' <summary>
    ''' One-row pump array. Column 0 is NPump and columns 1 to 4 are PPump slots 0 to 3, which is
    ''' the column split the editing filters in L_EditPump_KeyPress rely on.
    ''' </summary>
    Public Sub GridInto_Pump(ByRef Arr2D(,) As String)
        ReDim Arr2D(0, 4)
        Arr2D(0, 0) = Trim(Str(BDT.NPump(PAR.VarIdx)))
        Arr2D(0, 1) = Trim(Str(BDT.PPump(PAR.VarIdx, 0)))
        Arr2D(0, 2) = Trim(Str(BDT.PPump(PAR.VarIdx, 1)))
        Arr2D(0, 3) = Trim(Str(BDT.PPump(PAR.VarIdx, 2)))
        Arr2D(0, 4) = Trim(Str(BDT.PPump(PAR.VarIdx, 3)))
    End Sub
    ''' <summary>
    ''' One-row rate array built from the stream's ID and description plus the PAR values ZTP, ZVAL
    ''' and ZERR. txt is captured before either rewrite, so the two type checks below test the
    ''' original type.
    ''' </summary>
    Private Sub GridInto_Rate(ByRef Arr2D(,) As String)
        Dim txt As String
        ReDim Arr2D(0, 5)
        Arr2D(0, 0) = BDT.Strm.ID(PAR.VarIdx)
        Arr2D(0, 1) = BDT.Strm.Desc(PAR.VarIdx)
        Arr2D(0, 2) = PAR.ZTP
        Arr2D(0, 3) = PutDot(PAR.ZVAL)
        Arr2D(0, 4) = PutDot(PAR.ZERR)
        Arr2D(0, 5) = If(BDT.UDE.ID(BDT.PrepS(PAR.VarIdx).UDE), "")

        txt = Trim(Arr2D(0, 2))

        If txt = "" Or txt = ValTP.f Then
            Arr2D(0, 2) = ValTP.f
            Arr2D(0, 4) = ""
        End If

        ' For ValTP.z, the shown value becomes "0" and the error is cleared, while the type text
        ' stays as read.
        If txt = ValTP.z Then
            Arr2D(0, 3) = "0"
            Arr2D(0, 4) = ""
        End If
    End Sub
    Public Sub FillStrm()
        Dim IdxMat As Integer
        Dim MasterPos As Integer
        Dim Interpolated As Boolean

        ' Raised for the whole load, so check, combo and option changes made here run under the
        ' guard. It is lowered only at the very end.
        IgnoreClick = True

        ' Must be computed before FillCBase and FillMBase, which both decide between a
        ' single-entry list and the full list from L_EachDtbNameOK.
        L_EachDtbNameOK = IsEachDtbNameOK(0)
        FillSType()
        FillCBase()
        FillMBase()
        FillMixs()

        ' A stream is dependent when its master index BDT.MS differs from its own index. The Old
        ' copy records the loaded state so later changes can be compared against it.
        L_DependStrm = (BDT.MS(PAR.VarIdx) <> PAR.VarIdx)
        L_DependStrmOld = L_DependStrm
        L_MasterStrm = BDT.MS(PAR.VarIdx)
        ' When EnS is 1, the master is reset to 0 before the base combos are positioned.
        If BDT.EnS(PAR.VarIdx) = 1 Then L_MasterStrm = 0
        cboMBase.SelectedIndex = GetMBaseIdx(L_MasterStrm)
        cboCBase.SelectedIndex = GetCBaseIdx(L_MasterStrm)

        chkDiam.CheckState = System.Windows.Forms.CheckState.Unchecked

        chkDens.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkVisc.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkWater.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkSteam.CheckState = System.Windows.Forms.CheckState.Unchecked

        ' The diameter, density and viscosity checks can only become Checked when the balance
        ' basis is not Prs; otherwise they stay cleared from the block above.
        If BDT.BalBas <> EnuBalBas.Prs Then
            If IsGTZero(BDT.SDiam(PAR.VarIdx).Val) Then chkDiam.CheckState = System.Windows.Forms.CheckState.Checked

            If BDT.SDens(PAR.VarIdx).Var > 0 Or BDT.SDens(PAR.VarIdx).UDE > 0 Then chkDens.CheckState = System.Windows.Forms.CheckState.Checked
            If BDT.SVisc(PAR.VarIdx).Var > 0 Or BDT.SVisc(PAR.VarIdx).UDE > 0 Then chkVisc.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        ' Water takes precedence: chkSteam is ticked only when no water index is set.
        If BDT.SWater(PAR.VarIdx) > 0 Then
            chkWater.CheckState = System.Windows.Forms.CheckState.Checked
        ElseIf BDT.SSteam(PAR.VarIdx) <> "" Then
            chkSteam.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        txtWater.Text = ""
        ' CheckState converts to a non-zero value whenever the box is not Unchecked, so the water
        ' ID is shown for a ticked box.
        If chkWater.CheckState Then txtWater.Text = BDT.X.ID(BDT.SWater(PAR.VarIdx))

        IgnoreClick = True

        GridInto_Rate(Rate2D)
        ' Stream ID and description are editable only in RDt mode. The TransferV branch below also
        ' locks column 1 again.
        grdRate.Columns(0).ReadOnly = Not (PAR.wMode = EnuWMode.RDt)
        grdRate.Columns(1).ReadOnly = Not (PAR.wMode = EnuWMode.RDt)

        ' SetStream picks the type from the data, and L_PrevStrmType captures that starting
        ' selection afterwards.
        SetStream()
        L_PrevStrmType = cboStrmType.SelectedIndex

        MasterPos = BDT.MS(PAR.VarIdx)
        GridInto_Conc(MasterPos, Conc2D)
        grdConc.Columns(0).ReadOnly = True
        grdConc.Columns(1).ReadOnly = True

        ' Concentration value and error columns are editable only for an independent stream with
        ' more than one component. A dependent stream shows its master's composition read-only,
        ' and a single component is always forced to the full amount.
        If BDT.MS(PAR.VarIdx) = PAR.VarIdx And BDT.C.n > 1 Then
            grdConc.Columns(3).ReadOnly = False
            grdConc.Columns(4).ReadOnly = False
        Else
            grdConc.Columns(3).ReadOnly = True
            grdConc.Columns(4).ReadOnly = True
        End If
        Interpolated = BDT.MS(PAR.VarIdx) <> PAR.VarIdx And BDT.C.n > 1

        GridInto_Pipe(Pipe2D)
        GridInto_Pump(Pump2D)

        ' A stored diameter wins. A hydraulic stream without one falls back to its pipe diameter,
        ' and any other type leaves txtDiam as it was.
        If chkDiam.CheckState = CheckState.Checked Then
            txtDiam.Text = Trim(Str(BDT.SDiam(PAR.VarIdx).Val))
        ElseIf cboStrmType.SelectedIndex = StrmTp.Hyd Then
            txtDiam.Text = Trim(Str(BDT.DPipe(PAR.VarIdx)))
        End If

        IdxMat = PAR.VarIdx
        ' chkModel is ticked unless the sum of the four index fields has sign 0, as when all four
        ' are 0.
        If Math.Sign(BDT.SModel(IdxMat).Var + BDT.sTemp(IdxMat).Var + BDT.SPres(IdxMat).Var + BDT.SWetn(IdxMat).Var) = 0 Then
            chkModel.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkModel.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        Dim Model2D(,) As String
        If chkModel.CheckState = System.Windows.Forms.CheckState.Checked Then
            If BDT.SModel(IdxMat).Var > 0 Then
                FillModelArray(Model2D)
                ' SModel.Var is 1-based, while the model array is 0-based; for example, Var = 3
                ' reads row 2.
                txtModel0.Text = Model2D(BDT.SModel(IdxMat).Var - 1, 0)
            End If

            If BDT.sTemp(IdxMat).Var > 0 Then txtModel1.Text = BDT.T.ID(BDT.sTemp(IdxMat).Var)
            If BDT.SPres(IdxMat).Var > 0 Then txtModel2.Text = BDT.P.ID(BDT.SPres(IdxMat).Var)
            If BDT.SWetn(IdxMat).Var > 0 Then txtModel3.Text = BDT.X.ID(BDT.SWetn(IdxMat).Var)
        End If

        If chkDens.CheckState = CheckState.Checked Then
            ' A direct variable (Var) takes precedence over a UDE source, and the matching option
            ' button is checked with it.
            If BDT.SDens(IdxMat).Var > 0 Then
                txtDens0.Text = BDT.A.ID(BDT.SDens(IdxMat).Var)
                optDens0.Checked = True
            ElseIf BDT.SDens(IdxMat).UDE > 0 Then
                txtDens1.Text = BDT.UDE.ID(BDT.SDens(IdxMat).UDE)
                optDens1.Checked = True
            End If
        End If

        If chkVisc.CheckState = CheckState.Checked Then
            If BDT.SVisc(IdxMat).Var > 0 Then
                txtVisc0.Text = BDT.A.ID(BDT.SVisc(IdxMat).Var)
                optVisc0.Checked = True

            ElseIf BDT.SVisc(IdxMat).UDE > 0 Then
                txtVisc1.Text = BDT.UDE.ID(BDT.SVisc(IdxMat).UDE)
                optVisc1.Checked = True
            End If
        End If

        ' OK is enabled when AppVersion is 0 or a user ID is present. Transfer mode overrides this
        ' below and disables it.
        cmdOK.Enabled = (TSK.AppVersion = 0 OrElse USR.ID <> "")

        Select Case PAR.wMode
            Case EnuWMode.RDt
                ' cboCBase can be changed only for an independent stream with more than one
                ' component. The pipe and pump grids are enabled only for the hydraulic type.
                cboCBase.Enabled = Not L_DependStrm And BDT.C.n > 1
                cboMBase.Enabled = True
                grdRate.Enabled = cboMBase.Enabled
                grdConc.Enabled = True
                grdPipe.Enabled = (cboStrmType.SelectedIndex = StrmTp.Hyd)
                grdPump.Enabled = (cboStrmType.SelectedIndex = StrmTp.Hyd)
            Case EnuWMode.Transfer
                lblStrmName.Enabled = True
                lblStrmName1.Enabled = True
                lblFromNode.Enabled = True
                lblFromNode1.Enabled = True
                lblIntoNode.Enabled = True
                lblIntoNode1.Enabled = True
                lblMVal.Enabled = True
                grdRate.Enabled = True
                lblCVal.Enabled = True
                cboCBase.Enabled = True
                cboMBase.Enabled = True
                grdConc.Enabled = True
                cmdOK.Enabled = False
            Case EnuWMode.TransferV
                lblStrmName.Enabled = True
                lblStrmName1.Enabled = True
                lblFromNode.Enabled = True
                lblFromNode1.Enabled = True
                lblIntoNode.Enabled = True
                lblIntoNode1.Enabled = True
                lblMVal.Enabled = True
                grdRate.Enabled = True
                grdRate.Columns(1).ReadOnly = True
                lblCVal.Enabled = True
                cboCBase.Enabled = True
                cboMBase.Enabled = True
                grdConc.Enabled = True
        End Select
        lblWater.Text = GetWaterCaption()

        cboCBase.Tag = "1"
        SetStream_Depend()

        ' Captured after SetStream_Depend, so it holds L_MasterStrm as it stands once that call
        ' returns.
        L_MasterStrmOld = L_MasterStrm

        ' The arrays built above are pushed into the grids only now, after layout and enabling are
        ' settled.
        FillStrm_Rate()
        FillStrm_Conc()
        FillStrm_Pipe()
        FillStrm_Pump()
        IgnoreClick = False
    End Sub

    ''' <summary>
    ''' Rebuilds the concentration-basis list as clsItemMembers, bound through DataSource, with Text
    ''' shown and the enum name as Value. Prs gives one entry. Otherwise, when L_EachDtbNameOK is
    ''' False, only the entry for the current balance basis is listed; when it is True, Mas, Mol and
    ''' Ene are listed, plus BWt and DWt when there is more than one component and GetAnyWaterPos
    ''' finds a water position.
    ''' </summary>
    Public Sub FillCBase()
        Dim Variable As String
        Dim ItemList As ArrayList

        cboCBase.Items.Clear()
        ItemList = New ArrayList


        If BDT.BalBas <> EnuBalBas.Prs Then
            If Not L_EachDtbNameOK Then
                Select Case BDT.BalBas
                    Case EnuBalBas.Mas
                        Variable = EnuCBase.Mas.ToString
                        ItemList.Add(New clsItemMembers(Msg(2111, -1), Variable))
                    Case EnuBalBas.Mol
                        Variable = EnuCBase.Mol.ToString
                        ItemList.Add(New clsItemMembers(Msg(2112, -1), Variable))
                    Case EnuBalBas.Ene
                        ItemList.Add(New clsItemMembers(Msg(1323, -1), EnuCBase.Ene.ToString))
                End Select
            Else
                ItemList.Add(New clsItemMembers(GetConcUnitsDesc(EnuCBase.Mas), EnuCBase.Mas.ToString))
                ItemList.Add(New clsItemMembers(GetConcUnitsDesc(EnuCBase.Mol), EnuCBase.Mol.ToString))
                ItemList.Add(New clsItemMembers(GetConcUnitsDesc(EnuCBase.Ene), EnuCBase.Ene.ToString))

                If BDT.C.n > 1 And GetAnyWaterPos() > 0 Then

                    ItemList.Add(New clsItemMembers(GetConcUnitsDesc(EnuCBase.BWt), EnuCBase.BWt.ToString))
                    ItemList.Add(New clsItemMembers(GetConcUnitsDesc(EnuCBase.DWt), EnuCBase.DWt.ToString))
                End If
            End If
        Else
            ItemList.Add(New clsItemMembers(Msg(2089, -1), EnuCBase.Prs.ToString)) 'Moles/Streams
        End If

        cboCBase.DataSource = ItemList
        cboCBase.DisplayMember = "Text"
        cboCBase.ValueMember = "Value"
    End Sub
    ''' <summary>
    ''' Same three-way structure as FillCBase, for the flow basis. The full list has a fourth entry,
    ''' Eng, labelled with the Ene text followed by Msg(2110) in parentheses.
    ''' </summary>
    Public Sub FillMBase()
        Dim Variable As String
        Dim ItemList As ArrayList

        cboMBase.Items.Clear()
        ItemList = New ArrayList


        If BDT.BalBas <> EnuBalBas.Prs Then
            If Not L_EachDtbNameOK Then
                Select Case BDT.BalBas
                    Case EnuBalBas.Mas
                        Variable = EnuCBase.Mas.ToString
                        ItemList.Add(New clsItemMembers(Msg(2111, -1), Variable))
                    Case EnuBalBas.Mol
                        Variable = EnuCBase.Mol.ToString
                        ItemList.Add(New clsItemMembers(Msg(2112, -1), Variable))
                    Case EnuBalBas.Ene
                        Variable = EnuCBase.Ene.ToString
                        ItemList.Add(New clsItemMembers(Msg(2113, -1), Variable))
                End Select
            Else
                ItemList.Add(New clsItemMembers(Msg(2111, -1), EnuCBase.Mas.ToString))
                ItemList.Add(New clsItemMembers(Msg(2112, -1), EnuCBase.Mol.ToString))
                ItemList.Add(New clsItemMembers(Msg(2113, -1), EnuCBase.Ene.ToString))
                ItemList.Add(New clsItemMembers(Msg(2113, -1) + "(" + Msg(2110, -1) + ")", EnuCBase.Eng.ToString))
            End If
        Else
            ItemList.Add(New clsItemMembers(Msg(2089, -1), EnuCBase.Prs.ToString)) 'Moles/Streams
        End If

        cboMBase.DataSource = ItemList
        Dim txt As String = ""

        ' A failure while setting the display or value member is caught: its message is kept in
        ' txt and the user only hears a beep.
        Try
            cboMBase.DisplayMember = "Text"
            cboMBase.ValueMember = "Value"

        Catch ex As Exception
            txt = ex.Message
            ErrBeep()
        End Try
    End Sub
    ''' <summary>
    ''' Mat is always listed first. Enc and Hyd are added only when the basis is not Prs, and Sto
    ''' only when AppVersion is at least 3. List positions therefore shift with these conditions,
    ''' which is why SetStream maps types to indices through GetObjectVal.
    ''' </summary>
    Public Sub FillSType()
        Dim Tp As String
        Dim ItemList As ArrayList

        cboStrmType.Items.Clear()
        ItemList = New ArrayList

        Tp = StrmTp.Mat.ToString
        ItemList.Add(New clsItemMembers(Msg(834, -1), Tp))

        Tp = StrmTp.Enc.ToString
        If BDT.BalBas <> EnuBalBas.Prs Then
            ItemList.Add(New clsItemMembers(Msg(835, -1), Tp))
            Tp = StrmTp.Hyd.ToString
            ItemList.Add(New clsItemMembers(Msg(836, -1), Tp))
        End If

        Tp = StrmTp.Sto.ToString
        If TSK.AppVersion >= 3 Then
            ItemList.Add(New clsItemMembers(Msg(1500, -1), Tp))
        End If

        cboStrmType.DataSource = ItemList
        cboStrmType.DisplayMember = "Text"
        cboStrmType.ValueMember = "Value"
    End Sub
    ''' <summary>
    ''' The type flags are tested in a fixed order, EnS, then HyS, then StS, and the first one equal
    ''' to 1 wins; a stream with none of them is material. Every branch passes StrmTp.Enc to
    ''' ResizeStrapAndDiam.
    ''' </summary>
    Public Sub SetStream()
        If BDT.EnS(PAR.VarIdx) = 1 Then
            cboStrmType.SelectedIndex = GetObjectVal(StrmTp.Enc, cboStrmType)

            ResizeStrapAndDiam(StrmTp.Enc)

            SetStreamEn()

        ElseIf BDT.HyS(PAR.VarIdx) = 1 Then
            cboStrmType.SelectedIndex = GetObjectVal(StrmTp.Hyd, cboStrmType)

            ResizeStrapAndDiam(StrmTp.Enc)

            SetStreamHy()

            ' chkReduct is only ever ticked here, never cleared, so it keeps any earlier state
            ' when PRPipe is not 1.
            If BDT.PRPipe(PAR.VarIdx) = 1 Then chkReduct.CheckState = System.Windows.Forms.CheckState.Checked
        ElseIf BDT.StS(PAR.VarIdx) = 1 Then
            cboStrmType.SelectedIndex = GetObjectVal(StrmTp.Sto, cboStrmType)

            ResizeStrapAndDiam(StrmTp.Enc)

            SetStreamSt()

        Else
            cboStrmType.SelectedIndex = StrmTp.Mat

            ResizeStrapAndDiam(StrmTp.Enc)

            SetStreamMat()
        End If
    End Sub
    Public Sub SetStreamMat()
        chkReduct.Visible = False
        ' The dependency option appears only when there are at least two streams and at least two
        ' components. The master label and button follow its current check state.
        chkDepend.Visible = BDT.Strm.n > 1 And BDT.C.n > 1
        lblCVal.Visible = True
        lblCVal1.Visible = True
        cboCBase.Visible = BDT.BalBas <> EnuBalBas.Prs
        cboMBase.Visible = BDT.BalBas <> EnuBalBas.Prs
        lblMaster.Visible = (chkDepend.CheckState = System.Windows.Forms.CheckState.Checked)
        cmdMaster.Visible = (chkDepend.CheckState = System.Windows.Forms.CheckState.Checked)
        grdConc.Visible = True
        chkDiam.Visible = True
        lblDiam.Visible = True
        lblDiam1.Visible = True
        txtDiam.Visible = True
        lblCSum1.Visible = BDT.C.n > 1
        lblCSum2.Visible = BDT.C.n > 1

        SetWaterItems()

        fraModel.Visible = True
        fraDens.Visible = True
        fraVisc.Visible = False

        ViewHyItems(False)

        lblMVal.Text = Msg(118, -1)
        ' The flow unit label is refreshed only when cboMBase has a selection; otherwise it keeps
        ' its previous text.
        If cboMBase.SelectedIndex > -1 Then lblMVal1.Text = GetStreamUnit(UnitOf.MF, CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value), True)

        MoveCombosAndUnits()

        SetTooltipText(chkDens, Msg(1224, -1), True)

        ApplyMixture()
    End Sub
    ''' <summary>
    ''' Hides every composition, diameter and property control and switches the flow label and unit
    ''' to the Msg(1763) text and UnitOf.HF. SetWaterItems and ApplyMixture still run, as they do in
    ''' SetStreamMat.
    ''' </summary>
    Public Sub SetStreamEn()
        chkReduct.Visible = False
        chkDepend.Visible = False
        lblCVal.Visible = False
        lblCVal1.Visible = False
        cboCBase.Visible = False
        cboMBase.Visible = False
        lblMaster.Visible = False
        cmdMaster.Visible = False
        grdConc.Visible = False
        chkDiam.Visible = False
        lblDiam.Visible = False
        lblDiam1.Visible = False
        txtDiam.Visible = False
        lblCSum1.Visible = False
        lblCSum2.Visible = False

        SetWaterItems()

        fraDens.Visible = False
        fraVisc.Visible = False
        fraModel.Visible = False

        ViewHyItems(False)

        lblMVal.Text = Msg(1763, -1)
        lblMVal1.Text = GetStreamUnit(UnitOf.HF, -1, True)

        MoveCombosAndUnits()

        ApplyMixture()
    End Sub
End Class
End Namespace
