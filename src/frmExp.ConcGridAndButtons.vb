' Handles editing in two linked grids of an export dialog: a rate grid (grdImp) and a
' concentrations grid (grdImpC). It also handles the toolbar buttons and the exclusion checkboxes.
' In each grid's edit box, KeyDown saves the text as it was, KeyPress filters the typed character
' by column, and KeyUp validates the new text and either rolls it back or passes it to the Update
' routines. Row enter, cell click and KeyUp store the current row, column and position fields
' (L_RowIdx, L_RatePos, L_ConcPos and others), and the key handlers read them, so a row must be
' entered before it is edited. OK walks every tab, checking rates and then concentrations, and
' stops at the first failed check by selecting the cell and showing a message; only when
' everything passes does it hand the local exclusion arrays to BDT and close with OK.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

#Region "Form Events"

    'When entering the row, updates the export tag
    Private Sub grdImp_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdImp.RowEnter

        ' A header row (index -1), an empty grid or a non-blank lblVariable leaves the shared row
        ' state and the export tag unchanged.
        If e.RowIndex < 0 Then Exit Sub
        If grdImp.Rows.Count = 0 Then Exit Sub
        If lblVariable.Text.Trim <> "" Then Exit Sub

        ' L_RowIdx and L_RatePos are read later by the edit-box handlers and the Update_* calls,
        ' so they must be set here before the row is edited.
        L_RowIdx = e.RowIndex
        ' Column 0 of Rate2D holds the row's name, which is looked up within PAR.VarTP to find its
        ' position; columns 4 and 5 feed the export tag.
        L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")
        SetExportTag(Rate2D(L_RowIdx, 4), Rate2D(L_RowIdx, 5), PAR.VarTP, L_RatePos, 0)

    End Sub

#Region "Resource Grid"

    'Attaches the key handlers to the edit box
    Private Sub grdImp_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdImp.EditingControlShowing

        ' The choice uses the stored L_ColIdx, not the cell in e. Columns 1, 4, 6 and 7 exit
        ' before any handler is attached, so their edit boxes get no key filtering and no KeyUp
        ' update; columns 0, 2, 3 and 5 fall through.
        Select Case L_ColIdx
            Case 0 '"No", 
            Case 1 'Symbol"
                Exit Sub
            Case 2 '"Value"
            Case 3 '"Error"
            Case 4 '"No_Vt", 
                Exit Sub
            Case 5 '"Ref"
            Case 6 '"Units_Form", "Units_Link"
                Exit Sub
            Case 7 '"Tag"
                Exit Sub
        End Select

        L_EditBox = CType(e.Control, TextBox)

        If L_EditBox IsNot Nothing Then
            ' DataGridView reuses its editing control, so each handler is removed before it is
            ' added to keep a single subscription per event. Removing a handler that was never
            ' added does nothing.
            RemoveHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
            RemoveHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
            RemoveHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp
            AddHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
            AddHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
            AddHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp
        End If

    End Sub

    Private Sub L_EditBox_KeyDown(sender As Object, e As KeyEventArgs)

        ' Snapshot of the text before the key takes effect; KeyUp restores it when the new text
        ' fails validation.
        L_KeyDownTxt = grdImp.CurrentCell.EditedFormattedValue.ToString.Trim

    End Sub

    Private Sub L_EditBox_KeyPress(sender As Object, e As KeyPressEventArgs)

        ' A key typed into a disabled cell is swallowed with a beep.
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub
        If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then
            ErrBeep()
            e.KeyChar = ""
            Exit Sub
        End If

        Dim keyAscii As Integer = Asc(e.KeyChar)
        ' Backspace (8) passes unfiltered in every column once the cell is enabled.
        If keyAscii = 8 Then Exit Sub

        ' Columns 0, 4 and 6 force keyAscii to 0. Columns 1, 2 and 3 pass it to AllowedKeys with a
        ' mode code per column, and column 5 passes it to CodeWithoutDiacritics2.
        Select Case grdImp.CurrentCell.ColumnIndex
            Case 0 'Row Number (not editable)
                keyAscii = 0
            Case 1 'Variable symbol
                AllowedKeys("TP", keyAscii)
            Case 2 'Value
                AllowedKeys("V", keyAscii)
            Case 3 'Error
                AllowedKeys("E", keyAscii)
            Case 4 'Variable symbol NOT EDITABLE
                keyAscii = 0
                ErrBeep()
            Case 5 'Reference
                CodeWithoutDiacritics2(keyAscii)
            Case 6 'Units
                keyAscii = 0
                ErrBeep()
            Case 7 'Uncertainty code
                ErrBeep()
        End Select

        ' Whatever keyAscii holds after filtering replaces the typed character; a value of 0
        ' becomes Chr(0).
        e.KeyChar = Chr(keyAscii)

    End Sub

    'Updates the corresponding variable
    Private Sub L_EditBox_KeyUp(sender As Object, e As KeyEventArgs)

        ' KeyUp reads the text after the keystroke, to compare it with the KeyDown snapshot.
        L_KeyUpTxt = grdImp.CurrentCell.EditedFormattedValue.ToString.Trim
        Select Case grdImp.CurrentCell.ColumnIndex
            Case 0 '"No", "No_Vt" wrong way                    

            Case 1 'Symbol"
                Update_TP(L_RatePos, L_RowIdx)

            Case 2 '"Value"
                ' A rejected value restores the KeyDown snapshot, refreshes the edit box and puts
                ' the caret at its end, so only the last keystroke is undone. For example, if "12"
                ' becomes "12a" and is rejected, the cell returns to "12" with the caret at
                ' position 2.
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImp.CurrentCell.Value = L_KeyDownTxt
                    grdImp.RefreshEdit()
                    L_EditBox.SelectionLength = 0
                    L_EditBox.SelectionStart = L_KeyDownTxt.Length
                Else
                    Update_VAL(L_RatePos, L_RowIdx)
                End If

            Case 3 '"Error"
                ' Same rollback as the Value column, using the error-text check instead.
                If Not IsErrorTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImp.CurrentCell.Value = L_KeyDownTxt
                    grdImp.RefreshEdit()
                    L_EditBox.SelectionLength = 0
                    L_EditBox.SelectionStart = L_KeyDownTxt.Length
                Else
                    Update_ERR(L_RatePos, L_RowIdx)
                End If

            Case 4 '"No_Vt" wrong way

            Case 5 '"Ref"
                ' AllowedLength_Up gets both texts and the key code. If the key code is Keys.None
                ' afterwards, the handler ends without calling Update_Ref.
                AllowedLength_Up("LN", L_KeyUpTxt, L_KeyDownTxt, e.KeyCode)
                If e.KeyCode = Keys.None Then Exit Sub 'key when nothing happens
                Update_Ref(L_RatePos, L_RowIdx)

            Case 6 'Units_Form, Units_Link
                ErrBeep()

            Case 7 '"Tag"
        End Select

        ' A KeyValue of 0 resets L_KeyUpTxt to the KeyDown snapshot.
        If e.KeyValue = 0 Then
            L_KeyUpTxt = L_KeyDownTxt
            Exit Sub
        End If

    End Sub

#End Region 'Resource Grid

#Region "Concentrations grid"


    Private Sub grdImpC_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdImpC.CellContentClick

    End Sub

    'Handles combobox and file selection
    Private Sub grdImpC_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdImpC.CellClick

        ' Row and column are stored before the header check, so a header click still overwrites
        ' L_ColIdxC.
        L_RowIdxC = e.RowIndex
        L_ColIdxC = e.ColumnIndex
        If L_RowIdxC < 0 Then Exit Sub

        ' The name in column 0 of Conc2D is looked up in BDT.C.ID to give L_ConcPos; the export
        ' tag is then set with type "C" and rate position 0.
        L_ConcPos = GetVectorIdx(1, Conc2D(L_RowIdxC, 0), BDT.C.ID)
        SetExportTag(Conc2D(L_RowIdxC, 4), Conc2D(L_RowIdxC, 5), "C", 0, L_ConcPos)

        ' Only columns 1 and 6 react to a click, and only when the cell is enabled; both pass the
        ' row and column to ImpCButtonClick.
        Select Case e.ColumnIndex
            Case 0 'Row number
            Case 1 'Symbol combo
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 1)
            Case 2 'Value
            Case 3 'Error
            Case 4 'Volt
            Case 5 'Ref
            Case 6 'File name
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 6)
            Case 7 'Tag
        End Select

    End Sub

    Private Sub grdImpC_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdImpC.CellValueChanged

        ' L_Checking stays True throughout cmdOK's checks, so value changes raised then are
        ' ignored. L_EditBoxC being Nothing means no edit box of this grid has been hooked yet.
        If Not L_Activated Then Exit Sub
        If L_Checking Then Exit Sub
        If L_EditBoxC Is Nothing Then Exit Sub
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex < 0 Then Exit Sub

        'uncertainty code is in colidx 7
        If e.ColumnIndex = 7 Then Exit Sub

        ' A Nothing cell value is stored as an empty string.
        Dim L_TxtBoxVal As String = ""
        'Retrieving the edited val
        If Not IsNothing(grdImpC.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then
            L_TxtBoxVal = grdImpC.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
        End If

        'Updating 2D array
        Conc2D(e.RowIndex, e.ColumnIndex) = L_TxtBoxVal

        ' Conc2D was just written with the grid's own row and column indices, so the grid and
        ' Conc2D must keep the same column order. The row position is then refreshed, and
        ' AcceptRowsC gets the rate grid's L_RatePos together with the new text.
        L_ConcPos = GetConcPos(e.RowIndex)
        AcceptRowsC(L_RatePos, L_ConcPos, e.RowIndex, e.ColumnIndex, L_TxtBoxVal)

    End Sub

    ''' <summary>
    ''' Unhooks the edit-box handlers when the cell is left, pairing with the AddHandler calls in
    ''' grdImpC_EditingControlShowing.
    ''' </summary>
    Private Sub grdImpC_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdImpC.CellLeave
        If L_EditBoxC IsNot Nothing Then
            RemoveHandler L_EditBoxC.KeyDown, AddressOf L_EditBoxC_KeyDown
            RemoveHandler L_EditBoxC.KeyPress, AddressOf L_EditBoxC_KeyPress
            RemoveHandler L_EditBoxC.KeyUp, AddressOf L_EditBoxC_KeyUp
        End If
    End Sub

    Private Sub grdImpC_KeyDown(sender As Object, e As KeyEventArgs) Handles grdImpC.KeyDown

        Dim bReturnsToTop2RightBottom As Boolean
        Dim bReturnsToBotton2LeftTop As Boolean
        Dim LastRow As Integer

        LastRow = L_RowIdxC
        ' Grid_KeyDownAcross sets one of the two flags when navigation should leave this grid. The
        ' first flag moves focus to the last cell of the last row of grdImp; the second moves it
        ' to row 0, column 1 of grdImp.
        Grid_KeyDownAcross(grdImpC, 1, e, L_ColIdxC, bReturnsToTop2RightBottom, bReturnsToBotton2LeftTop)
        If bReturnsToTop2RightBottom Then
            With grdImpC
                ' The selection here is cleared first, so that only the target grid shows a
                ' selected cell.
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImp
                ' Needs grdImp to have at least one row, because the last row is addressed as
                ' Rows.Count - 1.
                .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1)
                .Focus()
            End With
        ElseIf bReturnsToBotton2LeftTop Then
            With grdImpC
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImp
                .Rows(0).Cells(1).Selected = True
                .CurrentCell = .Rows(0).Cells(1)
                .Focus()
            End With
        End If

    End Sub

    Private Sub grdImpC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdImpC.KeyPress

        ' Grid-level KeyPress, raised when no edit box is open.
        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub
        If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then
            ErrBeep()
            e.KeyChar = ""
            Exit Sub
        End If

        Dim keyAscii As Integer = Asc(e.KeyChar)

        Select Case L_ColIdxC
            Case 0 'Row Number (not editable)
            Case 1 'Symbol, First char automatically selects
                ' A character that passes the symbol filter becomes the whole cell value; a
                ' filtered-out key (0) leaves the cell unchanged.
                AllowedKeys("TP", keyAscii)
                If keyAscii = 0 Then Exit Sub
                e.KeyChar = Chr(keyAscii)
                grdImpC.CurrentCell.Value = e.KeyChar
            Case 2 'Value
            Case 3 'Error
            Case 4 'Volt
            Case 5 'Refence
            Case 6 'File
                ' In the file column, any letter, digit or "/" triggers the same ImpCButtonClick
                ' action as a click, and the character itself is discarded.
                If IsLetter(keyAscii) Or IsNumeric(e.KeyChar) Or CStr(e.KeyChar) = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 6)
                    e.KeyChar = ""
                End If
            Case 7 'Uncert
        End Select

    End Sub

    Private Sub grdImpC_KeyUp(sender As Object, e As KeyEventArgs) Handles grdImpC.KeyUp

        ' Arrow keys can change the row without a click, so on a row change KeyUp repeats the
        ' position and export-tag update that CellClick performs.
        If L_RowIdxC <> grdImpC.CurrentCell.RowIndex Then
            L_RowIdxC = grdImpC.CurrentCell.RowIndex
            L_ConcPos = GetVectorIdx(1, Conc2D(L_RowIdxC, 0), BDT.C.ID)
            SetExportTag(Conc2D(L_RowIdxC, 4), Conc2D(L_RowIdxC, 5), "C", 0, L_ConcPos)
        End If

        L_RowIdxC = grdImpC.CurrentCell.RowIndex
        L_ColIdxC = grdImpC.CurrentCell.ColumnIndex

        CursorDefault2Current()

    End Sub

    'Attaches the key handlers to the edit box
    Private Sub grdImpC_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdImpC.EditingControlShowing

        ' Columns 1 and 6 are driven by ImpCButtonClick rather than typing, so they get no
        ' handlers. Unlike the rate grid, columns 4 and 7 do get handlers here.
        Select Case L_ColIdxC
            Case 0 '"No",
            Case 1 'Symbol"
                Exit Sub
            Case 2 '"Value"
            Case 3 '"Error"
            Case 4 '"No_Vt",
            Case 5 '"Ref"
            Case 6 '"Units_Form", "Units_Link"
                Exit Sub
            Case 7 '"Tag"
        End Select

        L_EditBoxC = CType(e.Control, TextBox)

        If L_EditBoxC IsNot Nothing Then
            ' These handlers are removed again in grdImpC_CellLeave.
            AddHandler L_EditBoxC.KeyDown, AddressOf L_EditBoxC_KeyDown
            AddHandler L_EditBoxC.KeyPress, AddressOf L_EditBoxC_KeyPress
            AddHandler L_EditBoxC.KeyUp, AddressOf L_EditBoxC_KeyUp
        End If

    End Sub

    Private Sub L_EditBoxC_KeyDown(sender As Object, e As KeyEventArgs)

        L_KeyDownTxt = grdImpC.CurrentCell.EditedFormattedValue.ToString.Trim

    End Sub

    Private Sub L_EditBoxC_KeyPress(sender As Object, e As KeyPressEventArgs)

        ' Same filtering as L_EditBox_KeyPress, but using the concentration grid's enable check
        ' and indices.
        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub
        If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then
            ErrBeep()
            e.KeyChar = ""
            Exit Sub
        End If

        'Blocks not allowed key strokes
        Dim keyAscii As Integer = Asc(e.KeyChar)
        If keyAscii = 8 Then Exit Sub

        Select Case grdImpC.CurrentCell.ColumnIndex
            Case 0 'Row Number (not editable)
                keyAscii = 0
            Case 1 'Variable symbol
                AllowedKeys("TP", keyAscii)
            Case 2 'Value
                AllowedKeys("V", keyAscii)
            Case 3 'Error
                AllowedKeys("E", keyAscii)
            Case 4 'Variable symbol NOT EDITABLE
                keyAscii = 0
                ErrBeep()
            Case 5 'Reference
                CodeWithoutDiacritics2(keyAscii)
            Case 6 'Units
                keyAscii = 0
                ErrBeep()
            Case 7 'Uncertainty code
                ErrBeep()
        End Select
        e.KeyChar = Chr(keyAscii)

    End Sub

    Private Sub L_EditBoxC_KeyUp(sender As Object, e As KeyEventArgs)

        ' Unlike the rate grid, an accepted value, error or reference is first stored into Conc2D
        ' column 2, 3 or 5 before the matching UpdateC_* call.
        L_KeyUpTxt = grdImpC.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case grdImpC.CurrentCell.ColumnIndex
            Case 0 '"No", "No_Vt" wrong way

            Case 1 'Symbol"
                ' UpdateC_TP receives the rate grid's L_RatePos together with the concentration
                ' row index.
                UpdateC_TP(L_RatePos, L_RowIdxC)

            Case 2 '"Value"
                ' Rejected text is rolled back to the KeyDown snapshot exactly as in the rate
                ' grid, and Conc2D is left unchanged.
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImpC.CurrentCell.Value = L_KeyDownTxt
                    grdImpC.RefreshEdit()
                    L_EditBoxC.SelectionLength = 0
                    L_EditBoxC.SelectionStart = L_KeyDownTxt.Length
                Else
                    Conc2D(L_RowIdxC, 2) = L_KeyUpTxt
                    UpdateC_VAL(L_RatePos, L_RowIdxC)
                End If

            Case 3 '"Error"
                If Not IsErrorTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImpC.CurrentCell.Value = L_KeyDownTxt
                    grdImpC.RefreshEdit()
                    L_EditBoxC.SelectionLength = 0
                    L_EditBoxC.SelectionStart = L_KeyDownTxt.Length
                Else
                    Conc2D(L_RowIdxC, 3) = L_KeyUpTxt
                    UpdateC_ERR(L_RatePos, L_RowIdxC)
                End If

            Case 4 '"No_Vt" wrong way

            Case 5 '"Ref"
                ' If Keys.None comes back, neither Conc2D nor UpdateC_Ref is touched.
                AllowedLength_Up("LN", L_KeyUpTxt, L_KeyDownTxt, e.KeyCode)
                If e.KeyCode = Keys.None Then Exit Sub 'No Change when return
                Conc2D(L_RowIdxC, 5) = L_KeyUpTxt
                UpdateC_Ref(L_RatePos, L_RowIdxC)

            Case 6 'Units_Form, Units_Link
                ErrBeep()

            Case 7

        End Select

        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt

    End Sub


#End Region 'Concentrations grid

#End Region 'Form Events

#Region "ToolstripButtons"

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        Dim L_Pos As Integer
        Dim L_Message As String = ""
        Dim L_ValName As String = ""
        Dim L_ConcName As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim HasConc As Boolean

        ' AcceptLastChange runs while L_Checking is still False, so any CellValueChanged it raises
        ' is still processed.
        AcceptLastChange()
        ' Any runtime error during the checks jumps to L4, which clears L_Checking and leaves
        ' DialogResult unset, so the dialog stays open.
        On Error GoTo L4
        L_Checking = True

        ' Each tab page's name is a variable type code, stored in PAR.VarTP so that the retrieve
        ' and check routines work on that tab.
        For j = 0 To tabImp.TabPages.Count - 1

            PAR.VarTP = tabImp.TabPages(j).Name
            HasConc = False

            'Do concentrations exist for this variable type
            Select Case PAR.VarTP
                Case "S"
                    ' For example, BDT.C.n = 3, BDT.Strm.n = 5 and BDT.nEnS = 2 give True; BDT.C.n
                    ' = 1 gives False whatever the streams. "QMIN" and any other type keep HasConc
                    ' False.
                    HasConc = (BDT.C.n > 1 And (BDT.Strm.n - BDT.nEnS) > 0)
                Case "RE"
                    'Conc comes only from reactions, 
                    'but !the variable is cancelled if this is not OK!, so if just one comes, it is OK
                    HasConc = (BDT.Reac.n > 0 And BDT.RNode.n > 0)
                Case "IMB"
                    HasConc = (BDT.Node.n > 0)
                Case "QMIN"
            End Select

            'No conc (concentration comes from e.g. streams) varible for concentrations
            If Not HasConc Then
                ' A tab without concentrations drops Conc2D and hides grdImpC before its rates are
                ' retrieved.
                Conc2D = Nothing
                grdImpC.Visible = False
            End If

            'Checking all imported RATES
            RetrieveRates(False, PAR.VarTP, PAR.VarIdx, Rate2D, New String(-1, -1) {}, HasConc)

            For i = 0 To UBound(Rate2D, 1)

                'Tag and TP
                L_ValName = Rate2D(i, 0)
                L_RatePos = GetRatePos(i)
                ' On failure, Check_ValErr leaves the failing column in L_Pos; that cell is
                ' selected, scrolled into view and named in the message.
                If Not Check_ValErr(PAR.VarTP, L_RatePos, L_Pos) Then
                    SelectTabPage(j)
                    'Value, error or symbol
                    grdImp.Rows(i).Cells(L_Pos).Selected = True
                    grdImp.CurrentCell = grdImp.Rows(i).Cells(L_Pos)
                    grdImp.FirstDisplayedCell = grdImp.CurrentCell
                    L_Message = GetValErrMess(L_Pos, L_ValName)
                    ShowError(L_Message, "")
                    grdImp.Focus()
                    ' GoTo L4 leaves every loop at once and skips the acceptance steps.
                    GoTo L4
                End If

                'TagName
                If Not Check_TagName(PAR.VarTP, L_RatePos, L_Pos, L_Message) Then
                    SelectTabPage(j)
                    grdImp.Rows(i).Cells(L_Pos).Selected = True
                    grdImp.CurrentCell = grdImp.Rows(i).Cells(L_Pos)
                    grdImp.FirstDisplayedCell = grdImp.CurrentCell
                    L_Message &= GetTagErrMess(L_Pos, L_ValName)
                    ShowError(L_Message, "")
                    grdImp.Focus()
                    GoTo L4
                End If

            Next

            'Checking all imported CONCentrations
            For i = 0 To UBound(Rate2D, 1)

                'no Value needed only Stream, Reaction or Imbalance variable
                If Not (PAR.VarTP = "S" Or PAR.VarTP = "RE" Or PAR.VarTP = "IMB") Then Exit For
                'no error string if not conc uesed (flow, conc. or mass)
                If Not HasConc Then Exit For

                ' This pass over the rate rows runs only on S, RE and IMB tabs that have
                ' concentrations.
                L_ValName = Rate2D(i, 0)
                L_RatePos = GetRatePos(i)
                L_RowIdx = i

                'Stream has no Conc.
                If PAR.VarTP = "S" Then
                    ' Streams flagged 1 in BDT.EnS have no concentrations and are skipped.
                    If BDT.EnS(L_RatePos) = 1 Then Continue For
                End If

                'Conc2D is changed, but L_RatePos has remained the same in the GetRatePos!!!
                RetrieveConcs(False, PAR.VarTP, L_RatePos, New String(-1, -1) {}, Conc2D)

                ' RetrieveConcs has just refilled Conc2D for this rate position, so k walks only
                ' this rate row's concentrations.
                For k = 0 To UBound(Conc2D, 1)

                    'Checking values
                    L_ConcName = Conc2D(k, 0)
                    L_ConcPos = GetConcPos(k)
                    ' On a failed concentration check, the rate row's cell in column L_Pos is
                    ' selected as well as the concentration cell, and focus goes to grdImpC.
                    If Not CheckC_ValErr(L_RatePos, L_ConcPos, L_Pos) Then
                        L_RowIdx = i
                        SelectTabPage(j)
                        'Rate, always error
                        grdImp.Rows(i).Cells(L_Pos).Selected = True
                        grdImp.CurrentCell = grdImp.Rows(i).Cells(L_Pos)
                        grdImp.FirstDisplayedCell = grdImp.CurrentCell
                        'Concentration
                        grdImpC.Rows(k).Cells(L_Pos).Selected = True
                        grdImpC.CurrentCell = grdImpC.Rows(k).Cells(L_Pos)
                        grdImpC.FirstDisplayedCell = grdImpC.CurrentCell
                        ' The message begins with the rate grid's first column header and the
                        ' quoted rate name, followed by a CR LF line break.
                        L_Message = grdImp.Columns(0).HeaderText & " '" & L_ValName & "':" & vbCr & vbLf
                        L_Message &= GetCValErrMess(L_Pos, L_ConcName)
                        ShowError(L_Message, "")
                        grdImpC.Focus()
                        GoTo L4
                    End If

                    'Check tagname
                    If Not CheckC_TagName(L_RatePos, L_ConcPos, L_Pos, L_Message) Then
                        L_RowIdx = i
                        SelectTabPage(j)
                        'Rate, always error
                        grdImp.Rows(i).Cells(L_Pos).Selected = True
                        grdImp.CurrentCell = grdImp.Rows(i).Cells(L_Pos)
                        grdImp.FirstDisplayedCell = grdImp.CurrentCell
                        'Concentration
                        grdImpC.Rows(k).Cells(L_Pos).Selected = True
                        grdImpC.CurrentCell = grdImpC.Rows(k).Cells(L_Pos)
                        grdImpC.FirstDisplayedCell = grdImpC.CurrentCell
                        ' The L_Message filled by CheckC_TagName is extended with the tag message
                        ' for both names.
                        L_Message &= GetCTagErrMess(L_Pos, L_ValName, L_ConcName)
                        ShowError(L_Message, "")
                        grdImpC.Focus()
                        GoTo L4
                    End If

                Next

            Next

        Next

        'Nothing has stopped us till now: everything is OK
        AcceptOuts(L_OutOfExp, BDT.OutOfExp)
        ' Reached only after every tab has passed. Both local exclusion arrays are handed to BDT,
        ' then index 13 of BDT.OutOfExp takes the concentration base chosen in cboCbase.
        AcceptOuts(L_OutOfExp2, BDT.OutOfExp2)

        'which c base must we use
        BDT.OutOfExp(13) = GetTargetCBase(cboCbase)

        ' Setting DialogResult closes the modal dialog with OK.
        DialogResult = System.Windows.Forms.DialogResult.OK

L4:             'Errors to deal with during test
        ' L4 is reached on success, on a failed check and on a runtime error alike, so L_Checking
        ' is reset in every case.
        L_Checking = False

    End Sub

    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click

        ' The sheet description is message 1635; for PAR.TabIdx 1, 2 or 3 a message text and the
        ' ID at PAR.VarIdx are appended, and any other index adds nothing.
        Dim L_DescText As String = Msg(1635, -1)
        Dim L_Loc As String = ""

        Select Case PAR.TabIdx
            Case 1
                L_Loc = " - " & Msg(132, -1) & " " & BDT.Strm.ID(PAR.VarIdx)
            Case 2
                L_Loc = " - " & Msg(50, -1) & " " & BDT.Node.ID(PAR.VarIdx)
            Case 3
                L_Loc = " - " & Msg(542, -1) & " " & BDT.Exch.ID(PAR.VarIdx)
        End Select

        ' The local exclusion arrays go to AcceptOuts before ExportToExcel, and RestoreOuts is
        ' called afterwards, so the export reflects the dialog's current checkbox state.
        AcceptOuts(L_OutOfExp, BDT.OutOfExp)
        AcceptOuts(L_OutOfExp2, BDT.OutOfExp2)

        ExportToExcel(tabImp, grdImp, L_DescText & L_Loc)

        RestoreOuts(BDT.OutOfExp, L_OutOfExp)
        RestoreOuts(BDT.OutOfExp2, L_OutOfExp2)

    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click

        ' Me.Tag must be set, since its text is the help ID.
        ShowHelpByID(Me, Me.Tag.ToString)

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Cancel skips AcceptOuts, so the exclusion flags set in this dialog are not handed to
        ' BDT.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

#Region "Exclude Variables"

    Private Sub chkExclVariable0_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclVariable0.CheckedChanged

        ' Each variable checkbox passes its own index (0, 1 or 2) and the rate array to
        ' ExcludeVariables.
        ExcludeVariables(0, Rate2D)

    End Sub

    Private Sub chkExclVariable1_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclVariable1.CheckedChanged

        ExcludeVariables(1, Rate2D)

    End Sub

    Private Sub chkExclVariable2_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclVariable2.CheckedChanged

        ExcludeVariables(2, Rate2D)

    End Sub

    Private Sub chkExclVariableC_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclVariableC.CheckedChanged

        ' Acts only when L_ConcUsed. Types S, RE and IMB pick index 0, 1 or 2 for
        ' ExcludeVariablesC; any other type excludes nothing, but SetCBase still runs for
        ' L_RatePos.
        If Not L_ConcUsed Then Exit Sub

        Dim modname = PAR.VarTP
        Select Case modname
            Case "S"
                modname = VarTP.C
                ExcludeVariablesC(0, Conc2D)
            Case "RE"
                ExcludeVariablesC(1, Conc2D)
                modname = VarTP.Re
            Case "IMB"
                ExcludeVariablesC(2, Conc2D)
        End Select

        SetCBase(L_RatePos)

    End Sub

#End Region 'Exclude Variables

#Region "Exclude Uncertainties"

    Private Sub chkExclValue0_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclValue0.CheckedChanged
        ' Each uncertainty checkbox stores 1 when checked and 0 otherwise in its own slot (0 to 3)
        ' of L_OutOfExp2, which reaches BDT through AcceptOuts.
        L_OutOfExp2(0) = If(chkExclValue0.Checked, 1, 0)

    End Sub

    Private Sub chkExclValue1_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclValue1.CheckedChanged
        L_OutOfExp2(1) = If(chkExclValue1.Checked, 1, 0)

    End Sub

    Private Sub chkExclValue2_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclValue2.CheckedChanged
        L_OutOfExp2(2) = If(chkExclValue2.Checked, 1, 0)

    End Sub

    Private Sub chkExclValue3_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclValue3.CheckedChanged
        L_OutOfExp2(3) = If(chkExclValue3.Checked, 1, 0)

    End Sub

#End Region 'Exclude Uncertainties

End Class
End Namespace
