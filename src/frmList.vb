' Edits one list of variables in a grid: the list's type comes from PAR.VarTP ("S", "T", "P", "X",
' "EPS" or "V"), and its data is copied between the shared BDT record and the working array
' L_Var2D. On load, BDT is snapshotted into BDT_Old. ProvideGridRows then builds L_Var2D together
' with L_FullPos, which maps each row to its 1-based position in the BDT list, and FillGridRows
' puts those rows on screen. Cell edits reach L_Var2D through CellValueChanged, and AcceptGridRows
' writes L_Var2D back into BDT; Add, Delete, Find, Excel, hiding and OK each call AcceptGridRows
' before they act. OK keeps BDT only after IsGridAccepted passes, while every other completed
' close restores BDT from the snapshot.
Namespace Torlafen.Net
''' <summary>
''' Dialog form whose DialogResult tells the caller whether BDT now holds accepted edits (OK) or has
''' been put back to its state on opening.
''' </summary>
Public Class frmList
    '---------------------------------------------------------------------------------------------------------
    'Common form to handle all variables
    '---------------------------------------------------------------------------------------------------------

    Private L_KeyDownTxt As String
    ''' <summary>
    ''' L_KeyDownTxt keeps the cell text from before the latest key, and L_KeyUpTxt keeps the
    ''' trimmed text after it; L_EditBox_KeyUp compares them and restores the KeyDown text when the
    ''' new text is rejected.
    ''' </summary>
    Private L_KeyUpTxt As String
    ''' <summary>
    ''' Column of the current cell, updated by cell events and by the buttons; several handlers read
    ''' it instead of grdVar.CurrentCell.
    ''' </summary>
    Private L_ColIdx As Integer
    ''' <summary>
    ''' Current row. FillGridRows adds grid rows in L_Var2D order and Delete removes a row from
    ''' both, so the same index serves the grid, L_Var2D and L_FullPos; -1 means there is no row.
    ''' </summary>
    Private L_RowIdx As Integer
    ''' <summary>
    ''' While ProvideGridRows runs, the array carries a seventh column holding the BDT position,
    ''' which is dropped after sorting. Anywhere in the form, an array whose cell (0,0) is empty
    ''' stands for an empty list.
    ''' </summary>
    Private L_Var2D(,) As String                         'Grid data array (ID, Desc, Tp, InV, MErr, UDE)
    ''' <summary>
    ''' Example: BDT holds "T2" at position 1 and "T1" at position 2; if the rows are reordered to
    ''' T1, T2, L_FullPos becomes {2, 1}. The entry is 0 only for the empty-list placeholder row.
    ''' </summary>
    Private L_FullPos() As Integer                       'Initial positions without hiding
    ''' <summary>
    ''' CellValueChanged ignores events while this is False, so filling the grid from code does not
    ''' write cells back into L_Var2D.
    ''' </summary>
    Private L_Activated As Boolean
    ''' <summary>
    ''' Set by EditingControlShowing for the columns that get key filtering, and unhooked again in
    ''' CellLeave.
    ''' </summary>
    Private L_EditBox As TextBox = Nothing               'Current cell edit box 
    ''' <summary>
    ''' Stored as an OLE color integer from RGB and converted with ColorTranslator.FromOle when
    ''' column 5 is tinted.
    ''' </summary>
    Private L_LightBlueGreen As Integer                  'Light blue green color for GUI readonly

    ''' <summary>
    ''' The order M, F, N matches Varstr in FillGridCount and the ValTP.M / f / n tests in
    ''' HideClick, so the three arrays must keep the same index order.
    ''' </summary>
    Private chkHide() As CheckBox = {}              'index : 0-M 1-F 2-N
    ''' <summary>
    ''' Filled once in Load and copied back into BDT on load failure and on any close that is not
    ''' OK.
    ''' </summary>
    Private BDT_Old As TypeBDT                      'Copy of initial Database values 

    '----------------------------------------------------------------------------------------------

    Private Sub frmList_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        'Uses: GetFontObj, CursorWait2Current, CreateColumns, ProvideGridRows, 
        'FillGridRows, FillGridCount, DescForm, ScreenResolution
        Dim Hi As Integer, Wi As Integer, HiNew As Integer
        Dim nHidden As Integer, RowHi As Integer

        Try

            CursorWait2Current()
            ' The snapshot is taken before anything touches BDT, so the restore in the Catch block
            ' and in FormClosing returns to the exact state on opening.
            Me.BDT_Old = CloneObj(BDT)

            ' A one-row placeholder with an empty ID, so L_Var2D is never Nothing and reads as an
            ' empty list until ProvideGridRows replaces it.
            ReDim L_Var2D(0, 5)
            L_Var2D(0, 0) = ""
            ' Stays False until loading ends, so grid events raised while the rows are built do
            ' not copy cell values into L_Var2D.
            L_Activated = False
            L_LightBlueGreen = RGB(220, 255, 255)

            Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)
            ' The box array is built here because the designer controls exist only once the form
            ' is created; all three start unchecked, so no row is hidden at first.
            chkHide = {chkHideM, chkHideF, chkHideN}
            chkHide(0).Checked = False
            chkHide(1).Checked = False
            chkHide(2).Checked = False

            CreateColumns() 'Columns has to be first!
            ' ProvideGridRows fills L_Var2D and L_FullPos from BDT, and FillGridRows copies them
            ' into grid rows of the same index.
            ProvideGridRows()
            FillGridRows(L_Var2D)
            If grdVar.Rows.Count > 0 Then
                grdVar.Rows(0).Cells(0).Selected = True
                L_ColIdx = 0
                L_RowIdx = 0
            End If

            ' Work modes 6 and 7 disable Info, and Add and Delete follow it; stream lists ("S")
            ' never allow Add or Delete, whatever the mode.
            cmdInfo.Enabled = WorkMode.wMode <> 6 And WorkMode.wMode <> 7
            cmdAdd.Enabled = cmdInfo.Enabled AndAlso PAR.VarTP <> "S"
            cmdDelete.Enabled = cmdAdd.Enabled

            DescForm()
            nHidden = 0
            ' nHidden is 0 because every hide box was just cleared.
            FillGridCount(nHidden)

            ScreenResolution(Wi, Hi)

            Dim NPnt As Integer
            Const NShow As Integer = 15
            ' UBound with no dimension gives the row bound, so the empty placeholder also counts
            ' as 1 row here.
            NPnt = UBound(L_Var2D) + 1
            RowHi = 15
            If NPnt > NShow Then
                ' The form grows 15 px for each row above 15, plus one extra row. Example: 20 rows
                ' gives (20 - 15 + 1) * 15 = 90 px more, capped at the screen height minus 150.
                HiNew = Me.Height + (NPnt - NShow + 1) * RowHi
                If HiNew > Hi - 150 Then HiNew = Hi - 150
                Me.Height = HiNew
            Else
                ' Setting Height above raises Resize by itself; when the height is not changed,
                ' the layout is run directly instead.
                frmList_Resize(Nothing, Nothing)
            End If

            ' Runs after the height is settled, because centering uses the final size.
            Me.CenterToParent() 'Needs form width

            L_Activated = True
        Catch ex As Exception
            G_LoadErr = True 'Added 27.11.2014. Inform DESC that Load program finished errorneusly (MVIEWS)

            ' Any exception during loading puts BDT back to the snapshot and closes the dialog as
            ' Cancel, so a half-built list never reaches the caller.
            BDT = CloneObj(BDT_Old)
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Finally
            ' Runs whether or not loading failed; FormClosing and cmdOK rely on cmdOK.Enabled to
            ' decide whether edits can be kept.
            cmdOK.Enabled = TSK.AppVersion = 0 OrElse USR.ID <> ""           'Disable Run in Demo regime
            lblOK.Enabled = cmdOK.Enabled
            CursorDefault2Current()
        End Try
    End Sub
    ''' <summary>
    ''' Runs for user resizing and is also called directly from Load with Nothing arguments, so it
    ''' must not use sender or e.
    ''' </summary>
    Private Sub frmList_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' A minimized form reports a tiny size; skipping it keeps the minimum-size code from
        ' forcing the window back up.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        Dim C_MinWidth As Integer = 550
        Dim C_MinHeight As Integer = 450

        ' Assigning Width or Height here raises Resize again, and that second pass finds the
        ' minimum already met.
        If Me.Width < C_MinWidth Then Me.Width = C_MinWidth
        If Me.Height < C_MinHeight Then Me.Height = C_MinHeight


        ResizeGrid()

        If grdVar.Columns.Count < 5 Then Exit Sub

        ' Puts the postprocessing label above the last (Proc) column, right-aligned to it; the 16
        ' px leave room for the vertical scrollbar.
        lblPostproc.Left = grdVar.Left + grdVar.Width - grdVar.Columns(5).Width - 16
        lblPostproc.Top = grdVar.Top - lblPostproc.Height
        lblPostproc.Visible = IsPostPossible()
        ' FirstDisplayedScrollingRowIndex is -1 when no row is displayed, so Delete is disabled on
        ' an empty or fully hidden list.
        cmdDelete.Enabled = cmdAdd.Enabled AndAlso grdVar.FirstDisplayedScrollingRowIndex > -1

    End Sub
    ''' <summary>
    ''' Runs on every close path. An OK result keeps BDT as AcceptGridRows left it, while every
    ''' other path ends with BDT back at the snapshot.
    ''' </summary>
    Private Sub frmList_FormClosing(ByVal sender As System.Object, ByVal e As Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Uses: AcceptGridRows
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        ' With OK disabled (demo use), edits can never be kept, so the snapshot is restored
        ' without asking.
        If cmdOK.Enabled = False Then
            BDT = CloneObj(BDT_Old)
        Else
            Dim StrOld As String = ""
            ' Grid edits are first written into BDT so IsBDTChanged can compare them with the
            ' snapshot.
            AcceptGridRows()
            TSK.TaskChanged = IsBDTChanged(BDT_Old, StrOld, Nothing)
            If TSK.TaskChanged Then
                Dim Msg2 As String = Msg(894, True) & vbCrLf & Msg(938, True)
                Dim Answer = MsgBox(Msg2, MsgBoxStyle.YesNo + MsgBoxStyle.Question, lblVar.Text & ":")
                ' Any answer but Yes cancels the close and keeps the dialog open with its edits;
                ' the cleared DialogResult stops the form from closing anyway.
                If Answer <> MsgBoxResult.Yes Then
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            ' Reached after Yes, or when nothing changed; in both cases BDT returns to the state
            ' it had when the form opened.
            BDT = CloneObj(BDT_Old)
        End If
    End Sub
    Private Sub grdVar_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdVar.CellContentClick

    End Sub
    ''' <summary>
    ''' Each new row may have a different user function, so the postprocessing label is rechecked on
    ''' every row change.
    ''' </summary>
    Private Sub grdVar_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdVar.RowEnter
        L_RowIdx = e.RowIndex
        lblPostproc.Visible = IsPostPossible()
    End Sub

    Private Sub grdVar_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdVar.CellEnter
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex
    End Sub

    ''' <summary>
    ''' Column 5 is read-only, so any click on it opens the function selection instead of editing
    ''' the cell.
    ''' </summary>
    Private Sub grdVar_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdVar.CellClick
        Select Case e.ColumnIndex
            Case 5
                L_RowIdx = e.RowIndex
                L_ColIdx = e.ColumnIndex
                FunctionUDE()
        End Select


    End Sub
    ''' <summary>
    ''' Keeps L_Var2D in step with typed edits; a Nothing value is stored as an empty string.
    ''' </summary>
    Private Sub grdVar_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdVar.CellValueChanged
        If L_Activated = False Then Exit Sub

        Dim CellTxt As String = ""
        If IsNothing(grdVar.CurrentCell.Value) = False Then CellTxt = grdVar.CurrentCell.Value.ToString
        L_Var2D(e.RowIndex, e.ColumnIndex) = CellTxt
    End Sub
    ''' <summary>
    ''' The grid reuses one editing TextBox, so handlers are removed when the cell is left;
    ''' otherwise the next EditingControlShowing would attach them a second time.
    ''' </summary>
    Private Sub grdVar_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdVar.CellLeave
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        If L_EditBox IsNot Nothing Then
            RemoveHandler L_EditBox.KeyDown, AddressOf Me.L_EditBox_KeyDown
            RemoveHandler L_EditBox.KeyPress, AddressOf Me.L_EditBox_KeyPress
            RemoveHandler L_EditBox.KeyUp, AddressOf Me.L_EditBox_KeyUp
        End If
    End Sub

    Private Sub grdVar_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdVar.KeyDown
        'Uses: FunctionUDE, Grid_KeyDownInside
        Dim KeyLast As Boolean
        Dim KeyText As String

        ' Enter pressed on the last cell of the last row counts as a request for a new row.
        KeyLast = L_RowIdx = grdVar.Rows.Count - 1 AndAlso L_ColIdx = grdVar.ColumnCount - 1 AndAlso e.KeyCode = Keys.Enter
        ' Letter keys have key codes equal to their upper-case character codes, so this gives "A"
        ' through "Z" for letter keys.
        KeyText = ChrW(CInt(e.KeyCode))


        If KeyLast Then
            e.Handled = True
            ' Marked handled so the grid does not also move the cell on this Enter.
            cmdAdd.PerformClick()
        ElseIf e.Control Then
            'Nothing to do
        ElseIf KeyText Like "[A-Z]" AndAlso grdVar.CurrentCell.ColumnIndex = 5 Then
            L_RowIdx = grdVar.CurrentCell.RowIndex
            L_ColIdx = grdVar.CurrentCell.ColumnIndex
            FunctionUDE()
        Else
            ' All other keys are handed to Grid_KeyDownInside together with the tracked column
            ' index.
            Grid_KeyDownInside(grdVar, 0, e, L_ColIdx)
        End If
    End Sub

    Private Sub grdVar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdVar.KeyPress
    End Sub
    ''' <summary>
    ''' Columns 1, 2 and 5 leave without hooks. Columns 0, 3 and 4, and any index not listed, go on
    ''' to attach the key handlers to the editing TextBox.
    ''' </summary>
    Private Sub grdVar_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdVar.EditingControlShowing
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
        ' With e.Control cast to TextBox, the hooks apply only while a text column is being
        ' edited.
        L_EditBox = CType(e.Control, TextBox)
        If L_EditBox IsNot Nothing Then
            AddHandler L_EditBox.KeyDown, AddressOf Me.L_EditBox_KeyDown
            AddHandler L_EditBox.KeyPress, AddressOf Me.L_EditBox_KeyPress
            AddHandler L_EditBox.KeyUp, AddressOf Me.L_EditBox_KeyUp
        End If
    End Sub
    Private Sub L_EditBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Saved before the key takes effect, so KeyUp can put this text back if the result is
        ' rejected.
        L_KeyDownTxt = grdVar.CurrentCell.EditedFormattedValue.ToString
    End Sub
    Private Sub L_EditBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAsc As Integer = Asc(e.KeyChar)

        ' Backspace (code 8) always passes, so any text can be shortened.
        If KeyAsc = 8 Then Exit Sub

        Select Case grdVar.CurrentCell.ColumnIndex

            Case 0              'Character
                ' Each column passes its own code name to AllowedKeys; whatever is in KeyAsc after
                ' the column's checks is written back into e.KeyChar at the end.
                AllowedKeys("NAME", KeyAsc)
            Case 1              'Character
                AllowedKeys("DESC", KeyAsc)
            Case 2              'List
                AllowedKeys("TP", KeyAsc)
            Case 3              'Character
                AllowedKeys("V", KeyAsc)
            Case 4              'Character
                AllowedKeys("E", KeyAsc)
                With grdVar
                    ' The column two to the left of the error column is the type column; error
                    ' text may be typed only for rows whose type is ValTP.M.
                    If .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex - 2).Value.ToString.ToUpper <> ValTP.M Then
                        ErrBeep()
                        ' A refused key becomes character code 0 when it is written back below.
                        KeyAsc = 0
                    End If
                End With
            Case 5  'Any combo
                ' The function column keeps the key unchanged.
                Exit Sub

        End Select

        e.KeyChar = Chr(KeyAsc)
    End Sub

    ''' <summary>
    ''' Checks the whole text after each key instead of single characters, so a pasted or combined
    ''' entry is caught as well.
    ''' </summary>
    Private Sub L_EditBox_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        L_KeyUpTxt = grdVar.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case grdVar.CurrentCell.ColumnIndex
            Case 0                      'Character
            Case 1                      'Character
            Case 2                      'List
            Case 3                      'Character
                ' If the validator rejects the new text, the cell goes back to the KeyDown text.
                ' Example: "12" followed by an "a" the validator refuses becomes "12" again, with
                ' the caret after position 2.
                If IsValueTextOK(L_KeyUpTxt) = False Then
                    ErrBeep()
                    grdVar.CurrentCell.Value = L_KeyDownTxt
                    grdVar.RefreshEdit()

                    ' RefreshEdit replaces the editor text, so the selection is cleared and the
                    ' caret put at the end for the next key.
                    L_EditBox.SelectionLength = 0
                    L_EditBox.SelectionStart = L_KeyDownTxt.Length

                End If
            Case 4                      'Character
                If IsErrorTextOK(L_KeyUpTxt) = False Then
                    ErrBeep()
                    grdVar.CurrentCell.Value = L_KeyDownTxt
                    grdVar.RefreshEdit()

                    L_EditBox.SelectionLength = 0
                    L_EditBox.SelectionStart = L_KeyDownTxt.Length

                End If
            Case 5  'Check_combo change
        End Select
    End Sub

    ''' <summary>
    ''' Before checking, every row is shown and all edits are written to BDT, so IsGridAccepted also
    ''' sees rows that were hidden.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        'Uses: AcceptGridRows

        CursorWait2Current()
        IgnoreClickOld = IgnoreClick
        ' IgnoreClick makes HideClick return at once, so unchecking the three boxes does not
        ' recompute visibility each time.
        IgnoreClick = True
        chkHide(0).Checked = False
        chkHide(1).Checked = False
        chkHide(2).Checked = False
        IgnoreClick = IgnoreClickOld

        ' Shows every row directly, doing what HideClick would have done with all boxes cleared.
        For Each dgvRow1 As DataGridViewRow In grdVar.Rows
            grdVar.Rows(dgvRow1.Index).Visible = True
        Next

        AcceptGridRows()

        If grdVar.Rows.Count > 0 Then
            ' A failed check leaves the form open; IsGridAccepted has already moved the current
            ' cell to the bad value.
            If IsGridAccepted() = False Then
                CursorDefault2Current()
                Exit Sub
            End If
        End If

        CursorDefault2Current()

        ' Setting DialogResult closes the form, and FormClosing then leaves BDT as written.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
    ''' <summary>
    ''' Exports two sheets: a use sheet built by GetUsedArray, and the variable list, flipped so
    ''' that each variable is a column, built by GetVarArray.
    ''' </summary>
    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        'Uses: PrepareExcelPath, AcceptGridRows, Msg, GetUsedArray, GetVarArray, SaveExcelSheets

        If GetVarCount(PAR.VarTP) = 0 Then ErrBeep() : Exit Sub

        Dim Task As String
        Dim VarsNm As String
        Dim n As Integer
        Dim Titles() As String, Formats() As String

        Task = lblVar.Text
        VarsNm = GetVarsDesc(PAR.VarTP, True, 0)

        PrepareExcelPath("PRINT")
        AcceptGridRows()

        Dim ColNum As Integer
        ' The column bound is 5 here, because ProvideGridRows trims L_Var2D to columns 0..5.
        ColNum = UBound(L_Var2D, 2)

        ReDim Titles(ColNum + 2)
        ReDim Formats(ColNum + 2)
        Titles(1) = NameVarType(PAR.VarTP)
        ' Titles(2..6) take the headers of grid columns 1..5 (description, type, value, error,
        ' function); Titles(1), the type name, stands above the ID column. Titles(4) and Titles(6)
        ' are then replaced below.
        For n = 2 To ColNum + 1
            Titles(n) = grdVar.Columns(n - 1).HeaderText
            Formats(n) = "@"
        Next
        Titles(4) = Msg(1626, True) 'InV
        Titles(ColNum + 1) = Msg(133, True) '"Use[New line]in optim."
        Titles(ColNum + 2) = Msg(205, True) '"Label"
        Formats(ColNum + 2) = "@"
        ' The value and error columns get an empty format instead of the text format "@".
        Formats(4) = ""  'Set Ev. column
        Formats(5) = "" 'Set Uncertainty

        ' ColNum is reused here as the row bound, while DimNum holds the column bound.
        ColNum = UBound(L_Var2D, 1)
        Dim DimNum As Integer
        DimNum = UBound(L_Var2D, 2)
        ' One extra column (index 6) holds each variable's unit; it stays empty when GetVarPos
        ' returns 0 or less for the ID.
        Dim Var2DExcel(ColNum, DimNum + 1) As String 'Add UnitExcel column in the end

        For m = 0 To ColNum
            For j = 0 To DimNum
                Var2DExcel(m, j) = L_Var2D(m, j)
            Next
            Dim k As Integer, Unit As String
            k = GetVarPos(PAR.VarTP, L_Var2D(m, 0), "")
            Unit = GetVarListUnit(PAR.VarTP, k)
            If k > 0 Then Var2DExcel(m, DimNum + 1) = Unit
        Next

        'Forms to be saved (Frm)
        Dim FrmNm As String, FrmTP As String
        FrmNm = Task & " - " + Msg(2277, True)
        FrmTP = "Use"

        ' DimNum = 5 here, so Heading1 and Formats1 use indices 1..5.
        DimNum = UBound(Titles) - 2     'Without "Show" and "Label"
        Dim Heading1(DimNum) As String
        Dim Formats1(DimNum) As String
        Heading1(1) = Titles(1)
        Heading1(2) = Titles(2)
        ' The first sheet has five headings at indices 1..5, because DimNum is now the Titles
        ' bound minus 2.
        Heading1(3) = Msg(2277, True)
        Heading1(4) = Msg(781, True)  'ID List
        Heading1(5) = Msg(1141, True)  'Valid

        For n = 1 To DimNum
            Formats1(n) = "@"
        Next

        Dim Arr(,) As String
        ' Each sheet is passed to SaveExcelSheets with its name, type, headings, formats and data
        ' array, in that order.
        Arr = GetUsedArray(PAR.VarTP, Var2DExcel)

        G_Exc.Arr = GetVarArray(Var2DExcel)

        SaveExcelSheets(Me, New String() {FrmNm, Task}, New String() {FrmTP, VarsNm},
                        New String()() {Heading1, Titles},
                        New String()() {Formats1, Formats},
                        New String()(,) {Arr, G_Exc.Arr},
                        7)

    End Sub

    ''' <summary>
    ''' Opens the search dialog starting at the current variable and selects whatever is chosen.
    ''' </summary>
    Private Sub cmdFind_Click(sender As Object, e As EventArgs) Handles cmdFind.Click
        AcceptGridRows()
        SEL.DstTP = PAR.VarTP

        ' With no current row, or a row whose position is 0 (the empty placeholder), the search
        ' starts at position 1.
        Dim RowIdxPure As Integer = If(L_RowIdx > -1, L_FullPos(L_RowIdx), 0)
        If RowIdxPure > 0 Then
            SEL.SelID = GetVarID(SEL.DstTP, RowIdxPure, 0)
        Else
            SEL.SelID = GetVarID(SEL.DstTP, 1, 0)
        End If

        Dim FindForm As New frmSelec
        ' SEL.DstTP and SEL.SelID are set before the dialog, and SEL.SelID is read back after it
        ' returns OK.
        Dim Res As DialogResult = FindForm.ShowDialog()

        If Res = Windows.Forms.DialogResult.OK Then
            ' SetDgvRow may pick a nearby visible row, or only report, when the chosen variable is
            ' hidden.
            SetDgvRow(SEL.DstTP, SEL.SelID)
        End If

    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' The help ID in Tag is set by SetHelpID in DescForm.
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        ' Adds a fixed variable with a free ID as the last row; its BDT position is the new count.
        If IsLimitReached(PAR.VarTP) Then Exit Sub
        ' Edits are written into BDT before the count grows, so the new slot is added after
        ' up-to-date data.
        AcceptGridRows()
        Dim TheName As String = ""
        EnhanceVarCount(PAR.VarTP)
        UpdateArrays()
        FreeName(PAR.VarTP, TheName)
        PutName(PAR.VarTP, TheName)

        Dim Row As Integer = 0
        ' An empty list reuses the placeholder row 0; otherwise a row is appended at the end, and
        ' L_FullPos grows with it.
        If L_Var2D(0, 0) <> "" Then
            Row = UBound(L_Var2D, 1) + 1
            RedimPreserveStr2(L_Var2D, Row, UBound(L_Var2D, 2))
            ReDim Preserve L_FullPos(Row)
        End If
        L_Var2D(Row, 0) = TheName
        L_Var2D(Row, 1) = ""
        ' New rows start as type ValTP.f with value "0" and the error text GetErrStr gives for
        ' that type and 0.
        L_Var2D(Row, 2) = ValTP.f
        L_Var2D(Row, 3) = "0"
        L_Var2D(Row, 4) = GetErrStr(ValTP.f, 0)
        L_Var2D(Row, 5) = ""
        ' The new variable takes the last BDT position. Example: with 4 variables it gets position
        ' 5 and appears last in the grid, without being re-sorted.
        L_FullPos(Row) = GetVarCount(PAR.VarTP)

        ' Rebuilding the grid raises CellValueChanged; turning the flag off keeps those events
        ' from writing into L_Var2D.
        L_Activated = False
        FillGridRows(L_Var2D)
        L_Activated = True
        ' Writes the new row into BDT at once, so BDT and L_Var2D agree before the user edits it.
        AcceptGridRows()
        L_RowIdx = Row
        L_ColIdx = 0
        grdVar.CurrentCell = grdVar.Rows(L_RowIdx).Cells(L_ColIdx)
        ResizeGrid()
        FillGridCount(0)
        lblPostproc.Visible = IsPostPossible()
        cmdDelete.Enabled = True
        grdVar.Focus()
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        ' With no current cell there is no variable to delete.
        If IsNothing(grdVar.CurrentCell) Then Exit Sub

        Dim VarID As String = grdVar.Rows(grdVar.CurrentCell.RowIndex).Cells(0).FormattedValue.ToString
        AcceptGridRows()
        ' The row is looked up again by ID after AcceptGridRows, instead of trusting the grid
        ' index.
        L_RowIdx = GetArrayIdx(0, VarID, L_Var2D, 0)

        Dim MsgTxt As String = ""
        Dim Note As String = ""
        Dim VarPos As Integer = L_FullPos(L_RowIdx)
        ' A variable that IsAccessoryFree reports as in use is never deleted; if it returns no
        ' message text, VariableInUse reports the reason.
        Dim Free As Boolean = IsAccessoryFree(PAR.VarTP, VarPos, L_Var2D, MsgTxt, Note, True)
        If Free = False Then
            If MsgTxt = "" Then VariableInUse(PAR.VarTP, L_Var2D(L_RowIdx, 0), Note)
            Exit Sub
        End If

        Select Case PAR.VarTP
            Case "S"
                MsgTxt = Msg(345, True) 'Stream
            Case "T"
                MsgTxt = Msg(582, True) 'Temperature
            Case "P"
                MsgTxt = Msg(860, True) 'Pressure
            Case "X"
                MsgTxt = Msg(871, True) 'Compos
            Case "EPS"
                MsgTxt = Msg(863, True) 'Activity
            Case "V"
                MsgTxt = Msg(1100, True) 'Auxiliary variable
            Case Else
                MsgTxt = Msg(1106, True) 'User defined function variable
        End Select

        Dim Answer As MsgBoxResult
        ' The message text per type is followed by the variable ID and "' ?"; any answer but Yes
        ' leaves everything unchanged.
        Answer = MsgBox(MsgTxt & L_Var2D(L_RowIdx, 0) & "' ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, lblVar.Text & ":")
        If Answer <> MsgBoxResult.Yes Then Exit Sub

        ' The row is removed from L_Var2D and its entry from BDT before the positions are
        ' renumbered.
        DelRowsArray2D(L_Var2D, L_RowIdx, 1)        'Delete Var2D node
        DelAccessory(PAR.VarTP, VarPos)             'Delete Stream node

        'Update full positions in L_FullPos
        For i = 0 To UBound(L_FullPos)
            If L_FullPos(i) > L_FullPos(L_RowIdx) Then
                L_FullPos(i) -= 1
            End If
        Next

        DelItemsVect(L_FullPos, L_RowIdx, 1)

        ' The grid row is removed directly instead of rebuilding the grid, which keeps grid rows
        ' aligned with L_Var2D.
        grdVar.Rows.RemoveAt(L_RowIdx)              'Delete the row from table
        ResizeGrid()
        ' Deleting the last row moves the selection up one row; an empty list leaves L_RowIdx at
        ' -1 and stops here.
        If L_RowIdx > grdVar.Rows.Count - 1 Then L_RowIdx = grdVar.Rows.Count - 1

        If L_RowIdx >= 0 Then
            L_ColIdx = 0
            grdVar.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
        Else
            Exit Sub
        End If

        grdVar.CurrentCell = grdVar.Rows(L_RowIdx).Cells(L_ColIdx)

        lblPostproc.Visible = IsPostPossible()
        FillGridCount(0)

        grdVar.Focus()
    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click
        'Shows where the selected variable is used

        If L_RowIdx < 0 Then Exit Sub

        Dim VarPos As Integer
        ' The grid row is turned into its BDT position, the index WhereVarUsed receives.
        VarPos = L_FullPos(L_RowIdx)
        Call WhereVarUsed(PAR.VarTP, VarPos)

    End Sub

    Private Sub chkHideM_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideM.CheckedChanged
        HideClick(0)
    End Sub

    Private Sub chkHideF_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideF.CheckedChanged
        HideClick(1)
    End Sub

    Private Sub chkHideN_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideN.CheckedChanged
        HideClick(2)
    End Sub
    ''' <summary>
    ''' Fixes the column order: 0 ID, 1 Desc, 2 Tp (combo), 3 InV, 4 MErr, 5 Proc (button). Every
    ''' index-based reference in this form relies on this order, so it must run before any row is
    ''' added.
    ''' </summary>
    Public Sub CreateColumns()
        'Uses: GetTextColumn, GetComboColumn, GetButtonColumn
        grdVar.Columns.Add(GetTextColumn("ID", Msg(781, True), "Must be unique"))
        grdVar.Columns.Add(GetTextColumn("Desc", Msg(124, True), "Any description text"))
        grdVar.Columns.Add(CType(GetComboColumn("Tp", Msg(121, True), Msg(993, True)), DataGridViewColumn))
        grdVar.Columns.Add(GetTextColumn("InV", Msg(1626, True), "Raw value"))
        grdVar.Columns.Add(GetTextColumn("MErr", Msg(998, True), Msg(995, True)))
        grdVar.Columns.Add(CType(GetButtonColumn("Proc", Msg(2088, True), Msg(1883, True)), DataGridViewColumn))

        grdVar.MultiSelect = False
        grdVar.BackgroundColor = Me.BackColor

    End Sub
    ''' <summary>
    ''' Copies the selected BDT list, 1-based, into 0-based rows of L_Var2D, then reorders the rows
    ''' and keeps each row's original position in L_FullPos.
    ''' </summary>
    Public Sub ProvideGridRows()
        'Uses: GetErrStr, SortAndOrderArray
        'Place variables to table
        Dim n As Integer = 1


        ReDim L_Var2D(0, 5)
        ReDim L_FullPos(0) 'Array of variable full positions
        ' An empty list or an unknown type leaves this placeholder, which the later steps treat as
        ' no rows.
        L_Var2D(0, 0) = "" 'For integrity of check

        Select Case PAR.VarTP
            Case "S"
                ' Seven columns are used while loading; column 6 carries the position n so it
                ' survives the reordering.
                If BDT.Strm.n > 0 Then ReDim L_Var2D(BDT.Strm.n - 1, 6)  'Type of table like streams with sort for UDE
                For n = 1 To BDT.Strm.n
                    L_Var2D(n - 1, 0) = BDT.Strm.ID(n)
                    L_Var2D(n - 1, 1) = BDT.Strm.Desc(n)
                    L_Var2D(n - 1, 2) = BDT.Strm.Tp(n)
                    ' Str always writes a period as decimal separator and puts a leading
                    ' space before non-negative numbers.
                    L_Var2D(n - 1, 3) = Str(BDT.Strm.InV(n))
                    ' The error text comes from GetErrStr using the type and the stored error, not
                    ' the raw number.
                    L_Var2D(n - 1, 4) = GetErrStr(BDT.Strm.Tp(n), BDT.Strm.MErr(n))
                    ' Column 5 holds the ID of the user function whose index is stored in the Prep
                    ' entry for this variable.
                    L_Var2D(n - 1, 5) = BDT.UDE.ID(BDT.PrepS(n).UDE)
                    L_Var2D(n - 1, 6) = n.ToString
                Next
            Case "T"
                If BDT.T.n > 0 Then ReDim L_Var2D(BDT.T.n - 1, 6)
                For n = 1 To BDT.T.n
                    L_Var2D(n - 1, 0) = BDT.T.ID(n)
                    L_Var2D(n - 1, 1) = BDT.T.Desc(n)
                    L_Var2D(n - 1, 2) = BDT.T.Tp(n)
                    L_Var2D(n - 1, 3) = Str(BDT.T.InV(n))
                    L_Var2D(n - 1, 4) = GetErrStr(BDT.T.Tp(n), BDT.T.MErr(n))
                    L_Var2D(n - 1, 5) = BDT.UDE.ID(BDT.PrepT(n).UDE)
                    L_Var2D(n - 1, 6) = n.ToString
                Next
            Case "P"
                If BDT.P.n > 0 Then ReDim L_Var2D(BDT.P.n - 1, 6)
                For n = 1 To BDT.P.n
                    L_Var2D(n - 1, 0) = BDT.P.ID(n)
                    L_Var2D(n - 1, 1) = BDT.P.Desc(n)
                    L_Var2D(n - 1, 2) = BDT.P.Tp(n)
                    L_Var2D(n - 1, 3) = Str(BDT.P.InV(n))
                    L_Var2D(n - 1, 4) = GetErrStr(BDT.P.Tp(n), BDT.P.MErr(n))
                    L_Var2D(n - 1, 5) = BDT.UDE.ID(BDT.PrepP(n).UDE)
                    L_Var2D(n - 1, 6) = n.ToString
                Next
            Case "X"
                If BDT.X.n > 0 Then ReDim L_Var2D(BDT.X.n - 1, 6)
                For n = 1 To BDT.X.n
                    L_Var2D(n - 1, 0) = BDT.X.ID(n)
                    L_Var2D(n - 1, 1) = BDT.X.Desc(n)
                    L_Var2D(n - 1, 2) = BDT.X.Tp(n)
                    L_Var2D(n - 1, 3) = Str(BDT.X.InV(n))
                    L_Var2D(n - 1, 4) = GetErrStr(BDT.X.Tp(n), BDT.X.MErr(n))
                    L_Var2D(n - 1, 5) = BDT.UDE.ID(BDT.PrepX(n).UDE)
                    L_Var2D(n - 1, 6) = n.ToString
                Next
            Case "EPS"
                If BDT.Eps.n > 0 Then ReDim L_Var2D(BDT.Eps.n - 1, 6)
                For n = 1 To BDT.Eps.n
                    L_Var2D(n - 1, 0) = BDT.Eps.ID(n)
                    L_Var2D(n - 1, 1) = BDT.Eps.Desc(n)
                    L_Var2D(n - 1, 2) = BDT.Eps.Tp(n)
                    L_Var2D(n - 1, 3) = Str(BDT.Eps.InV(n))
                    L_Var2D(n - 1, 4) = GetErrStr(BDT.Eps.Tp(n), BDT.Eps.MErr(n))
                    L_Var2D(n - 1, 5) = BDT.UDE.ID(BDT.PrepEps(n).UDE)
                    L_Var2D(n - 1, 6) = n.ToString
                Next
            Case "V"
                If BDT.A.n > 0 Then ReDim L_Var2D(BDT.A.n - 1, 6)
                For n = 1 To BDT.A.n
                    L_Var2D(n - 1, 0) = BDT.A.ID(n)
                    L_Var2D(n - 1, 1) = BDT.A.Desc(n)
                    L_Var2D(n - 1, 2) = BDT.A.Tp(n)
                    L_Var2D(n - 1, 3) = Str(BDT.A.InV(n))
                    L_Var2D(n - 1, 4) = GetErrStr(BDT.A.Tp(n), BDT.A.MErr(n))
                    L_Var2D(n - 1, 5) = BDT.UDE.ID(BDT.PrepAux(n).UDE)
                    L_Var2D(n - 1, 6) = n.ToString
                Next
            Case Else

        End Select

        Dim NS As Integer
        ' With no rows there is nothing to sort, and L_FullPos stays {0}.
        If L_Var2D(0, 0) = "" Then Exit Sub

        SortAndOrderArray(0, L_Var2D, 0)
        NS = UBound(L_Var2D, 1)

        ReDim L_FullPos(NS)
        For n = 0 To NS
            ' The saved position is read back from text. Example: a row whose column 6 holds "3"
            ' gets L_FullPos = 3.
            L_FullPos(n) = CInt(Val(L_Var2D(n, 6)))
        Next

        ' ReDim Preserve may shrink only the last dimension, which is the column dimension here,
        ' so column 6 can be dropped this way.
        ReDim Preserve L_Var2D(NS, 5)

    End Sub
    ''' <summary>
    ''' Rebuilds all grid rows from the array given, in its order; an empty-placeholder array leaves
    ''' the grid empty.
    ''' </summary>
    Public Sub FillGridRows(ByVal Var2D(,) As String)
        Dim n As Integer


        grdVar.Rows.Clear()
        grdVar.Refresh()

        If Var2D(0, 0) = "" Then Exit Sub

        Dim TipTxt As String = Msg(1740, True) 'Setting special

        For n = 0 To UBound(Var2D, 1)
            Dim nRow As Integer = grdVar.Rows.Add()
            With grdVar.Rows(nRow)
                .Cells(0).Value = Var2D(n, 0)
                .Cells(1).Value = Var2D(n, 1)
                .Cells(2).Value = Var2D(n, 2)
                ' Type cells are shown centered in dark red; the function column is tinted, and
                ' read-only, because it changes only through FunctionUDE.
                .Cells(2).Style.ForeColor = Color.DarkRed
                .Cells(2).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Cells(3).Value = Var2D(n, 3)
                .Cells(4).Value = Var2D(n, 4)
                .Cells(5).Value = Var2D(n, 5)
                .Cells(5).Style.BackColor = ColorTranslator.FromOle(L_LightBlueGreen)
                .Cells(5).ToolTipText = TipTxt
                .Cells(5).ReadOnly = True

            End With
        Next

        grdVar.ScrollBars = ScrollBars.Vertical

    End Sub
    ''' <summary>
    ''' Passes grid contents to L_Var2D through UpdateVarArray, sets the BDT count to the number of
    ''' rows, and writes every BDT position from its row.
    ''' </summary>
    Public Sub AcceptGridRows()
        'Auxillary variables
        Dim n As Integer
        'Uses:  boxes: UseVarArray
        'Take data from Table to Database

        'FROM TABLE TO DATABASE:

        UpdateVarArray(grdVar, L_Var2D)

        Dim Count As Integer = 0
        If L_Var2D(0, 0) <> "" Then
            ' The placeholder array gives a count of 0, so an emptied list shrinks BDT to 0
            ' entries.
            Count = UBound(L_Var2D, 1) + 1
        End If
        UpdateVarCount(PAR.VarTP, Count)

        Dim Idx As Integer
        Select Case PAR.VarTP
            Case "S"
                For n = 1 To BDT.Strm.n
                    ' GetVarVectorIdx gets position n and L_FullPos, and its result is used as the
                    ' L_Var2D row written to that position.
                    Idx = GetVarVectorIdx(0, n, L_FullPos)
                    UseVarArray(Idx, L_Var2D, n, BDT.Strm, BDT.PrepS(n).UDE)
                Next
            Case "T"
                For n = 1 To BDT.T.n
                    Idx = GetVarVectorIdx(0, n, L_FullPos)
                    UseVarArray(Idx, L_Var2D, n, BDT.T, BDT.PrepT(n).UDE)
                Next
            Case "P"
                For n = 1 To BDT.P.n
                    Idx = GetVarVectorIdx(0, n, L_FullPos)
                    UseVarArray(Idx, L_Var2D, n, BDT.P, BDT.PrepP(n).UDE)
                Next
            Case "X"
                For n = 1 To BDT.X.n
                    Idx = GetVarVectorIdx(0, n, L_FullPos)
                    UseVarArray(Idx, L_Var2D, n, BDT.X, BDT.PrepX(n).UDE)
                Next
            Case "EPS"
                For n = 1 To BDT.Eps.n
                    Idx = GetVarVectorIdx(0, n, L_FullPos)
                    UseVarArray(Idx, L_Var2D, n, BDT.Eps, BDT.PrepEps(n).UDE)
                Next
            Case "V"
                For n = 1 To BDT.A.n
                    Idx = GetVarVectorIdx(0, n, L_FullPos)
                    UseVarArray(Idx, L_Var2D, n, BDT.A, BDT.PrepAux(n).UDE)
                Next
        End Select

        grdVar.ScrollBars = ScrollBars.Vertical
    End Sub
    ''' <summary>
    ''' Sets captions and tooltips, and must run after CreateColumns, because it appends to the
    ''' header of column 3.
    ''' </summary>
    Public Sub DescForm()
        'Strings
        Dim TaskUnit As String

        'Uses:  boxes: GetTaskCapt, GetTaskUnit, Msg, SetHelpID
        Me.Text = GetTaskCapt(False, True)

        'Get SI units measurement of quantity
        TaskUnit = GetTaskUnit(PAR.VarTP, True)
        ' The unit returned for the type is appended to the value header. Auxiliary variables
        ' ("V") instead get a fixed header with " [base SI]".
        If TaskUnit <> "" Then
            With grdVar.Columns(3)
                .HeaderText = .HeaderText & TaskUnit
            End With
        End If

        Select Case PAR.VarTP
            Case "S"
                lblVar.Text = Msg(84, True) & ": " & Msg(163, True)
            Case "T"
                lblVar.Text = Msg(244, True)
            Case "P"
                lblVar.Text = Msg(867, True)
            Case "X"
                lblVar.Text = Msg(873, True)
            Case "EPS"
                lblVar.Text = Msg(869, True)
            Case "V"
                lblVar.Text = Msg(270, True)
                grdVar.Columns(3).HeaderText = Msg(1626, True) & " [base SI]"
        End Select

        SetHelpID(Me, 27)
        'Toolstrip
        lblOK.Text = Msg(616, True).Replace("&", "")
        lblCancel.Text = Msg(619, True).Replace("&", "")
        lblExcel.Text = Msg(1301, True).Replace("&", "")
        lblHelp.Text = Msg(643, True).Replace("&", "")

        cmdOK.ToolTipText = Msg(22, True)
        cmdCancel.ToolTipText = Msg(23, True)
        cmdExcel.ToolTipText = Msg(1464, True)
        cmdHelp.ToolTipText = Msg(962, True)

        cmdAdd.Text = ""
        cmdDelete.Text = ""
        cmdInfo.Text = "?"

        SetTooltipText(cmdAdd, Msg(418, True), True)
        SetTooltipText(cmdDelete, Msg(419, True), True)
        SetTooltipText(cmdInfo, Msg(2277, True), True)

        SetTooltipText(chkHideM, Msg(2024, True), True)
        SetTooltipText(chkHideF, Msg(2328, True), True)
        SetTooltipText(chkHideN, Msg(2025, True), True)


        lblPostproc.Text = "+ " & Msg(2107, True) '  "Postprocessing choosing line below:" 
        lblHide.Text = GetNonblank(Msg(2324, True), "Hide") & "..." '  Hide...
        fraHide.Text = Msg(121, True) '  Type:

        ' The Tag holds the "Count:" prefix that FillGridCount joins to the number.
        lblCount.Tag = Msg(1858, True) & ":" 'Count:


    End Sub
    ''' <summary>
    ''' Splits the width among the six columns as 15/30/10/15/15/15 percent, which adds up to the
    ''' full width minus 16 px for the scrollbar. Example: width 616 gives 90, 180, 60, 90, 90, 90.
    ''' </summary>
    Public Sub ResizeGrid()
        If grdVar.Columns.Count = 0 Then Exit Sub
        Dim GridWidth As Integer

        GridWidth = grdVar.Width - 16
        grdVar.RowHeadersVisible = False

        grdVar.Columns(0).Width = GridWidth * 0.15
        grdVar.Columns(1).Width = GridWidth * 0.3
        grdVar.Columns(2).Width = GridWidth * 0.1
        grdVar.Columns(3).Width = GridWidth * 0.15
        grdVar.Columns(4).Width = GridWidth * 0.15
        grdVar.Columns(5).Width = GridWidth * 0.15

    End Sub
    'Cell editing realisations
    '**********************************************************************************************************

    Private Sub FunctionUDE()
        Dim VarPos As Integer
        Dim VarID As String
        ' A negative row means no current row; the dialog is not opened.
        If L_RowIdx < 0 Then Exit Sub                       'To avoid empty rowchecking

        VarID = grdVar.Rows(grdVar.CurrentCell.RowIndex).Cells(0).FormattedValue.ToString
        '-----------------------------------------------
        L_RowIdx = grdVar.CurrentCell.RowIndex
        L_ColIdx = grdVar.CurrentCell.ColumnIndex
        ' Position 0 belongs to the empty placeholder row, so there is no variable to attach a
        ' function to.
        VarPos = L_FullPos(L_RowIdx)
        If VarPos = 0 Then
            ErrBeep()
        Else
            SEL.SelID = L_Var2D(L_RowIdx, 5)
            ' The selection dialog is opened for kind "UF", or "UF3" for auxiliary variables,
            ' starting at the row's current function ID.
            SEL.DstTP = "UF"
            If PAR.VarTP = "V" Then SEL.DstTP = "UF3" ' Priority is defined by Form Var_ID_Action
            Dim FindForm As New frmSelec()
            Dim Res As DialogResult = FindForm.ShowDialog()

            If Res = Windows.Forms.DialogResult.OK Then
                ' The choice is stored in BDT, and also put into L_Var2D and the read-only cell
                ' directly, because CellValueChanged does not cover this path.
                Call FindVariablePrepUDE(VarPos, PAR.VarTP, SEL.SelID)
                L_Var2D(L_RowIdx, 5) = SEL.SelID
                grdVar.CurrentCell.Value = SEL.SelID
                grdVar.RefreshEdit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits a pending edit, then checks every cell of every row with IsGridCellOK. It stops at
    ''' the first failure and records that cell in L_RowIdx and L_ColIdx.
    ''' </summary>
    Public Function IsGridAcceptedSlow(Optional ShowError As Boolean = True) As Boolean
        Dim myRow As DataGridViewRow
        Dim RowIdx As Integer = -1 'Number of Stream/Temperature/Pressure/Composition
        Dim VarPos As Integer = 0                      'Entire Measured Yes/No in terms of tables flowsheet
        Dim n As Integer

        With grdVar
            If .Rows.Count = 0 Then Return False

            If IsNothing(.CurrentCell) Then Return False
            ' Copying EditedFormattedValue into Value commits text still in the editor, so the
            ' check sees what is on screen.
            If IsNothing(.CurrentCell.EditedFormattedValue) = False Then .CurrentCell.Value = .CurrentCell.EditedFormattedValue
        End With

        For Each myRow In grdVar.Rows
            RowIdx = RowIdx + 1
            VarPos = L_FullPos(RowIdx)
            For n = 0 To grdVar.Columns.Count - 1
                If IsGridCellOK(grdVar, PAR.VarTP, lblVar.Text, RowIdx, n, ShowError, VarPos) = False Then
                    L_RowIdx = RowIdx
                    L_ColIdx = n
                    CursorDefault2Current()
                    Return False
                End If
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Goes through every cell of L_Var2D, but the range check applies only to the value column (3)
    ''' of rows whose type is ValTP.n. It stops at the first failure and moves the current cell
    ''' there.
    ''' </summary>
    Public Function IsGridAccepted(Optional ShowError As Boolean = True) As Boolean
        'Integers
        Dim i As Integer, j As Integer
        Dim VarPos As Integer  'Measured variable position
        'Strings
        Dim ErrMsg As String
        Dim VarVal As String
        Dim RangeOK As Boolean
        Dim VarValDbl As Double
        Dim VarUnit As String
        Dim VarTyDesc As String

        For i = 0 To UBound(L_Var2D)
            VarPos = L_FullPos(i)
            For j = 0 To UBound(L_Var2D, 2)
                VarVal = L_Var2D(i, j)
                ErrMsg = ""
                Dim FormOK As Boolean = IsAppDbl(VarVal, VarValDbl)
                RangeOK = True
                Dim VarVal2 As Double = VarValDbl

                'This additional code describes exception for absolute values for temperature and pressure

                VarUnit = GetVarUnit(PAR.VarTP, VarPos)
                VarTyDesc = GetVarTypeDesc(PAR.VarTP, VarPos)
                ' Column j - 1 is the type column, so this selects value cells of ValTP.n rows.
                If j = 3 AndAlso L_Var2D(i, j - 1) = ValTP.n Then
                    Select Case PAR.VarTP
                        Case "S"
                            RangeOK = IsNonZero(VarVal2)
                            ' Only when the stream has a non-empty ImpRef is a zero value put to
                            ' the user as a question. Answering Yes ends the whole check with True
                            ' at once.
                            If RangeOK = False AndAlso BDT.Strm.ImpRef(VarPos) <> "" Then
                                ErrMsg = VarTyDesc & vbCrLf
                                ErrMsg = ErrMsg & Msg(952, True) & ": """ & BDT.Strm.ImpRef(VarPos) & """" & vbCrLf & vbCrLf
                                ErrMsg = ErrMsg & grdVar.Columns(2).HeaderText & ": """ & L_Var2D(i, 2) & """" & vbCrLf
                                ErrMsg = ErrMsg & grdVar.Columns(3).HeaderText & "  =  " & L_Var2D(i, 3) & "  " & VarUnit & vbCrLf & vbCrLf
                                ErrMsg = ErrMsg & PrunedText(Msg(1623, True), "&") & " ?"  '"Answer the question presented in (Proceed) menu:"

                                ErrBeep()
                                If AnswerIsYes("", ErrMsg, 1) = True Then
                                    CursorDefault2Current()
                                    Return True
                                Else
                                    grdVar.CurrentCell = grdVar.Rows(i).Cells(j)
                                    grdVar.FirstDisplayedCell = grdVar.CurrentCell
                                    grdVar.Rows(i).Cells(j).Selected = True
                                    L_RowIdx = i
                                    L_ColIdx = j
                                    CursorDefault2Current()
                                    Return False
                                End If

                            End If
                        Case "T"
                            ' Temperature and pressure are converted from the unit set in BDT.U,
                            ' then must be at least 1 in Kelvin or Pascal. Example: a value that
                            ' converts to 0.5 K fails, while 1 K passes.
                            VarVal2 = GetKelvin(BDT.U.Temp, VarValDbl, 0, 1)
                            RangeOK = VarVal2 >= 1

                        Case "P"
                            VarVal2 = GetPascal(BDT.U.Pres, VarValDbl, 0, 1)
                            RangeOK = VarVal2 >= 1

                        Case Else
                            RangeOK = IsNonZero(VarVal2)
                    End Select
                End If

                If RangeOK = False Then
                    ' The value passed on is the converted VarVal2, trimmed of the space Str puts
                    ' before non-negative numbers.
                    VarVal = Str(VarVal2).Trim
                    GridValuesTaken(grdVar, PAR.VarTP, i, j, VarPos, VarVal, ShowError, ErrMsg, False)
                End If

                ' Any message left in ErrMsg stops the check. With ShowError False the loop
                ' continues, so failures pass silently.
                If ErrMsg <> "" And ShowError = True Then
                    ErrBeep()
                    ErrMsg = VarTyDesc & vbCrLf & vbCrLf & ErrMsg
                    MsgBox(ErrMsg, MsgBoxStyle.Critical, VarTyDesc)
                    grdVar.CurrentCell = grdVar.Rows(i).Cells(j)

                    grdVar.FirstDisplayedCell = grdVar.CurrentCell
                    grdVar.Rows(i).Cells(j).Selected = True
                    L_RowIdx = i
                    L_ColIdx = j

                    CursorDefault2Current()
                    Return False
                End If
            Next
        Next

        Return True
    End Function
    ''' <summary>
    ''' Turns the array so each input column becomes one output row, ordered by the index list
    ''' SortArray returns; the input must have at least 7 columns (0..6).
    ''' </summary>
    Public Function GetVarArray(ByVal myGrid2D(,) As String) As String(,)
        'Integers
        Dim i As Integer, k As Integer
        Dim FullPos() As Integer, ColArr(,) As String
        ReDim ColArr(-1, -1), FullPos(-1)
        ReDim ColArr(0, UBound(myGrid2D, 1)) 'New array Column number = (Row number new Arr)
        ReDim ColArr(UBound(myGrid2D, 2), UBound(myGrid2D, 1))

        'Lets put variables to idx order before array filling
        SortArray(0, myGrid2D, FullPos, 0)
        For i = 0 To UBound(myGrid2D, 1)
            k = FullPos(i)
            ColArr(0, i) = myGrid2D(k, 0)
            ColArr(1, i) = myGrid2D(k, 1)
            ColArr(2, i) = myGrid2D(k, 2)
            ColArr(3, i) = myGrid2D(k, 3)
            ColArr(4, i) = myGrid2D(k, 4)
            'To avoid problem with no sign for Error in TTP then % is sign

            If ColArr(4, i) = "" Then
            ElseIf CStr(ColArr(4, i).Last) = "%" Then
                ' A leading apostrophe makes a spreadsheet store a value ending in "%" as text
                ' instead of converting it to a percentage.
                ColArr(4, i) = "'" & ColArr(4, i)
            End If

            ColArr(5, i) = myGrid2D(k, 5)
            ColArr(6, i) = myGrid2D(k, 6)
        Next

        Return ColArr
    End Function

    Public Function IsPostPossible() As Boolean
        'Checks that arguments function list for selected user defined function is assigned
        Dim UFIdx As Integer

        ' With no current row there is no variable to check.
        If L_RowIdx = -1 Then Return False

        UFIdx = GetUserFuncIdx(PAR.VarTP, L_Var2D(L_RowIdx, 0))
        IsPostPossible = BDT.UDE.n > 0 And grdVar.Rows.Count > 0
        ' True only when user functions exist, the grid has rows, and the function index returned
        ' for this row's ID has Used equal to 3.
        IsPostPossible = IsPostPossible And BDT.UDE.Used(UFIdx) = 3

    End Function
    Public Sub FillGridCount(Optional ByRef nHidden As Integer = 0)
        Dim NNode As Integer
        Dim Varstr(2) As String

        ' Counts rows, with the empty placeholder counting as 0. Example: 10 rows with 3 hidden
        ' shows the prefix and " 7", Str adding the space.
        NNode = UBound(L_Var2D, 1)
        If L_Var2D(0, 0) <> "" Then NNode = NNode + 1

        lblCount.Left = lblVar.Left + lblVar.Width + 35
        lblCount.Text = lblCount.Tag.ToString & Str(NNode - nHidden)

        Varstr(0) = ValTP.M 'measured
        Varstr(1) = ValTP.f 'fixed
        Varstr(2) = ValTP.n 'escaping

        Dim i As Integer
        Dim Li As Integer = chkHide.GetUpperBound(0)
        Dim s As String = ""
        Dim c As Integer = -1

        ' Builds "+a+b" from the types whose box is not checked, and counts them in c from -1.
        For i = 0 To Li
            If chkHide(i).Checked = False Then
                s = s & "+" & Varstr(i)
                c = c + 1
            End If
        Next

        ' The suffix appears only when at least one box is checked; Mid(s, 2) drops the leading
        ' "+". Example: only M checked gives "  (" then the f and n values joined by "+", then
        ' ")".
        If c < Li AndAlso s <> "" Then lblCount.Text &= "  (" & Mid(s, 2) & ")"
        lblCount.Visible = NNode > 0

    End Sub
    Public Sub CreateHideArray(ByVal Var2D(,) As String, ByVal ES() As String)
        ' This function provide array with flag IsHidden() where closed variables through "hide type or group)
        ReDim ES(UBound(Var2D, 1))

    End Sub
    ''' <summary>
    ''' Selects the variable with the given ID, or the nearest visible row if it is hidden;
    ''' positions below 1 return without any change.
    ''' </summary>
    Public Sub SetDgvRow(ByVal DstTP As String, ByVal SelID As String)
        'Uses: GetVarPos, GetVarVectorIdx
        'Global changes:
        'L_RowIdx = selected row
        Dim DstPos As Integer
        Dim n As Integer, NextRow As Integer

        DstPos = GetVarPos(DstTP, SelID, "") 'Integer equests
        If DstPos < 1 Then Exit Sub

        L_RowIdx = GetVarVectorIdx(0, DstPos, L_FullPos)
        L_ColIdx = -1

        With grdVar

            ' Clears all selections first, so only the target row and cell end up selected.
            For Each CbRow As DataGridViewRow In .SelectedRows
                CbRow.Selected = False
            Next

            For Each CbCell As DataGridViewCell In .SelectedCells
                CbCell.Selected = False
            Next

            NextRow = L_RowIdx
            ' A hidden target is replaced by the first visible row below it, or failing that the
            ' first visible row above it.
            If .Rows(L_RowIdx).Visible = False Then
                NextRow = -1
                For n = L_RowIdx + 1 To .Rows.Count - 1
                    If .Rows(n).Visible = True Then
                        NextRow = n
                        Exit For
                    End If
                Next

                If NextRow < 0 Then
                    For n = L_RowIdx - 1 To 0 Step -1
                        If .Rows(n).Visible = True Then
                            NextRow = n
                            Exit For
                        End If
                    Next
                End If
            End If

            ' NextRow stays -1 only when no row is visible, and then the message is shown and
            ' nothing is selected.
            L_RowIdx = NextRow
            If L_RowIdx > -1 Then
                .Rows(L_RowIdx).Selected = True
                L_ColIdx = 0
                .Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
                ' Setting CurrentCell raises the grid's enter events, which update L_RowIdx and
                ' L_ColIdx again.
                .CurrentCell = .Rows(L_RowIdx).Cells(L_ColIdx)
            Else
                If L_RowIdx < 0 Then
                    Dim ErrMsg As String
                    ErrMsg = Msg(184, True) & " " & SelID & " " & Msg(2325, True)  '"This variable is hidden.Please show this variable?"
                    MsgBox(ErrMsg & vbNewLine, MsgBoxStyle.Exclamation, lblVar.Text)
                    Exit Sub
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Writes the new count into the BDT list of the given type and calls UpdateArrays; an unknown
    ''' type changes nothing.
    ''' </summary>
    Public Sub UpdateVarCount(ByVal VarType As String, ByVal Count As Integer)
        'Updates count of system parameters in streams, observations, measurements etc.

        Select Case VarType
            Case "S"
                BDT.Strm.n = Count
                UpdateArrays()
            Case "T"
                BDT.T.n = Count
                UpdateArrays()
            Case "P"
                BDT.P.n = Count
                UpdateArrays()
            Case "X"
                BDT.X.n = Count
                UpdateArrays()
            Case "EPS"
                BDT.Eps.n = Count
                UpdateArrays()
            Case "V"
                BDT.A.n = Count
                UpdateArrays()
        End Select

    End Sub
    ''' <summary>
    ''' Applies the three hide boxes: rows of checked types are hidden, and Add, Delete, the type
    ''' column, the current row and the count label are adjusted to match.
    ''' </summary>
    Private Sub HideClick(ByVal Index As Integer)
        'Uses: AcceptGridRows, SetDgvRow, FillGridCount

        If IgnoreClick = True Then Exit Sub

        Dim n As Integer, i As Integer, k As Integer
        Dim VarTYHide As String
        Dim Li As Integer = chkHide.GetUpperBound(0)

        k = -1
        ' k ends as the number of checked boxes minus 1, so k = -1 means none are checked and k =
        ' Li means all three are.
        For n = 0 To Li
            If chkHide(n).Checked = True Then k = k + 1
        Next
        ' BOTH CHECKBOXES ARE INACTIVE BECAUSE THERE EXISTS ONLY ONE ENABLED CYCLE)
        If k = Li Then
            Li = Li - 1
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True 'To avoid cycled call of CheckedChanged
            chkHide(Index).Checked = False
            IgnoreClick = IgnoreClickOld
            ErrBeep()
            Exit Sub
        End If

        ' Edits are saved before rows are hidden, so the visibility pass reads current types.
        AcceptGridRows()

        Dim CurrIDVar As String = "", CurrTpVar As String = ""
        If L_RowIdx > -1 Then
            CurrIDVar = L_Var2D(L_RowIdx, 0)
            CurrTpVar = L_Var2D(L_RowIdx, 2)
        End If

        Dim NoneHidden As Boolean
        If k = -1 Then
            NoneHidden = True
        Else
            ' Counts in i the L_Var2D rows whose type is hidden; i starts at 0 and is passed to
            ' FillGridCount at the end.
            For n = UBound(L_Var2D, 1) To 0 Step -1
                VarTYHide = L_Var2D(n, 2)
                Dim TypeHidden As Boolean = chkHide(0).Checked And VarTYHide = ValTP.M
                TypeHidden = TypeHidden Or (chkHide(1).Checked And VarTYHide = ValTP.f)
                TypeHidden = TypeHidden Or (chkHide(2).Checked And VarTYHide = ValTP.n)

                If TypeHidden = True Then
                    NoneHidden = False
                    i = i + 1
                End If
            Next
            ' NoneHidden is True when no row is hidden by type, including the case where no box
            ' is checked.
            NoneHidden = i = 0

        End If

        Dim AnyVisible As Boolean = False, PrevVisible As Boolean = False
        Dim FirstFoundVarID As String = ""
        Dim FoundVarID As String = ""
        For Each myRow As DataGridViewRow In grdVar.Rows

            ' Rows whose type cell is Nothing keep their visibility and do not count toward
            ' AnyVisible.
            If IsNothing(grdVar.Rows(myRow.Index).Cells(2).Value) = False Then
                FoundVarID = grdVar.Rows(myRow.Index).Cells(0).Value.ToString
                VarTYHide = grdVar.Rows(myRow.Index).Cells(2).Value.ToString

                Dim TypeHidden As Boolean = chkHide(0).Checked And VarTYHide = ValTP.M
                TypeHidden = TypeHidden Or (chkHide(1).Checked And VarTYHide = ValTP.f)
                TypeHidden = TypeHidden Or (chkHide(2).Checked And VarTYHide = ValTP.n)

                ' Notes the first row that stays visible, used when the current variable becomes
                ' hidden.
                If FirstFoundVarID = "" Then If TypeHidden = False Then FirstFoundVarID = FoundVarID


                If TypeHidden = False Then
                    AnyVisible = True
                    ' PrevVisible is set when the previously current variable stays visible. That
                    ' row is then reselected; otherwise the first visible row becomes current.
                    If FoundVarID = CurrIDVar Then PrevVisible = True
                End If

                grdVar.Rows(myRow.Index).Visible = Not TypeHidden
            End If
        Next

        ' Add is allowed only when no row is hidden, and it also keeps the rules from Load (no
        ' streams, Info enabled).
        cmdAdd.Enabled = NoneHidden AndAlso PAR.VarTP <> "S" AndAlso cmdInfo.Enabled

        ' Delete needs Add enabled and at least one visible row, which is what AnyVisible records.
        cmdDelete.Enabled = cmdAdd.Enabled AndAlso AnyVisible

        ' The type column is locked while any row is hidden, so a type cannot be changed under an
        ' active filter.
        grdVar.Columns(2).ReadOnly = Not NoneHidden

        ' The current variable stays current if it is still visible; otherwise the first visible
        ' row is selected.
        If PrevVisible = True Then
            SetDgvRow(PAR.VarTP, CurrIDVar)
        ElseIf FirstFoundVarID <> "" Then    'Needs to upgrade current row to visible one
            SetDgvRow(PAR.VarTP, FirstFoundVarID)
        End If


        FillGridCount(i)

    End Sub
    ''' <summary>
    ''' Stores the index of user function VarID (looked up as "UE") in the Prep entry at position
    ''' VarPos for the given type.
    ''' </summary>
    Public Sub FindVariablePrepUDE(ByVal VarPos As Integer, ByVal VarTP As String, ByVal VarID As String)
        Select Case VarTP
            Case "S"
                BDT.PrepS(VarPos).UDE = GetVarPos("UE", VarID, "")
            Case "T"
                BDT.PrepT(VarPos).UDE = GetVarPos("UE", VarID, "")
            Case "P"
                BDT.PrepP(VarPos).UDE = GetVarPos("UE", VarID, "")
            Case "X"
                BDT.PrepX(VarPos).UDE = GetVarPos("UE", VarID, "")
            Case "EPS"
                BDT.PrepEps(VarPos).UDE = GetVarPos("UE", VarID, "")
            Case "V"
                BDT.PrepAux(VarPos).UDE = GetVarPos("UE", VarID, "")
        End Select
    End Sub
    ''' <summary>
    ''' The reverse of FindVariablePrepUDE: reads the function ID stored for a variable position; an
    ''' unknown type gives "".
    ''' </summary>
    Public Function GetUDEID(ByVal VarPos As Integer, ByVal VarTP As String) As String
        GetUDEID = ""

        Select Case VarTP
            Case "S"
                GetUDEID = BDT.UDE.ID(BDT.PrepS(VarPos).UDE)
            Case "T"
                GetUDEID = BDT.UDE.ID(BDT.PrepT(VarPos).UDE)
            Case "P"
                GetUDEID = BDT.UDE.ID(BDT.PrepP(VarPos).UDE)
            Case "X"
                GetUDEID = BDT.UDE.ID(BDT.PrepX(VarPos).UDE)
            Case "EPS"
                GetUDEID = BDT.UDE.ID(BDT.PrepEps(VarPos).UDE)
            Case "V"
                GetUDEID = BDT.UDE.ID(BDT.PrepAux(VarPos).UDE)
        End Select
    End Function
    '******************************************************************************************************

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 act as the Cancel and Help buttons; the key is still passed on to the base
        ' class afterwards.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
