' Keyboard and mouse handling for the form's input: a comment box, a diameter text box, the model,
' density and viscosity buttons, and four grids (grdRate, grdConc, grdPipe, grdPump). Once
' L_Activated is set, each grid copies its edited cell values as strings into its own array
' (Rate2D, Conc2D, Pipe2D, Pump2D). Typed cell edits are checked in three steps: KeyDown saves the
' current text, KeyPress filters each character through AllowedKeys, and KeyUp checks the whole
' text and restores the saved text if it fails. Letter keys, and clicks on lookup columns, open
' frmSelec through the shared SEL object. Arrow keys that leave a grid's edge move focus to a
' neighbouring grid.
Imports System.Windows.Forms.DataGridView

Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting

Namespace Torlafen.Net
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selector kinds written to SEL.DstTP just before frmSelec is shown. Each lookup column or
    ''' button chooses one, and frmSelec reads it together with SEL.SelID.
    ''' </summary>
    Const SEL_TP_CONC = "X*"
    Const SEL_TP_UF = "UF"
    Const SEL_TP_UF3 = "UF3"
    Const SEL_TP_T = "T"
    Const SEL_TP_EPS = "EPS"

    Private Sub chkComment_CheckedChanged(sender As Object, e As EventArgs) Handles chkComment.CheckedChanged
        '   Désactiver la fenêtre Commentaires
        txtComment.Visible = (chkComment.CheckState = CheckState.Checked)

    End Sub
    ''' <summary>
    ''' The same visibility rule also runs on Click, so the comment box follows the check state
    ''' whichever of the two events fires.
    ''' </summary>
    Private Sub chkComment_Click(sender As Object, e As EventArgs) Handles chkComment.Click
        txtComment.Visible = (chkComment.CheckState = CheckState.Checked)

    End Sub
    ''' <summary>
    ''' Opens the selector seeded with the current text. On OK the chosen id replaces the text, and
    ''' the check box is ticked when an id was chosen and cleared when none was.
    ''' </summary>
    Private Sub cmdWater_Click(sender As Object, e As EventArgs) Handles cmdWater.Click
        SEL.DstTP = SEL_TP_CONC
        SEL.SelID = txtWater.Text
        Dim pFrmSel = New frmSelec
        Dim Rtn = pFrmSel.ShowDialog()
        If Rtn = DialogResult.OK Then
            txtWater.Text = SEL.SelID

            ' IgnoreClick is saved and raised while the check state is set from code, so click
            ' handlers that test it do not act on this change. The saved value is put back
            ' afterwards rather than False, so a caller that had already raised the flag keeps it
            ' raised.
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True

            If (SEL.SelID <> vbNullString) Then
                chkWater.CheckState = CheckState.Checked
            Else
                chkWater.CheckState = CheckState.Unchecked
            End If

            IgnoreClick = IgnoreClickOld
        End If

    End Sub
    ''' <summary>
    ''' Keeps quote characters out of the comment: codes 34 and 39 are rewritten to code 0 and a
    ''' beep sounds. Every other key passes through unchanged.
    ''' </summary>
    Private Sub txtComment_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtComment.KeyPress
        '   Setting
        '
        Dim Car As Integer

        '   Initialization

        Car = Asc(e.KeyChar)

        Select Case Car

            '   "
            Case 34, 39
                Car = 0
                ErrBeep()

        End Select

        e.KeyChar = Chr(Car)

    End Sub
    Private Sub txtDiam_TextChanged(sender As Object, e As EventArgs) Handles txtDiam.TextChanged

    End Sub
    ''' <summary>
    ''' Saves the text before the key for Text_KeyUp, then handles navigation. Enter and Right jump
    ''' to the first cell of grdRate. Left jumps to the last cell of grdPump when that grid is
    ''' shown, and to the last cell of grdConc otherwise.
    ''' </summary>
    Private Sub txtDiam_KeyDown(sender As Object, e As KeyEventArgs) Handles txtDiam.KeyDown
        '   Save old text
        '
        L_KeyDownTxt = txtDiam.Text

        Select Case e.KeyCode

            '   Enter : enable Rate grid
            '
            Case Keys.Enter, Keys.Right
                ' The cell is both selected and made current, so the highlight and the editing
                ' position agree before focus moves.
                grdRate.Rows(0).Cells(0).Selected = True
                grdRate.CurrentCell = grdRate.Rows(0).Cells(0)
                FocusRate()

            Case Keys.Left
                '   Enable Pump or Conc grid


                If grdPump.Visible Then
                    ' Rows.Count - 1 and Columns.Count - 1 give the bottom-right cell. The grid
                    ' must have at least one row and one column, or the index is out of range.
                    grdPump.Rows(grdPump.Rows.Count - 1).Cells(grdPump.Columns.Count - 1).Selected = True
                    grdPump.CurrentCell = grdPump.Rows(grdPump.Rows.Count - 1).Cells(grdPump.Columns.Count - 1)
                    FocusPump()
                Else
                    grdConc.Rows(grdConc.Rows.Count - 1).Cells(grdConc.Columns.Count - 1).Selected = True
                    grdConc.CurrentCell = grdConc.Rows(grdConc.Rows.Count - 1).Cells(grdConc.Columns.Count - 1)
                    FocusConc()
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Enter (13), 37 and 39 are left untouched. Only the first Case that matches is used, so 39 is
    ''' handled by the first branch. Every other key goes through the numeric "V" rule, and the
    ''' value left in Car becomes the key.
    ''' </summary>
    Private Sub txtDiam_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDiam.KeyPress
        '   Setting
        '
        Dim Car As Integer

        '   Initialization

        Car = Asc(e.KeyChar)

        Select Case Car

            '   Enter
            Case 13, 39

            Case 37, 39

                '   Numbers
            Case Else
                AllowedKeys("V", Car)
                e.KeyChar = Chr(Car)

        End Select

    End Sub
    ''' <summary>
    ''' Pairs with the text saved in txtDiam_KeyDown. Text_KeyUp receives the box, the text from
    ''' before the key, and the key code.
    ''' </summary>
    Private Sub txtDiam_KeyUp(sender As Object, e As KeyEventArgs) Handles txtDiam.KeyUp
        Call Text_KeyUp(txtDiam, L_KeyDownTxt, e.KeyCode)

    End Sub
    ''' <summary>
    ''' Each model, density and viscosity button only passes its index to the shared handler, so
    ''' behaviour per index lives in Model_Click, Dens_Click and Visc_Click.
    ''' </summary>
    Private Sub cmdModel0_Click(sender As Object, e As EventArgs) Handles cmdModel0.Click
        Model_Click(0)
    End Sub
    Private Sub cmdModel1_Click(sender As Object, e As EventArgs) Handles cmdModel1.Click

        Model_Click(1)

    End Sub
    Private Sub cmdModel2_Click(sender As Object, e As EventArgs) Handles cmdModel2.Click

        Model_Click(2)

    End Sub
    Private Sub cmdModel3_Click(sender As Object, e As EventArgs) Handles cmdModel3.Click

        Model_Click(3)

    End Sub
    Private Sub cmdDens0_Click(sender As Object, e As EventArgs) Handles cmdDens0.Click

        Dens_Click(0)

    End Sub
    Private Sub cmdDens1_Click(sender As Object, e As EventArgs) Handles cmdDens1.Click

        Dens_Click(1)

    End Sub
    Private Sub cmdVisc0_Click(sender As Object, e As EventArgs) Handles cmdVisc0.Click

        Visc_Click(0)

    End Sub
    Private Sub cmdVisc1_Click(sender As Object, e As EventArgs) Handles cmdVisc1.Click

        Visc_Click(1)

    End Sub
    ''' <summary>
    ''' The option buttons route to the same handlers as the command buttons, but skip the call
    ''' while IgnoreClick is raised, so a check set from code does not run the handler a second
    ''' time.
    ''' </summary>
    Private Sub optDens0_Click(sender As Object, e As EventArgs) Handles optDens0.Click

        If IgnoreClick Then Exit Sub

        Dens_Click(0)

    End Sub
    Private Sub optDens1_Click(sender As Object, e As EventArgs) Handles optDens1.Click

        If IgnoreClick Then Exit Sub

        Dens_Click(1)

    End Sub
    Private Sub optVisc0_Click(sender As Object, e As EventArgs) Handles optVisc0.Click

        If IgnoreClick Then Exit Sub

        Visc_Click(0)

    End Sub
    Private Sub optVisc1_Click(sender As Object, e As EventArgs) Handles optVisc1.Click

        If IgnoreClick Then Exit Sub

        Visc_Click(1)

    End Sub
    Private Sub grdRate_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdRate.CellContentClick

    End Sub
    ''' <summary>
    ''' Records the entered cell. grdRate_EditingControlShowing reads L_ColIdx to decide whether to
    ''' attach key filters, so this must run before editing starts.
    ''' </summary>
    Private Sub grdRate_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdRate.CellEnter
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

    End Sub
    ''' <summary>
    ''' Header clicks (row -1) are ignored. Only column 5 opens the selector, seeded with the stored
    ''' id, and on OK the id goes into both the grid cell and Rate2D.
    ''' </summary>
    Private Sub grdRate_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdRate.CellClick
        If e.RowIndex < 0 Then Exit Sub
        '   Select DB Item for a CellClick on
        '
        Select Case e.ColumnIndex

            '   ReactionID
            Case 5

                ' The selector kind depends on whether lblPostproc is shown: hidden gives
                ' SEL_TP_UF, visible gives SEL_TP_UF3.
                If lblPostproc.Visible = False Then
                    SEL.DstTP = SEL_TP_UF
                Else
                    SEL.DstTP = SEL_TP_UF3
                End If
                SEL.SelID = Rate2D(e.RowIndex, e.ColumnIndex)

                Dim frmSel = New frmSelec
                Dim Rtn = frmSel.ShowDialog()
                If Rtn = DialogResult.OK Then

                    grdRate.Rows(e.RowIndex).Cells(5).Selected = True
                    grdRate.Rows(e.RowIndex).Cells(5).Value = SEL.SelID
                    Rate2D(e.RowIndex, e.ColumnIndex) = SEL.SelID

                End If

        End Select

    End Sub
    ''' <summary>
    ''' Until L_Activated is set, value changes made while the grid is being filled are not copied
    ''' into Rate2D.
    ''' </summary>
    Private Sub grdRate_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdRate.CellValueChanged
        ' Store New value
        '
        If Not L_Activated Then Exit Sub

        Dim Val = ""
        ' A cell with no value is stored as an empty string, so Rate2D never receives Nothing from
        ' here.
        If Not IsNothing(grdRate.CurrentCell.Value) Then
            Val = grdRate.CurrentCell.Value.ToString()

        End If
        Rate2D(e.RowIndex, e.ColumnIndex) = Val

    End Sub
    ''' <summary>
    ''' Detaches the key filters from the editing TextBox. The grid reuses that control for other
    ''' cells, and leaving the handlers on would filter columns that should not be filtered.
    ''' </summary>
    Private Sub grdRate_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdRate.CellLeave
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        If Not L_EditRate Is Nothing Then
            RemoveHandler L_EditRate.KeyDown, AddressOf L_EditRate_KeyDown
            RemoveHandler L_EditRate.KeyPress, AddressOf L_EditRate_KeyPress
            RemoveHandler L_EditRate.KeyUp, AddressOf L_EditRate_KeyUp
        End If

    End Sub
    ''' <summary>
    ''' ChrW of the key code turns the letter keys A to Z into the letters "A" to "Z", so any letter
    ''' key, shifted or not, opens the selector. Every other key is treated as navigation.
    ''' </summary>
    Private Sub grdRate_KeyDown(sender As Object, e As KeyEventArgs) Handles grdRate.KeyDown
        Dim Chr As String = ChrW(e.KeyCode)
        Dim StopH As Boolean, StopV As Boolean

        If Chr Like "[A-Z]" Then

            '   Select DB Item for a FindKey Key
            '
            L_RowIdx = grdRate.CurrentCell.RowIndex
            L_ColIdx = grdRate.CurrentCell.ColumnIndex

            SEL.DstTP = SEL_TP_UF
            ' The selector is seeded from the current cell, but the chosen id is always written to
            ' column 5 of the current row.
            SEL.SelID = Rate2D(L_RowIdx, L_ColIdx)

            Dim frmSel = New frmSelec
            Dim Rtn = frmSel.ShowDialog()

            If Rtn = DialogResult.OK Then
                grdRate.Rows(L_RowIdx).Cells(5).Selected = True
                grdRate.Rows(L_RowIdx).Cells(5).Value = SEL.SelID
                Rate2D(L_RowIdx, 5) = SEL.SelID

            End If

        Else
            ' With grdConc hidden, movement is kept inside grdRate. Otherwise Grid_KeyDownAcross
            ' reports through StopH and StopV whether the move ran past a horizontal or a vertical
            ' edge.
            If grdConc.Visible = False Then
                Grid_KeyDownInside(grdRate, 0, e, L_ColIdx)

            Else
                ' StopH only beeps and focus stays in grdRate. StopV clears the current highlight
                ' and moves to row 0, column 2 of grdConc.
                Grid_KeyDownAcross(grdRate, 0, e, L_ColIdx, StopH, StopV)
                If StopH Then
                    ErrBeep()
                    Dim pCell = grdRate.CurrentCell
                ElseIf StopV Then
                    Dim pCell = grdRate.CurrentCell
                    grdRate.Rows(pCell.RowIndex).Cells(pCell.ColumnIndex).Selected = False

                    grdConc.Rows(0).Cells(2).Selected = True
                    grdConc.CurrentCell = grdConc.Rows(0).Cells(2)
                    FocusConc()
                End If
            End If
        End If

    End Sub
    Private Sub grdRate_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdRate.KeyPress


    End Sub
    ''' <summary>
    ''' Attaches key filters only for typed columns. Columns 1, 2 and 5 exit, and every other index,
    ''' including 0, 3 and 4, falls through. The index comes from L_ColIdx, which CellEnter sets.
    ''' </summary>
    Private Sub grdRate_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdRate.EditingControlShowing

        Select Case L_ColIdx
            Case 0
            Case 1
                Exit Sub
            Case 2
                Exit Sub
            Case 3
            Case 4
            Case 5
                Exit Sub

        End Select

        ' CType requires the editing control to be a TextBox. Any other control type throws here.
        L_EditRate = CType(e.Control, TextBox)
        If Not L_EditRate Is Nothing Then
            AddHandler L_EditRate.KeyPress, AddressOf L_EditRate_KeyPress

            AddHandler L_EditRate.KeyDown, AddressOf L_EditRate_KeyDown
            AddHandler L_EditRate.KeyUp, AddressOf L_EditRate_KeyUp
        End If

    End Sub
    ''' <summary>
    ''' Saves the cell's text as it stands before this key, so KeyUp can restore it if the edited
    ''' text fails its check.
    ''' </summary>
    Private Sub L_EditRate_KeyDown(sender As Object, e As KeyEventArgs)
        L_KeyDownTxt = grdRate.CurrentCell.EditedFormattedValue.ToString()
    End Sub
    Private Sub L_EditRate_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim Car As Integer

        '   Initialization

        Car = Asc(e.KeyChar)

        '   Backspace
        If Car = 8 Then
            Exit Sub
        End If

        ' Backspace (8) always passes, so text can be shortened in any column. Columns 0 to 4 each
        ' apply their own AllowedKeys rule to Car, and the result is written back to the key.
        Select Case grdRate.CurrentCell.ColumnIndex

            Case 0
                AllowedKeys("NAME", Car)
            Case 1
                AllowedKeys("DESC", Car)
            Case 2
                AllowedKeys("TP", Car)

                '       Value
            Case 3
                AllowedKeys("V", Car)

                '       Error
            Case 4
                AllowedKeys("E", Car)

                Dim DGV As DataGridView

                DGV = grdRate
                With DGV
                    ' The error column takes keys only when the type two columns to the left
                    ' (column 2) reads ValTP.M, compared in upper case. Any other type rejects the
                    ' key with a beep. An empty type cell reads as an empty string and also
                    ' rejects the key.
                    If Convert.ToString(.Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex - 2).Value).ToUpper <> ValTP.M Then
                        ErrBeep()
                        Car = 0
                    End If
                End With

            '   Handled elsewhere
            Case 5
                Exit Sub
        End Select

        e.KeyChar = Chr(Car)

    End Sub
    ''' <summary>
    ''' Checks the whole edited text after each key. Columns 3 (value) and 4 (error) restore the
    ''' text saved at KeyDown when the check fails, and the other columns are not checked here.
    ''' </summary>
    Private Sub L_EditRate_KeyUp(sender As Object, e As KeyEventArgs)
        L_KeyUpTxt = grdRate.CurrentCell.EditedFormattedValue.ToString()

        Select Case grdRate.CurrentCell.ColumnIndex

            Case 0
            Case 1
            Case 2
            Case 3
                ' On failure the old text is written back and RefreshEdit pushes it into the
                ' editing TextBox. The caret is then placed after the last character so typing
                ' continues at the end.
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdRate.CurrentCell.Value = L_KeyDownTxt
                    grdRate.RefreshEdit()
                    L_EditRate.SelectionLength = 0
                    L_EditRate.SelectionStart = L_KeyDownTxt.Length
                End If
            Case 4
                If Not IsErrorTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdRate.CurrentCell.Value = L_KeyDownTxt
                    grdRate.RefreshEdit()
                    L_EditRate.SelectionLength = 0
                    L_EditRate.SelectionStart = L_KeyDownTxt.Length
                End If
            Case 5

        End Select

    End Sub
    Private Sub grdConc_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdConc.CellContentClick

    End Sub
    Private Sub grdConc_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdConc.CellEnter
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

    End Sub
    ''' <summary>
    ''' Same as the grdRate click rule: only column 5 opens the selector, always with SEL_TP_UF, and
    ''' on OK the id is written to both the cell and Conc2D.
    ''' </summary>
    Private Sub grdConc_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdConc.CellClick
        If e.RowIndex < 0 Then Exit Sub
        '   Select DB Item for a CellClick on
        '
        Select Case e.ColumnIndex

            '   ReactionID
            Case 5

                SEL.DstTP = SEL_TP_UF

                SEL.SelID = Conc2D(e.RowIndex, e.ColumnIndex)

                Dim frmSel = New frmSelec
                Dim Rtn = frmSel.ShowDialog()
                If Rtn = DialogResult.OK Then

                    grdConc.Rows(e.RowIndex).Cells(5).Selected = True
                    grdConc.Rows(e.RowIndex).Cells(5).Value = SEL.SelID

                    Conc2D(e.RowIndex, e.ColumnIndex) = SEL.SelID

                End If

        End Select

    End Sub
    ''' <summary>
    ''' Mirrors edits into Conc2D once L_Activated is set. An empty cell is stored as an empty
    ''' string.
    ''' </summary>
    Private Sub grdConc_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdConc.CellValueChanged
        ' Store New value
        '
        If Not L_Activated Then Exit Sub

        Dim Val = ""
        If Not IsNothing(grdConc.CurrentCell.Value) Then
            Val = grdConc.CurrentCell.Value.ToString()

        End If
        Conc2D(e.RowIndex, e.ColumnIndex) = Val

    End Sub
    ''' <summary>
    ''' Detaches the concentration key filters from the shared editing TextBox when the cell is
    ''' left.
    ''' </summary>
    Private Sub grdConc_CellLeave(sender As Object, e As DataGridViewCellEventArgs)
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        If Not L_EditConc Is Nothing Then
            RemoveHandler L_EditConc.KeyDown, AddressOf L_EditConc_KeyDown
            RemoveHandler L_EditConc.KeyPress, AddressOf L_EditConc_KeyPress
            RemoveHandler L_EditConc.KeyUp, AddressOf L_EditConc_KeyUp
        End If

    End Sub
    ''' <summary>
    ''' Letter keys open the selector as in grdRate, writing the result to column 5 and Conc2D.
    ''' Other keys navigate with Grid_KeyDownAcross, which here receives 2 where the other grids
    ''' pass 0.
    ''' </summary>
    Private Sub grdConc_KeyDown(sender As Object, e As KeyEventArgs) Handles grdConc.KeyDown
        Dim Chr As String = ChrW(e.KeyCode)
        Dim StopH As Boolean, StopV As Boolean

        If Chr Like "[A-Z]" Then

            '   Select DB Item for a FindKey Key
            '
            L_RowIdx = grdConc.CurrentCell.RowIndex
            L_ColIdx = grdConc.CurrentCell.ColumnIndex

            SEL.DstTP = SEL_TP_UF
            SEL.SelID = Conc2D(L_RowIdx, L_ColIdx)

            Dim frmSel = New frmSelec
            Dim Rtn = frmSel.ShowDialog()

            If Rtn = DialogResult.OK Then
                grdConc.Rows(L_RowIdx).Cells(5).Selected = True
                grdConc.Rows(L_RowIdx).Cells(5).Value = SEL.SelID
                Conc2D(L_RowIdx, 5) = SEL.SelID

            End If
        Else

            Grid_KeyDownAcross(grdConc, 2, e, L_ColIdx, StopH, StopV)
            ' Running off the horizontal edge moves to the last column of grdRate's first row.
            If StopH Then
                Dim pCell = grdConc.CurrentCell
                grdConc.Rows(pCell.RowIndex).Cells(pCell.ColumnIndex).Selected = False

                grdRate.Rows(0).Cells(grdRate.Columns.Count - 1).Selected = True
                grdRate.CurrentCell = grdRate.Rows(0).Cells(grdRate.Columns.Count - 1)
                FocusRate()
            ElseIf StopV Then
                Dim pCell = grdConc.CurrentCell
                grdConc.Rows(pCell.RowIndex).Cells(pCell.ColumnIndex).Selected = False

                ' Running off the vertical edge tries the next target in order: grdPipe when it is
                ' shown, else txtDiam when it is enabled, else the first cell of grdRate.
                If grdPipe.Visible Then
                    grdPipe.Rows(0).Cells(0).Selected = True
                    grdPipe.CurrentCell = grdPipe.Rows(0).Cells(0)
                    FocusPipe()
                Else
                    If txtDiam.Enabled Then
                        txtDiam.Focus()
                    Else
                        grdRate.Rows(0).Cells(0).Selected = True
                        grdRate.CurrentCell = grdRate.Rows(0).Cells(0)
                        FocusRate()
                    End If
                End If
            End If
        End If

    End Sub
    Private Sub grdConc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdConc.KeyPress

    End Sub
    ''' <summary>
    ''' Same column rule as grdRate: columns 1, 2 and 5 exit, and every other column gets the key
    ''' filters.
    ''' </summary>
    Private Sub grdConc_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdConc.EditingControlShowing

        Select Case L_ColIdx
            Case 0
            Case 1
                Exit Sub
            Case 2
                Exit Sub
            Case 3
            Case 4
            Case 5
                Exit Sub

        End Select

        L_EditConc = CType(e.Control, TextBox)
        If Not L_EditConc Is Nothing Then
            ' Handlers are removed before they are added. The grid reuses its editing control, and
            ' without this step a second entry into a filtered column would attach every handler
            ' twice, so each check would run twice per key.
            RemoveHandler L_EditConc.KeyDown, AddressOf L_EditConc_KeyDown
            RemoveHandler L_EditConc.KeyPress, AddressOf L_EditConc_KeyPress
            RemoveHandler L_EditConc.KeyUp, AddressOf L_EditConc_KeyUp
            AddHandler L_EditConc.KeyDown, AddressOf L_EditConc_KeyDown
            AddHandler L_EditConc.KeyPress, AddressOf L_EditConc_KeyPress
            AddHandler L_EditConc.KeyUp, AddressOf L_EditConc_KeyUp
        End If

    End Sub
    Private Sub L_EditConc_KeyDown(sender As Object, e As KeyEventArgs)
        L_KeyDownTxt = grdConc.CurrentCell.EditedFormattedValue.ToString()
    End Sub
    ''' <summary>
    ''' Same character rules as the rate grid, column by column. Backspace always passes.
    ''' </summary>
    Private Sub L_EditConc_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim Car As Integer

        '   Initialization

        Car = Asc(e.KeyChar)

        '   Backspace
        If Car = 8 Then Exit Sub

        Select Case grdConc.CurrentCell.ColumnIndex

            '       Name / Description
            Case 0
                AllowedKeys("NAME", Car)
            Case 1
                AllowedKeys("DESC", Car)
            Case 2
                AllowedKeys("TP", Car)

            '       Value
            Case 3
                AllowedKeys("V", Car)

            '       Error
            Case 4
                AllowedKeys("E", Car)

                Dim DGV As DataGridView

                DGV = grdConc
                With DGV
                    ' Same rule as grdRate: an error is accepted only for rows whose column 2 type
                    ' is ValTP.M; an empty type cell rejects the key.
                    If Convert.ToString(.Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex - 2).Value).ToUpper <> ValTP.M Then
                        ErrBeep()
                        Car = 0
                    End If
                End With

            '   Handled elsewhere
            Case 5
                Exit Sub
        End Select

        e.KeyChar = Chr(Car)

    End Sub

    ''' <summary>
    ''' After each key the edited text is checked. For the value column, the running total and the
    ''' mixture are then recalculated.
    ''' </summary>
    Private Sub L_EditConc_KeyUp(sender As Object, e As KeyEventArgs)
        L_KeyUpTxt = grdConc.CurrentCell.EditedFormattedValue.ToString()

        Select Case grdConc.CurrentCell.ColumnIndex

            Case 0
            Case 1
            Case 2
            Case 3
                ' When the text fails, L_KeyUpTxt is also reset to the saved text, so the commit
                ' below writes the restored value rather than the rejected one.
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    L_KeyUpTxt = L_KeyDownTxt
                    grdConc.CurrentCell.Value = L_KeyDownTxt
                    grdConc.RefreshEdit()
                    L_EditConc.SelectionLength = 0
                    L_EditConc.SelectionStart = L_KeyDownTxt.Length
                End If
                ' The value is committed on every key, valid or restored, so GetInputConcSum sees
                ' the text now in the cell. The write also raises CellValueChanged, which copies
                ' it into Conc2D once L_Activated is set.
                grdConc.CurrentCell.Value = L_KeyUpTxt
                ' The sum is shown rounded through Round4 in lblCSum2, and ApplyMixture then runs
                ' with the updated concentrations.
                Dim sum = GetInputConcSum()

                lblCSum2.Text = Round4(sum)
                ApplyMixture()
            Case 4
                If Not IsErrorTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdConc.CurrentCell.Value = L_KeyDownTxt
                    grdConc.RefreshEdit()
                    L_EditConc.SelectionLength = 0
                    L_EditConc.SelectionStart = L_KeyDownTxt.Length
                End If
            Case 5

        End Select


    End Sub
    Private Sub grdPipe_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdPipe.CellContentClick

    End Sub
    Private Sub grdPipe_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdPipe.CellEnter
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

    End Sub
    ''' <summary>
    ''' A header click (row -1) clears the current cell. Columns 0 and 1 are typed directly. Column
    ''' 2 opens the selector as SEL_TP_EPS, and columns 3 and 4 as SEL_TP_T.
    ''' </summary>
    Private Sub grdPipe_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdPipe.CellClick
        '   Select DB Item for a CellClick on
        '
        If e.RowIndex < 0 Then
            grdPipe.CurrentCell = Nothing
            Exit Sub
        End If

        Select Case e.ColumnIndex

            Case 0, 1
                Exit Sub

            Case 2
                SEL.DstTP = SEL_TP_EPS
            Case 3, 4
                SEL.DstTP = SEL_TP_T
        End Select


        ' The stored id seeds the selector. Cancel leaves the cell and Pipe2D as they were, and OK
        ' writes the chosen id to both.
        SEL.SelID = Pipe2D(e.RowIndex, e.ColumnIndex)

        Dim frmSel = New frmSelec
        Dim Rtn = frmSel.ShowDialog()
        If Rtn <> DialogResult.OK Then
            Exit Sub
        End If
        grdPipe.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
        grdPipe.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = SEL.SelID

        Pipe2D(e.RowIndex, e.ColumnIndex) = SEL.SelID


    End Sub
    ''' <summary>
    ''' Mirrors edits into Pipe2D once L_Activated is set. An empty cell is stored as an empty
    ''' string.
    ''' </summary>
    Private Sub grdPipe_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdPipe.CellValueChanged
        ' Store New value
        '
        If Not L_Activated Then Exit Sub

        Dim Val = ""
        If Not IsNothing(grdPipe.CurrentCell.Value) Then
            Val = grdPipe.CurrentCell.Value.ToString()

        End If
        Pipe2D(e.RowIndex, e.ColumnIndex) = Val

    End Sub
    Private Sub grdPipe_CellLeave(sender As Object, e As DataGridViewCellEventArgs)
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        If Not L_EditPipe Is Nothing Then
            RemoveHandler L_EditPipe.KeyDown, AddressOf L_EditPipe_KeyDown
            RemoveHandler L_EditPipe.KeyPress, AddressOf L_EditPipe_KeyPress
            RemoveHandler L_EditPipe.KeyUp, AddressOf L_EditPipe_KeyUp
        End If

    End Sub
    ''' <summary>
    ''' Letter keys open the selector for the current column, using the same column-to-kind mapping
    ''' as CellClick. Letters in columns 0 and 1 do nothing here.
    ''' </summary>
    Private Sub grdPipe_KeyDown(sender As Object, e As KeyEventArgs) Handles grdPipe.KeyDown
        Dim Chr As String = ChrW(e.KeyCode)
        Dim StopH As Boolean, StopV As Boolean

        If Chr Like "[A-Z]" Then

            '   Select DB Item for a FindKey Key
            '
            L_RowIdx = grdPipe.CurrentCell.RowIndex
            L_ColIdx = grdPipe.CurrentCell.ColumnIndex

            Select Case L_ColIdx
                Case 0, 1
                    Exit Sub
                Case 2
                    SEL.DstTP = SEL_TP_EPS
                Case 3, 4
                    SEL.DstTP = SEL_TP_T
            End Select
            SEL.SelID = Pipe2D(L_RowIdx, L_ColIdx)

            Dim frmSel = New frmSelec
            Dim Rtn = frmSel.ShowDialog()

            If Rtn = DialogResult.OK Then
                grdPipe.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
                grdPipe.Rows(L_RowIdx).Cells(L_ColIdx).Value = SEL.SelID
                Pipe2D(L_RowIdx, L_ColIdx) = SEL.SelID

            End If
        Else

            ' Running off the horizontal edge returns to the last cell of grdConc. Running off the
            ' vertical edge moves to the first cell of grdPump.
            Grid_KeyDownAcross(grdPipe, 0, e, L_ColIdx, StopH, StopV)

            If StopH Then
                Dim pCell = grdPipe.CurrentCell
                grdPipe.Rows(pCell.RowIndex).Cells(pCell.ColumnIndex).Selected = False

                grdConc.Rows(grdConc.Rows.Count - 1).Cells(grdConc.Columns.Count - 1).Selected = True
                grdConc.CurrentCell = grdConc.Rows(grdConc.Rows.Count - 1).Cells(grdConc.Columns.Count - 1)
                FocusConc()

            ElseIf StopV Then
                Dim pCell = grdPipe.CurrentCell
                grdPipe.Rows(pCell.RowIndex).Cells(pCell.ColumnIndex).Selected = False

                grdPump.Rows(0).Cells(0).Selected = True
                grdPump.CurrentCell = grdPump.Rows(0).Cells(0)
                FocusPump()
            End If
        End If

    End Sub
    Private Sub grdPipe_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdPipe.KeyPress

    End Sub
    ''' <summary>
    ''' Only columns 0 and 1 get key filters. The other columns are filled through the selector.
    ''' </summary>
    Private Sub grdPipe_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdPipe.EditingControlShowing

        '   Accepted columns
        '
        Select Case L_ColIdx
            Case 0
            Case 1
            Case Else
                Exit Sub
        End Select

        L_EditPipe = CType(e.Control, TextBox)

        If Not L_EditPipe Is Nothing Then
            RemoveHandler L_EditPipe.KeyDown, AddressOf L_EditPipe_KeyDown
            RemoveHandler L_EditPipe.KeyPress, AddressOf L_EditPipe_KeyPress
            RemoveHandler L_EditPipe.KeyUp, AddressOf L_EditPipe_KeyUp
            AddHandler L_EditPipe.KeyDown, AddressOf L_EditPipe_KeyDown
            AddHandler L_EditPipe.KeyPress, AddressOf L_EditPipe_KeyPress
            AddHandler L_EditPipe.KeyUp, AddressOf L_EditPipe_KeyUp
        End If

    End Sub
    ''' <summary>
    ''' Besides saving the text before the key, this refreshes L_RowIdx and L_ColIdx from the
    ''' current cell, so the shared indices follow the cell being edited.
    ''' </summary>
    Private Sub L_EditPipe_KeyDown(sender As Object, e As KeyEventArgs)
        L_ColIdx = grdPipe.CurrentCell.ColumnIndex
        L_RowIdx = grdPipe.CurrentCell.RowIndex
        L_KeyDownTxt = grdPipe.CurrentCell.EditedFormattedValue.ToString()
    End Sub
    ''' <summary>
    ''' Columns 0 and 1 take only characters allowed by the numeric "V" rule. Backspace always
    ''' passes.
    ''' </summary>
    Private Sub L_EditPipe_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim Car As Integer

        '   Initialization

        Car = Asc(e.KeyChar)

        '   Backspace
        If Car = 8 Then
            Exit Sub
        End If

        Select Case grdPipe.CurrentCell.ColumnIndex

            Case 0, 1
                AllowedKeys("V", Car)
            Case Else
                Exit Sub
        End Select

        e.KeyChar = Chr(Car)

    End Sub
    ''' <summary>
    ''' Restores the text saved at KeyDown when columns 0 or 1 fail IsValueTextOK, and places the
    ''' caret at the end.
    ''' </summary>
    Private Sub L_EditPipe_KeyUp(sender As Object, e As KeyEventArgs)
        L_KeyUpTxt = grdPipe.CurrentCell.EditedFormattedValue.ToString()

        Select Case grdPipe.CurrentCell.ColumnIndex

            Case 0, 1
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdPipe.CurrentCell.Value = L_KeyDownTxt
                    grdPipe.RefreshEdit()
                    L_EditPipe.SelectionLength = 0
                    L_EditPipe.SelectionStart = L_KeyDownTxt.Length
                End If
            Case Else
                Exit Sub
        End Select

    End Sub
    Private Sub grdPump_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdPump.CellContentClick

    End Sub
    Private Sub grdPump_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdPump.CellEnter
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

    End Sub
    ''' <summary>
    ''' A header click clears the current cell. For any other row, the column Select has no cases,
    ''' so nothing happens.
    ''' </summary>
    Private Sub grdPump_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdPump.CellClick
        '   Select DB Item for a CellClick on
        '
        If e.RowIndex < 0 Then
            grdPump.CurrentCell = Nothing
            Exit Sub
        End If

        Select Case e.ColumnIndex


        End Select


    End Sub
    ''' <summary>
    ''' Unlike the other grids, an empty pump cell is stored as the text "0" in Pump2D rather than
    ''' as an empty string.
    ''' </summary>
    Private Sub grdPump_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdPump.CellValueChanged
        ' Store New value
        '
        If Not L_Activated Then Exit Sub

        Dim Val = ""
        If Not IsNothing(grdPump.CurrentCell.Value) Then
            Val = grdPump.CurrentCell.Value.ToString()
        Else
            Val = 0.ToString
        End If
        Pump2D(e.RowIndex, e.ColumnIndex) = Val

    End Sub
    ''' <summary>
    ''' Detaches the pump key filters from the editing TextBox when the cell is left.
    ''' </summary>
    Private Sub grdPump_CellLeave(sender As Object, e As DataGridViewCellEventArgs)
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        If Not L_EditPump Is Nothing Then
            RemoveHandler L_EditPump.KeyDown, AddressOf L_EditPump_KeyDown
            RemoveHandler L_EditPump.KeyPress, AddressOf L_EditPump_KeyPress
            RemoveHandler L_EditPump.KeyUp, AddressOf L_EditPump_KeyUp
        End If

    End Sub
End Class
End Namespace
