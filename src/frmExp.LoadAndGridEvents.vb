' Runs an export dialog that edits the shared BDT data set through a tab control and two grids:
' grdImp holds the rows and grdImpC holds the concentrations of the current row. Load reads
' sources and targets, snapshots BDT into BDT_Old, adds tab pages by PAR.TabIdx and by which BDT
' collections have entries, selects the page named by PAR.VarTP and sizes the form. L_Activated,
' L_Checking and L_FocusSet gate the other handlers, so nothing reacts while loading. Grid click
' and key handlers keep L_RowIdx, L_ColIdx and L_RatePos in step and call FillConcs when the row
' changes. Closing without OK compares BDT with the snapshot, asks before discarding changes, then
' restores the snapshot.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

    Private Sub frmExp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any runtime error jumps to the cleanup label, which clears the message bar and restores
        ' the cursor. When Err.Number is non-zero it also sets G_LoadErr and cancels the dialog.
        On Error GoTo Err_Renamed

        CursorWait2Current()

        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)

        M02_Declar.G_LoadErr = False
        ' TaskChangedOld lets FormClosing put TSK.TaskChanged back when it restores the snapshot.
        TaskChangedOld = TSK.TaskChanged
        M02_Declar.FrmChanged = False
        ' L_Activated stays False until near the end of load, so Resize, Activated and
        ' CellValueChanged ignore events raised while the controls are filled.
        L_Activated = False
        L_FocusSet = False
        L_Checking = False

        ' These control arrays let the check boxes be reached by index, as chkExclVariable(0) is
        ' further down.
        chkExclVariable = New CheckBox() {chkExclVariable0, chkExclVariable1, chkExclVariable2}
        chkExclValue = New CheckBox() {chkExclValue0, chkExclValue1, chkExclValue2, chkExclValue3}

        GUI_MessBar(Msg(1920, -1) & " """ & PathTo.Conf & "DSOURCES.ACCDB"" ...", 4)

        ReadSources("", "")
        ' Targets are read only when an export target is set, but GetTargetIdx runs in both cases.
        If BDT.ExpTarget <> "" Then
            ReadTargets("")
        End If
        L_TrgPos = GetTargetIdx(BDT.ExpTarget)

        L_Activated = False

        ' Snapshot taken after sources and targets are read but before any edit. FormClosing
        ' compares against it and restores it unless the dialog ended with OK.
        BDT_Old = CType(CloneObj(BDT), TypeBDT)

        ' The local exclusion arrays are sized to match BDT and filled by RestoreOuts. The four
        ' value check boxes read entries 0 to 3 of L_OutOfExp2, so that array must have at least
        ' four elements.
        ReDim L_OutOfExp(UBound(BDT.OutOfExp))
        ReDim L_OutOfExp2(UBound(BDT.OutOfExp2))
        RestoreOuts(BDT.OutOfExp, L_OutOfExp)
        RestoreOuts(BDT.OutOfExp2, L_OutOfExp2)

        chkExclValue0.Checked = (L_OutOfExp2(0) > 0)
        chkExclValue1.Checked = (L_OutOfExp2(1) > 0)
        chkExclValue2.Checked = (L_OutOfExp2(2) > 0)
        chkExclValue3.Checked = (L_OutOfExp2(3) > 0)

        ' Removes every page except the first, going downward so each removal leaves the indices
        ' still to be visited unchanged. Page 0 is then renamed "S" and reused.
        For i = tabImp.TabCount - 1 To 1 Step -1
            tabImp.TabPages.RemoveAt(i)
        Next

        tabImp.TabPages(0).Name = "S"
        tabImp.TabPages(0).Text = "S"

        Dim L_PosNfx() As String = {}

        ' In case 0 a page is added per non-empty BDT collection. In cases 1 to 3, StrmVarList,
        ' NodeVarList or ExchVarList lists the variables of entry PAR.VarIdx, and a page is added
        ' only when the last element of that list is non-empty.
        Select Case PAR.TabIdx
            Case 0
                ' The first page takes the tag from GetAnyForExport, and each Add below skips that
                ' tag so no page appears twice. For example, tag "P" gives pages P, T, X and so
                ' on, without a second P.
                Dim LC_Tag = GetAnyForExport()
                tabImp.TabPages(0).Name = LC_Tag
                tabImp.TabPages(0).Text = LC_Tag
                ' The RNode key array starts as a 1x1 array holding "". RNodes_CurrArray runs only
                ' when both RNode and Reac have entries, and the RE page appears only if that call
                ' left a non-empty first key.
                Dim L_RNodeKeys As String(,) = New String(0, 0) {}
                L_RNodeKeys(0, 0) = ""
                If BDT.RNode.n > 0 And BDT.Reac.n > 0 Then
                    RNodes_CurrArray(L_RNodeKeys, 1)
                End If

                With tabImp.TabPages
                    If BDT.T.n > 0 And LC_Tag <> "T" Then .Add("T", "T")
                    If BDT.P.n > 0 And LC_Tag <> "P" Then .Add("P", "P")
                    If BDT.X.n > 0 And LC_Tag <> "X" Then .Add("X", "X")
                    If BDT.Eps.n > 0 And LC_Tag <> "EPS" Then .Add("EPS", "EPS")
                    If BDT.A.n > 0 And LC_Tag <> "V" Then .Add("V", "V")
                    If L_RNodeKeys(0, 0) <> "" And LC_Tag <> "RE" Then .Add("RE", "RE")
                    If BDT.Exch.n > 0 And LC_Tag <> "Q" Then .Add("Q", "Q")
                    If BDT.Exch.n > 0 And LC_Tag <> "HTC" Then .Add("HTC", "HTC")
                    ' QMIN is the only page added in case 0 regardless of any count.
                    .Add("QMIN", "QMIN")
                End With
            Case 1
                With tabImp.TabPages
                    ' L_PosNfx is reused for every call, and only its last element is checked
                    ' after each call.
                    StrmVarList(PAR.VarIdx, "T", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("T", "T")

                    StrmVarList(PAR.VarIdx, "EPS", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("EPS", "EPS")
                End With
            Case 2
                With tabImp.TabPages
                    NodeVarList(PAR.VarIdx, "T", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("T", "T")
                    NodeVarList(PAR.VarIdx, "P", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("P", "P")
                    NodeVarList(PAR.VarIdx, "X", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("X", "X")
                    NodeVarList(PAR.VarIdx, "RE", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("RE", "RE")

                End With
            Case 3
                With tabImp.TabPages
                    ExchVarList(PAR.VarIdx, "T", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("T", "T")
                    ExchVarList(PAR.VarIdx, "P", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("P", "P")
                    ExchVarList(PAR.VarIdx, "X", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("X", "X")
                    ExchVarList(PAR.VarIdx, "Q", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("Q", "Q")
                    ExchVarList(PAR.VarIdx, "HTC", L_PosNfx, False)
                    If L_PosNfx(UBound(L_PosNfx)) <> "" Then .Add("HTC", "HTC")
                End With
        End Select

        FillCBase()

        L_RatePos = 0
        L_ConcPos = 0

        With tabImp
            ' SelectedIndex is reset to -1 so the loop can tell whether a match was accepted. The
            ' page named like the uppercased PAR.VarTP is taken only if its collection has entries
            ' (QMIN always), and the loop stops at the first accepted page.
            .SelectedIndex = -1
            For i = 0 To .TabPages.Count - 1
                If tabImp.TabPages(i).Name = UCase(PAR.VarTP) Then
                    Select Case .TabPages(i).Name
                        Case "S" : If BDT.Strm.n > 0 Then .SelectedIndex = i
                        Case "T" : If BDT.T.n > 0 Then .SelectedIndex = i
                        Case "P" : If BDT.P.n > 0 Then .SelectedIndex = i
                        Case "X" : If BDT.X.n > 0 Then .SelectedIndex = i
                        Case "EPS" : If BDT.Eps.n > 0 Then .SelectedIndex = i
                        Case "V" : If BDT.A.n > 0 Then .SelectedIndex = i
                        Case "RE" : If BDT.RNode.n > 0 Then .SelectedIndex = i
                        Case "Q" : If BDT.Exch.n > 0 Then .SelectedIndex = i
                        Case "HTC" : If BDT.Exch.n > 0 Then .SelectedIndex = i
                        Case "IMB" : If BDT.Node.n > 0 Then .SelectedIndex = i
                        Case "QMIN" : .SelectedIndex = i
                    End Select
                    If .SelectedIndex >= 0 Then Exit For
                End If
            Next

        End With

        ' The exclusion frames and the first variable check box are enabled only for PAR.TabIdx 0.
        ' chkExclVariableC is also enabled for TabIdx 1 when the BDT.EnS entry for PAR.VarIdx is
        ' 0.
        fraExclVals.Enabled = PAR.TabIdx = 0
        fraExclTags.Enabled = fraExclVals.Enabled
        chkExclVariable(0).Enabled = fraExclVals.Enabled

        ' PAR.VarIdx is clamped to the upper bound of BDT.EnS before it is used as an index into
        ' it.
        If PAR.VarIdx > UBound(BDT.EnS) Then PAR.VarIdx = UBound(BDT.EnS)
        chkExclVariableC.Enabled = chkExclVariable(0).Enabled Or
            (PAR.TabIdx = 1 And BDT.EnS(PAR.VarIdx) = 0)

        DescForm()

        ' With no pages, or with too few entries below, the error is shown and the dialog is
        ' cancelled by jumping to cleanup. Err.Number is zero there, so G_LoadErr stays False.
        If tabImp.TabPages.Count = 0 Then
            ShowError(Msg(595, -1), "")
            DialogResult = Windows.Forms.DialogResult.Cancel
            GoTo Err_Renamed
        End If

        ' C.n enters the sum as C.n - 1. With every other count 0, C.n = 1 gives 0 and cancels the
        ' load, while C.n = 2 gives 1 and load continues.
        If (BDT.Strm.n + (BDT.C.n - 1) + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n) < 1 Then
            ShowError(Msg(893, -1), "")
            DialogResult = Windows.Forms.DialogResult.Cancel
            GoTo Err_Renamed
        End If

        IgnoreClick = False

        L_RatePos = GetRatePos(0)
        L_ConcPos = 0
        ' The concentration label, its colour and the export tag are set only when the first
        ' Rate2D row has a non-empty key in column 0.
        If Rate2D(0, 0) <> "" Then
            L_ConcPos = GetConcPos(0)
            lblQtyC.Text = GetConcText()
            lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
            SetExportTag(Rate2D(0, 4), Rate2D(0, 5), PAR.VarTP, L_RatePos, 0)
        End If

        SetCBase(L_RatePos)

        L_Activated = True
        IgnoreClick = False

        ' C1 is the largest of the listed counts and C2 is C.n + 3. A total below 17 gives height
        ' 497; otherwise the height is 480 plus 15 per unit above 17, capped at screen height
        ' minus 220. For example, C1 = 20 and C2 = 5 give 480 + 120 = 600 on a screen at least 820
        ' high.
        If PAR.TabIdx = 0 Then
            Dim wx, hx As Integer
            ScreenResolution(wx, hx)
            Dim C1 As Single = GetMax({BDT.Strm.n, BDT.T.n, BDT.P.n, BDT.X.n, BDT.Eps.n, BDT.A.n})
            Dim C2 As Single = BDT.C.n + 3
            If C1 + C2 < 17 Then
                Me.Height = 497
            Else
                Dim W2 As Single = (C1 + C2 - 17) * 15
                Dim W3 As Single = 480 + W2
                Me.Height = GetMin({W3, hx - 220})
            End If
        End If

        ' Owner drawing is switched on only after the pages exist, so tabImp_DrawItem paints them.
        tabImp.DrawMode = TabDrawMode.OwnerDrawFixed

        CenterToScreen()

Err_Renamed:

        GUI_MessBar("", 4)
        CursorDefault2Current()
        ' Reached both on normal completion and by GoTo. Only a real runtime error marks
        ' G_LoadErr, which later makes Resize do nothing.
        If Err.Number <> 0 Then
            ErrBeep()
            G_LoadErr = True
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmExp_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Sets focus once per form, and only after load has completed. Errors are ignored, so a
        ' grid without rows or columns cannot make activation fail.
        If Not L_Activated OrElse L_FocusSet Then Exit Sub
        L_FocusSet = True
        On Error Resume Next
        If grdImp.Visible Then
            If Not grdImp.Columns(0).ReadOnly Then
                grdImp.Rows(0).Cells(0).Selected = True
                grdImp.CurrentCell = grdImp.Rows(0).Cells(0)
            End If
            grdImp.Focus()
        End If
        On Error GoTo 0
    End Sub

    Private Sub frmExp_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Nothing is laid out during load, after a load error or while the form is minimized.
        If Not L_Activated Then Exit Sub
        If G_LoadErr Then Exit Sub
        If WindowState = FormWindowState.Minimized Then Exit Sub

        ' The form is held to at least 635 by 440 before the controls are placed.
        Dim maxW As Integer = 635
        Dim maxH As Integer = 440

        If Me.Width < maxW Then
            Me.Width = maxW
        End If

        If Me.Height < maxH Then
            Me.Height = maxH
        End If

        ' GridsHeight is ToolStrip1.Height minus the bottom edge of lblExclVariable. grdImpC gets
        ' a third of it and ends at the toolstrip's bottom, lblQtyC sits above grdImpC, and grdImp
        ' fills the space down to that label.
        Dim GridsHeight As Integer = ToolStrip1.Height - (lblExclVariable.Top + lblExclVariable.Height)
        grdImpC.Height = GridsHeight / 3
        grdImpC.Top = ToolStrip1.Top + ToolStrip1.Height - grdImpC.Height
        lblQtyC.Top = grdImpC.Top - lblQtyC.Height
        grdImp.Height = lblQtyC.Top - grdImp.Top - lblQtyC.Height
        chkExclVariableC.Top = lblQtyC.Top - 5
        lblCBase.Top = chkExclVariableC.Top
        cboCbase.Top = chkExclVariableC.Top - 5
        cboCbase.Left = chkExclVariableC.Left - cboCbase.Width - 15
        lblCBase.Left = cboCbase.Left - lblCBase.Width - 5

        ' Per type: S with one C entry and most other types give grdImp the full height, RE keeps
        ' the split, and IMB sizes grdImpC with GetGridHeight when it has rows, then re-stacks the
        ' label and grdImp above it.
        Select Case UCase(PAR.VarTP)
            Case "S"
                If BDT.C.n = 1 Then grdImp.Height = GridsHeight
            Case "RE"
            Case "IMB"
                If grdImpC.Rows.Count > 0 Then
                    grdImpC.Height = GetGridHeight(grdImpC, 2)
                    grdImpC.Top = ToolStrip1.Top + ToolStrip1.Height - grdImpC.Height
                    lblQtyC.Top = grdImpC.Top - lblQtyC.Height
                    grdImp.Height = lblQtyC.Top - grdImp.Top - lblQtyC.Height
                End If
            Case Else
                grdImp.Height = GridsHeight
        End Select

        ResizeGrids()

        ' lblTask spans grdImp columns 0 to 3 and lblQty spans column 4 to the last, so the
        ' headers line up with the columns ResizeGrids just set. grdImp needs at least five
        ' columns for this.
        lblTask.Width = grdImp.Columns(0).Width
        For i = 1 To 3
            lblTask.Width += grdImp.Columns(i).Width
        Next
        lblQty.Left = lblTask.Left + lblTask.Width
        lblQty.Width = grdImp.Columns(4).Width
        For i = 5 To grdImp.Columns.Count - 1
            lblQty.Width += grdImp.Columns(i).Width
        Next
        lblVariable.Width = grdImp.Columns(0).Width
        lblInfo.Width = grdImp.Width - grdImp.Columns(0).Width
        lblValue.AutoSize = True

    End Sub

    Private Sub frmExp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' OK keeps every edit made in the dialog.
        If DialogResult = DialogResult.OK Then Exit Sub

        'Restore original Data set
        Dim L_BDTErr As String = ""

        ' The pending cell edit is committed first, so it counts in the comparison with BDT_Old.
        AcceptLastChange()

        Dim L_BDTDiffs() As String = Nothing
        TSK.TaskChanged = IsBDTChanged(BDT_Old, L_BDTErr, L_BDTDiffs)
        If TSK.TaskChanged Then
            Dim msg1 As String = Msg(894, -1) & vbCrLf & Msg(938, -1)
            ' Any answer other than Yes keeps the form open and skips the restore below.
            If MsgBox(msg1, vbQuestion Or vbYesNo, GetTaskCapt(False, True)) <> vbYes Then
                DialogResult = DialogResult.None
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Discarding replaces BDT with a fresh clone of the snapshot, so BDT_Old itself is never
        ' shared, and restores the earlier TaskChanged flag.
        BDT = CType(CloneObj(BDT_Old), TypeBDT)
        TSK.TaskChanged = TaskChangedOld
        DialogResult = DialogResult.Cancel

    End Sub

    Private Sub tabImp_Selected(sender As Object, e As TabControlEventArgs) Handles tabImp.Selected
        ' The pending edit is committed before SelectTabPage loads the new page, so it is stored
        ' under the page it was typed on.
        If e.TabPageIndex < 0 Then Exit Sub
        AcceptLastChange()
        SelectTabPage(tabImp.SelectedIndex)
    End Sub

    Private Sub tabImp_DrawItem(sender As Object, e As DrawItemEventArgs) Handles tabImp.DrawItem

        'https://stackoverflow.com/questions/10896199/invisible-tabpages-with-visualstyle-tabcontrol-vb
        Dim g As Graphics = e.Graphics
        Dim tp As TabPage = tabImp.TabPages(e.Index)
        Dim br As Rectangle = tabImp.GetTabRect(e.Index)

        ' The selected tab is filled light blue with dark blue text and the others use the control
        ' colour with black text. Text is centred in the tab rectangle.
        If e.Index = tabImp.SelectedIndex Then
            Using b As New SolidBrush(Color.LightBlue)
                g.FillRectangle(b, br)
            End Using
            TextRenderer.DrawText(g, tp.Text, e.Font, br, Color.DarkBlue, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        Else
            Using b As New SolidBrush(SystemColors.Control)
                g.FillRectangle(b, br)
            End Using
            TextRenderer.DrawText(g, tp.Text, e.Font, br, Color.Black, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If

    End Sub

    Private Sub grdImp_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdImp.CellContentClick

    End Sub

    Private Sub grdImp_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdImp.CellClick
        If e.RowIndex < 0 Then Exit Sub

        ' For RE and IMB the concentrations are refilled on every click and L_RatePos_Old is reset
        ' to -1. For other types they are refilled only when the row changes.
        If PAR.VarTP = "RE" OrElse PAR.VarTP = "IMB" Then
            L_RatePos_Old = -1
            FillConcs(e.RowIndex)
        Else
            If L_RowIdx <> e.RowIndex Then
                L_RowIdx = e.RowIndex
                FillConcs(L_RowIdx)
            End If
        End If

        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        ' A row whose first cell has no value stops here, so L_RatePos and the button columns are
        ' left unchanged for it.
        If IsNothing(grdImp.Rows(L_RowIdx).Cells(0).Value) Then Exit Sub

        grdImp.CurrentCell = grdImp.Rows(L_RowIdx).Cells(L_ColIdx)
        grdImp.CurrentCell.Selected = True
        ' L_RatePos is looked up from the row key kept in column 0 of Rate2D, not from the grid
        ' cell.
        L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")
        Select Case e.ColumnIndex
            ' Columns 1 and 6 act as buttons, but only on cells IsImpCellEnabled allows.
            Case 1 : If IsImpCellEnabled(L_RowIdx, L_ColIdx) Then ExpButtonClick(L_RowIdx, 1)
            Case 6 : If IsImpCellEnabled(L_RowIdx, L_ColIdx) Then ExpButtonClick(L_RowIdx, 6)
        End Select

        Dim L_Msg As String = ""
        RowColChange(L_Msg)
    End Sub

    Private Sub grdImp_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdImp.CellValueChanged

        Dim L_Val As String = ""

        ' Changes are ignored during load, while L_Checking is set, on header positions and in
        ' column 7.
        If Not L_Activated Then Exit Sub
        If L_Checking Then Exit Sub
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex < 0 Then Exit Sub
        If e.ColumnIndex = 7 Then Exit Sub

        '*** Get Value ***
        If Not IsNothing(grdImp.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then L_Val = grdImp.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
        ' Rate2D mirrors the grid cell, with a Nothing value stored as "", before AcceptRows
        ' applies the change at the row's rate position.
        Rate2D(e.RowIndex, e.ColumnIndex) = L_Val
        L_RatePos = GetRatePos(e.RowIndex)
        AcceptRows(L_RatePos, e.RowIndex, e.ColumnIndex, L_Val)

    End Sub

    Private Sub grdImp_CellLeave(sender As Object, e As DataGridViewCellEventArgs)

        ' Detaches the three key handlers from L_EditBox when a cell is left. It does nothing if
        ' no edit box was captured.
        If L_EditBox Is Nothing Then Exit Sub

        RemoveHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
        RemoveHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
        RemoveHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp

    End Sub

    Private Sub grdImp_KeyDown(sender As Object, e As KeyEventArgs) Handles grdImp.KeyDown

        ' With grdImpC hidden, navigation stays inside grdImp. Otherwise Grid_KeyDownAcross also
        ' reports whether the move ran off the top or bottom.
        If Not grdImpC.Visible Then
            Grid_KeyDownInside(grdImp, 1, e, L_ColIdx)
            Exit Sub
        End If

        Dim Ri0 = L_RowIdx
        Dim L_Up, L_Down As Boolean

        Grid_KeyDownAcross(grdImp, 1, e, L_ColIdx, L_Up, L_Down)

        '*** Fill GridC ***
        If L_RowIdx <> grdImp.CurrentCell.RowIndex Then
            L_RowIdx = grdImp.CurrentCell.RowIndex
            FillConcs(L_RowIdx)
        End If

        ' Leaving at the top moves focus to the last cell of grdImpC's last row, and leaving at
        ' the bottom moves it to cell 1 of its first row. The grdImp cell is deselected first, so
        ' only one grid shows a selection.
        If L_Up Then
            With grdImp
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImpC
                grdImpC.Rows(grdImpC.Rows.Count - 1).Cells(grdImpC.Columns.Count - 1).Selected = True
                grdImpC.CurrentCell = grdImpC.Rows(grdImpC.Rows.Count - 1).Cells(grdImpC.Columns.Count - 1)
                grdImpC.Focus()
            End With

        ElseIf L_Down Then

            With grdImp
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImpC
                grdImpC.Rows(0).Cells(1).Selected = True
                grdImpC.CurrentCell = grdImpC.Rows(0).Cells(1)
                grdImpC.Focus()
            End With

        End If

    End Sub

    Private Sub grdImp_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdImp.KeyPress
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub
        ' Keys on disabled cells beep and are swallowed by replacing the character with Chr(0).
        If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then
            ErrBeep()
            e.KeyChar = Chr(0)
            Exit Sub
        End If

        Dim L_Asc = Asc(e.KeyChar)
        Select Case L_ColIdx
            Case 0 : Exit Sub
            Case 1
                ' AllowedKeys may change or clear the character. A result of 0 passes the key on
                ' unchanged; otherwise the filtered character is written straight into the cell.
                AllowedKeys("TP", L_Asc)
                If L_Asc = 0 Then Exit Sub
                e.KeyChar = Chr(L_Asc)
                grdImp.CurrentCell.Value = e.KeyChar

            Case 2
                Exit Sub
            Case 3
                Exit Sub
            Case 4
                Exit Sub
            Case 5
                Exit Sub
            Case 6
                ' Letters, digits and "/" in column 6 open the same action as a click, and the key
                ' is swallowed, so the cell text itself is not typed into.
                If IsLetter(L_Asc) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ExpButtonClick(grdImp.CurrentCell.RowIndex, 6)
                    e.KeyChar = Chr(0)
                    Exit Sub
                End If
            Case 7
                Exit Sub
        End Select

    End Sub

    Private Sub grdImp_KeyUp(sender As Object, e As KeyEventArgs) Handles grdImp.KeyUp

        ' After keyboard navigation the concentrations are refilled only when the row actually
        ' changed, as in CellClick.
        If L_RowIdx <> grdImp.CurrentCell.RowIndex Then
            L_RowIdx = grdImp.CurrentCell.RowIndex
            FillConcs(L_RowIdx)
        End If

        L_RowIdx = grdImp.CurrentCell.RowIndex
        L_ColIdx = grdImp.CurrentCell.ColumnIndex

        CursorDefault2Current()

        ' The row key in Rate2D column 0 gives L_RatePos, as in CellClick, and is read only for a
        ' valid row index.
        If L_RowIdx > -1 Then L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")

    End Sub

End Class
End Namespace
