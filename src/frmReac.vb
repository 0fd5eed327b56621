' Edits the reactions held in the global M02_Declar.BDT in a dialog. The left grid lists each
' reaction's ID and description. The right grid lists, for the selected reaction, each component's
' stoichiometric coefficient and auxiliary variable, with the heat value and its auxiliary below.
' Edits go straight into BDT, while BDT_Old keeps a clone taken at load. Cancel or closing puts
' that clone back, and OK first runs a balance test on every reaction. L_Reac mirrors the left
' grid: AcceptReactions copies grid text into L_Reac and BDT, and RefillGrid2 turns the selected
' row into the 1-based position L_ReacPos that every right-side edit writes to.
Namespace Torlafen.Net
Public Class frmReac

#Region "Global variables for form (not declared in M02_Declar)..."

    ''' <summary>
    ''' Dialog title built in DescForm; it is reused as the caption of the confirmation box shown on
    ''' closing.
    ''' </summary>
    Dim L_Title As String

    Dim L_Activated As Boolean
    ''' <summary>
    ''' True only when the database names check passed, the balance basis is 0 and no
    ''' molecular-weight error occurred. It drives the visibility and enabling of cmdCalc/cmdUndo
    ''' and how many spare rows ResizeDBGridCols2 keeps under grdReac2.
    ''' </summary>
    Dim L_Calc As Boolean

    'For the MASS | MOLE conversion:
    Dim L_KeyDownTxt As String, L_KeyUpTxt As String
    ''' <summary>
    ''' Current cell of grdReac; L_RowIdx is 0-based and also indexes L_Reac and L_RUndo, with -1
    ''' meaning no row.
    ''' </summary>
    Dim L_ColIdx As Integer, L_RowIdx As Integer
    ''' <summary>
    ''' Current cell of grdReac2; L_RowIdx2 + 1 is the 1-based component index into the BDT
    ''' coefficient arrays.
    ''' </summary>
    Dim L_ColIdx2 As Integer, L_RowIdx2 As Integer
    ''' <summary>
    ''' L_RName is the ID of the selected reaction and L_ReacPos its 1-based position in BDT.Reac, 0
    ''' when no reaction is selected.
    ''' </summary>
    Dim L_RName As String, L_ReacPos As Integer, L_ReacPos2 As Integer
    ''' <summary>
    ''' OLE colour value from RGB(220, 255, 255), turned into a Color with ColorTranslator.FromOle
    ''' to paint the auxiliary column of grdReac2.
    ''' </summary>
    Dim L_LightBlueGreen As Integer 'RGB colour codes

    'Handles for cells edition:
    Dim L_EditBox As TextBox, L_EditBox2 As TextBox

    'Current contents of the global BDT structure...
    Dim BDT_Old As M02_Declar.TypeBDT = Nothing

    'For each reaction, its ID & Description:
    Dim L_Reac(,) As String, L_Reac2(,) As String
    ''' <summary>
    ''' One flag per reaction, true while its coefficients have been multiplied by molecular
    ''' weights, so Undo rather than Calc is the enabled action for it.
    ''' </summary>
    Dim L_RUndo() As Boolean

#End Region

#Region "Initiates form, except when the number of layers is not OK..."

    ''' <summary>
    ''' Snapshots BDT first so the Catch block can restore it on any failure. It then loads
    ''' molecular weights if needed, builds labels and both grids, and sizes the undo flags. The
    ''' order matters: DescForm sets the label Tags that FillGrid2 reads, and the grids must exist
    ''' before the final resize lays them out.
    ''' </summary>
    Private Sub frmReac_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim EachDtbNameOK As Boolean, PosErr As Integer = 0

        Try
            M07_Common3.CursorWait2Current()

            'Establishes the pointer of the original study data:
            BDT_Old = M03_Declar2.CloneObj(M02_Declar.BDT)

            L_Activated = False

            'Retrieve the appropriate file names by default:
            EachDtbNameOK = M40_FCH.IsEachDtbNameOK(0)

            'Are M.W.'s in memory???:
            If EachDtbNameOK Then
                ' Only the first component's molecular weight is tested; zero there is taken to
                ' mean none are in memory, and they are fetched only for basis 0 or 1.
                If IsEQZero(M02_Declar.BDT.C.MW(1)) Then
                    If M02_Declar.BDT.BalBas = 0 Or M02_Declar.BDT.BalBas = 1 Then
                        M40_FCH.ProvideMW(PosErr)
                        If PosErr <> 0 Then ErrBeep()
                    End If
                End If
            End If

            ' Example: names OK, basis 0 and PosErr 0 give True; basis 1 or a nonzero PosErr from
            ' ProvideMW give False.
            L_Calc = EachDtbNameOK And M02_Declar.BDT.BalBas = 0
            If L_Calc Then If PosErr <> 0 Then L_Calc = False

            L_LightBlueGreen = RGB(220, 255, 255)

            Font = GetFontObj(Font, M02_Declar.CFG.Charset, M02_Declar.CFG.FName, 0)

            AddHandler grdReac.EditingControlShowing, AddressOf grdReac_EditingControlShowing
            AddHandler grdReac.CellLeave, AddressOf grdReac_CellLeave

            AddHandler grdReac2.EditingControlShowing, AddressOf grdReac2_EditingControlShowing
            AddHandler grdReac2.CellLeave, AddressOf grdReac2_CellLeave

            ' Must precede FillGrid, because FillGrid2 resets lblTitle1 and lblTitle3 from the Tag
            ' values set in DescForm.
            Call DescForm()

            M02_Declar.IgnoreClick = False

            L_RowIdx = 0 : L_ColIdx = 0

            Call FillGrid()

            ' With no reactions, FillGrid2(0, "") leaves the right grid empty and clears the heat
            ' fields; otherwise row 0 is shown on the right.
            If grdReac.Rows.Count = 0 Then
                Call FillGrid2(0, "")
            Else
                L_RowIdx = 0

                'Fill the second grid of reactions:
                Call RefillGrid2()
            End If

            cmdCalc.Enabled = L_Calc
            cmdUndo.Enabled = False

            'Reinitializes the array of undos:
            ReDim L_RUndo(0)
            ' Kept at one element even with no reactions, so indexing row 0 never fails; otherwise
            ' one False flag per reaction.
            If M02_Declar.BDT.Reac.n > 0 Then ReDim L_RUndo(M02_Declar.BDT.Reac.n - 1)

            L_Activated = True

            ' Lays out every control once the grids hold their final rows and columns.
            Call frmReac_Resize(Nothing, Nothing)

            Call Me.CenterToParent()

        Catch
            ' Any failure during load marks G_LoadErr, discards partial changes by restoring the
            ' snapshot and ends the dialog with Cancel.
            ErrBeep()
            G_LoadErr = True
            BDT = M03_Declar2.CloneObj(BDT_Old)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Finally
            ' OK is available only when AppVersion is 0 or a user ID is set. FormClosing also
            ' reads this flag to choose between silently discarding and asking the user.
            cmdOK.Enabled = (TSK.AppVersion = 0 OrElse M02_Declar.USR.ID <> "")
            lblOK.Enabled = cmdOK.Enabled
            M07_Common3.CursorDefault2Current()
        End Try
    End Sub
#End Region

#Region "By resizing the form..."

    ''' <summary>
    ''' Lays controls out left to right: grdReac takes 40% of the width left of ToolStrip1, the
    ''' add/delete/info buttons sit just to its right, and grdReac2 fills the rest up to the
    ''' toolbar. Example: form width 1000 and toolbar width 100 give grdReac a width of 360. The
    ''' calc/undo pair and the heat row below are then sized from grdReac2's width.
    ''' </summary>
    Private Sub frmReac_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim wfct As Double     'Width factor
        Dim dum1 As Integer

        ' A minimized form has no useful size, and enforcing the minimum there would fight the
        ' window state.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        'Minimum form size....
        If Me.Width < 650 Then Me.Width = 650
        If Me.Height < 366 Then Me.Height = 366

        'GRDREAC & GRDREAC2 GROUP & ASSOCIATED CONTROLS:
        wfct = 0.4

        grdReac.Width = wfct * (Me.Width - ToolStrip1.Width)

        cmdAdd.Left = grdReac.Left + grdReac.Width + 1
        cmdDelete.Left = cmdAdd.Left
        cmdInfo.Left = cmdAdd.Left

        grdReac2.Left = cmdAdd.Left + cmdAdd.Width + 8
        grdReac2.Width = ToolStrip1.Left - grdReac2.Left - 1

        cmdCalc.Visible = L_Calc
        cmdCalc.Top = grdReac2.Top + grdReac2.Height + 0.5 * lblRHeatAux.Height
        cmdCalc.Left = grdReac2.Left
        ' cmdCalc gets 60% of grdReac2's width less 16 and cmdUndo the rest. Example: width 416
        ' gives dum1 160, cmdCalc 240 and cmdUndo 176.
        dum1 = 0.4 * (grdReac2.Width - 16)
        cmdCalc.Width = grdReac2.Width - dum1 - 16

        cmdUndo.Visible = L_Calc
        cmdUndo.Top = cmdCalc.Top
        cmdUndo.Left = cmdCalc.Left + cmdCalc.Width
        cmdUndo.Width = grdReac2.Width - cmdCalc.Width

        ' The heat value box and its auxiliary label each take half the width left beside cmdRHeat
        ' and sit side by side, with cmdRHeat at the right end. lblRHeat and lblValue are
        ' right-aligned against the control that follows them.
        txtRHeatVal.Width = (grdReac2.Width - cmdRHeat.Width) / 2
        lblRHeatAux.Width = txtRHeatVal.Width
        lblRHeat.Width = txtRHeatVal.Width

        txtRHeatVal.Left = grdReac2.Left
        lblRHeatAux.Left = txtRHeatVal.Left + txtRHeatVal.Width
        cmdRHeat.Left = lblRHeatAux.Left + lblRHeatAux.Width
        lblRHeat.Left = cmdRHeat.Left - lblRHeat.Width
        lblValue.Left = lblRHeatAux.Left - lblValue.Width

        ' Column widths come from the grid widths just set, so they must be recomputed after them.
        Call ResizeDBGridCols()    'Resize columns of grdReac.
        Call ResizeDBGridCols2()    'Resize columns of grdReac2.

    End Sub
#End Region

#Region "By closing the form..."
    ''' <summary>
    ''' An OK result leaves the edits in BDT. In read-only mode the snapshot is restored without
    ''' asking. Otherwise the user confirms discarding any change; declining cancels the close, and
    ''' accepting restores BDT_Old, so every non-OK close throws the edits away.
    ''' </summary>
    Private Sub frmReac_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim s As String, MsgPart1 As String, MsgPart2 As String

        If DialogResult = System.Windows.Forms.DialogResult.OK Then Exit Sub

        If Not cmdOK.Enabled Then
            'In this mode of usability the user can never edit this form...
            BDT = M03_Declar2.CloneObj(BDT_Old)
        Else
            'Has the user made any modification in the file???...
            TSK.TaskChanged = IsBDTChanged(BDT_Old)
            If TSK.TaskChanged Then
                MsgPart1 = Msg(894) & vbNewLine
                MsgPart2 = Msg(938)
                s = MsgPart1 & MsgPart2

                ' Any answer but Yes keeps the form open with no dialog result, so the user can
                ' keep editing or press OK.
                If MsgBox(s, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, L_Title & ":") <> MsgBoxResult.Yes Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    eventArgs.Cancel = True
                    Exit Sub
                End If
            End If

            'Close the window, restoring the original status of the ‘BDT’ structure variable...
            BDT = M03_Declar2.CloneObj(BDT_Old)
        End If
    End Sub

#End Region

#Region "List of reactions on the LHS..."
    Private Sub grdReac_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac.CellContentClick
    End Sub

    ''' <summary>
    ''' CellLeave has already stored the row being left, so a different e.RowIndex means a new
    ''' reaction was entered. Only then is the right grid rebuilt and Calc/Undo switched to that
    ''' reaction's undo flag.
    ''' </summary>
    Private Sub grdReac_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac.CellEnter
        If L_RowIdx <> e.RowIndex Then
            L_RowIdx = e.RowIndex

            'Fill the second grid of reactions:
            Call RefillGrid2()

            If L_RowIdx > -1 Then
                ' Regrows the flag array to the current reaction count in case reactions were
                ' added since it was last sized; existing flags are kept.
                ReDim Preserve L_RUndo(M02_Declar.BDT.Reac.n - 1)

                ' Calc and Undo are always opposite for a row: a converted reaction can only be
                ' undone, an unconverted one only converted.
                cmdCalc.Enabled = Not L_RUndo(L_RowIdx)
                cmdUndo.Enabled = L_RUndo(L_RowIdx)
            End If
        End If

        L_ColIdx = e.ColumnIndex
    End Sub

    Private Sub grdReac_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac.CellClick
    End Sub

    ''' <summary>
    ''' Stores the cell being left so CellEnter can detect a row change and the Enter tests can see
    ''' whether the last cell was active. It also detaches the key filter from the editing box.
    ''' </summary>
    Private Sub grdReac_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac.CellLeave
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        If L_EditBox IsNot Nothing Then RemoveHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
    End Sub

    Private Sub grdReac_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac.CellEndEdit
        Dim CellEntered As Boolean
        ' True when the cell just edited is the description of the last row; with EnterPressed
        ' set, committing it starts a new reaction.
        CellEntered = (L_RowIdx = grdReac.Rows.Count - 1 AndAlso L_ColIdx = grdReac.ColumnCount - 1)

        If CellEntered And grdReac.EnterPressed Then

            'ADD a new item..., because if the user has pressed ENTER,
            'he prefers to go into the edition of a new REACTION being the current one accepted:
            cmdAdd.PerformClick()

        End If
    End Sub

    Private Sub grdReac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReac.KeyDown
        Dim CellEntered As Boolean
        ' Enter in the last row's last cell is consumed and adds a reaction; any other key goes to
        ' Grid_KeyDownInside for cell-to-cell movement.
        CellEntered = (L_RowIdx = grdReac.Rows.Count - 1 AndAlso L_ColIdx = grdReac.ColumnCount - 1 AndAlso e.KeyCode = Keys.Enter)

        If CellEntered Then
            e.Handled = True

            'ADD a new item..., because if the user has pressed ENTER,
            'he prefers to go into the edition of a new REACTION being the current one accepted:
            cmdAdd.PerformClick()

        Else
            'Right-down Key move from one cell to another in DataGrid:
            Grid_KeyDownInside(grdReac, 0, e, L_ColIdx)

        End If
    End Sub

    Private Sub grdReac_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReac.KeyUp
    End Sub

    Private Sub grdReac_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdReac.EditingControlShowing
        ' Only the ID and description columns get a key filter; the cast assumes their editing
        ' control is a TextBox.
        If L_ColIdx > 1 Then Exit Sub

        L_EditBox = CType(e.Control, TextBox)

        If L_EditBox IsNot Nothing Then
            AddHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' Backspace (8) always passes. Other keys go through AllowedKeys with the rule for the column,
    ''' and the code it leaves becomes the typed character.
    ''' </summary>
    Private Sub L_EditBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim KeyAscii As Integer = Asc(e.KeyChar)

        If KeyAscii = 8 Then Exit Sub

        Select Case L_ColIdx
            Case 0 : AllowedKeys("NAME", KeyAscii)
            Case 1 : AllowedKeys("DESC", KeyAscii)
        End Select
        e.KeyChar = Chr(KeyAscii)

        Exit Sub
    End Sub
#End Region

#Region "List of species in THIS reaction on the RHS..."
    Private Sub grdReac2_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac2.CellContentClick
    End Sub

    Private Sub grdReac2_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac2.CellEnter
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex
    End Sub

    ''' <summary>
    ''' A click in the auxiliary column (2) opens the variable selector at once; the other columns
    ''' only record the position.
    ''' </summary>
    Private Sub grdReac2_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac2.CellClick
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex

        Select Case L_ColIdx2
            Case 0
            Case 1
            Case 2
                Call DefAuxName()
        End Select

    End Sub

    ''' <summary>
    ''' Detaches all three key handlers so an editing control reused for the next cell does not pile
    ''' up duplicate handlers.
    ''' </summary>
    Private Sub grdReac2_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReac2.CellLeave
        If L_EditBox2 IsNot Nothing Then
            RemoveHandler L_EditBox2.KeyDown, AddressOf L_EditBox2_KeyDown
            RemoveHandler L_EditBox2.KeyPress, AddressOf L_EditBox2_KeyPress
            RemoveHandler L_EditBox2.KeyUp, AddressOf L_EditBox2_KeyUp
        End If
    End Sub

    Private Sub grdReac2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReac2.KeyDown
        Dim ch As String

        ' For letter keys ChrW(KeyCode) is the upper-case letter, so typing any letter in the last
        ' (auxiliary) column opens the selector instead of editing. Other keys move between cells.
        ch = ChrW(e.KeyCode)
        If ch Like "[A-Z]" AndAlso L_ColIdx2 = grdReac2.Columns.Count - 1 Then
            Call DefAuxName()
        Else
            Grid_KeyDownInside(grdReac2, 1, e, L_ColIdx2)
        End If

    End Sub

    Private Sub grdReac2_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdReac2.EditingControlShowing
        ' Only the coefficient column (1) is typed into; columns 0 and 2 are read-only, so they
        ' get no handlers.
        Select Case L_ColIdx2
            Case 0 : Exit Sub
            Case 1
            Case 2 : Exit Sub
        End Select

        L_EditBox2 = CType(e.Control, TextBox)

        If L_EditBox2 IsNot Nothing Then
            AddHandler L_EditBox2.KeyDown, AddressOf L_EditBox2_KeyDown
            AddHandler L_EditBox2.KeyPress, AddressOf L_EditBox2_KeyPress
            AddHandler L_EditBox2.KeyUp, AddressOf L_EditBox2_KeyUp
        End If
    End Sub

    Private Sub L_EditBox2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Snapshot before the key; KeyPress overwrites it with the trimmed text for keys other
        ' than backspace.
        L_KeyDownTxt = grdReac2.CurrentCell.EditedFormattedValue.ToString
    End Sub

    ''' <summary>
    ''' Keys in columns 0 and 2 are swallowed by setting the code to 0. Column 1 keeps only what the
    ''' "V" rule of AllowedKeys allows, and backspace always passes.
    ''' </summary>
    Private Sub L_EditBox2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim KeyAscii As Integer = Asc(e.KeyChar)

        If KeyAscii = 8 Then Exit Sub

        L_KeyDownTxt = grdReac2.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case L_ColIdx2
            Case 0 : KeyAscii = 0
            Case 1 : AllowedKeys("V", KeyAscii)
            Case 2 : KeyAscii = 0
        End Select
        e.KeyChar = Chr(KeyAscii)
    End Sub

    ''' <summary>
    ''' Checks the whole text after each keystroke with IsValueTextOK. Invalid text beeps and is
    ''' replaced by the text before the key, with the caret at its end. The accepted text then goes
    ''' to L_Reac2 and, through Val, into BDT; for example Val(" 2.5") stores 2.5 and an empty cell
    ''' stores 0.
    ''' </summary>
    Private Sub L_EditBox2_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        L_KeyUpTxt = grdReac2.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case grdReac2.CurrentCell.ColumnIndex
            Case 0
            Case 1
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdReac2.CurrentCell.Value = L_KeyDownTxt
                    grdReac2.RefreshEdit()
                    L_EditBox2.SelectionLength = 0
                    L_EditBox2.SelectionStart = L_KeyDownTxt.Length
                    L_KeyUpTxt = L_KeyDownTxt
                End If

                L_Reac2(L_RowIdx2, 1) = L_KeyUpTxt
                ' BDT arrays are 1-based, so grid row r is component r + 1 of the selected
                ' reaction L_ReacPos.
                M02_Declar.BDT.Reac.SC(L_ReacPos, L_RowIdx2 + 1) = Val(L_Reac2(L_RowIdx2, 1))
            Case 2
        End Select

    End Sub
#End Region

#Region "List of species in the general reaction on the RHS..."

    'The "H" value in the same reaction...:
    Private Sub txtRHeatVal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRHeatVal.TextChanged
        'NOTHING HERE.
    End Sub

    ''' <summary>
    ''' Snapshot of the heat text before the key, used by Text_KeyUp and as the fallback value.
    ''' </summary>
    Private Sub txtRHeatVal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRHeatVal.KeyDown
        L_KeyDownTxt = (txtRHeatVal.Text & "").Trim
    End Sub

    Private Sub txtRHeatVal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRHeatVal.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)

        AllowedKeys("V", KeyAscii)
        e.KeyChar = Chr(KeyAscii)

        Exit Sub
    End Sub

    ''' <summary>
    ''' L_KeyUpTxt is read before Text_KeyUp runs; when KeyValue is 0 the text from before the key
    ''' is used instead. Val then stores the result as the selected reaction's heat, so a blank box
    ''' stores 0.
    ''' </summary>
    Private Sub txtRHeatVal_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRHeatVal.KeyUp
        L_KeyUpTxt = (txtRHeatVal.Text & "").Trim

        Call Text_KeyUp(txtRHeatVal, L_KeyDownTxt, e.KeyCode)
        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt    'PATCH.

        M02_Declar.BDT.Reac.Heat(L_ReacPos) = Val(L_KeyUpTxt)

        Exit Sub
    End Sub
#End Region

#Region "Deletes or adds reactions..."
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Adds a reaction with a free ID and no coefficients as the last row.
        If IsLimitReached("R") Then Exit Sub
        Dim TheName As String = ""
        ' Grid edits are written into L_Reac and BDT before the arrays are regrown; otherwise the
        ' rebuild from BDT would drop unsaved text.
        Call AcceptReactions()
        EnhanceVarCount("R")
        Call M03_Declar2.UpdateArrays()
        ' The new last entry gets a free reaction name and an empty description; L_Reac and the
        ' grid are then rebuilt from BDT.
        FreeName("R", TheName)
        PutName("R", TheName)
        M02_Declar.BDT.Reac.Desc(M02_Declar.BDT.Reac.n) = ""
        Call ReacArray()
        Call FillRows()
        ' The new reaction's flag starts False, since ReDim Preserve fills new Boolean slots with
        ' False, so Calc is offered and Undo is not.
        ReDim Preserve L_RUndo(M02_Declar.BDT.Reac.n - 1)
        L_RowIdx = M02_Declar.BDT.Reac.n - 1
        L_ColIdx = 0
        grdReac.CurrentCell = grdReac.Rows(L_RowIdx).Cells(L_ColIdx)
        Call RefillGrid2()
        Call ResizeDBGridCols()
        cmdCalc.Enabled = L_Calc
        cmdUndo.Enabled = False
        grdReac.Focus()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim ID As String
        Dim Mess, WhereUsed As String

        If L_RowIdx < 0 Then Exit Sub
        If grdReac.Rows.Count = 0 Then Exit Sub

        ' The ID is read before AcceptReactions, and the row is located again by ID in L_Reac so
        ' the index matches the array and not just the grid.
        ID = grdReac.Rows(grdReac.CurrentCell.RowIndex).Cells(0).FormattedValue.ToString
        AcceptReactions()
        L_RowIdx = GetArrayIdx(0, ID, L_Reac)

        Mess = ""
        WhereUsed = ""
        ' A reaction still referenced elsewhere is not deleted. The in-use message is shown only
        ' when Mess comes back empty.
        If Not IsAccessoryFree("R", L_RowIdx + 1, L_Reac, Mess, WhereUsed) Then
            If Mess = "" Then
                Call VariableInUse("R", L_Reac(L_RowIdx, 0), WhereUsed)
            End If
            Exit Sub
        End If

        'If there is not an error, the item is deleted:
        Call DelItemsVect(L_RUndo, L_RowIdx)

        Call DelRowsArray2D(L_Reac, L_RowIdx)

        Call DelAccessory("R", L_RowIdx + 1)

        'Finally DELETES it:
        grdReac.Rows.RemoveAt(L_RowIdx)

        'Resize the grid of variables.
        Call ResizeDBGridCols()

        'Updates the current row index:
        If L_RowIdx > grdReac.Rows.Count - 1 Then L_RowIdx = grdReac.Rows.Count - 1
        If L_RowIdx < 0 Then
            ' With no reactions left, position 0 makes FillGrid2 show an empty right grid and
            ' clear the heat fields.
            L_ReacPos = 0
            Call FillGrid2(L_ReacPos, "")
        Else
            'Now move the focus to the last item in the grid:
            L_ColIdx = 0 'Column in grid
            grdReac.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
            grdReac.CurrentCell = grdReac.Rows(L_RowIdx).Cells(L_ColIdx)

            'Fill the second grid of reactions:
            Call RefillGrid2()

            grdReac.Focus()

            If L_RowIdx > -1 Then
                cmdCalc.Enabled = Not L_RUndo(L_RowIdx)
                cmdUndo.Enabled = L_RUndo(L_RowIdx)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Shows where the selected reaction is used, found by its 1-based position; with no reactions
    ''' it only beeps.
    ''' </summary>
    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click
        Dim aRP As Integer

        If M02_Declar.BDT.Reac.n = 0 Then
            ErrBeep()
            Exit Sub
        Else
            aRP = L_ReacPos
            Call WhereVarUsed("R", aRP)
        End If

    End Sub

#Region "Specifies heat of reaction in terms of an auxiliary variable..."

    ''' <summary>
    ''' Opens the selector with the current heat auxiliary preselected. A confirmed empty choice
    ''' stores 0 in HeatA; any other choice stores the variable's position from GetVarPos.
    ''' </summary>
    Private Sub cmdRHeat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRHeat.Click
        'UP-TO-DATED 20030417
        Dim ODialog As frmSelec

        Dim fReturn As DialogResult

        SEL.DstTP = "V*"
        SEL.SelID = lblRHeatAux.Text
        ODialog = New frmSelec
        fReturn = ODialog.ShowDialog()
        If fReturn <> Windows.Forms.DialogResult.OK Then Exit Sub

        lblRHeatAux.Text = SEL.SelID

        If SEL.SelID = "" Then
            M02_Declar.BDT.Reac.HeatA(L_ReacPos) = 0
            Exit Sub
        End If

        M02_Declar.BDT.Reac.HeatA(L_ReacPos) = GetVarPos("V", lblRHeatAux.Text, "")

    End Sub

#End Region

#Region "Puts the global 'BDT' object variable in memory in the Coefficients toKG units..."

    ''' <summary>
    ''' Converts the selected reaction's coefficients by multiplying each by its component's
    ''' molecular weight. Example: -2 with MW 18 becomes -36. The grid is refilled and the buttons
    ''' flipped, so a reaction cannot be converted twice in a row.
    ''' </summary>
    Private Sub cmdCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalc.Click
        Dim j As Integer
        If grdReac.Rows.Count = 0 Then Exit Sub

        For j = 1 To M02_Declar.BDT.C.n
            M02_Declar.BDT.Reac.SC(L_ReacPos, j) = M02_Declar.BDT.Reac.SC(L_ReacPos, j) * M02_Declar.BDT.C.MW(j)
        Next j

        'Redefines the reaction composition:
        FillGrid2(L_ReacPos, L_RName)
        Call ResizeDBGridCols2()    'Resize columns of grdReac2.

        cmdCalc.Enabled = False
        cmdUndo.Enabled = True
        ' The undo flag is stored at L_ReacPos - 1, turning the 1-based BDT position into the
        ' 0-based array index.
        If L_ReacPos > 0 Then L_RUndo(L_ReacPos - 1) = cmdUndo.Enabled
    End Sub

    ''' <summary>
    ''' Reverses cmdCalc by dividing each coefficient by its molecular weight, e.g. -36 / 18 back to
    ''' -2. It relies on every MW being non-zero.
    ''' </summary>
    Private Sub cmdUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUndo.Click
        Dim j As Integer

        If grdReac.Rows.Count = 0 Then Exit Sub
        For j = 1 To M02_Declar.BDT.C.n
            M02_Declar.BDT.Reac.SC(L_ReacPos, j) = M02_Declar.BDT.Reac.SC(L_ReacPos, j) / M02_Declar.BDT.C.MW(j)
        Next j

        'Redefines the reaction composition:
        FillGrid2(L_ReacPos, L_RName)
        Call ResizeDBGridCols2()    'Resize columns of grdReac2.

        cmdCalc.Enabled = True
        cmdUndo.Enabled = False
        If L_ReacPos > 0 Then L_RUndo(L_ReacPos - 1) = cmdUndo.Enabled
    End Sub
#End Region

    ''' <summary>
    ''' Sends two sheets to Excel. The first lists the reactions with their usage, from
    ''' GetUsedArray. The second is a full table of ID, description, a (coefficient, auxiliary)
    ''' column pair per component and a final (heat, auxiliary) pair.
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExcel.Click
        Dim x As Integer, y As Integer
        Dim STitles() As String, SFormat() As String
        Dim NSheets(1) As String, STask(1) As String
        Dim FArray(1)(,) As String, Hdr(1)() As String, SFormats(1)() As String

        '********************************************************
        If M02_Declar.BDT.Reac.n = 0 Then
            ErrBeep()
            Exit Sub
        End If

        FArray(0) = Nothing
        FArray(1) = Nothing

        NSheets(0) = Msg(874) & " - " & Msg(2277)
        STask(0) = "Use"

        '=======================================================
        'Compose REACTIONS sheet:
        ReDim STitles(5)
        ReDim SFormat(UBound(STitles))
        For x = 1 To UBound(SFormat)
            SFormat(x) = "@"
        Next

        STitles(1) = grdReac.Columns(0).HeaderText
        STitles(2) = grdReac.Columns(1).HeaderText
        STitles(3) = Msg(2277)
        STitles(4) = Msg(781)
        STitles(5) = Msg(1141)
        Hdr(0) = STitles
        SFormats(0) = SFormat
        FArray(0) = GetUsedArray("R", L_Reac)

        '========================================================
        NSheets(1) = lblTitle0.Text
        STask(1) = Msg(874, 0)

        'Composes the table for working in Excel:
        ReDim STitles(2 + (M02_Declar.BDT.C.n + 1) * 2)
        ReDim SFormat(2 + (M02_Declar.BDT.C.n + 1) * 2)
        ' Component x puts its coefficient in column 2x and its auxiliary in 2x + 1; the heat pair
        ' follows the last component. Example with 3 components: coefficients in 2, 4 and 6,
        ' auxiliaries in 3, 5 and 7, heat in 8 and its auxiliary in 9.
        Dim arrOUTPUT(0 To M02_Declar.BDT.Reac.n - 1, 0 To (M02_Declar.BDT.C.n + 1) * 2 + 1) As String
        STitles(1) = grdReac.Columns(0).HeaderText
        SFormat(1) = "@"
        STitles(2) = grdReac.Columns(1).HeaderText
        SFormat(2) = "@"

        ' Even title slots from 4 up label the auxiliary columns as 1-…, 2-… and so on, since x /
        ' 2 - 1 runs 1, 2, 3…; odd slots get the component IDs and the heat title.
        For x = 4 To UBound(SFormat) Step 2
            STitles(x) = Trim(Str(x / 2 - 1)) & "-" & Msg(833)
            SFormat(x) = "@"
        Next
        For x = 1 To M02_Declar.BDT.C.n
            STitles(1 + 2 * x) = Trim(Str(x)) & "-" & M02_Declar.BDT.C.ID(x)
            SFormat(x) = ""
        Next
        STitles(1 + (M02_Declar.BDT.C.n + 1) * 2) = Trim(Str(M02_Declar.BDT.C.n + 1)) & "-" & Msg(923) & " " & GetTaskUnit("RH")
        SFormat(1 + (M02_Declar.BDT.C.n + 1) * 2) = ""

        For y = 1 To M02_Declar.BDT.Reac.n
            arrOUTPUT(y - 1, 0) = M02_Declar.BDT.Reac.ID(y)
            arrOUTPUT(y - 1, 1) = M02_Declar.BDT.Reac.Desc(y)
            For x = 1 To M02_Declar.BDT.C.n
                ' Zero coefficients are left blank; Str adds a leading space to non-negative
                ' numbers.
                If IsNonZero(M02_Declar.BDT.Reac.SC(y, x)) Then
                    arrOUTPUT(y - 1, 2 * x + 0) = Str(M02_Declar.BDT.Reac.SC(y, x))
                End If
                arrOUTPUT(y - 1, 2 * x + 1) = M02_Declar.BDT.A.ID(M02_Declar.BDT.Reac.SCA(y, x))
            Next x
            arrOUTPUT(y - 1, (M02_Declar.BDT.C.n + 1) * 2 + 0) = Str(M02_Declar.BDT.Reac.Heat(y))
            arrOUTPUT(y - 1, (M02_Declar.BDT.C.n + 1) * 2 + 1) = M02_Declar.BDT.A.ID(M02_Declar.BDT.Reac.HeatA(y))
        Next
        Hdr(1) = STitles
        SFormats(1) = SFormat
        FArray(1) = GetReacArray(UBound(SFormat), arrOUTPUT)

        'Goes to Excel:
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, NSheets, STask, Hdr, SFormats, FArray, 7)

    End Sub

    ''' <summary>
    ''' Saves grid edits, validates the grid and checks every reaction in turn. At the first
    ''' reaction that fails, it shows why, selects that row and keeps the form open. Only when all
    ''' reactions pass does it record whether the task changed and close with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim i As Integer, j As Integer
        Dim MsgBoxTitle As String
        Dim ErrMsg As String
        Dim UBnd As Integer
        Dim [StoP] As Double, StoS As Double
        Dim StoP2 As Double, StoE2 As Double
        Dim Cof As Double
        Dim fTest As Boolean
        Dim ModM As String, Tst As Double
        Dim EachDtbNameOK As Boolean
        Dim naerr As Integer

        Call AcceptReactions()
        ' A failed check stops only when reactions exist; an empty list fails IsGridAccepted but
        ' may still be accepted.
        If Me.IsGridAccepted(True) = False Then
            If M02_Declar.BDT.Reac.n > 0 Then
                'Critical errors....
                Exit Sub
            End If
        End If

        'Make BE (C, P, E Balances) tests:
        UBnd = M02_Declar.BDT.Reac.n

        For i = 1 To UBnd
            ' Reactions are matched to grid rows by ID; one absent from L_Reac is skipped.
            L_RowIdx = GetArrayIdx(0, M02_Declar.BDT.Reac.ID(i), L_Reac)

            'Jump those without an Equation...
            If L_RowIdx < 0 Then Continue For

            'Which is the sum of the absolute value of the coefficients, regardless the sign:
            StoS = 0.0#

            naerr = 0
            EachDtbNameOK = IsEachDtbNameOK(naerr)

            Cof = 0 : [StoP] = 0 : StoP2 = 0 : StoE2 = 0
            ' StoS sums absolute coefficients, StoP sums signed ones, StoP2 collects the positive
            ' ones (products) and StoE2 the negative ones (reactants). In mole basis each
            ' coefficient is first multiplied by its MW, so the sum is a mass balance.
            For j = 1 To M02_Declar.BDT.C.n
                Cof = M40_FCH.GetRCoef(i, j, True)

                StoS = StoS + Math.Abs(Cof)

                If M02_Declar.BDT.BalBas = 0 Then
                    'WORKING IN MASS BASIS:
                    Cof = Cof
                ElseIf M02_Declar.BDT.BalBas = 1 And EachDtbNameOK Then
                    'WORKING IN MOLE BASIS:
                    Cof = Cof * M02_Declar.BDT.C.MW(j)
                End If

                [StoP] = [StoP] + Cof
                If IsGTZero(Cof) Then StoP2 = StoP2 + Cof
                If IsLTZero(Cof) Then StoE2 = StoE2 + Cof
            Next j

            ErrMsg = ""
            ' A reaction with no positive or no negative term fails at once as empty, only
            ' reactants or only products.
            fTest = IsEQZero(StoP2) Or IsEQZero(StoE2)

            If fTest Then
                If IsEQZero(StoP2) And IsEQZero(StoE2) Then
                    ErrMsg = Msg(2291) 'The reaction is empty.
                ElseIf IsEQZero(StoP2) Then
                    ErrMsg = Msg(2289) 'Only reactants.
                Else
                    ErrMsg = Msg(2290) 'Only products.
                End If
            End If

            'But to also test if the sum of the coefficient values times molecular weights is zero; 
            'only applies when working in Mass Basis:
            If ErrMsg = "" Then
                ' Percent imbalance: |sum| over the total absolute mass, times 200. Example:
                ' coefficients -1 and +1.001 give 0.001 / 2.001 * 200 ≈ 0.1, above the 0.01 limit;
                ' -1, -2 and +3 give 0 and pass.
                Tst = Math.Abs([StoP]) / (StoP2 + Math.Abs(StoE2)) * 200
                If Math.Abs(Tst) > 0.01 Then
                    If EachDtbNameOK Then
                        ErrMsg = Msg(2288)
                    Else
                        ErrMsg = ReplaceCode(Msg(2081), "&", "")
                    End If
                    ErrMsg = ErrMsg & " = " & Round4([StoP])
                    ErrMsg = ErrMsg & " (" & Round4(Tst) & " % )"
                End If
            End If

            ' The imbalance counts as an error only in mass basis, or in mole basis when the
            ' database names are OK; any other basis is checked only for empty or one-sided
            ' reactions.
            If M02_Declar.BDT.BalBas = 0 Then
                'WORKING IN MASS BASIS:
                fTest = fTest Or Math.Abs(Tst) > 0.01
            ElseIf M02_Declar.BDT.BalBas = 1 And EachDtbNameOK Then
                'WORKING IN MOLE BASIS:
                fTest = fTest Or Math.Abs(Tst) > 0.01
            Else 'Fraction
                'No valoration done for Fraction:
                fTest = fTest
            End If

            'Reports the error:
            If fTest Then
                L_ColIdx = 0 'Column in grid

                'Message title and text:
                MsgBoxTitle = Msg(105) & " " & M02_Declar.BDT.Reac.ID(i) & ":"
                ModM = Msg(138) & ": " & vbNewLine

                ModM = ModM & ErrMsg & vbNewLine
                ModM = ModM & vbNewLine & Msg(1507)

                ErrBeep()

                MsgBox(ModM, MsgBoxStyle.Critical, MsgBoxTitle)

                'Error message position:
                grdReac.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
                grdReac.FirstDisplayedCell = grdReac.CurrentCell

                Exit Sub
            End If
        Next i

        'Writes on main memory global variable ‘BDT’ the reaction(s)...:
        M02_Declar.TSK.TaskChanged = IsBDTChanged(BDT_Old)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Commits the cell being edited, beeping if the grid does not validate, records whether
    ''' anything changed and closes with Cancel. FormClosing then asks about and discards the
    ''' changes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If IsGridAccepted(False) = False Then ErrBeep()
        M02_Declar.TSK.TaskChanged = IsBDTChanged(BDT_Old)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

#Region "Finds the desired given variable and visualizes it in the grid, if it exists..."

    ''' <summary>
    ''' Opens the selector starting at the current reaction's ID and selects the ID cell of the
    ''' chosen reaction; a cancelled or unknown choice leaves the selection as it was.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim VarID As String

        If L_RowIdx < 0 Then
            ErrBeep()
            Exit Sub
        End If

        'Update the reaction array for temporary control:
        Call AcceptReactions()

        VarID = FindItem(L_Reac(L_RowIdx, 0))
        If VarID = "" Then Exit Sub

        L_RowIdx = GetArrayIdx(0, VarID, L_Reac)
        If L_RowIdx < 0 Then Exit Sub

        grdReac.Rows(L_RowIdx).Cells(0).Selected = True
    End Sub

#End Region

#Region "Calls the HELP file..."
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' Shows the help page keyed by the form's Tag, which must not be Nothing.
        Call M10_Desc.ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
#End Region

#Region "Finds the definition of all the ‘Msg’s displayed ON SCREEN..."
    ''' <summary>
    ''' Sets the caption, labels, button texts and tooltips from the message table. lblTitle1 and
    ''' lblTitle3 also keep their base text in Tag, without the colon for lblTitle3, so FillGrid2
    ''' can prefix a reaction name without piling up earlier prefixes.
    ''' </summary>
    Sub DescForm()

        'NEEDS: M10_Desc.
        'Define the title of the dialog:
        L_Title = Msg(2195)     'List of reactions
        Me.Text = GetTaskCapt(False, True) & " [" & L_Title & "]"

        'Define the name of the labels in the form:
        lblTitle0.Text = Msg(140)       'List of reactions
        lblTitle1.Text = Msg(138) & " [" & BaseUnit("M") & "]"        'Composition of the selected reaction
        lblTitle2.Text = "(" & Msg(143) & ")"                         'Stoichiometric coefficient
        lblTitle3.Text = Msg(137) & " " & GetTaskUnit("RH")           'Heat value of the reaction
        lblTitle4.Text = "(" & Msg(144) & ")"                         'Heat value

        lblTitle1.Tag = lblTitle1.Text
        lblTitle3.Tag = lblTitle3.Text.Replace(":", "")

        lblValue.Text = Msg(724)
        lblRHeat.Text = Msg(833) 'Auxiliary
        Call SetTooltipText(cmdRHeat, Msg(833))

        ' Conversion button texts are set only when conversion is possible; the buttons are hidden
        ' otherwise.
        If L_Calc Then
            cmdCalc.Text = Msg(2196) & " [" & MoleUnits(1) & "] --> [" & MassUnits(1) & "]" 'Compute coefficients moles to w/ MW
            Call SetTooltipText(cmdCalc, Msg(1856))
            cmdUndo.Text = Msg(1719) & " [" & MassUnits(1) & "]" 'Compute coefficients w/ MW to moles
            Call SetTooltipText(cmdUndo, Msg(1856))
        End If

        lblOK.Text = Msg(616).Replace("&", "")         'Accept
        lblCancel.Text = Msg(619).Replace("&", "")     'Cancel

        lblFind.Text = "Find"                                   'Find
        lblExcel.Text = Msg(2004).Replace("&", "")           'Excel
        lblHelp.Text = Msg(643).Replace("&", "")         'Help

        cmdOK.ToolTipText = Msg(22)         'OK button description
        cmdCancel.ToolTipText = Msg(23)     'Cancel/Exit button description
        cmdFind.ToolTipText = "Find item"                'Find item
        cmdExcel.ToolTipText = Msg(1464)    'Send to Excel
        cmdHelp.ToolTipText = Msg(962)       'Help for this window

        cmdAdd.Text = ""
        cmdDelete.Text = ""
        cmdInfo.Text = "?"
        Call SetTooltipText(cmdAdd, Msg(418))
        Call SetTooltipText(cmdDelete, Msg(419))
        Call SetTooltipText(cmdInfo, Msg(2277))

        Call SetHelpID(Me, 26)

        Exit Sub
    End Sub
#End Region

#Region "DATA GRID VIEW..."

    ''' <summary>
    ''' Rebuilds L_Reac from BDT. With no reactions it keeps one blank row, which FillRows and
    ''' AcceptReactions read as "empty" through the blank first ID.
    ''' </summary>
    Private Sub ReacArray()
        Dim i As Integer

        'Are dimensions the same??...:
        ReDim L_Reac(0, 1)
        If M02_Declar.BDT.Reac.n > 0 Then ReDim L_Reac(M02_Declar.BDT.Reac.n - 1, 1)

        For i = 1 To M02_Declar.BDT.Reac.n
            L_Reac(i - 1, 0) = M02_Declar.BDT.Reac.ID(i)
            L_Reac(i - 1, 1) = M02_Declar.BDT.Reac.Desc(i)
        Next i
    End Sub

    ''' <summary>
    ''' Rebuilds L_Reac2 for reaction ReacPos and loads its heat fields. Both are first cleared, and
    ''' it stops there for position 0, a single-component mixture or a blank name. The right grid
    ''' then has no rows and ResizeDBGridCols2 hides the heat controls.
    ''' </summary>
    Private Sub ReacArray2(ByVal ReacPos As Integer, ByVal strRName As String)
        Dim i As Integer

        ReDim L_Reac2(0, 3)

        'start cleared:
        txtRHeatVal.Text = ""
        lblRHeatAux.Text = ""

        If ReacPos = 0 Then Exit Sub

        'Just in case there is only one component in the mixture:
        If M02_Declar.BDT.C.n = 1 Then Exit Sub

        strRName = Trim(strRName)
        If strRName = "" Then Exit Sub

        'Are dimensions the same??...:
        ReDim L_Reac2(M02_Declar.BDT.C.n - 1, 2)

        L_Reac2(0, 0) = (L_Reac2(0, 0) & "").Trim
        For i = 1 To M02_Declar.BDT.C.n
            L_Reac2(i - 1, 0) = M02_Declar.BDT.C.ID(i)
            ' Coefficients are shown as Str text, e.g. " 2" for 2 and "-1.5" for -1.5; the KeyUp
            ' handler later turns the edited text back into a number with Val.
            L_Reac2(i - 1, 1) = Str(M02_Declar.BDT.Reac.SC(ReacPos, i))
            L_Reac2(i - 1, 2) = M02_Declar.BDT.A.ID(M02_Declar.BDT.Reac.SCA(ReacPos, i))
        Next i

        'The global heat value:
        txtRHeatVal.Text = Str(M02_Declar.BDT.Reac.Heat(ReacPos))
        lblRHeatAux.Text = M02_Declar.BDT.A.ID(M02_Declar.BDT.Reac.HeatA(ReacPos))
    End Sub

    ''' <summary>
    ''' Builds the reaction list once. CreateColumns adds columns without clearing them, so a second
    ''' call would duplicate them.
    ''' </summary>
    Sub FillGrid()
        Call ReacArray()
        Call CreateColumns()          'Create columns on grid reac
        Call FillRows()                   'Fill rows on grid reac

        If grdReac.Rows.Count = 0 Then Exit Sub
        grdReac.Rows(0).Cells(0).Selected = True

    End Sub

    ''' <summary>
    ''' Rebuilds the right grid from scratch on each call, then resets the two titles from their
    ''' Tags and prefixes them with the reaction name. Example: "R1" gives "R1: " followed by the
    ''' base text; an empty name leaves the base text.
    ''' </summary>
    Sub FillGrid2(ByVal ReacPos As Integer, ByVal RName As String)
        Call ReacArray2(ReacPos, RName)
        Call CreateColumns2()          'Create columns on grid reac2
        Call FillRows2()                   'Fill rows on grid reac2

        If grdReac2.Rows.Count = 0 Then Exit Sub
        grdReac2.Rows(0).Cells(0).Selected = True

        lblTitle1.Text = lblTitle1.Tag.ToString
        lblTitle3.Text = lblTitle3.Tag.ToString
        If RName = "" Then Exit Sub

        lblTitle1.Text = RName & ": " & lblTitle1.Tag.ToString
        lblTitle3.Text = RName & ": " & lblTitle3.Tag.ToString

    End Sub

    'Fill the second grid of reactions:
    Sub RefillGrid2()        'NEEDS: L_ReacPos, M02_Declar.BDT.Reac.SC, M02_Declar.BDT.C.n
        L_ReacPos = GetVarPos("R", L_Reac(L_RowIdx, 0))
        L_RName = L_Reac(L_RowIdx, 0)

        'Fill the second grid of reactions:
        Call FillGrid2(L_ReacPos, L_RName)

        'Resize columns of grdReac2.
        Call ResizeDBGridCols2()
    End Sub

    ''' <summary>
    ''' Leaves 16 pixels out of the width and splits the rest 30% ID, 70% description.
    ''' </summary>
    Public Sub ResizeDBGridCols()
        Dim WidthTot As Integer
        With grdReac
            If .Columns.Count = 0 Then Exit Sub

            WidthTot = .Width - 16
            .RowHeadersVisible = False
            .Columns(0).Width = 0.3 * WidthTot
            .Columns(1).Width = 0.7 * WidthTot
        End With
    End Sub

    ''' <summary>
    ''' Splits grdReac2's width 35/25/40, and shows the heat controls only when the grid has rows.
    ''' It sizes the grid to fit its rows but keeps nrows row heights of grdReac's height free below
    ''' it (7 when conversion buttons exist, else 5). Example: grdReac height 400, row height 22,
    ''' nrows 7 cap the height at 246.
    ''' </summary>
    Public Sub ResizeDBGridCols2()
        Dim WidthTot As Integer, nrows As Integer

        With grdReac2
            If .Columns.Count = 0 Then Exit Sub

            WidthTot = .Width - 16
            .RowHeadersVisible = False
            .Columns(0).Width = 0.35 * WidthTot
            .Columns(1).Width = 0.25 * WidthTot
            .Columns(2).Width = 0.4 * WidthTot
            .Columns(2).Visible = True
        End With

        '*************************************************************
        lblTitle1.Left = grdReac2.Left
        lblTitle2.Left = grdReac2.Left
        lblTitle3.Left = grdReac2.Left
        lblTitle4.Left = grdReac2.Left
        lblTitle3.Visible = (grdReac2.Rows.Count > 0)
        lblTitle4.Visible = (grdReac2.Rows.Count > 0)
        lblValue.Visible = (grdReac2.Rows.Count > 0)
        lblRHeat.Visible = (grdReac2.Rows.Count > 0)
        txtRHeatVal.Visible = (grdReac2.Rows.Count > 0)
        lblRHeatAux.Visible = (grdReac2.Rows.Count > 0)
        cmdRHeat.Visible = (grdReac2.Rows.Count > 0)

        If grdReac2.Rows.Count = 0 Then Exit Sub

        'Determines the available space for the GRDSPECIES grid:
        nrows = 5
        If L_Calc Then nrows = 7

        grdReac2.Height = GetGridHeight(grdReac2, GetMaxInt({grdReac.Rows.Count - nrows, grdReac2.Rows.Count}))

        If grdReac2.Height > (grdReac.Height - nrows * grdReac2.Rows(0).Height) Then
            grdReac2.Height = (grdReac.Height - nrows * grdReac2.Rows(0).Height)
        End If

        ' The heat block is stacked in row-height steps under the grid, starting (nrows - 4) rows
        ' down; the value box and its auxiliary sit three rows below the heat title.
        lblTitle3.Top = grdReac2.Top + grdReac2.Height + grdReac2.Rows(0).Height * (nrows - 4)
        lblTitle4.Top = lblTitle3.Top + grdReac2.Rows(0).Height
        lblRHeat.Top = lblTitle4.Top + grdReac2.Rows(0).Height
        lblValue.Top = lblRHeat.Top
        txtRHeatVal.Top = lblTitle3.Top + 3 * grdReac2.Rows(0).Height
        lblRHeatAux.Top = txtRHeatVal.Top
        cmdRHeat.Top = txtRHeatVal.Top
    End Sub

    Public Sub CreateColumns()
        With grdReac
            'Name
            .Columns.Add(GetTextColumn("ID", Msg(781), "Must be unique"))
            'Description
            .Columns.Add(GetTextColumn("Desc", Msg(124), "Any description text"))
            'One can only select one variable at a time
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' Clears columns and rows before adding the ID, coefficient and selector-button columns; only
    ''' the coefficient column can be typed into.
    ''' </summary>
    Public Sub CreateColumns2()

        With grdReac2

            'initialize
            .Columns.Clear() : .Rows.Clear()

            'Name:
            .Columns.Add(GetTextColumn("ID", Msg(445), ""))
            'X:
            .Columns.Add(GetTextColumn("X", Msg(2196), Msg(143)))
            'Button for selecting the auxiliary variable:
            .Columns.Add(GetButtonColumn("V", Msg(833), Msg(1740)))
            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = False
            .Columns(2).ReadOnly = True

            'One can only select one variable at a time
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' Clears the grid and stops at a blank first ID, which marks an empty list; otherwise adds one
    ''' row per L_Reac row.
    ''' </summary>
    Public Sub FillRows()
        If IsArrayOK(L_Reac) = False Then Exit Sub

        With grdReac
            .Rows.Clear()
            If (L_Reac(0, 0) & "").Trim = "" Then Exit Sub
            For i As Integer = 0 To L_Reac.GetUpperBound(0)
                Dim row = .Rows.Add
                With .Rows(row)
                    .Cells(0).Value = L_Reac(i, 0)
                    .Cells(1).Value = L_Reac(i, 1)
                End With
            Next
            .ScrollBars = ScrollBars.Vertical
        End With
    End Sub

    ''' <summary>
    ''' Same scheme as FillRows for the component rows; the ID cell takes the form colour and the
    ''' auxiliary cell the light blue-green colour.
    ''' </summary>
    Sub FillRows2()
        If IsArrayOK(L_Reac2) = False Then Exit Sub

        With grdReac2
            .Rows.Clear()

            If (L_Reac2(0, 0) & "").Trim = "" Then Exit Sub
            For i As Integer = 0 To L_Reac2.GetUpperBound(0)
                Dim row = .Rows.Add
                With .Rows(row)
                    .Cells(0).Value = L_Reac2(i, 0)
                    .Cells(1).Value = L_Reac2(i, 1) & ""
                    .Cells(2).Value = L_Reac2(i, 2) & ""

                    'blank cell
                    .Cells(0).Style.BackColor = Me.BackColor

                    'light blue cell
                    .Cells(2).Style.BackColor = System.Drawing.ColorTranslator.FromOle(L_LightBlueGreen)
                End With
            Next
            .ScrollBars = ScrollBars.Vertical
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Returns a transposed copy in which element (row, column) of Arr2D lands at (column, row);
    ''' with intColCount below 1 it returns Nothing.
    ''' </summary>
    Public Function GetReacArray(ByVal intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
        Dim arrOUTPUT As String(,)
        Dim i As Integer, irow As Integer, idim As Integer

        ReDim arrOUTPUT(0, UBound(Arr2D))
        If intColCount < 1 Then
            Exit Function
        End If

        'Readjust the output array:
        ReDim arrOUTPUT(intColCount - 1, UBound(Arr2D))

        For i = 0 To UBound(Arr2D)
            irow = i
            arrOUTPUT(0, i) = Arr2D(irow, 0)
            arrOUTPUT(1, i) = Arr2D(irow, 1)

            For idim = 0 To UBound(Arr2D, 2)
                arrOUTPUT(idim, irow) = Arr2D(irow, idim)
            Next idim
        Next i

        GetReacArray = arrOUTPUT
    End Function

#Region "Find one variable such that it selects it directly form a list..."
    ''' <summary>
    ''' Saves the shared SEL state and restores it afterwards, so the caller's selection settings
    ''' survive the dialog. It returns the chosen reaction ID, or "" when the user cancels.
    ''' </summary>
    Public Function FindItem(ByVal strVarID As String) As String
        Dim ODialog As frmSelec, fReturn As DialogResult
        Dim s As String = ""

        'Needs: frmSelec.

        'Storage the ‘SEL’ object variable that we call...:
        SEL_Old = CloneObj(SEL)

        'It analyzes which the type of variable is...:
        SEL.DstTP = "R"
        'Condition to begin with:
        SEL.SelID = strVarID

        'Generates a new ‘frmSelect’ window object type:
        ODialog = New frmSelec
        fReturn = ODialog.ShowDialog()
        If fReturn = System.Windows.Forms.DialogResult.OK Then s = SEL.SelID

        'Returns to the ‘SEL’ object variable original condition:
        SEL = CloneObj(SEL_Old)

        'Assigns to ‘FindItem’ the ID of the selected item or NOTHING if the user
        'decides to stop the selection (directly or using the Cancel button):
        FindItem = s
    End Function
#End Region

#Region "Allows one and only one species from each reaction to have its stoichiometric coefficient... of THIS REACTION..."
    ''' <summary>
    ''' Runs only for a valid row in the auxiliary column. It opens the selector with the row's
    ''' current auxiliary and, on OK, stores the choice in L_Reac2, the grid cell and BDT.Reac.SCA
    ''' for that component as the variable position from GetVarPos.
    ''' </summary>
    Sub DefAuxName()
        Dim ODialog As frmSelec
        Dim fReturn As DialogResult

        If L_RowIdx2 < 0 Then Exit Sub
        If L_ColIdx2 <> 2 Then Exit Sub

        'A variable must be selected to give it, by default, a heat value different to zero:
        SEL.DstTP = "V*"
        SEL.SelID = L_Reac2(L_RowIdx2, L_ColIdx2)
        ODialog = New frmSelec
        fReturn = ODialog.ShowDialog()
        If fReturn <> Windows.Forms.DialogResult.OK Then Exit Sub

        L_Reac2(L_RowIdx2, L_ColIdx2) = SEL.SelID
        M02_Declar.BDT.Reac.SCA(L_ReacPos, L_RowIdx2 + 1) = GetVarPos("V", L_Reac2(L_RowIdx2, L_ColIdx2))
        grdReac2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
        grdReac2.Rows(L_RowIdx2).Cells(L_ColIdx2).Value = SEL.SelID

        Exit Sub
    End Sub
#End Region

    ''' <summary>
    ''' Returns False for an empty grid or no current cell. Otherwise it first commits the text
    ''' being edited into the cell's Value, then checks each cell with IsGridCellOK and leaves the
    ''' first failing position in L_RowIdx and L_ColIdx.
    ''' </summary>
    Public Function IsGridAccepted(Optional ShowError As Boolean = True) As Boolean
        Dim RowsCount As Integer, ColsCount As Integer

        With grdReac
            If .Rows.Count = 0 Then
                Return False
            ElseIf IsNothing(.CurrentCell) Then
                Return False
            Else
                If Not IsNothing(.CurrentCell.EditedFormattedValue) Then .CurrentCell.Value = .CurrentCell.EditedFormattedValue
            End If
        End With

        RowsCount = -1

        For Each r As DataGridViewRow In grdReac.Rows
            ColsCount = grdReac.Columns.Count

            RowsCount += 1

            For cIx As Integer = 0 To ColsCount
                If cIx < ColsCount AndAlso Not IsGridCellOK(grdReac, "REAC", lblTitle0.Text, RowsCount, cIx, ShowError, 0) Then
                    L_RowIdx = RowsCount : L_ColIdx = cIx
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Sets the reaction count from L_Reac rather than the grid: a blank first ID means 0, else one
    ''' per L_Reac row, so grid rows beyond that are not read. After regrowing the BDT arrays it
    ''' copies the displayed text, including any edit not yet committed, into L_Reac and then into
    ''' BDT.
    ''' </summary>
    Private Sub AcceptReactions()
        Dim i As Integer, r As DataGridViewRow

        M02_Declar.BDT.Reac.n = 0
        L_Reac(0, 0) = L_Reac(0, 0) & ""
        If L_Reac(0, 0).Trim <> "" Then M02_Declar.BDT.Reac.n = L_Reac.GetUpperBound(0) + 1

        Call M03_Declar2.UpdateArrays()

        'Returns the definition of the reactions from the grid:
        For i = 1 To M02_Declar.BDT.Reac.n
            r = grdReac.Rows(i - 1)
            L_Reac(i - 1, 0) = CStr(r.Cells(0).EditedFormattedValue) & ""
            L_Reac(i - 1, 1) = CStr(r.Cells(1).EditedFormattedValue) & ""
        Next i

        'Writes on main memory global variable ‘BDT’ the result of this window operation:
        For i = 1 To M02_Declar.BDT.Reac.n
            M02_Declar.BDT.Reac.ID(i) = L_Reac(i - 1, 0)
            M02_Declar.BDT.Reac.Desc(i) = L_Reac(i - 1, 1)
        Next i

    End Sub

    ''' <summary>
    ''' Esc acts as Cancel and F1 as Help; the key still goes to the base handler afterwards.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            'ESCAPE:
            Call cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            Call cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
