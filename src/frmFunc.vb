' Provides a dialog for editing a list of functions and their coefficients, working directly on
' the shared BDT.F data and assigning the BDT_Old copy taken at load back to BDT unless the form
' is closed through OK. The left grid shows one function per row (ID, description, type) and is
' mirrored in L_Func, where grid row r corresponds to BDT.F position r + 1. The right grid shows
' the coefficient rows of the selected function, mirrored in L_Func2; for type 1 an extra
' coefficient is edited in txtEnth0. AcceptFunctions copies the left grid into L_Func and BDT.F,
' and it runs before add, delete, calculate, find and OK so that pending edits reach BDT first.
' Entering a new row calls RefillGrid2, which rebuilds the right grid for that function.
' Coefficient edits and selector choices are written straight into BDT.F.Coef and BDT.F.CoefA.
Imports System.Windows.Forms
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M06_Common2
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M18_GUI
Imports Torlafen.Net.M33_Tests
Imports Torlafen.Net.M54_Import
Imports Torlafen.Net.M38_Units
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2
Imports Torlafen.Net.M96_CharSet

Namespace Torlafen.Net
Public Class frmFunc

#Region " DEFINITION OF VARIABLES "

    Private L_Title As String 'title of the window
    Private L_Activated As Boolean 'has FRM WIN already been activated?
    Private L_KeyDownTxt As String 'Original text in cell
    Private L_KeyUpTxt As String 'New text in cell
    Private L_ColIdx As Integer 'Selected Column
    ''' <summary>
    ''' L_RowIdx indexes both the grid rows and the rows of L_Func. It is -1 after load, meaning no
    ''' row is selected, and cmdDelete, cmdFind and DefFunctionType check for this.
    ''' </summary>
    Private L_RowIdx As Integer 'Selected Row
    Private L_ColIdx2 As Integer  'Selected columnnr function values
    Private L_RowIdx2 As Integer  'selected rownr fucnction values
    Private L_FName As String 'Selected function ID
    ''' <summary>
    ''' 1-based position in BDT.F of the function shown in the right grid, and the first index of
    ''' every BDT.F.Coef and CoefA write in this form. 0 means no function.
    ''' </summary>
    Private L_FuncPos As Integer 'Selected function Nr
    Private L_FuncPos2 As Integer 'Selected function Nr
    Private L_LightBlueGreen As Integer 'Light Blue Green Excel color
    ''' <summary>
    ''' Editing TextBoxes of the two grids, kept so that the key handlers added in
    ''' EditingControlShowing can be removed again in CellLeave.
    ''' </summary>
    Private L_EditBox As TextBox
    Private L_EditBox2 As TextBox
    ''' <summary>
    ''' Value CloneObj returned for BDT at load. It is assigned back to BDT when loading fails or
    ''' the form closes without OK, and IsBDTChanged compares against it to set TSK.TaskChanged.
    ''' </summary>
    Private BDT_Old As TypeBDT
    ''' <summary>
    ''' Text mirror of the left grid with three columns: 0 ID, 1 description, 2 type number as text.
    ''' It always has at least one row, and a blank first ID means there are no functions.
    ''' </summary>
    Private L_Func(,) As String
    ''' <summary>
    ''' Rows of the right grid: column 0 row label, 1 coefficient value as text, 2 selected name.
    ''' Row r holds coefficient r + 1 of function L_FuncPos.
    ''' </summary>
    Private L_Func2(,) As String

#End Region

    Public Sub New()
        InitializeComponent()
        ' cmdAdd_Click has no Handles clause, so this line is what attaches it; grdFunc_KeyDown
        ' also reaches it through PerformClick.
        AddHandler cmdAdd.Click, AddressOf cmdAdd_Click
    End Sub

#Region " FRM EVENTS "

    Private Sub frmFunc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'initialize FRM variables


        Try

            CursorWait2Current()

            ' Taken first, so the catch block below and FormClosing can put BDT back as it was
            ' when the dialog opened.
            BDT_Old = CloneObj(BDT)
            ' Keeps grdFunc_CellValueChanged from writing into L_Func while FillGrid populates the
            ' cells.
            L_Activated = False
            L_LightBlueGreen = RGB(220, 255, 255)

            Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0) 'use FRM window font
            IgnoreClick = False 'at start of frm events are not ignored

            ' FillGrid must run before RefillGrid2, because it builds L_Func, which RefillGrid2
            ' reads at L_RowIdx.
            FillGrid() 'fill the data grid with functions
            ' Builds the right grid's columns with no function selected, so the grid exists even
            ' when the list of functions is empty.
            FillGrid2(0, "")
            DescForm() 'describe the frm

            L_Activated = True
            ' Row 0 is shown in the right grid at start. L_RowIdx is then reset to -1 so that
            ' delete, find and type selection do nothing until the user enters a cell.
            L_RowIdx = 0
            RefillGrid2()
            L_RowIdx = -1
            L_ColIdx = -1

            frmFunc_Resize(Nothing, Nothing) 'initial resize

            CenterToParent()

        Catch ex As Exception
            ErrBeep() 'alert

            G_LoadErr = True 'loading error or nnot all neccesary data is set = frm data are not saved
            ' A partly built dialog leaves BDT with the content it had at load.
            BDT = CloneObj(BDT_Old)
            DialogResult = Windows.Forms.DialogResult.Cancel
        Finally
            ' OK stays available only when TSK.AppVersion is 0 or a user ID is set. With OK
            ' disabled, FormClosing restores BDT without asking.
            cmdOK.Enabled = TSK.AppVersion = 0 OrElse USR.ID <> ""
            lblOK.Enabled = cmdOK.Enabled
            CursorDefault2Current()
        End Try
    End Sub

    Private Sub frmFunc_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'resize of FRM window

        If Me.WindowState = FormWindowState.Minimized Then ReturnRectangle()
        ' Minimum size is 650 x 300; any larger size is divided between the controls as below.
        If Width < 650 Then Width = 650 '- minimum width
        If Height < 300 Then Height = 300 '- minimum height

        Dim AdjustCoef As Double = 0.5

        ' Example: a form 1000 wide with a ToolStrip 100 wide gives grdFunc a width of 450. The
        ' buttons sit one pixel right of it, and grdFunc2 starts 8 pixels past the buttons.
        grdFunc.Width = AdjustCoef * (Width - ToolStrip1.Width) '50% width for left grid and button "Add"
        cmdAdd.Left = grdFunc.Left + grdFunc.Width + 1
        cmdDelete.Left = cmdAdd.Left
        cmdCalc.Left = cmdAdd.Left
        cmdInfo.Left = cmdAdd.Left
        grdFunc2.Left = cmdAdd.Left + cmdAdd.Width + 8

        grdFunc2.Width = ToolStrip1.Left - grdFunc2.Left - 1 'rest for right grid "Function values"
        ' The row under the right grid is split into two equal fields followed by the button. With
        ' grdFunc2 300 wide and cmdEnth0 20 wide, txtEnth0 and lblEnth0Aux get 140 each.
        txtEnth0.Width = (grdFunc2.Width - cmdEnth0.Width) / 2 'lengths of heat function
        lblEnth0Aux.Width = txtEnth0.Width
        lblEnth0.Width = txtEnth0.Width
        txtEnth0.Left = grdFunc2.Left 'its positions
        lblEnth0Aux.Left = txtEnth0.Left + txtEnth0.Width
        cmdEnth0.Left = lblEnth0Aux.Left + lblEnth0Aux.Width
        ' lblEnth0 is right-aligned to the button and lblValue to lblEnth0Aux, so these captions
        ' end where their fields end, one row above them.
        lblEnth0.Left = cmdEnth0.Left - lblEnth0.Width
        lblValue.Left = lblEnth0Aux.Left - lblValue.Width

        ' Column widths are proportions of the grid widths, so they are recomputed after the grids
        ' are resized.
        ResizeDBGridCols() 'Resize grid
        ResizeDBGridCols2() 'Resize grid
    End Sub

    Private Sub frmFunc_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'remove data from oX
        If DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        ' When OK is disabled, closing always discards the edits without a question.
        If Not cmdOK.Enabled Then
            BDT = CloneObj(BDT_Old) 'restore BDT
            Exit Sub
        End If

        ' Every close other than OK arrives here. If BDT differs from the load copy, the user must
        ' confirm; answering No cancels the close and clears DialogResult so that the Cancel
        ' button does not end the dialog.
        TSK.TaskChanged = IsBDTChanged(BDT_Old)
        If TSK.TaskChanged Then
            Dim str As String = Msg(894) & vbNewLine & Msg(938)
            If MsgBox(str, MsgBoxStyle.Question + MsgBoxStyle.YesNo, L_Title & ":") <> MsgBoxResult.Yes Then
                DialogResult = Windows.Forms.DialogResult.None
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' After confirmation, or when nothing changed, BDT reverts to the load copy, so only cmdOK
        ' keeps edits.
        BDT = CloneObj(BDT_Old) 'restore BDT
    End Sub

#End Region

#Region " FRM  GRID OF FUNCTIONS "

    Private Sub grdFunc_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc.CellContentClick

    End Sub

    Private Sub grdFunc_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc.CellEnter
        ' The right grid is rebuilt only when the row changes; moving between cells of the same
        ' row leaves it untouched.
        If L_RowIdx <> e.RowIndex Then
            L_RowIdx = e.RowIndex
            RefillGrid2()
        End If
        L_ColIdx = e.ColumnIndex
    End Sub

    Private Sub grdFunc_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc.CellClick

        Select Case e.ColumnIndex
            ' Column 2 is a button column. The indices are taken from the event before
            ' DefFunctionType runs, because it acts only when L_RowIdx is at least 0 and L_ColIdx
            ' is 2.
            Case 2 'Column with type function
                L_RowIdx = e.RowIndex
                L_ColIdx = e.ColumnIndex
                DefFunctionType()
                Exit Sub
        End Select

    End Sub

    Private Sub grdFunc_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc.CellValueChanged
        ' Ignored during load, while FillGrid adds rows.
        If Not L_Activated Then Exit Sub
        Dim Temp As String = ""

        'update array L_Funcs
        If Not IsNothing(grdFunc.CurrentCell.Value) Then Temp = grdFunc.CurrentCell.Value.ToString
        ' A Nothing value is stored as an empty string, so an edited cell never leaves Nothing in
        ' L_Func.
        L_Func(e.RowIndex, e.ColumnIndex) = Temp
    End Sub

    Private Sub grdFunc_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc.CellLeave
        'delete events which control KeyUp and KeyDown
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex
        If L_EditBox Is Nothing Then Exit Sub
        ' The grid reuses its editing TextBox. Without this removal, each later
        ' EditingControlShowing would subscribe the same handlers again and every key would run
        ' them several times.
        RemoveHandler L_EditBox.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox_KeyDown)
        RemoveHandler L_EditBox.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf Me.L_EditBox_KeyPress)
        RemoveHandler L_EditBox.KeyUp, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox_KeyUp)
    End Sub

    Private Sub grdFunc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdFunc.KeyDown

        ' True only for Enter in the last column of the last row; that key then adds a new
        ' function instead of moving the selection.
        Dim bKeyReturn As Boolean = L_RowIdx = grdFunc.Rows.Count - 1 AndAlso L_ColIdx = grdFunc.ColumnCount - 1 AndAlso e.KeyCode = Windows.Forms.Keys.Return

        ' Keys values for letter keys equal the uppercase character codes, so Keys.F (70) gives
        ' "F" and only letter keys match the pattern. DefFunctionType still ignores them unless
        ' column 2 is current.
        Dim strChar As String = ChrW(e.KeyCode) 'returns A...Z
        Const chList As String = "[A-Z]"

        If bKeyReturn Then
            e.Handled = True 'disable enter key
            cmdAdd.PerformClick() 'add next row on grid
        ElseIf strChar Like chList Then
            DefFunctionType() 'ASCII key 65  až 90
        Else
            Grid_KeyDownInside(grdFunc, 0, e, L_ColIdx)
        End If
    End Sub

    Private Sub grdFunc_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grdFunc.KeyPress

    End Sub

    Private Sub grdFunc_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdFunc.KeyUp

    End Sub

    Private Sub grdFunc_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdFunc.EditingControlShowing
        ' Only the text columns 0 and 1 get key handlers. Column 2 is a button column and changes
        ' only through the type selector.
        Select Case L_ColIdx
            Case 0, 1
                L_EditBox = CType(e.Control, TextBox)
                If L_EditBox Is Nothing Then Exit Sub
                AddHandler L_EditBox.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox_KeyDown)
                AddHandler L_EditBox.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf Me.L_EditBox_KeyPress)
                AddHandler L_EditBox.KeyUp, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox_KeyUp)
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub L_EditBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Text as it was before this key, kept in L_KeyDownTxt.
        L_KeyDownTxt = grdFunc.CurrentCell.EditedFormattedValue.ToString
    End Sub

    Private Sub L_EditBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'allows or disallows to press key
        Dim code As Integer = Asc(e.KeyChar)
        If code = 8 Then Exit Sub 'backspace

        ' Column 0 is filtered by AllowedKeys as a name and column 1 as a description. e.KeyChar
        ' is then rebuilt from code, so any change AllowedKeys makes to code is what reaches the
        ' cell.
        Select Case L_ColIdx
            Case 0
                AllowedKeys("NAME", code)
            Case 1
                AllowedKeys("DESC", code)
            Case 2 'Only by button
                Exit Sub
        End Select


        e.KeyChar = Chr(code)
    End Sub

    Private Sub L_EditBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        L_KeyUpTxt = grdFunc.CurrentCell.EditedFormattedValue.ToString.Trim
    End Sub

#End Region

#Region " FRM GRID OF FUNCTIONS VALUES "

    Private Sub grdFunc2_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc2.CellContentClick

    End Sub

    Private Sub grdFunc2_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc2.CellClick
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex

        ' Only column 2 opens the name selector. The row and column are recorded first because
        ' DefAuxName reads them.
        Select Case e.ColumnIndex
            Case 2 'Column with type function
                L_RowIdx2 = e.RowIndex
                L_ColIdx2 = e.ColumnIndex
                DefAuxName()
                Exit Sub
        End Select
    End Sub

    Private Sub grdFunc2_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc2.CellEnter
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex
    End Sub

    Private Sub grdfunc2_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc.CellValueChanged
        If Not L_Activated Then Exit Sub
        Dim Temp As String = ""

        If grdFunc2.RowCount > 0 AndAlso Not IsNothing(grdFunc2.CurrentCell.Value) Then Temp = grdFunc2.CurrentCell.Value.ToString
    End Sub

    Private Sub grdFunc2_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFunc2.CellLeave
        'delete events which control KeyUp and KeyDown
        If L_EditBox2 Is Nothing Then Exit Sub
        ' Same cleanup as for grdFunc, here for the right grid's editing TextBox.
        RemoveHandler L_EditBox2.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox2_KeyDown)
        RemoveHandler L_EditBox2.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf Me.L_EditBox2_KeyPress)
        RemoveHandler L_EditBox2.KeyUp, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox2_KeyUp)
    End Sub

    Private Sub grdFunc2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdFunc2.KeyDown
        Dim strChar As String = ChrW(e.KeyCode) 'returns A...Z
        Const chList As String = "[A-Z]"

        ' Letter keys open the name selector only on the last column (2). On other columns they go
        ' to Grid_KeyDownInside as grid 1, like any other key.
        If strChar Like chList AndAlso L_ColIdx2 = grdFunc2.Columns.Count - 1 Then
            DefAuxName() 'ASCII key 65  až 90
        Else
            Grid_KeyDownInside(grdFunc2, 1, e, L_ColIdx2)
        End If
    End Sub

    Private Sub grdFunc2_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdFunc2.EditingControlShowing

        ' Only column 1, the coefficient value, is editable text. Columns 0 and 2 are read-only
        ' (see CreateColumns2) and get no handlers.
        Select Case L_ColIdx2
            Case 0
            Case 1
                L_EditBox2 = CType(e.Control, TextBox)
                If L_EditBox2 Is Nothing Then Exit Sub
                AddHandler L_EditBox2.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox2_KeyDown)
                AddHandler L_EditBox2.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf Me.L_EditBox2_KeyPress)
                AddHandler L_EditBox2.KeyUp, New System.Windows.Forms.KeyEventHandler(AddressOf Me.L_EditBox2_KeyUp)
            Case 2

        End Select

    End Sub

    Private Sub L_EditBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        L_KeyDownTxt = grdFunc2.CurrentCell.EditedFormattedValue.ToString
    End Sub

    Private Sub L_EditBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grdFunc2.KeyPress
        'allows or disallows to press key
        Dim code As Integer = Asc(e.KeyChar)
        If code = 8 Then Exit Sub 'backspace
        ' Refreshed on every key except backspace, so KeyUp can fall back to the text as it was
        ' before this key.
        L_KeyDownTxt = grdFunc2.CurrentCell.EditedFormattedValue.ToString.Trim

        Select Case L_ColIdx2
            Case 0
                Exit Sub
            Case 1 'Heat capacity
                ' Column 1 is filtered with the "V" rule, the same rule used for txtEnth0.
                AllowedKeys("V", code)
            Case 2 'Only by button
                Exit Sub
        End Select

        e.KeyChar = Chr(code)
    End Sub

    Private Sub L_EditBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        L_KeyUpTxt = grdFunc2.CurrentCell.EditedFormattedValue.ToString.Trim
        ' Only column 1 is checked. If the trimmed text fails IsValueTextOK, the cell is reset to
        ' the text captured before the key, the caret moves to its end, and that older text is
        ' what gets stored.
        Select Case grdFunc2.CurrentCell.ColumnIndex
            Case 0
            Case 1
                If Not IsValueTextOK(L_KeyUpTxt) Then
                    ErrBeep()
                    grdFunc2.CurrentCell.Value = L_KeyDownTxt
                    grdFunc2.RefreshEdit()
                    L_EditBox2.SelectionLength = 0
                    L_EditBox2.SelectionStart = L_KeyDownTxt.Length
                    L_KeyUpTxt = L_KeyDownTxt
                End If
                ' Row r of the right grid is coefficient r + 1 of function L_FuncPos. For example,
                ' typing 2.5 in row 0 sets BDT.F.Coef(L_FuncPos, 1) to 2.5 through Val, and text
                ' that Val cannot parse gives 0.
                L_Func2(L_RowIdx2, 1) = L_KeyUpTxt
                BDT.F.Coef(L_FuncPos, L_RowIdx2 + 1) = Val(L_Func2(L_RowIdx2, 1))
            Case 2
        End Select
    End Sub

#End Region

#Region " TXT ENTH "

    Private Sub txtEnth0_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEnth0.KeyDown
        ' Text before the key, passed to Text_KeyUp in the KeyUp handler.
        L_KeyDownTxt = (txtEnth0.Text & "").Trim
    End Sub

    Private Sub txtEnth0_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEnth0.KeyPress
        Dim code As Integer = Asc(e.KeyChar)
        ' Filters the key with the "V" rule and passes on whatever code AllowedKeys leaves.
        AllowedKeys("V", code)
        e.KeyChar = Chr(code)
    End Sub

    Private Sub txtEnth0_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEnth0.KeyUp
        L_KeyUpTxt = (txtEnth0.Text & "").Trim
        Text_KeyUp(txtEnth0, L_KeyDownTxt, e.KeyCode)
        ' When KeyValue is 0 after Text_KeyUp, the text from KeyDown is stored instead of the
        ' current text.
        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt
        ' Coefficient 4 has no grid row; this box is its only editor, and it is shown only for
        ' type 1.
        BDT.F.Coef(L_FuncPos, 4) = Val(L_KeyUpTxt)
    End Sub

    Private Sub txtEnth0_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEnth0.TextChanged
        'never call other events inside this event, bacause the events flow is corrupted
    End Sub

#End Region

#Region " COMMAND BUTTONS GRID 1 "

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Adds a function with a free ID as the last row; row r stays function r + 1.
        If IsLimitReached("F") Then Exit Sub
        Dim TheName As String = ""
        ' Grid edits are pushed into BDT.F before the count grows. Otherwise FuncArray below would
        ' rebuild L_Func and the grid from older BDT data and lose them.
        AcceptFunctions()
        ' After the count grows, UpdateArrays runs, FreeName picks an ID, PutName stores it at the
        ' new last position, and that position's description is blanked.
        EnhanceVarCount("F")
        UpdateArrays()
        FreeName("F", TheName)
        PutName("F", TheName)
        BDT.F.Desc(BDT.F.n) = ""
        FuncArray()
        FillRows()
        ' The new function is position BDT.F.n, which is grid row BDT.F.n - 1. Making its first
        ' cell current puts the selection there, and RefillGrid2 shows its coefficients.
        L_RowIdx = BDT.F.n - 1
        L_ColIdx = 0
        grdFunc.CurrentCell = grdFunc.Rows(L_RowIdx).Cells(L_ColIdx)
        RefillGrid2()
        ResizeDBGridCols()
        grdFunc.Focus()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        ' Nothing happens until a row has been entered, because L_RowIdx is -1 after load.
        If L_RowIdx < 0 Then Exit Sub
        Dim ID As String = grdFunc.SelectedCells.Item(0).OwningRow.Cells(0).FormattedValue.ToString

        AcceptFunctions()
        L_RowIdx = GetArrayIdx(0, ID, L_Func)
        Dim strIDCls As String = ""
        Dim strDescCls As String = ""
        ' A function still in use is not deleted. VariableInUse is called only when
        ' IsAccessoryFree returns an empty strIDCls; otherwise the method just exits.
        If Not IsAccessoryFree("F", L_RowIdx + 1, L_Func, strIDCls, strDescCls) Then
            If strIDCls = "" Then VariableInUse("F", L_Func(L_RowIdx, 0), strDescCls)
            Exit Sub
        End If

        ' The same row is removed from L_Func, from BDT.F at position row + 1 and from the grid,
        ' so row r still matches position r + 1 in all three.
        DelRowsArray2D(L_Func, L_RowIdx, 1) 'remove function from array
        DelAccessory("F", L_RowIdx + 1) 'remove functions from array BDT.Func
        grdFunc.Rows.RemoveAt(L_RowIdx) 'remove function from the grid
        ResizeDBGridCols() 'Resize grid cols width
        ' Selection moves to the row that took the deleted one's place, or to the new last row.
        ' Deleting row 2 of rows 0 to 4 keeps index 2 (the former row 3); deleting row 4 gives 3.
        If L_RowIdx > grdFunc.Rows.Count - 1 Then L_RowIdx = grdFunc.Rows.Count - 1

        ' With no functions left, the right grid is rebuilt empty for position 0.
        If L_RowIdx < 0 Then
            L_FuncPos = 0
            FillGrid2(L_FuncPos, "")
        Else
            L_ColIdx = 0
            grdFunc.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
            grdFunc.CurrentCell = grdFunc.Rows(L_RowIdx).Cells(L_ColIdx)
            RefillGrid2() 'Fill and resize grid of presure fucntion
            grdFunc.Focus()
        End If
    End Sub

    Private Sub cmdCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalc.Click
        'calculate selected function and write result to enthalpy
        AcceptFunctions()
        ' Nothing is calculated when there are no functions (a single row with a blank ID) or no
        ' BDT.T entries to choose from.
        If L_Func.Length = 0 Then Exit Sub
        If UBound(L_Func) = 0 And L_Func(0, 0) = "" Then Exit Sub
        If BDT.T.n = 0 Then Exit Sub

        SEL.DstTP = "T"
        SEL.SelID = ""

        ' cmdCalc.Tag remembers the last chosen ID so the selector opens on it next time. It is
        ' updated at the end, even after a failed calculation.
        If Not IsNothing(cmdCalc.Tag) Then SEL.SelID = cmdCalc.Tag.ToString
        Dim Row As Integer, FuncPos As Integer = 0, CError As Boolean
        Dim TC As Double, H As Double, T As Double, TMsg As String
        Dim F As Double, FMsg As String, HMsg As String, Funcmsg As String


        Dim frmSelec As New frmSelec 'define new FRM windows
        Dim Status As DialogResult = frmSelec.ShowDialog()

        If Not Status = Windows.Forms.DialogResult.OK Then Exit Sub

        ' The chosen ID is looked up in BDT.T.ID, and a result below 1 ends the calculation
        ' without a message.
        Row = GetVectorIdx(1, SEL.SelID, BDT.T.ID)
        If Row < 1 Then Exit Sub
        T = GetVarInpValue("T", Row)

        ' The input is converted with GetKelvin from the unit in BDT.U.Temp before either
        ' calculation. H is later converted from the base unit to BDT.U.Spen for display.
        TC = GetKelvin(BDT.U.Temp, T)
        FuncPos = L_FuncPos
        ' CError comes back True when the calculation fails. Heat capacity is computed only after
        ' enthalpy succeeds.
        H = GetStrmEnth(0, FuncPos, TC, 0, 0, CError)

        'procedure:
        Funcmsg = Msg(246) & " " & BDT.F.ID(FuncPos) & ":"

        If CError = False Then
            H = RecalcSE(BaseUnit("SE"), BDT.U.Spen, H)
            HMsg = Round4(H)
            TMsg = Msg(134) & " = " & Round4(T) & " " & BDT.U.Temp
            TMsg = TMsg & vbNewLine & Msg(226) & ", H = " & HMsg & " " & BDT.U.Spen
            ' Heat capacity uses the same function position and converted temperature. If it
            ' fails, the message shows only the temperature and enthalpy lines.
            F = GetCustomHT(FuncPos, TC, 0, CError)

            If CError = False Then
                F = RecalcCP(BaseUnit("CP"), GetSHeatUnit(BDT.U.Spen, BDT.U.Temp), F)
                FMsg = Round4(F)
                TMsg = TMsg & vbNewLine & Msg(226) & ", CP = " & FMsg & " " & GetSHeatUnit(BDT.U.Spen, BDT.U.Temp)
            End If

            MsgBox(TMsg, MsgBoxStyle.Information, Funcmsg)

        Else
            ErrBeep()
            ' An enthalpy failure shows a single critical message and no values.
            MsgBox(Msg(226) & " = " & LCase(Msg(1429)), MsgBoxStyle.Critical, Funcmsg)
        End If
        cmdCalc.Tag = SEL.SelID

    End Sub

    Private Sub cmdInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        'show tagged variables and selections
        'find row which is selected to display help about the fuction

        Dim strHeader As String
        Dim strBodyS() As String
        Dim strBodyV() As String

        Dim ind As Integer
        Dim Row As Integer

        If BDT.F.n = 0 Then
            ErrBeep()
            Exit Sub
        End If

        ' WhereVarUsed receives the position of the function shown in the right grid, not the
        ' focused row. With no functions the button only beeps.
        Row = L_FuncPos
        WhereVarUsed("F", Row)
    End Sub

    Private Sub cmdEnth0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnth0.Click
        'composition for enthalpy
        SEL.DstTP = "V*"
        SEL.SelID = lblEnth0Aux.Text

        Dim frmSelec As New frmSelec 'define new FRM windows
        Dim Status As DialogResult = frmSelec.ShowDialog()

        If Not Status = Windows.Forms.DialogResult.OK Then Exit Sub
        lblEnth0Aux.Text = SEL.SelID
        BDT.F.CoefA(L_FuncPos, 4) = GetVarPos("V", SEL.SelID)

    End Sub

#End Region

#Region " COMAND BUTTONS TOP RIGHT "

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Accept values in tabs
        Dim A As Integer = 0, C As Integer = 0, SF As Double = 0

        AcceptFunctions()
        ' A failed grid check blocks OK only when functions exist. With none, IsGridAccepted
        ' returns False for the empty grid, and the dialog can still be accepted.
        If Not IsGridAccepted() Then
            If BDT.F.n > 0 Then Exit Sub
        End If

        ' Each function needs a nonzero sum of the absolute values GetFCoef returns: coefficients
        ' 1 and 2 for all types, plus 3 and 4 for type 1. Type 2 with 0 and 0 is rejected; type 1
        ' with 0, 0, 0, 5 passes.
        For A = 1 To BDT.F.n
            SF = 0
            For C = 1 To 2
                SF = SF + Math.Abs(GetFCoef(A, C, True))
            Next C

            For C = 3 To 4
                If Int(BDT.F.Coef(A, 0)) <> 1 Then Exit For
                SF = SF + Math.Abs(GetFCoef(A, C, True))
            Next C

            ' The first offending function is reported, its ID cell is selected and scrolled to,
            ' and the dialog stays open.
            If IsEQZero(SF) Then
                L_RowIdx = GetArrayIdx(0, BDT.F.ID(A), L_Func)
                If L_RowIdx >= 0 Then
                    L_ColIdx = 0
                    Dim str As String = Msg(133) & " " & BDT.F.ID(A) & ":"
                    Dim strDesc As String = Msg(1230)
                    strDesc = strDesc & vbNewLine & Msg(1507)
                    ErrBeep()
                    MsgBox(strDesc, MsgBoxStyle.Critical, str)
                    grdFunc.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
                    grdFunc.FirstDisplayedCell = grdFunc.CurrentCell
                    Exit Sub
                End If
            End If
        Next A

        ' Types other than 1 use only coefficients 1 and 2, so entries 3 and 4 of Coef and CoefA
        ' are zeroed before accepting. A function switched from type 1 to type 2 therefore keeps
        ' no old third or fourth value.
        For A = 1 To BDT.F.n
            If Int(BDT.F.Coef(A, 0)) <> 1 Then
                For C = 3 To 4
                    BDT.F.Coef(A, C) = 0
                    BDT.F.CoefA(A, C) = 0
                Next C
            End If
        Next A

        TSK.TaskChanged = IsBDTChanged(BDT_Old)
        ' Setting DialogResult closes the modal dialog, and FormClosing then leaves BDT as edited.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        'export to excel

        If BDT.F.n = 0 Then ErrBeep() : Exit Sub

        Dim C As Integer = 0, A As Integer = 0
        Dim SheetName() As String
        Dim SheetTags() As String
        Dim Data()(,) As String
        Dim ColsInfo()() As String
        Dim FormatsInfo()() As String
        Dim DArr(,) As String
        Dim SheetCount As Integer = 1

        ' SheetCount is 1, so every per-sheet array gets indexes 0 and 1, one per sheet.
        ReDim SheetName(SheetCount), SheetTags(SheetCount), Data(SheetCount), ColsInfo(SheetCount), FormatsInfo(SheetCount)
        For A = 0 To SheetCount
            Data(A) = Nothing
        Next

        'first sheet - Compositions
        SheetName(0) = Msg(875) & " - " & Msg(2277)
        SheetTags(0) = "Use"
        ' Sheet 1 headers and formats are filled from index 1 to 5, all in text format "@".
        Dim Cols(5) As String, Format(UBound(Cols)) As String
        For A = 1 To UBound(Format) : Format(A) = "@" : Next A

        Cols(1) = grdFunc.Columns(0).HeaderText
        Cols(2) = grdFunc.Columns(1).HeaderText
        Cols(3) = Msg(2277)
        Cols(4) = Msg(781)
        Cols(5) = Msg(1141)
        ColsInfo(0) = Cols
        FormatsInfo(0) = Format
        Data(0) = GetUsedArray("F", L_Func)

        'second sheet - functions values

        SheetName(1) = lblTitle0.Text
        SheetTags(1) = Msg(875, 0)
        ' Sheet 2 has headers 1 to 11. DArr has one row per function and columns 0 to 10, and DArr
        ' column k holds the data headed by Cols(k + 1).
        ReDim Cols(11), Format(UBound(Cols)), DArr(BDT.F.n - 1, UBound(Cols) - 1) 'data array
        Dim FuncHead() As String = {Msg(198, 0), Msg(199, 0), Msg(200, 0), Msg(201, 0)}

        Cols(1) = grdFunc.Columns(0).HeaderText : Format(1) = "@"
        Cols(2) = grdFunc.Columns(1).HeaderText : Format(2) = "@"
        Cols(3) = grdFunc.Columns(2).HeaderText : Format(3) = "@"
        ' Odd columns 5, 7, 9 and 11 carry the name headers for coefficients 1 to 4 in text
        ' format. For example, A = 9 gives FuncHead(2) & "-" & Msg(833).
        For A = 5 To UBound(Format) Step 2
            Cols(A) = FuncHead(CInt((A - 5) / 2)) & "-" & Msg(833)
            Format(A) = "@"
        Next

        ' Even columns 4, 6, 8 and 10 carry coefficient values with no fixed format. The last of
        ' them, column 10, also gets the unit from GetTaskUnit("RH", True).
        For A = 4 To UBound(Format) - 1 Step 2
            Cols(A) = FuncHead(CInt((A - 4) / 2))
            Format(A) = ""
        Next
        Cols(UBound(Format) - 1) &= " " & GetTaskUnit("RH", True)

        For A = 1 To BDT.F.n
            DArr(A - 1, 0) = BDT.F.ID(A)
            DArr(A - 1, 1) = BDT.F.Desc(A)
            DArr(A - 1, 2) = Str(Int(BDT.F.Coef(A, 0)))
            ' Coefficient C goes to DArr column 1 + 2C and its name to column 2 + 2C, so C = 1
            ' fills columns 3 and 4 and C = 4 fills 9 and 10. Zero values are left blank.
            For C = 1 To 2
                If IsNonZero(BDT.F.Coef(A, C)) Then DArr(A - 1, 1 + 2 * C) = Str(BDT.F.Coef(A, C))
                DArr(A - 1, 2 + 2 * C) = BDT.A.ID(BDT.F.CoefA(A, C))
            Next C

            ' Coefficients 3 and 4 are exported only for type 1; for other types those cells stay
            ' empty.
            For C = 3 To 4
                If Int(BDT.F.Coef(A, 0)) <> 1 Then Exit For
                If IsNonZero(BDT.F.Coef(A, C)) Then DArr(A - 1, 1 + 2 * C) = Str(BDT.F.Coef(A, C))
                DArr(A - 1, 2 + 2 * C) = BDT.A.ID(BDT.F.CoefA(A, C))
            Next C
        Next

        ColsInfo(1) = Cols : FormatsInfo(1) = Format
        ' GetFuncArray returns DArr with rows and columns swapped, so each function becomes a
        ' column of the result.
        Data(1) = GetFuncArray(UBound(Format), DArr)

        PrepareExcelPath("PRINT")

        SaveExcelSheets(Me, SheetName, SheetTags, ColsInfo, FormatsInfo, Data, 7)
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click

        If L_RowIdx < 0 Then ErrBeep() : Exit Sub

        AcceptFunctions()

        ' FindItem opens the selector on the current function's ID. The chosen ID's position minus
        ' 1 is its grid row.
        Dim ID As String = FindItem(L_Func(L_RowIdx, 0))

        If ID = "" Then Exit Sub
        L_RowIdx = GetVarPos("F", ID, "") - 1
        If L_RowIdx < 0 Then Exit Sub
        grdFunc.Rows(L_RowIdx).Cells(0).Selected = True

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Call ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The grid check only beeps here. Cancel proceeds regardless, and FormClosing decides,
        ' after asking, whether BDT is restored.
        If Not IsGridAccepted(False) Then ErrBeep()
        TSK.TaskChanged = IsBDTChanged(BDT_Old)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

#Region " DESCRIPTION OF FRM "

    Sub DescForm()
        L_Title = Msg(2198) 'Funcion

        Text = GetTaskCapt(False) & " [" & L_Title & "]"
        lblTitle0.Text = Msg(875) 'variables
        lblTitle1.Text = ""
        lblTitle2.Text = "(" & Msg(1840) & " " & GetTaskUnit("F") & ")" 'Row text for technical pressure
        lblTitle3.Text = Msg(2197) & " [kJ/kg]: " 'heat function values 
        lblTitle4.Text = ""
        ' The initial text is kept in Tag so FillGrid2 can restore it each time the right grid is
        ' refilled.
        lblTitle3.Tag = lblTitle3.Text    'Last value stored here
        lblValue.Text = Msg(201, 0)
        lblEnth0.Text = Msg(833) 'composition for heat capasity, enth0
        SetTooltipText(cmdEnth0, Msg(833), True)
        ' Ampersands mark access keys in button captions, so they are removed for these plain
        ' labels.
        lblOK.Text = Msg(616).Replace("&", "")
        lblCancel.Text = Msg(619).Replace("&", "")
        lblFind.Text = "Find"
        lblExcel.Text = Msg(2004).Replace("&", "")
        lblHelp.Text = Msg(643).Replace("&", "")
        cmdOK.ToolTipText = Msg(22)   'accept changes
        cmdCancel.ToolTipText = Msg(23) 'cancel changes
        cmdFind.ToolTipText = "Find item"
        cmdExcel.ToolTipText = Msg(1464)    'Representation of data table in XLS file
        cmdHelp.ToolTipText = Msg(962)    'print table of users

        cmdAdd.Text = ""
        cmdDelete.Text = ""
        cmdInfo.Text = "?"

        SetTooltipText(cmdAdd, Msg(418), True) 'add row
        SetTooltipText(cmdDelete, Msg(419), True) 'delete row
        SetTooltipText(cmdInfo, Msg(2277), True) 'which row and how many times function is used

        SetHelpID(Me, 28)
    End Sub

#End Region

#Region " DESCRIPTION OF FUNCTIONS AND FUNCTION VALUES "

    Private Sub FuncArray()
        'table of FRM elements
        Dim A As Integer

        ' At least one row always exists, so L_Func(0, 0) can be tested without a bounds check;
        ' with no functions it stays blank.
        ReDim L_Func(0, 2)
        If BDT.F.n > 0 Then ReDim L_Func(BDT.F.n - 1, 2) '0-column ID, 1 - description, 2 - type

        L_Func(0, 2) = (L_Func(0, 0) & "").Trim
        For A = 1 To BDT.F.n
            L_Func(A - 1, 0) = BDT.F.ID(A)
            L_Func(A - 1, 1) = BDT.F.Desc(A) & ""
            ' Str adds a leading space to non-negative numbers, hence the Trim: Str(1) is " 1" and
            ' is stored as "1".
            L_Func(A - 1, 2) = Trim(Str(BDT.F.Coef(A, 0)))
        Next A
    End Sub

    Private Sub FuncArray2(ByVal FuncPos As Integer, ByVal strFName As String)
        'table of FRM elements
        Dim A As Integer

        ' Reset to one empty row with the coefficient 4 controls blank; this is what remains when
        ' no function is given.
        ReDim L_Func2(0, 2)     'definition of array
        txtEnth0.Text = ""
        lblEnth0Aux.Text = ""
        ' Position 0 or a blank name skips the filling and only sets visibility.
        If FuncPos = 0 Then GoTo L0
        strFName = Trim(strFName)
        If strFName = "" Then GoTo L0
        Dim Header() As String

        ' Type 1 shows coefficients 1 to 3 in the grid plus coefficient 4 in txtEnth0. All other
        ' types show only coefficients 1 and 2.
        If Int(BDT.F.Coef(FuncPos, 0)) = 1 Then
            ReDim L_Func2(2, 2)
            Header = {Msg(198, 0), Msg(199, 0), Msg(200, 0)}    'name diferent for advanced composition
        Else
            ReDim L_Func2(1, 2)     'definition of array
            Header = {Msg(192), Msg(204)}     'name for heat capacity, symbol for pressure
        End If

        For A = 0 To UBound(L_Func2)
            L_Func2(A, 0) = Header(A)
            ' Row A takes coefficient A + 1, because column 0 of BDT.F.Coef holds the type. The
            ' name is shown through BDT.A.ID of the stored CoefA position.
            L_Func2(A, 1) = Str(BDT.F.Coef(FuncPos, A + 1)) 'skip ID of function
            L_Func2(A, 2) = BDT.A.ID(BDT.F.CoefA(FuncPos, A + 1)) & ""
        Next A
        txtEnth0.Text = Str(BDT.F.Coef(FuncPos, 4))
        lblEnth0Aux.Text = BDT.A.ID(BDT.F.CoefA(FuncPos, 4)) & ""
L0:
        ' Visibility of the coefficient 4 controls follows the type at FuncPos; ResizeDBGridCols2
        ' sets it again from L_FuncPos.
        lblTitle3.Visible = Int(BDT.F.Coef(FuncPos, 0)) = 1
        lblTitle4.Visible = Int(BDT.F.Coef(FuncPos, 0)) = 1
        txtEnth0.Visible = Int(BDT.F.Coef(FuncPos, 0)) = 1
        lblEnth0Aux.Visible = Int(BDT.F.Coef(FuncPos, 0)) = 1
        cmdEnth0.Visible = Int(BDT.F.Coef(FuncPos, 0)) = 1

    End Sub

    Public Sub FillGrid()
        FuncArray()
        ' CreateColumns appends columns without clearing them. In this form FillGrid runs only at
        ' load, and cmdAdd refreshes with FuncArray and FillRows alone.
        CreateColumns()
        FillRows()
        If grdFunc.Rows.Count = 0 Then Exit Sub
        grdFunc.Rows(0).Cells(0).Selected = True
    End Sub

    Public Sub FillGrid2(ByVal FuncPos As Integer, ByVal FName As String)
        FuncArray2(FuncPos, FName)
        CreateColumns2()
        FillRows2()
        ' With no rows (no function, or a blank first label), the method stops before setting
        ' lblTitle1.
        If grdFunc2.Rows.Count = 0 Then Exit Sub
        grdFunc2.Rows(0).Cells(0).Selected = True
        lblTitle3.Text = lblTitle3.Tag.ToString

        lblTitle1.Text = Msg(133) & ": " 'Function
        ' The title uses L_FName and the type at L_FuncPos rather than the parameters, so callers
        ' set those fields first. Types outside 1 to 3 add no type text.
        If L_FName <> "" Then lblTitle1.Text = L_FName & ": " 'Function & ": "
        Select Case Int(BDT.F.Coef(L_FuncPos, 0))
            Case 1
                lblTitle1.Text &= Msg(119) & " " & Msg(120, 0).Replace(" ", "") 'Advanced Gibbs polynome
            Case 2
                lblTitle1.Text &= Msg(203) 'Peng Robinson (C-code)
            Case 3
                lblTitle1.Text &= Msg(113) 'Transactions
        End Select

    End Sub

    Public Sub RefillGrid2()
        ' The row's ID is resolved to its BDT.F position with GetVarPos. If that gives 0 or less,
        ' the right grid keeps its previous content, but it is resized either way.
        L_FuncPos = GetVarPos("F", L_Func(L_RowIdx, 0)) 'find ID
        If L_FuncPos > 0 Then
            L_FName = L_Func(L_RowIdx, 0)
            FillGrid2(L_FuncPos, L_FName)
        End If
        ResizeDBGridCols2()
    End Sub

#End Region

#Region "RESIZE DBGRID "

    Public Sub ResizeDBGridCols()
        'resize cols in gridCompr
        With grdFunc
            If .Columns.Count = 0 Then Exit Sub
            Dim AvailableWidth As Integer
            ' 16 pixels are held back from the width. A grid 416 wide gives 400, split 120 / 200 /
            ' 80 for ID, description and type.
            AvailableWidth = .Width - 16
            .RowHeadersVisible = False
            .Columns(0).Width = 0.3 * AvailableWidth  'ID
            .Columns(1).Width = 0.5 * AvailableWidth  'Description
            .Columns(2).Width = 0.2 * AvailableWidth  'Type of function
        End With
    End Sub

    Public Sub ResizeDBGridCols2()
        'resize cols in gridCompr
        Dim blnShow0 As Boolean
        With grdFunc2
            If .Columns.Count = 0 Then Exit Sub
            Dim AvailableWidth As Integer
            ' Same 16-pixel margin, split 40 / 25 / 35 percent, so 400 gives 160 / 100 / 140.
            AvailableWidth = .Width - 16
            .RowHeadersVisible = False
            .Columns(0).Width = 0.4 * AvailableWidth
            .Columns(1).Width = 0.25 * AvailableWidth
            .Columns(2).Width = 0.35 * AvailableWidth
            .Columns(2).Visible = True
        End With
        lblTitle1.Left = grdFunc2.Left
        lblTitle2.Left = grdFunc2.Left
        lblTitle3.Left = grdFunc2.Left
        lblTitle4.Left = grdFunc2.Left

        ' The coefficient 4 controls are shown only for type 1 functions.
        blnShow0 = Int(BDT.F.Coef(L_FuncPos, 0)) = 1
        lblTitle3.Visible = blnShow0
        lblTitle4.Visible = blnShow0
        lblValue.Visible = blnShow0
        lblEnth0.Visible = blnShow0
        txtEnth0.Visible = blnShow0
        lblEnth0Aux.Visible = blnShow0
        cmdEnth0.Visible = blnShow0

        If grdFunc2.Rows.Count = 0 Then Exit Sub
        ' Height comes from GetGridHeight for GetMaxInt of grdFunc rows minus 4 and grdFunc2 rows;
        ' for 10 and 3 rows that is 6. It is capped so that four grdFunc2 row heights remain
        ' within grdFunc's height for the controls placed below.
        grdFunc2.Height = GetGridHeight(grdFunc2, GetMaxInt(grdFunc.Rows.Count - 4, grdFunc2.Rows.Count))
        If grdFunc2.Height > grdFunc.Height - 4 * grdFunc2.Rows(0).Height Then grdFunc2.Height = grdFunc.Height - 4 * grdFunc2.Rows(0).Height
        ' Below the grid come one blank row, then lblTitle3 and lblTitle4, then lblEnth0 and
        ' lblValue, then txtEnth0, lblEnth0Aux and cmdEnth0 one row further down.
        lblTitle3.Top = grdFunc2.Top + grdFunc2.Height + grdFunc2.Rows(0).Height
        lblTitle4.Top = lblTitle3.Top
        lblEnth0.Top = lblTitle4.Top + grdFunc2.Rows(0).Height
        lblValue.Top = lblEnth0.Top
        txtEnth0.Top = lblTitle3.Top + 2 * grdFunc2.Rows(0).Height
        lblEnth0Aux.Top = txtEnth0.Top
        cmdEnth0.Top = txtEnth0.Top
    End Sub

#End Region

#Region " CREATE GRID AND DESCRIBE COLS "

    Public Sub CreateColumns()
        'create cols
        With grdFunc
            .Columns.Add(GetTextColumn("ID", Msg(781), "Must be unique"))
            .Columns.Add(GetTextColumn("Desc", Msg(124), "Any description text"))
            ' The type column is a button column, so its value changes only through
            ' DefFunctionType's selector.
            .Columns.Add(GetButtonColumn("V", Msg(997), Msg(1740)))
            .MultiSelect = False
            .BackgroundColor = BackColor
        End With
    End Sub

    Public Sub CreateColumns2()
        'create cols 
        With grdFunc2
            ' Cleared first because FillGrid2 rebuilds the right grid each time the shown function
            ' changes.
            .Columns.Clear()
            .Rows.Clear()
            .Columns.Add(GetTextColumn("ID", Msg(963), ""))
            .Columns.Add(GetTextColumn("X", Msg(724), Msg(143))) 'ENth0, table of use
            .Columns.Add(GetButtonColumn("V", Msg(833), Msg(1740)))     'select variable name
            ' Only column 1, the value, is editable. The label and name columns are read-only, and
            ' names are chosen with DefAuxName.
            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = False
            .Columns(2).ReadOnly = True
            .MultiSelect = False
            .BackgroundColor = BackColor
        End With
    End Sub

#End Region

#Region " FILL GRID ROWS "

    Public Sub FillRows()
        'Fill grid with data
        If Not IsArrayOK(L_Func) Then Exit Sub

        grdFunc.Rows.Clear()
        ' A blank first ID marks an empty list, and the grid then stays empty.
        If (L_Func(0, 0) & "").Trim = "" Then Exit Sub

        For Row As Integer = 0 To L_Func.GetUpperBound(0)
            Dim rowIndex As Integer = grdFunc.Rows.Add()
            Dim TheRow As DataGridViewRow = grdFunc.Rows(rowIndex)

            TheRow.Cells(0).Value = L_Func(Row, 0)
            TheRow.Cells(1).Value = L_Func(Row, 1)
            TheRow.Cells(2).Value = L_Func(Row, 2)
            ' The RGB value set at load is turned back into a Color with ColorTranslator.FromOle
            ' to tint the button cells.
            TheRow.Cells(2).Style.BackColor = ColorTranslator.FromOle(L_LightBlueGreen)
        Next
        grdFunc.ScrollBars = ScrollBars.Vertical 'Always desplay vertival scroll bar. bug in 2008 
    End Sub

    Public Sub FillRows2()
        'Fill grid with data
        If Not IsArrayOK(L_Func2) Then Exit Sub
        grdFunc2.Rows.Clear()

        ' The first label is trimmed and tested; a blank one means FuncArray2 stopped early and
        ' there is nothing to show.
        L_Func2(0, 0) = (L_Func2(0, 0) & "").Trim()
        If L_Func2(0, 0) = "" Then Exit Sub

        For Row As Integer = 0 To L_Func2.GetUpperBound(0)
            Dim rowIndex As Integer = grdFunc2.Rows.Add()
            Dim TheRow As DataGridViewRow = grdFunc2.Rows(rowIndex)

            TheRow.Cells(0).Value = L_Func2(Row, 0)
            TheRow.Cells(1).Value = L_Func2(Row, 1)
            TheRow.Cells(2).Value = L_Func2(Row, 2)
            ' Read-only label cells take the form's background colour.
            TheRow.Cells(0).Style.BackColor = BackColor
            TheRow.Cells(2).Style.BackColor = ColorTranslator.FromOle(L_LightBlueGreen)

        Next
        grdFunc2.ScrollBars = ScrollBars.Vertical 'Always desplay vertival scroll bar. bug in 2008 


    End Sub

#End Region

#Region " FNC: RETURN ARRAY FUNCTION VALUES "

    Function GetFuncArray(ByVal intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
        'create array of String in which are saved values of dataGridView
        Dim i As Integer, iRow As Integer, iCol As Integer

        ' The result swaps rows and columns, so element (r, c) of Arr2D becomes (c, r). For sheet
        ' 2, DArr has rows 0 to n - 1 and columns 0 to 10 and intColCount is 11, giving rows 0 to
        ' 10 and columns 0 to n - 1.
        ReDim GetFuncArray(0, UBound(Arr2D))
        ' For intColCount below 1, the one-row array sized above is returned empty.
        If intColCount < 1 Then Exit Function

        ReDim GetFuncArray(intColCount - 1, UBound(Arr2D))
        For i = 0 To UBound(Arr2D)
            iCol = i
            GetFuncArray.SetValue(Arr2D(iCol, 0), 0, i)
            GetFuncArray.SetValue(Arr2D(iCol, 1), 1, i)

            For iRow = 0 To UBound(Arr2D, 2)
                GetFuncArray.SetValue(Arr2D(iCol, iRow), iRow, iCol)
            Next iRow
        Next i
    End Function

#End Region

#Region " FIND ITEM "

    Function FindItem(ByVal strVarID As String) As String
        'Open list variables
        'ActRow - ID of selected variable
        Dim frmSelec As frmSelec, Status As DialogResult, Res As String = ""

        ' SEL is saved and restored around the selector, so the caller's SEL.DstTP and SEL.SelID
        ' are unchanged. The chosen ID is returned, or "" when the selector does not close with
        ' OK.
        SEL_Old = CloneObj(SEL)
        SEL.DstTP = "F"
        SEL.SelID = strVarID

        frmSelec = New frmSelec 'define new FRM windows
        Status = frmSelec.ShowDialog()
        If Status = Windows.Forms.DialogResult.OK Then Res = SEL.SelID

        SEL = CloneObj(SEL_Old)
        Return Res
    End Function

#End Region

#Region " DEFINES "

    Sub DefFunctionType()
        ' Acts only when a row is current and column 2 is the current column, so letter keys
        ' pressed in other columns do nothing here.
        If L_RowIdx < 0 Then Exit Sub
        If L_ColIdx <> 2 Then Exit Sub
        SEL.DstTP = "FTP"
        SEL.SelID = Trim(L_Func(L_RowIdx, 2))
        Dim frmSelec As New frmSelec 'define new FRM windows
        Dim Status As DialogResult = frmSelec.ShowDialog()

        If Not Status = Windows.Forms.DialogResult.OK Then Exit Sub
        ' Choosing a different type clears CoefA entries 0 to 4. Keeping the same type keeps them,
        ' except entry 0, which is cleared below in both cases.
        If L_Func(L_RowIdx, 2) <> SEL.SelID Then
            BDT.F.CoefA(L_FuncPos, 0) = 0  'Clean composition
            BDT.F.CoefA(L_FuncPos, 1) = 0
            BDT.F.CoefA(L_FuncPos, 2) = 0
            BDT.F.CoefA(L_FuncPos, 3) = 0
            BDT.F.CoefA(L_FuncPos, 4) = 0
        End If

        L_Func(L_RowIdx, 2) = SEL.SelID
        ' Coefficient 0 holds the type number, which Val takes from the selector's ID text; for
        ' example, "2" gives 2.
        BDT.F.Coef(L_FuncPos, 0) = Val(SEL.SelID)
        BDT.F.CoefA(L_FuncPos, 0) = 0  'Clean composition
        grdFunc.Rows(L_RowIdx).Cells(2).Value = SEL.SelID
        L_FuncPos = L_RowIdx + 1
        L_FName = L_Func(L_RowIdx, 0)
        FillGrid2(L_FuncPos, L_FName)
        ResizeDBGridCols2()

    End Sub

    Sub DefAuxName()
        If L_RowIdx2 < 0 Then Exit Sub
        If L_ColIdx2 <> 2 Then Exit Sub 'selection

        SEL.DstTP = "V*"
        ' The selector opens on the name in that row. On OK the name goes into L_Func2 and the
        ' grid cell, and its position in the "V" list into CoefA(L_FuncPos, row + 1), matching
        ' that row's coefficient.
        SEL.SelID = L_Func2(L_RowIdx2, L_ColIdx2)
        Dim frmSelec As New frmSelec
        Dim Status As DialogResult = frmSelec.ShowDialog()
        If Not Status = Windows.Forms.DialogResult.OK Then Exit Sub
        L_Func2(L_RowIdx2, L_ColIdx2) = SEL.SelID
        BDT.F.CoefA(L_FuncPos, L_RowIdx2 + 1) = GetVarPos("V", L_Func2(L_RowIdx2, L_ColIdx2))
        grdFunc2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
        grdFunc2.Rows(L_RowIdx2).Cells(L_ColIdx2).Value = SEL.SelID


    End Sub

#End Region

#Region " GRID OK AND ACCEPT "

    Function IsGridAccepted(Optional ByVal ShowError As Boolean = True) As Boolean
        'return tru if all cells are correctly filed

        With grdFunc

            If .Rows.Count = 0 Then Return False
            If IsNothing(.CurrentCell) Then Return False

            ' A value still being typed is committed to the cell first so the checks below see it.
            If Not IsNothing(.CurrentCell.EditedFormattedValue) Then
                .CurrentCell.Value = .CurrentCell.EditedFormattedValue
            End If

        End With

        Dim Col As Integer = 0, Row As Integer = -1

        ' Cells are checked row by row, left to right, with IsGridCellOK under the "FUNC" rule.
        ' The first failing cell's row and column become L_RowIdx and L_ColIdx, and False is
        ' returned.
        For Each TheRow As DataGridViewRow In grdFunc.Rows
            'each row is a pressure Function
            Dim ColCount As Integer = grdFunc.Columns.Count
            Row = Row + 1
            For iCol As Integer = 0 To ColCount
                'control of each variable
                'Name
                'Unique mathematical name
                If iCol < ColCount Then
                    If Not IsGridCellOK(grdFunc, "FUNC", lblTitle0.Text, Row, iCol, ShowError, 0) Then
                        L_RowIdx = Row
                        L_ColIdx = iCol
                        Return False
                    End If
                End If
            Next iCol
        Next TheRow
        Return True
    End Function

    Private Sub AcceptFunctions()
        'Check data of grid and update array of variables L_Funcs
        Dim A As Integer = 0, C As Integer = 0, Ind As Integer = 0, F As String
        Dim TheRow As DataGridViewRow

        ' BDT.F.n is recomputed as the row count of L_Func, or 0 when the first ID is blank.
        ' L_Func must have as many rows as grdFunc, because grid row A - 1 is read for position A.
        BDT.F.n = 0
        L_Func(0, 0) = (L_Func(0, 0) & "")
        If (L_Func(0, 0).Trim <> "") Then
            'if there is at least a variable
            BDT.F.n = L_Func.GetUpperBound(0) + 1
        End If

        UpdateArrays() 'Resize arrays

        For A = 1 To BDT.F.n
            TheRow = grdFunc.Rows(A - 1)

            ' EditedFormattedValue also picks up a cell still in edit mode.
            L_Func(A - 1, 0) = CStr(TheRow.Cells(0).EditedFormattedValue) & ""
            L_Func(A - 1, 1) = CStr(TheRow.Cells(1).EditedFormattedValue) & ""
            L_Func(A - 1, 2) = CStr(TheRow.Cells(2).EditedFormattedValue) & ""

        Next A

        'from grid to array
        For A = 1 To BDT.F.n
            ' Only ID, description and type are written here. Coefficients are written directly by
            ' the right grid, txtEnth0 and the selectors.
            BDT.F.ID(A) = L_Func(A - 1, 0)
            BDT.F.Desc(A) = L_Func(A - 1, 1)
            BDT.F.Coef(A, 0) = Val(L_Func(A - 1, 2))
        Next A


    End Sub

#End Region

#Region " PROCESS DIALOG KEYS "

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Esc and F1 are routed to the Cancel and Help buttons, and the key is still passed to the
        ' base class afterwards.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick() 'disable cancel Esc
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region

End Class
End Namespace
