' Handles the keyboard, mouse and toolbar events of frmImp1's two grids: grdImp, whose rows mirror
' Rate2D, and grdImpC, whose rows mirror Conc2D. Key handlers filter characters per column, take a
' text snapshot at KeyDown and validate the whole text at KeyUp; they then either restore the
' snapshot or copy the text into the same column of the array and call an Update_* or UpdateC_*
' routine. The Tags column (5) is edited through a floating comboBox whose Tag holds the target
' column and row, and GetDgvIdx picks which L_DGV grid receives the text. Shared state is the row
' and column fields, the KeyDown/KeyUp texts and L_RatePos. The OK button checks every tab page
' and sets DialogResult.OK only when no check fails.
Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits Form

#Region "Definition: PRIVATE Variables of the FORM"

#End Region

#Region "EVENT PROCEDURES: Key and Mouse Events"

    ''' <summary>
    ''' Fires for keys typed into grdImpC when no editing control is active. Letters, digits or '/'
    ''' in columns 4, 5, 6, 8 and 9 are turned into an ImpCButtonClick for that row and column and
    ''' then swallowed. Columns 0, 2, 3 and 7 fall through, so the grid's normal typing goes ahead.
    ''' </summary>
    Private Sub grdImpC_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdImpC.KeyPress
        Dim iKey As Integer

        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        ' A locked cell blocks every key; ChrW(0) replaces the character so nothing reaches the
        ' cell.
        If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then
            ErrBeep()
            e.KeyChar = ChrW(0)
            Exit Sub
        End If

        iKey = Asc(e.KeyChar)

        Select Case L_ColIdxC
            Case Is = 0, 2, 3 'Idx, V, E

            Case Is = 1 'TP
                ' AllowedKeys receives iKey and may set it to 0 for a character not accepted for
                ' TP; the next line tests for that.
                AllowedKeys("TP", iKey)
                If iKey = 0 Then Exit Sub 'simplest filter
                e.KeyChar = Chr(iKey)
                ' The accepted character becomes the whole TP cell value, so one keystroke
                ' replaces the content instead of appending to it.
                grdImpC.CurrentCell.Value = e.KeyChar

            Case Is = 4 'RefID
                If IsLetter(iKey) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 4)
                    e.KeyChar = ChrW(0)
                End If

            Case Is = 5 'Tags
                If IsLetter(iKey) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 5)
                    e.KeyChar = ChrW(0)
                End If

            Case Is = 6 'Units
                If IsLetter(iKey) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 6)
                    e.KeyChar = ChrW(0)
                End If

            Case Is = 7 'VarID

            Case Is = 8 'Exp
                If IsLetter(iKey) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 8)
                    e.KeyChar = ChrW(0)
                End If

            Case Is = 9 'X
                If IsLetter(iKey) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 9)
                    e.KeyChar = ChrW(0)
                End If

        End Select

    End Sub

    ''' <summary>
    ''' The row comparison runs before L_RowIdxC is overwritten, so the lookups below run only when
    ''' the key moved the cursor to another row.
    ''' </summary>
    Private Sub grdImpC_KeyUp(sender As Object, e As KeyEventArgs) Handles grdImpC.KeyUp
        If L_RowIdxC <> grdImpC.CurrentCell.RowIndex Then
            L_RowIdxC = grdImpC.CurrentCell.RowIndex
            ' Finds the row's ID (column 0) in BDT.C.ID, then refreshes the import tag from that
            ' row's RefID (column 4) and Tags (column 5) text.
            L_ConcPos = GetVectorIdx(1, Conc2D(L_RowIdxC, 0), BDT.C.ID)
            SetImportTag1(Conc2D(L_RowIdxC, 4), Conc2D(L_RowIdxC, 5), "C", L_RatePos, L_ConcPos)
        End If
        L_RowIdxC = grdImpC.CurrentCell.RowIndex
        L_ColIdxC = grdImpC.CurrentCell.ColumnIndex
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Sets up the editing control for the cell about to be edited. Columns 1, 4, 6, 8 and 9 exit
    ''' with no hooks. Column 5 gets only the TextChanged hook. Columns 0, 2, 3 and 7 reach the
    ''' bottom and get the KeyDown/KeyPress/KeyUp chain of EditBoxC_*.
    ''' </summary>
    Private Sub grdImpC_EditingControlShowing(sender As Object,
                                               e As DataGridViewEditingControlShowingEventArgs) _
                                               Handles grdImpC.EditingControlShowing

        L_ColIdxC = grdImpC.CurrentCell.ColumnIndex

        Select Case L_ColIdxC
            Case Is = 0, 2, 3 'Idx, V, E

            Case Is = 1 'TP
                Exit Sub

            Case Is = 4, 6 'RefID, Units
                Exit Sub

            Case Is = 5 'grouped Tags
                If grdImpC.CurrentCell.ColumnIndex = grdImpC.Columns(5).Index Then
                    ' The grid reuses its editing control between edits, so each handler is
                    ' removed before it is added; otherwise every new edit would add one more call
                    ' per event.
                    RemoveHandler e.Control.TextChanged, AddressOf EditingControl_TextChanged
                    AddHandler e.Control.TextChanged, AddressOf EditingControl_TextChanged
                End If
                Exit Sub

            Case Is = 7 'VarID

            Case Is = 8, 9 'Exp, X
                Exit Sub

        End Select
        ' DataGridViewTextBoxEditingControl derives from TextBox, so the cast works for the text
        ' columns that reach this line.
        editBoxC = CType(e.Control, TextBox)
        If editBoxC IsNot Nothing Then
            RemoveHandler editBoxC.KeyDown, AddressOf EditBoxC_KeyDown
            AddHandler editBoxC.KeyDown, AddressOf EditBoxC_KeyDown
            RemoveHandler editBoxC.KeyPress, AddressOf EditBoxC_KeyPress
            AddHandler editBoxC.KeyPress, AddressOf EditBoxC_KeyPress
            RemoveHandler editBoxC.KeyUp, AddressOf EditBoxC_KeyUp
            AddHandler editBoxC.KeyUp, AddressOf EditBoxC_KeyUp
        End If
    End Sub

    Private Sub grdImpC_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles grdImpC.CellBeginEdit

        ' Lays the comboBox over the Tags cell. The display rectangle is relative to the grid's
        ' client area, so adding grdImpC.Left and Top gives coordinates in the grid's parent; this
        ' lines up only when comboBox shares that parent.
        If e.ColumnIndex = grdImpC.Columns(5).Index Then
            Dim r = grdImpC.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            Dim x As Integer = grdImpC.Left + r.X
            Dim y As Integer = grdImpC.Top + r.Y
            comboBox.SetBounds(x, y, r.Width, r.Height)

            Dim _Row As Integer = e.RowIndex
            Dim _Col As Integer = e.ColumnIndex
            comboBox.Text = grdImpC.Rows(_Row).Cells(_Col).Value?.ToString()
            ' Point(X = column, Y = row) is the only link from the comboBox back to its cell;
            ' comboBox_Leave and ComboBox_SelectionChanged read it.
            comboBox.Tag = New Drawing.Point(_Col, _Row)
        End If
    End Sub

    Private Sub grdImpC_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdImpC.CellDoubleClick
        ' Double-clicks on header cells give -1 for the row or column and are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        L_RowIdxC = e.RowIndex
        L_ColIdxC = e.ColumnIndex

        Dim sTagRef As String = Conc2D(L_RowIdxC, L_ColIdxC)

        Select Case L_ColIdxC
            Case Is = 5
                ' The check reads Conc2D, not the grid cell, so an empty array entry blocks the
                ' dropdown even if the cell shows text.
                If sTagRef = "" Then
                    ErrBeep()
                    Exit Sub
                End If
                comboBox.DroppedDown = True
                comboBox.Visible = True
                comboBox.BringToFront()
                comboBox.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Snapshot of the trimmed text before the keystroke changes it; EditBox_KeyUp puts it back
    ''' when the new text fails validation. KeyDown always fires before KeyPress and KeyUp for the
    ''' same key.
    ''' </summary>
    Private Sub EditBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        L_KeyDownTxt = grdImp.CurrentCell.EditedFormattedValue.ToString.Trim
    End Sub

    ''' <summary>
    ''' Filters characters typed into grdImp's editing TextBox. Backspace (8) always passes. Columns
    ''' 2, 3 and 7 go through AllowedKeys with the "V" or "E" set, column 1 with "TP", and all other
    ''' columns set iKey to 0. Column 0 is blocked without a beep.
    ''' </summary>
    Private Sub EditBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim iKey As Integer

        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then
            ErrBeep()
            e.KeyChar = ChrW(0)
            Exit Sub
        End If
        iKey = Asc(e.KeyChar)
        If iKey = 8 Then Exit Sub 'Backspace

        Select Case grdImp.CurrentCell.ColumnIndex
            Case Is = 0 '#
                iKey = 0
            Case Is = 1 'TP
                AllowedKeys("TP", iKey)
            Case Is = 2 'V
                AllowedKeys("V", iKey)
            Case Is = 3 'E
                AllowedKeys("E", iKey)
            Case Is = 4 'Ref ID
                iKey = 0
                ErrBeep()
            Case Is = 5 'Group tag
                iKey = 0
                ErrBeep()
            Case Is = 6 'Units
                iKey = 0
                ErrBeep()
            Case Is = 7 'VarID
                AllowedKeys("V", iKey)
            Case Is = 8 'Exp
                iKey = 0
                ErrBeep()
            Case Is = 9 'X
                iKey = 0
                ErrBeep()
        End Select

        ' Chr(0) is the same blocking value the grid-level handlers use, so rejected keys insert
        ' nothing.
        e.KeyChar = Chr(iKey)
    End Sub

    ''' <summary>
    ''' Runs after the character is in the text. For V, E and VarID the whole trimmed text is
    ''' validated; on failure the KeyDown snapshot is written back. Example: the cell held "12" at
    ''' KeyDown and the new text fails; the cell returns to "12" and the caret sits at index 2,
    ''' after the last character. On success the text is stored in Rate2D at the same column index
    ''' before the matching Update_* call.
    ''' </summary>
    Private Sub EditBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        L_KeyUpTxt = grdImp.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case grdImp.CurrentCell.ColumnIndex
            Case Is = 0 '#
            Case Is = 1 'TP
                ' The TP text is not copied into Rate2D here; Update_TP gets only the position and
                ' row.
                Update_TP(L_RatePos, L_RowIdx)

            Case Is = 2 'V
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImp.CurrentCell.Value = L_KeyDownTxt
                    ' RefreshEdit copies the restored cell value back into the active editing
                    ' control; without it the rejected text would stay on screen.
                    grdImp.RefreshEdit()
                    editBox.SelectionLength = 0
                    editBox.SelectionStart = L_KeyDownTxt.Length
                Else
                    Rate2D(L_RowIdx, 2) = L_KeyUpTxt
                    Update_VAL(L_RatePos, L_RowIdx)
                End If

            Case Is = 3 'E
                If Not IsErrorTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImp.CurrentCell.Value = L_KeyDownTxt
                    grdImp.RefreshEdit()
                    editBox.SelectionLength = 0
                    editBox.SelectionStart = L_KeyDownTxt.Length
                Else
                    Rate2D(L_RowIdx, 3) = L_KeyUpTxt
                    Update_ERR(L_RatePos, L_RowIdx)
                End If

            Case Is = 4 'Ref ID
                ErrBeep()
            Case Is = 5 'Tags
                ErrBeep()
            Case Is = 6 'Units
                ErrBeep()
            Case Is = 7 'VarID - "RefV"
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImp.CurrentCell.Value = L_KeyDownTxt
                    grdImp.RefreshEdit()
                    editBox.SelectionLength = 0
                    editBox.SelectionStart = L_KeyDownTxt.Length
                Else
                    Rate2D(L_RowIdx, 7) = L_KeyUpTxt
                    Update_Ref(L_RatePos, L_RowIdx)
                End If
            Case Is = 8 'Exp
                ErrBeep()
            Case Is = 9 'X
                ErrBeep()
        End Select

        ' A KeyValue of 0 means no real key, so the stored KeyUp text is reset to the snapshot.
        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt
    End Sub

    ''' <summary>
    ''' Same snapshot as EditBox_KeyDown, taken from grdImpC, which shares L_KeyDownTxt with grdImp.
    ''' </summary>
    Private Sub EditBoxC_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        L_KeyDownTxt = grdImpC.CurrentCell.EditedFormattedValue.ToString.Trim
    End Sub

    ''' <summary>
    ''' Same column filter as EditBox_KeyPress, applied to grdImpC with its own enabled check.
    ''' </summary>
    Private Sub EditBoxC_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim iKey As Integer

        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then
            ErrBeep()
            e.KeyChar = ChrW(0)
            Exit Sub
        End If
        iKey = Asc(e.KeyChar)
        If iKey = 8 Then Exit Sub 'Backspace

        Select Case grdImpC.CurrentCell.ColumnIndex
            Case Is = 0 '#
                iKey = 0
            Case Is = 1 'TP
                AllowedKeys("TP", iKey)
            Case Is = 2 'V
                AllowedKeys("V", iKey)
            Case Is = 3 'E
                AllowedKeys("E", iKey)
            Case Is = 4 'Ref ID
                iKey = 0
                ErrBeep()
            Case Is = 5 'Tags
                iKey = 0
                ErrBeep()
            Case Is = 6 'Units
                iKey = 0
                ErrBeep()
            Case Is = 7 'VarID
                AllowedKeys("V", iKey)
            Case Is = 8 'Exp
                iKey = 0
                ErrBeep()
            Case Is = 9 'X
                iKey = 0
                ErrBeep()
        End Select

        e.KeyChar = Chr(iKey)
    End Sub

    ''' <summary>
    ''' Mirrors EditBox_KeyUp for grdImpC: valid text goes to Conc2D and the UpdateC_* routines,
    ''' still keyed by L_RatePos with the concentration row L_RowIdxC.
    ''' </summary>
    Private Sub EditBoxC_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        L_KeyUpTxt = grdImpC.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case grdImpC.CurrentCell.ColumnIndex
            Case Is = 0 '#
            Case Is = 1 'TP
                UpdateC_TP(L_RatePos, L_RowIdxC)

            Case Is = 2 'V
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImpC.CurrentCell.Value = L_KeyDownTxt
                    grdImpC.RefreshEdit()
                    editBoxC.SelectionLength = 0
                    editBoxC.SelectionStart = L_KeyDownTxt.Length
                Else
                    Conc2D(L_RowIdxC, 2) = L_KeyUpTxt
                    UpdateC_VAL(L_RatePos, L_RowIdxC)
                End If

            Case Is = 3 'E
                If Not IsErrorTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImpC.CurrentCell.Value = L_KeyDownTxt
                    grdImpC.RefreshEdit()
                    editBoxC.SelectionLength = 0
                    editBoxC.SelectionStart = L_KeyDownTxt.Length
                Else
                    Conc2D(L_RowIdxC, 3) = L_KeyUpTxt
                    UpdateC_ERR(L_RatePos, L_RowIdxC)
                End If

            Case Is = 4 'Ref ID
                ErrBeep()
            Case Is = 5 'Tags
                ErrBeep()
            Case Is = 6 'Units
                ErrBeep()
            Case Is = 7 'VarID - "RefV"
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdImpC.CurrentCell.Value = L_KeyDownTxt
                    grdImpC.RefreshEdit()
                    editBoxC.SelectionLength = 0
                    editBoxC.SelectionStart = L_KeyDownTxt.Length
                Else
                    Conc2D(L_RowIdxC, 7) = L_KeyUpTxt
                    UpdateC_Ref(L_RatePos, L_RowIdxC)
                End If
            Case Is = 8 'Exp
                ErrBeep()
            Case Is = 9 'X
                ErrBeep()
        End Select

        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt
    End Sub

    ''' <summary>
    ''' Writes the comboBox text into the cell saved in its Tag, in whichever grid GetDgvIdx
    ''' selects. The bounds check skips the write if that row or column is no longer in the grid.
    ''' </summary>
    Private Sub comboBox_Leave(sender As Object, e As EventArgs) Handles comboBox.Leave
        Dim _MatrIdx As Integer
        Dim _pnt As Drawing.Point = comboBox.Tag
        'retrieve _pnt.Y row and _pnt.X column
        _MatrIdx = GetDgvIdx()
        With L_DGV(_MatrIdx)
            If .Rows.Count > _pnt.Y AndAlso .Columns.Count > _pnt.X Then
                .Rows(_pnt.Y).Cells(_pnt.X).Value = comboBox.Text
            End If
        End With
        comboBox.DroppedDown = False
        comboBox.Visible = False
    End Sub

    ''' <summary>
    ''' Enter commits through the same path as leaving the box and marks the key handled. Escape
    ''' only hides the box, so the cell keeps its old value.
    ''' </summary>
    Private Sub comboBox_KeyDown(sender As Object, e As KeyEventArgs) Handles comboBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            comboBox_Leave(sender, e)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            ' Handle escape key
            comboBox.DroppedDown = False
            comboBox.Visible = False
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Puts the chosen item, or the typed text when nothing is selected, into the cell saved in the
    ''' comboBox Tag. GetDgvIdx 0 means the rate grid and 1 the concentration grid, which decides
    ''' between Update_Tag and UpdateC_Tag.
    ''' </summary>
    Private Sub ComboBox_SelectionChanged(sender As Object, e As EventArgs)
        Dim sel As Object = comboBox.SelectedItem
        Dim sValue As String = If(sel IsNot Nothing, sel.ToString(), comboBox.Text)
        Dim _pnt As Point = DirectCast(comboBox.Tag, Point)
        Dim iRow As Integer = _pnt.Y
        Dim iCol As Integer = _pnt.X

        Dim _MatrIdx = GetDgvIdx()
        With L_DGV(_MatrIdx)
            ' Ending and restarting the edit drops any open editing control before the value is
            ' set.
            .EndEdit()
            .BeginEdit(False)
            .Rows(iRow).Cells(iCol).Value = sValue

            ' With EditMode set to programmatic, clearing and then setting CurrentCell moves the
            ' selection back onto the cell without opening an editor; keystroke/F2 editing is then
            ' restored.
            .EditMode = DataGridViewEditMode.EditProgrammatically
            .CurrentCell = Nothing
            .CurrentCell = .Rows(iRow).Cells(iCol)
            .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2

            comboBox.Visible = False
            .Focus()
        End With
        Select Case _MatrIdx
            Case = 0
                Update_Tag(L_RatePos, L_RowIdx)
            Case = 1
                UpdateC_Tag(L_RatePos, L_RowIdxC)
        End Select
    End Sub

    'next procedure is important for TAG cells only
    Private Sub EditingControl_TextChanged(sender As Object, e As EventArgs)
        Dim Ypos, Xpos As Integer
        Dim s As String = ""

        If TypeOf (sender) IsNot TextBox Then
            s = "Neni to TextBox !"
        End If

        ' The sender is treated as a TextBox; for the Tags column it is the grid's text editing
        ' control.
        Dim sTag As String = CType(sender, TextBox).Text

        Dim _MatrIdx = GetDgvIdx()
        ' The text is written into the current cell on every change, so the grid value follows
        ' each keystroke without waiting for the edit to end.
        With L_DGV(_MatrIdx)
            Ypos = .CurrentCell.RowIndex
            Xpos = .CurrentCell.ColumnIndex
            .Rows(Ypos).Cells(Xpos).Value = sTag
        End With

        ' Index 0 writes Rate2D column 5 and calls Update_Tag; index 1 writes Conc2D column 5 and
        ' calls UpdateC_Tag. The row and column fields are set first, so other handlers see this
        ' cell as current.
        Select Case _MatrIdx
            Case = 0
                L_RowIdx = Ypos
                L_ColIdx = Xpos
                Rate2D(L_RowIdx, 5) = sTag
                Update_Tag(L_RatePos, L_RowIdx)
            Case = 1
                L_RowIdxC = Ypos
                L_ColIdxC = Xpos
                Conc2D(L_RowIdxC, 5) = sTag
                UpdateC_Tag(L_RatePos, L_RowIdxC)
        End Select
    End Sub

#End Region

#Region "EVENT PROCEDURES: Toolbar Buttons"

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' In a dialog opened with ShowDialog, setting DialogResult closes the form with Cancel.
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Commits the last edit, then checks every tab page in three passes: value/error and tag names
    ''' of each rate row, the same for each concentration row, then the rules for master variables.
    ''' The first failure selects its tab and cell, shows a message and jumps to ErrorHandler, which
    ''' skips DialogResult.OK and keeps the form open.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim iCol As Integer
        Dim sErrMsg As String = ""
        Dim sRefID As String = ""
        Dim sConcID As String = ""

        AcceptLastChange()

        ' Any runtime error from here on also lands at ErrorHandler, so L_Checking is reset and
        ' the dialog stays open.
        On Error GoTo ErrorHandler

        L_Checking = True

        Dim sTagNm() As String = {}
        Dim sMinVal() As String = {}
        Dim sMasterTag() As String = {}
        Dim lst() As String = {}

        ' MasterTagParams fills the three arrays; ListOfMasterVariables turns the master tags into
        ' lst, the keys searched in the third pass.
        MasterTagParams(sTagNm, sMinVal, sMasterTag)
        ListOfMasterVariables(sMasterTag, lst)

        Dim bConcs As Boolean

        For i As Integer = 0 To tabImp.TabPages.Count - 1

            ' The tab page's Name serves as the variable type ("S", "IMB" and so on) for every
            ' call in this iteration.
            PAR.VarTP = tabImp.TabPages(i).Name
            bConcs = False

            Select Case PAR.VarTP
                Case "S"
                    ' Streams have concentrations only with more than one component and at least
                    ' one stream not in the EnS count; IMB needs at least one node; all other
                    ' types have none.
                    bConcs = (BDT.C.n > 1) And (BDT.Strm.n - BDT.nEnS > 0)
                Case "IMB"
                    bConcs = BDT.Node.n > 0
            End Select

            If Not bConcs Then
                ' With no concentrations, Conc2D is cleared and grdImpC hidden before
                ' RetrieveRates is told bConcs = False.
                Conc2D = Nothing
                grdImpC.Visible = False
            End If

            Call RetrieveRates(True, PAR.VarTP, PAR.VarIdx, Rate2D, New String(,) {}, bConcs)

            For r As Integer = 0 To UBound(Rate2D)
                sRefID = Rate2D(r, 0)
                L_RatePos = GetRatePos(r)
                If Not Check_ValErr(PAR.VarTP, L_RatePos, iCol) Then
                    SelectTabPage(i)
                    grdImp.Rows(r).Cells(iCol).Selected = True
                    grdImp.FirstDisplayedCell = grdImp.CurrentCell

                    sErrMsg = GetValErrMess(iCol, sRefID)
                    ShowError(sErrMsg, "")
                    grdImp.Focus()
                    ' The jump skips the rest of the tab loop, so only the first failing cell is
                    ' reported.
                    GoTo ErrorHandler
                End If

                If Not Check_TagName(PAR.VarTP, L_RatePos, iCol, sErrMsg) Then
                    SelectTabPage(i)
                    grdImp.Rows(r).Cells(iCol).Selected = True
                    grdImp.FirstDisplayedCell = grdImp.CurrentCell

                    ' Appends to whatever sErrMsg holds after Check_TagName, so that text comes
                    ' before the generic tag message.
                    sErrMsg += GetTagErrMess(iCol, sRefID)
                    ShowError(sErrMsg, "")
                    grdImp.Focus()
                    GoTo ErrorHandler
                End If
            Next
            With grdImp

                ' The two Exit For tests end this pass at once for types other than S and IMB, or
                ' when there are no concentrations.
                For v As Integer = 0 To UBound(Rate2D)
                    If PAR.VarTP <> "S" And PAR.VarTP <> "IMB" Then Exit For
                    If Not bConcs Then Exit For
                    sRefID = Rate2D(v, 0)
                    L_RatePos = GetRatePos(v)
                    L_RowIdx = v
                    If PAR.VarTP = "S" Then
                        ' Streams with EnS = 1 have no concentration rows to check. Other streams
                        ' reload Conc2D for this stream, and IMB rows rebuild it through
                        ' Put_Imbals, so Conc2D always belongs to row v during the inner loop.
                        If BDT.EnS(L_RatePos) = 1 Then Continue For
                        'redefine Conc2D to the selected stream v row in the second grid
                        Call RetrieveConcs(True, "S", L_RatePos, Conc2D, New String(,) {})
                    Else
                        If PAR.VarTP = "IMB" Then Call Put_Imbals(False, L_RatePos, Conc2D)
                    End If

                    For m As Integer = 0 To UBound(Conc2D)
                        sConcID = Conc2D(m, 0)
                        L_ConcPos = GetConcPos(m)
                        If Not CheckC_ValErr(L_RatePos, L_ConcPos, iCol) Then
                            L_RowIdx = v
                            SelectTabPage(i)
                            grdImp.Rows(v).Cells(iCol).Selected = True
                            grdImp.FirstDisplayedCell = grdImp.CurrentCell
                            grdImpC.Rows(m).Cells(iCol).Selected = True
                            grdImpC.FirstDisplayedCell = grdImpC.CurrentCell

                            ' The message names the rate row by the first column's header and
                            ' RefID, then adds the concentration-specific text.
                            sErrMsg = .Columns(0).HeaderText & " '" & sRefID & "':" & vbCrLf
                            sErrMsg += GetCValErrMess(iCol, sConcID)
                            ShowError(sErrMsg, "")
                            grdImpC.Focus()
                            GoTo ErrorHandler
                        End If
                        If Not CheckC_TagName(L_RatePos, L_ConcPos, iCol, sErrMsg) Then
                            L_RowIdx = v
                            SelectTabPage(i)
                            grdImp.Rows(v).Cells(iCol).Selected = True
                            grdImp.FirstDisplayedCell = grdImp.CurrentCell
                            grdImpC.Rows(m).Cells(iCol).Selected = True
                            grdImpC.FirstDisplayedCell = grdImpC.CurrentCell

                            sErrMsg += GetCTagErrMess(iCol, sRefID, sConcID)
                            ShowError(sErrMsg, "")
                            grdImpC.Focus()
                            GoTo ErrorHandler
                        End If
                    Next
                Next


                For r As Integer = 0 To UBound(Rate2D)

                    sRefID = Rate2D(r, 0)
                    ' Builds a key such as "[IMB<3>]" for L_RatePos 3; Str(3) gives " 3", which
                    ' Trim removes. For streams the type is replaced by GetStrmSymbol. Only rows
                    ' whose key is in lst are held to the rules below.
                    L_RatePos = GetVarPos(PAR.VarTP, sRefID, "")

                    Dim sText As String = PAR.VarTP
                    If sText = "S" Then sText = GetStrmSymbol(L_RatePos)

                    Dim s As String = "[" & sText & "<" & Trim(Str(L_RatePos)) & ">]"
                    Dim Pos As Integer = GetVectorIdx(0, s, lst)
                    If Pos >= 0 Then
                        sErrMsg = ""
                        iCol = -1
                        If Rate2D(r, 9) <> "" Then
                            tabImp.SelectedIndex = i
                            sErrMsg = .Columns(0).HeaderText & " '" & sRefID & "': " & Msg(1617, -1) & vbCrLf
                            sErrMsg += Msg(1616, -1) & .Columns(9).HeaderText & "' !"
                            iCol = 9
                        End If
                        If Rate2D(r, 7) = "" Then
                            tabImp.SelectedIndex = i
                            sErrMsg = .Columns(0).HeaderText & " '" & sRefID & "': " & Msg(1617, -1) & vbCrLf
                            sErrMsg += Msg(3, -1) & .Columns(7).HeaderText & "' !"
                            iCol = 7
                        End If
                        ' The checks run in the order 9, 7, 5, and each one overwrites sErrMsg and
                        ' iCol, so when several fail only the last is reported: an empty Tags cell
                        ' wins over an empty VarID cell, which wins over a filled X cell.
                        If Rate2D(r, 5) = "" Then
                            tabImp.SelectedIndex = i
                            sErrMsg = .Columns(0).HeaderText & " '" & sRefID & "': " & Msg(1617, -1) & vbCrLf
                            sErrMsg += Msg(3, -1) & .Columns(5).HeaderText & "' !"
                            iCol = 5
                        End If
                        If sErrMsg <> "" Then
                            grdImp.Rows(r).Cells(iCol).Selected = True
                            grdImp.FirstDisplayedCell = grdImp.CurrentCell
                            ShowError(sErrMsg, "")
                            grdImp.Focus()
                            GoTo ErrorHandler
                        End If
                    End If

                    ' Rows that passed are written back through Put_Concs when concentrations
                    ' apply.
                    If bConcs Then
                        Call Put_Concs(True, L_RatePos, Conc2D)
                        For m As Integer = 0 To UBound(Conc2D)
                            L_ConcPos = GetVarPos("C", "", Conc2D(m, 0))

                            s = "[C<" & Trim(Str(L_RatePos)) & ":" & Trim(Str(L_ConcPos)) & ">]"
                        Next
                    End If
                Next r
            End With
        Next

        ' Reached only when no check jumped out; the code then falls through ErrorHandler, which
        ' also resets L_Checking on success.
        DialogResult = DialogResult.OK
ErrorHandler:
        L_Checking = False
    End Sub

    ''' <summary>
    ''' Starts a log, checks the task sources and reports the result. The cursor goes back to
    ''' default in both branches before any message box. On failure a closing message is appended to
    ''' the log and the log is opened for reading.
    ''' </summary>
    Private Sub cmdCheck_Click(sender As Object, e As EventArgs) Handles cmdCheck.Click
        Call CursorWait2Current()
        Call StartError(RF.LOG, True, Msg(712, -1))
        If AreTaskSourcesOK("") Then
            Call CursorDefault2Current()
            Dim s As String = GetTaskCapt(False, True)
            ShowInfo(Msg(2070, -1), s)
        Else
            Call CursorDefault2Current()
            ErrBeep()

            AppendToFile(RF.LOG, "", Msg(1924, -1))
            BrowseText(RF.LOG)
        End If
    End Sub

    ''' <summary>
    ''' GridTP and the current column choose the action: the Units column (6) of either grid runs
    ''' EnblockUnits for that row, and every other case runs EnblockSrcTags. For the concentration
    ''' grid, CopyMatr(Grid2D, Conc2D) follows the units change.
    ''' </summary>
    Private Sub cmdEnbloc_Click(sender As Object, e As EventArgs) Handles cmdEnbloc.Click
        If GridTP = "IMP" AndAlso L_ColIdx = 6 Then
            GridRow = L_RowIdx
            EnblockUnits()
        ElseIf GridTP = "IMPC" AndAlso L_ColIdxC = 6 Then
            GridRow = L_RowIdxC
            EnblockUnits()
            CopyMatr(Grid2D, Conc2D)
        Else
            EnblockSrcTags()
        End If
    End Sub

    ''' <summary>
    ''' The export title is Msg(945) plus a label and ID for the selected stream (TabIdx 1), node
    ''' (2) or exchange (3); other tab indexes keep only the base text.
    ''' </summary>
    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        Dim s As String = Msg(945, -1)
        Select Case PAR.TabIdx
            Case 1
                s += " - " & Msg(132, -1) & " " & BDT.Strm.ID(PAR.VarIdx)
            Case 2
                s += " - " & Msg(50, -1) & " " & BDT.Node.ID(PAR.VarIdx)
            Case 3
                s += " - " & Msg(542, -1) & " " & BDT.Exch.ID(PAR.VarIdx)
        End Select
        ImportToExcel1(tabImp, grdImp, s)
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' Me.Tag holds the help ID and must be set; calling ToString on Nothing would throw.
        Call ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

#End Region

End Class
End Namespace
