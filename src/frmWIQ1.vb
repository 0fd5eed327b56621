' Lets the user choose which known parameters go into the INPUTS table of the working file's
' "@W.ACCDB" database, and edit each chosen row's MaxDif value. On load, the form reads the
' configuration and applies any variant. It then gets the parameter list into Source2D, loads the
' existing INPUTS rows into ds1 and OrigIn2D, and shows every parameter as a checked-list line.
' The add and remove buttons change ds1 only, and the grid is bound to ds1.Tables(0). OK writes
' deletions, then modifications, then additions through da1, whose commands OpenWiqInputs builds
' on cnn1. Closing without OK discards the pending rows after asking, and CleanUpMess resets the
' shared globals and closes cnn1.
Namespace Torlafen.Net
Public Class frmWIQ1
    'WHICH params ARE TO BE ENTERED INTO WIQ INPUTS TABLE
    Dim bs1 As New BindingSource
    ''' <summary>
    ''' Carries only the delete, update and insert commands built after OpenWiqInputs; the rows are
    ''' read by a separate local adapter there.
    ''' </summary>
    Dim da1 As New OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Holds the INPUTS rows; OpenWiqInputs replaces it, and its first table has column 5 (maxdif)
    ''' typed as String so the grid keeps the text the user typed.
    ''' </summary>
    Dim ds1 As DataSet
    Dim cnn1 As OleDb.OleDbConnection
    Dim WiqACCDB As String
    Dim WiqMDB As String
    Dim FileCFG As String
    Dim DtbID As String
    Dim VariID As String
    Dim vargBookmark
    Dim ParamsKnown As Boolean
    ''' <summary>
    ''' Receives the full parameter list from ProvideParams; FilterParams reduces it to Source2D.
    ''' </summary>
    Dim FullArr(,) As Object
    ''' <summary>
    ''' One row per listbox item in the same order, so a listbox index is also a Source2D row index;
    ''' FillListbox adds one extra column for the stored maxdif text.
    ''' </summary>
    Dim Source2D(,) As String
    ''' <summary>
    ''' Per-column display widths: sized in Load, filled by MeasureLength in FillListbox, and given
    ''' one more entry (8, for MaxDif) by DescForm.
    ''' </summary>
    Dim MaxLen() As Integer
    Dim DeletedRow As Integer
    Dim KeyDownTxt As String
    Dim KeyUpTxt As String
    ''' <summary>
    ''' Snapshot of the INPUTS columns; OnUpdate uses its row index as the ds1 table row index.
    ''' </summary>
    Dim OrigIn2D(,) As String
    Const G_SigFig As Integer = 4
    ''' <summary>
    ''' Editing textbox of the MaxDif column while a cell in it is being edited; key handlers are
    ''' attached in EditingControlShowing and removed in CellLeave.
    ''' </summary>
    Private L_EditBox As TextBox = Nothing
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String

    Private Sub frmWIQ1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim blnArray As Boolean = True
        ' The Activated handler closes the form unless this is set to True further down, so every
        ' failure path leaves it False.
        ParamsKnown = False
        IgnoreClick = False
        FullArr = Nothing
        ReDim Source2D(0, 4)
        ReDim Grid2D(0, 4)
        GridEdit = False
        BackColor = Color.FromArgb(255, 227, 241, 255)
        CursorWait2Current()
        Dim curVariID As Integer
        Dim locError As String = ""

        Try
            'INITIALIZATIONS
            BDT = CloneObj(BDT_Start)
            FileCFG = WRK.Path & WRK.JustName & ".CFG"
            locError = "CFG"
            If Not CFG_FromWiq(FileCFG, DtbID, VariID) Then ErrBeep()
            'CHECK VARIANT
            curVariID = Val(VariID)
            'CURRENT BDT SYNCHRONIZATION
            BDT_Base = CloneObj(BDT_Start)
            If curVariID > 0 Then
                locError = "Variant"
                ' If the variant can't be applied, BDT goes back to BDT_Start and loading stops
                ' without the parameter list, so ParamsKnown stays False.
                If Not IsVariantApplied(Nothing, curVariID, False) Then
                    ErrBeep() : MsgBox(locError, MsgBoxStyle.Critical, Text)
                    BDT = CloneObj(BDT_Start)
                    Exit Sub
                End If
            End If
            locError = "Params"
            If ProvideParams(FullArr) <> 0 Then
                ErrBeep()
                MsgBox(locError, MsgBoxStyle.Critical, Text)
                ErrBeep()
            Else
                Dim bln As Boolean = True
                ParamsKnown = FilterParams(bln, FullArr, Source2D)
            End If
            '
            If ParamsKnown Then
                WiqACCDB = WRK.Path & WRK.JustName & "@W.ACCDB"
                locError = "WiqACCDB"
                ' The INPUTS table is opened only if the database exists; otherwise ds1 stays
                ' Nothing.
                If AreWiqCreated(WiqACCDB, cnn1, False) Then
                    Call OpenWiqInputs(cnn1, WiqACCDB, "INPUTS")
                    ' Must follow OpenWiqInputs because it reads the freshly filled ds1.
                    Call ReadAllCols(ds1, OrigIn2D)
                End If
                If blnArray Then Call SortAndOrderArray(0, Source2D, 0)
                '
                locError = "Listbox"
                ' One width per Source2D column; FillListbox fills it, and DescForm later indexes
                ' entries 0 to 4.
                ReDim MaxLen(UBound(Source2D, 2))
                Call FillListbox(Source2D)
                '
            Else
                ErrBeep()
                MsgBox("Unnown parameters", MsgBoxStyle.Critical, Text)
            End If
            '
            locError = "End"
            ' Runs after FillListbox because the header line in DescForm is padded with the MaxLen
            ' widths measured there.
            DescForm()
        Catch ex As Exception
            ErrBeep()
            MsgBox(locError & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            Call CleanUpMess()
            Call UnloadForm(Me)
            DialogResult = DialogResult.Cancel
        Finally
        End Try
        '
        Call frmWIQ1_Resize(Nothing, Nothing)
    End Sub

    Private Sub frmWIQ1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Load can't close the form before it is shown, so the missing-parameters case is handled
        ' here on first activation.
        If Not ParamsKnown Then
            Dim pstrMsg As String = Msg(1174, -1)    'Parameters are missing and cant be listed
            Me.Hide()
            ShowError(pstrMsg, Text & ":")
            Call UnloadForm(Me)
            DialogResult = DialogResult.Cancel
        Else
        End If
    End Sub

    Private Sub frmWIQ1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        Dim y As Integer
        Dim x As Integer
        Dim locError As String = ""
        Dim lngWidth As Integer
        Dim lngHeight As Integer
        '
        Try
            locError = "Start"
            ' Minimum client size; smaller user sizes are pushed back to 1000 by 433 before
            ' layout.
            lngWidth = 1000 : lngHeight = 433
            If Me.Width < lngWidth Then Me.Width = lngWidth
            If Me.Height < lngHeight Then Me.Height = lngHeight
            y = Me.ClientRectangle.Height - sbrHelp.Height - 4    'WIHOUT frmWIQ1.BorderStyle = FixedSingle
            x = Me.ClientRectangle.Width - pctButtons.Width - 40
            ' Splits the width left after the button panel, the margins and the middle arrow
            ' buttons into two equal halves. Example: client width 1200, pctButtons 100,
            ' lstCheck.Left 8, cmdAddAll 40 gives x = (1060 - 32 - 40 - 32) \ 2 = 478, so each
            ' side is 510 wide.
            x = (x - 4 * lstCheck.Left - cmdAddAll.Width - 32) \ 2
            '
            lblCheck.Width = x + 32
            lstCheck.Width = lblCheck.Width
            grdEdit1.Width = lblCheck.Width
            '
            lblCheck.Left = lstCheck.Left
            '
            cmdAddAll.Left = lstCheck.Left + lstCheck.Width + lstCheck.Left
            cmdAdd.Left = cmdAddAll.Left
            cmdRemove.Left = cmdAddAll.Left
            cmdRemoveAll.Left = cmdAddAll.Left
            grdEdit1.Left = cmdAddAll.Left + cmdAddAll.Width + lstCheck.Left
            '
            lblSelectTitle.Left = grdEdit1.Left
            lstCheck.Height = y - lstCheck.Top
            grdEdit1.Height = lstCheck.Height + lblCheck.Height
            '
            locError = "Resize grid"
            Call ResizeGrid1()
            locError = "Grid resized"
            '
            Panels1.Width = cmdAddAll.Left + cmdAddAll.Width \ 2
            Panels2.Width = Me.ClientRectangle.Width - Panels1.Width
            '
        Catch ex As Exception
            ErrBeep()
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text & " - Form_Resize")
            App_End()
        End Try
    End Sub

    Private Sub frmWIQ1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' OK sets IgnoreClick after saving, so the save-or-discard question is skipped and only
        ' the cleanup runs.
        If IgnoreClick Then GoTo Bye
        Dim changes As DataSet = Nothing
        ' Any pending row in ds1 also counts as an unsaved edit, not only the GridEdit flag set by
        ' the buttons and grid.
        If Not ds1 Is Nothing Then changes = ds1.GetChanges
        If Not changes Is Nothing Then GridEdit = True
        If GridEdit Then    'Then allow to save/discard changes
            ' Yes closes and drops the changes; any other answer cancels the close and clears
            ' DialogResult so a modal caller keeps waiting.
            If MsgBox(Msg(894, -1) & vbCrLf & Msg(938, -1), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Text) = MsgBoxResult.Yes Then GoTo Bye
            e.Cancel = True
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
Bye:
        Call CleanUpMess()
    End Sub

    Private Sub frmWIQ1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'TO disable empty lines:
        Call grdEdit1_CellEndEdit(Nothing, Nothing)
        ' Convert column "5" - maxdif - into double in order not to write it into db as string
        Dim dtblIn As System.Data.DataTable = ds1.Tables(0)
        ' Deletions are sent first, so a type/name pair that was removed and added again is
        ' deleted before it is inserted, and no deleted row (whose values can't be read) is left.
        da1.Update(dtblIn.Select(Nothing, Nothing, DataViewRowState.Deleted))
        ' Column 5 is text in ds1 so the grid can show what was typed; the copy sends it to the
        ' database as a Double.
        Dim dtblOut As System.Data.DataTable = dtblIn.Clone()
        dtblOut.Columns(5).DataType = GetType(Double)

        ' The adapter accepts deleted rows once they are written, so by now this loop sees only
        ' current rows.
        For Each row As DataRow In dtblIn.Rows
            ' newRow is the same DataRow as row, not a copy, so the converted value is written
            ' into the source row before ImportRow copies it, with its row state, into dtblOut.
            Dim newRow As DataRow = row
            Dim CellValue = row(5)
            Dim CellDbl As Double
            ' Values that IsAppDbl can't read stay as text; an empty cell stays DBNull.
            If IsAppDbl(row(5).ToString, CellDbl) Then newRow(5) = CellDbl
            dtblOut.ImportRow(newRow)
        Next

        ' The typed copy replaces the String-typed table, so the grid's table changes from here
        ' on.
        ds1.Tables.RemoveAt(0)
        ds1.Tables.Add(dtblOut)
        Dim table As DataTable = ds1.Tables(0)
        ' Both the update and delete commands find rows by type and name.
        da1.Update(table.Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        ' Inserts go last, after deletions and updates of existing type/name pairs have been
        ' written.
        da1.Update(table.Select(Nothing, Nothing, DataViewRowState.Added))
        ' Set just before Close so the Closing handler doesn't ask about the changes just written.
        IgnoreClick = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        IgnoreClick = False
        ' Setting DialogResult closes a modal form; the Closing handler then asks about any
        ' unsaved rows.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub cmdAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAll.Click
        ' The first ReDim leaves a one-row placeholder if the list is empty and the method exits.
        ReDim Grid2D(0, UBound(Source2D, 2))
        If lstCheck.Items.Count = 0 Then Exit Sub
        Dim intRows As Integer = lstCheck.Items.Count - 1
        ReDim Grid2D(intRows, UBound(Source2D, 2))
        Dim j As Integer
        Dim i As Integer
        Dim cols As Integer = UBound(Grid2D, 2)
        Dim rows As Integer = -1
        ' Copies every checked item; listbox index i is also the Source2D row, because FillListbox
        ' added one item per row in order.
        For i = 0 To intRows
            If lstCheck.GetItemChecked(i) Then
                rows += 1
                For j = 0 To cols
                    Grid2D(rows, j) = Source2D(i, j)
                Next
            End If
        Next
        ' Cuts Grid2D to the rows actually copied; with nothing checked it becomes one empty row,
        ' which UpdateWiqTable ignores because its first cell is empty.
        If rows > -1 Then RedimPreserveStr2(Grid2D, rows, cols) Else ReDim Grid2D(0, cols) : rows = 0
        ' Only pairs not already in ds1 are added, so pressing this twice adds no duplicates.
        Call UpdateWiqTable(cnn1, WiqACCDB, "INPUTS", Grid2D)
        GridEdit = True
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        'COPY FROM LISTBOX TO GRID
        Dim k As Integer = lstCheck.SelectedIndex
        If k < 0 Then Exit Sub
        ' Adding always checks the selected item, so list and table stay in step.
        lstCheck.SetItemChecked(k, True)
        'CHECK IF EXISTS
        'IS IT POSSIBLE TO FIND (SELECT) CURRENTLY SELECTED ITEM?
        Dim strType As String = Source2D(k, 0)
        Dim strName As String = Source2D(k, 1)
        Dim Demount() As String = {}
        LineDemount(lstCheck.Text, Demount, " ", "")
        ' Quotes are doubled for the DataTable filter syntax, so a name containing an apostrophe
        ' still matches.
        Dim dra() As DataRow = ds1.Tables(0).Select("Type = '" & Replace(strType, "'", "''") & "' And Name = '" & Replace(strName, "'", "''") & "'")
        Dim dro As DataRow
        ' A pair already in the table is not added again; the code below only selects its grid
        ' row.
        If dra.Length = 0 Then
            dro = ds1.Tables(0).NewRow()
            dro(0) = strType
            dro(1) = strName
            dro(2) = Source2D(k, 2)
            ' In VB an unset string equals "", so a blank oldval or maxdif leaves the column
            ' DBNull instead of storing empty text.
            If Source2D(k, 3) <> "" Then dro(3) = Source2D(k, 3)
            dro(4) = Source2D(k, 4)
            If Source2D(k, 5) <> "" Then dro(5) = Source2D(k, 5)
            ds1.Tables(0).Rows.Add(dro)
        End If
        bs1.DataSource = ds1.Tables(0)
        grdEdit1.DataSource = bs1
        grdEdit1.EndEdit()
        grdEdit1.ClearSelection()
        ' Selects the grid row of the pair just added or found, comparing trimmed cell text to the
        ' Source2D values.
        For k = 0 To grdEdit1.Rows.Count - 1
            If grdEdit1.Rows(k).Cells("TYPE").Value.ToString.Trim = strType Then
                If grdEdit1.Rows(k).Cells("NAME").Value.ToString.Trim = strName Then
                    grdEdit1.Rows(k).Selected = True
                    Exit For
                End If
            End If
        Next
        grdEdit1.Update()
        Call ResizeGrid1()
        GridEdit = True
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        If grdEdit1.Rows.Count = 0 Then ErrBeep() : Exit Sub
        ' The first row's DBNull type marks a grid that shows only an empty row, so there is
        ' nothing to remove.
        If grdEdit1.Rows(0).Cells(0).Value.Equals(System.DBNull.Value) Then ErrBeep() : Exit Sub
        Dim stdType As String = grdEdit1.CurrentRow.Cells(0).Value.ToString
        Dim stdName As String = grdEdit1.CurrentRow.Cells(1).Value.ToString
        Dim m As Integer
        m = ds1.Tables(0).Rows.Count
        Dim i As Integer
        Dim dr0 As DataRow
        For i = 0 To m
            dr0 = ds1.Tables(0).Rows(i)
            ' A row removed before stays in Rows as Deleted until OK writes it, and its values
            ' can't be read.
            If dr0.RowState = DataRowState.Deleted Then Continue For
            ' Deletes the first live row with the current grid row's type and name; the deletion
            ' is only sent to the database by OK.
            If dr0(0).ToString = stdType And dr0(1).ToString = stdName Then
                dr0.Delete()
                ' Unchecks the listbox item for the same pair so the list again shows what is in
                ' the table.
                For Each k As Integer In lstCheck.CheckedIndices
                    If stdType = Source2D(k, 0) Then
                        If stdName = Source2D(k, 1) Then
                            lstCheck.SetItemChecked(k, False)
                            Exit For
                        End If
                    End If
                Next
                Exit For
            End If
        Next
        ' Binds the grid to the table directly rather than through bs1, which Add and
        ' UpdateWiqTable use.
        grdEdit1.DataSource = ds1.Tables(0)
        grdEdit1.Update()
        Call ResizeGrid1()
        GridEdit = True
    End Sub

    Private Sub cmdRemoveAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemoveAll.Click
        If grdEdit1.Rows.Count = 0 Then ErrBeep() : Exit Sub
        Dim stdType As String
        Dim stdName As String
        Dim dr0() As DataRow
        Dim m As Integer = grdEdit1.Rows.Count - 1
        stdType = ""
        stdName = ""
        Dim i As Integer
        Dim q As Integer
        ' Walks the grid from the bottom up so that deleting rows, which may drop them from the
        ' bound grid, doesn't shift the rows still to be visited.
        For q = m To 0 Step -1
            stdType = grdEdit1.Rows(q).Cells("type").Value.ToString
            stdName = grdEdit1.Rows(q).Cells("name").Value.ToString
            dr0 = ds1.Tables(0).Select("Type = '" & Replace(stdType, "'", "''") & "' And Name = '" & Replace(stdName, "'", "''") & "'")
            If dr0.Length > 0 Then
                dr0(0).Delete()
            Else
                ' A grid row with no matching table row gets a beep and is left alone.
                ErrBeep()
            End If
        Next
        grdEdit1.DataSource = ds1.Tables(0)
        grdEdit1.Update()
        Call ResizeGrid1()
        GridEdit = True
        For Each i In lstCheck.CheckedIndices
            lstCheck.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub lstCheck_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCheck.SelectedIndexChanged
    End Sub

    Private Sub lstCheck_Click(sender As Object, e As EventArgs) Handles lstCheck.Click
    End Sub

    Private Sub grdEdit1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit1.CellContentClick

    End Sub

    Private Sub grdEdit1_CellParsing(sender As Object, e As DataGridViewCellParsingEventArgs) Handles grdEdit1.CellParsing
    End Sub

    Private Sub grdEdit1_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit1.CellEnter
    End Sub

    Private Sub grdEdit1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles grdEdit1.DataError
    End Sub

    Private Sub grdEdit1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit1.CellEndEdit
        ' OK also calls this with Nothing arguments, so OnUpdate uses only the grid's current
        ' cell.
        OnUpdate()
    End Sub

    Private Sub grdEdit1_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdEdit1.CurrentCellDirtyStateChanged
        ' Any typed change counts as an edit, so closing without OK asks first.
        If grdEdit1.IsCurrentCellDirty Then GridEdit = True
    End Sub

    Private Sub grdEdit1_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit1.CellLeave
        If L_EditBox Is Nothing Then Exit Sub
        RemoveHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
        RemoveHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
        RemoveHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp
    End Sub

    Private Sub grdEdit1_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdEdit1.EditingControlShowing
        ' Only the MaxDif column (index 5) gets the key filters; other columns edit freely.
        If grdEdit1.CurrentCell.ColumnIndex <> 5 Then Exit Sub
        ' The handlers are removed again in CellLeave so that reusing the editing textbox doesn't
        ' stack them.
        L_EditBox = CType(e.Control, TextBox)
        If L_EditBox Is Nothing Then Exit Sub
        AddHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
        AddHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
        AddHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp
    End Sub
    Private Sub L_EditBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If grdEdit1.CurrentCell.ColumnIndex <> 5 Then Exit Sub
        Dim KeyAcc As Integer              'ASCII VALUE
        KeyAcc = Asc(e.KeyChar)
        ' Backspace (8) always passes through unchanged.
        If KeyAcc = 8 Then Exit Sub
        Select Case KeyAcc
            ' Plus, minus and the digits 0 to 9 pass unchanged.
            Case 43, 45, 48 To 57
            Case 46, 44 'Allow to enter separators
                ' Both '.' and ',' become the character from GetDelim, so either key types the
                ' separator the app expects.
                KeyAcc = Asc(GetDelim())
            Case Else
                ' Any other key is replaced by Chr(0) instead of being passed through.
                KeyAcc = 0
        End Select
        e.KeyChar = Chr(KeyAcc)
    End Sub

    Private Sub L_EditBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If grdEdit1.CurrentCell.ColumnIndex <> 5 Then Exit Sub
        ' Saves the text before each key so KeyUp can put it back.
        L_KeyDownTxt = grdEdit1.CurrentCell.EditedFormattedValue.ToString
    End Sub

    Private Sub L_EditBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        If grdEdit1.CurrentCell.ColumnIndex <> 5 Then Exit Sub
        L_KeyUpTxt = grdEdit1.CurrentCell.EditedFormattedValue.ToString.Trim
        ' If a keystroke leaves text that IsValueTextOK rejects, the cell goes back to the text
        ' saved in KeyDown and the caret moves to its end.
        If Not IsValueTextOK(L_KeyUpTxt) Then
            ErrBeep()
            grdEdit1.CurrentCell.Value = L_KeyDownTxt
            grdEdit1.RefreshEdit()
            L_EditBox.SelectionLength = 0
            L_EditBox.SelectionStart = L_KeyDownTxt.Length
        End If
    End Sub

    Sub ResizeGrid1()
        ' Before a table is bound there are no columns to size.
        If grdEdit1.Columns.Count = 0 Then Exit Sub
        Dim lastCol As Integer = grdEdit1.Columns.Count - 1
        grdEdit1.ScrollBars = ScrollBars.Vertical
        ' Sets the widths from MaxLen, which DescForm has extended with the MaxDif width; the last
        ' column is then marked as the only editable one.
        Call ResizeWiqGrid(grdEdit1, MaxLen)
        grdEdit1.Columns(lastCol).HeaderText = "MaxDif"
        grdEdit1.Columns(lastCol).ReadOnly = False
        grdEdit1.Columns(lastCol).Visible = True
        grdEdit1.Columns(lastCol).DefaultCellStyle.BackColor = Color.Yellow
        grdEdit1.EnableHeadersVisualStyles = False
        grdEdit1.Columns(lastCol).HeaderCell.Style.ForeColor = Color.Red
        lblEdit.Top = grdEdit1.Top - lblEdit.Height
        ' Places lblEdit above the MaxDif column's right edge; the next line moves it left by the
        ' 17 pixels a vertical scrollbar takes.
        lblEdit.Left = grdEdit1.Left + grdEdit1.Width - grdEdit1.Columns(5).Width
        'PADAROMAS PASISLINKIMAS DEsinen: JEI GRID SU SCROLLBAR, TAI PASISLINKIMO TEKSTAS (V) TURI BUT PASISLINKES 17 PIKSELIUS I KAIRE
        If IsScrollbarVisible(grdEdit1) Then lblEdit.Left -= 17
    End Sub

    Public Sub DescForm()
        'DESCRIPTION: WHICH params ARE TO BE ENTERED INTO WIQ INPUTS SQL TABLE
        '#1 FORM TEXTS:
        Me.Text = "Input (influencing) variables"
        '#2 MEASURE GRID COL LENGTH:
        Dim i As Integer             'INDEX
        ' Header captions in the same order as the list columns; each is padded or cut to its
        ' column width plus one space, like the list lines.
        Dim TextList As Object() = {Msg(121, -1), Msg(184, -1), Msg(124, -1), Msg(1626, -1), Msg(205, -1)}
        Dim strTitle As String = Space(2) 'FORM TITLE
        For i = 0 To UBound(TextList)  '2 SIMBOLIAI PRIES pradzia
            ' Example: MaxLen(i) = 6 and caption "Type" give "Type   ", seven characters, so the
            ' header lines up with FillListbox's padding.
            strTitle &= Strings.Left(TextList(i) & Space(MaxLen(i)), MaxLen(i) + 1)
        Next
        ReDim Preserve MaxLen(UBound(TextList) + 1)
        ' The extra entry gives the MaxDif column, which only the grid shows, a fixed width of 8.
        MaxLen(UBound(TextList) + 1) = 8
        Dim intSum As Integer = GetVectSum(0, MaxLen, 0) 'VEKTORIAUS MAX ELEMENTU SUMA
        'FORM TITLE
        lblCheck.Text = strTitle
        '#3 BUTTONS:
        cmdOK.ToolTipText = "Accept settings"
        cmdCancel.ToolTipText = "Forget and leave"
        SetTooltipText(lstCheck, "Check to select", True)
        '
        Dim strCfgTitle As String = WRK.JustName
        ' A non-zero variant ID is added to the title as " /#" and the ID.
        If BDT.Vari.ID <> 0 Then strCfgTitle += (" /#" & BDT.Vari.ID)
        lblTitle.Text = Msg(12, -1) & " '" & strCfgTitle & "': Creating input table"
        lblCheckTitle.Text = "Input (influencing) variables"
        lblSelectTitle.Text = "Selected inputs"
        Panels1.Text = "On the left: Check items and then apply blue arrows..."
        Panels2.Text = "On the right: Click the row and then apply red arrows; edit MaxDif column..."
        SetTooltipText(lstCheck, "Check to select", True)
    End Sub

    Sub FillListbox(ByRef Arr2D(,) As String)
        'INPUT: SORTED ARRAY, MaxLen()
        Dim m, q As Integer
        m = UBound(Arr2D, 1)
        q = UBound(Arr2D, 2)
        ' Widths are measured before the array gets its extra column, so MaxLen covers only the
        ' original columns.
        MeasureLength(Arr2D, MaxLen, True)
        ' ReDim Preserve adds a column for the stored maxdif text; Arr2D is ByRef, so Source2D
        ' itself grows.
        ReDim Preserve Arr2D(m, q + 1)
        Dim dsTemp As DataSet = ds1.Copy
        Dim Line As String
        Dim stdType As String   'Tikrinimui
        Dim stdName As String   'Tikrinimui
        lstCheck.Items.Clear()
        Dim i, k As Integer
        For i = 0 To m
            Line = ""
            For k = 0 To q
                ' Pads each value to its width plus one space; longer values are cut below.
                Dim a As String = Strings.Left(Arr2D(i, k) & Space(MaxLen(k)), MaxLen(k) + 1)    'LIST: 1 SIMBOLIS
                If k = 3 Then 'OLDVAL 
                    ' oldval is right-aligned to exactly MaxLen(3). Example: width 6 and "12.5"
                    ' give "  12.5".
                    a = Strings.Right(Space(MaxLen(3) + 1) & Arr2D(i, 3), MaxLen(3))
                ElseIf Len(Arr2D(i, k)) > MaxLen(k) Then
                    ' Longer values keep MaxLen(k) - 3 characters plus "... ", so the piece is
                    ' still MaxLen(k) + 1 wide. Example: width 8 and "Pressure1A" give "Press...
                    ' ".
                    a = Strings.Left(a, MaxLen(k) - 3) & "... "
                End If
                Line &= a
            Next
            lstCheck.Items.Add(Line)

            stdType = Arr2D(i, 0)
            stdName = Arr2D(i, 1)
            ' The copy is used only to test that the INPUTS table has rows; the lookup itself runs
            ' on ds1.
            If Not dsTemp Is Nothing Then
                If dsTemp.Tables(0).Rows.Count > 0 Then
                    Dim dra() As DataRow = ds1.Tables(0).Select("Type = '" & Replace(stdType, "'", "''") & "' And Name = '" & Replace(stdName, "'", "''") & "'")
                    If dra.Length > 0 Then
                        ' A parameter already in the table is shown checked, and its stored maxdif
                        ' is kept in the extra column; Str puts a leading space before positive
                        ' numbers.
                        lstCheck.SetItemChecked(lstCheck.Items.Count - 1, True)
                        Arr2D(i, q + 1) = ""
                        Dim DblResult As Double
                        If IsAppDbl(dra(0).Item(q + 1).ToString, DblResult) Then Arr2D(i, q + 1) = Str(DblResult)
                    End If
                End If
            End If
        Next
        lstCheck.Visible = True
        dsTemp.Dispose()
    End Sub

    Sub UpdateWiqTable(ByRef cnn As OleDb.OleDbConnection, ByVal FileWiqMDB As String, _
                       ByVal WiqTable As String, ByRef Arr2D(,) As String)
        'IT IS ASSUMED, THAT INPUTS ARRAY WAS NOT CHANGED:
        If Not FilePresent(FileWiqMDB) Then Exit Sub    'No previous initializations
        If Arr2D.Length = 0 Then Exit Sub    'No previous initializations
        If String.IsNullOrEmpty(Arr2D(0, 0)) Then Exit Sub    'No previous initializations
        Dim indM As Integer = Arr2D.GetUpperBound(0)
        Dim indN As Integer = Arr2D.GetUpperBound(1)
        Dim stdType As String = ""
        Dim stdName As String = ""
        For i = 0 To indM
            stdType = Arr2D(i, 0)
            stdName = Arr2D(i, 1)
            Dim dra() As DataRow = ds1.Tables(0).Select("Type = '" & Replace(stdType, "'", "''") & "' And Name = '" & Replace(stdName, "'", "''") & "'")
            ' Only pairs not yet in the table are added, as new rows that OK later inserts.
            If dra.Length = 0 Then
                Dim dro As DataRow = ds1.Tables(0).NewRow()
                dro(0) = stdType
                dro(1) = stdName
                dro(2) = Arr2D(i, 2)
                If Arr2D(i, 3) <> "" Then dro(3) = Arr2D(i, 3)
                dro(4) = Arr2D(i, 4)
                If Arr2D(i, 5) <> "" Then dro(5) = Arr2D(i, 5)
                ds1.Tables(0).Rows.Add(dro)    'IN ADD VARIANT
            End If
        Next
        bs1.DataSource = ds1.Tables(0)
        grdEdit1.DataSource = bs1
        grdEdit1.EndEdit()
        grdEdit1.Update()
        grdEdit1.ClearSelection()
        ' Searches from the bottom for the array's last pair and selects that grid row.
        For k = grdEdit1.Rows.Count - 1 To 0 Step -1
            If grdEdit1.Rows(k).Cells("TYPE").Value.ToString.Trim = Arr2D(indM, 0) Then
                If grdEdit1.Rows(k).Cells("NAME").Value.ToString.Trim = Arr2D(indM, 1) Then
                    grdEdit1.Rows(k).Selected = True
                    Exit For
                End If
            End If
        Next
        Call ResizeGrid1()
    End Sub

    Sub CleanUpMess()
        If Not ds1 Is Nothing Then ds1.Dispose()
        ' cnn1 is reset to Nothing so a later OpenWiqInputs call opens a new connection.
        If Not cnn1 Is Nothing Then cnn1.Close() : cnn1 = Nothing
        GridEdit = False
        ReDim Grid2D(0, 0)
        IgnoreClick = False
        FrmCanceled = True
        ' BDT goes back to BDT_Start but BDT_Base to BDT_Init, so the base does not keep the
        ' variant applied in Load.
        BDT = CloneObj(BDT_Start)
        BDT_Base = CloneObj(BDT_Init)
    End Sub

    Sub OpenWiqInputs(ByRef cnn As OleDb.OleDbConnection, ByVal FileWiqMDB As String, _
                           ByVal WiqTable As String)
        'ISSESA VISI INFORMACINIAI (KELETAS) LAUKAI
        If Not FilePresent(FileWiqMDB) Then Exit Sub
        ' cnn is ByRef, and Load passes cnn1, so the connection opened here becomes the one the
        ' da1 commands use.
        If cnn Is Nothing Then cnn = GetOleDbConnection("MDB", FileWiqMDB, "", "", "", Nothing)
        If cnn Is Nothing Then Exit Sub
        '
        Dim strSql As String = GetWiqSQL(WiqTable)
        '
        If cnn.State <> ConnectionState.Open Then cnn.Open()
        Dim da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        da.SelectCommand = New OleDb.OleDbCommand(strSql)
        da.SelectCommand.Connection = cnn
        ' The builder is tied to this local adapter only; da1 gets its own commands below.
        Dim cmb1 As New OleDb.OleDbCommandBuilder(da)
        Dim ds As New DataSet
        da.Fill(ds)
        ds.AcceptChanges()
        Dim OldTable As DataTable = ds.Tables(0)
        Dim NewTable As DataTable = OldTable.Clone()
        ' maxdif becomes text in ds1 so the grid keeps typed values; OK converts it back to Double
        ' before writing.
        NewTable.Columns(5).DataType = GetType(String)
        For Each row As DataRow In OldTable.Rows
            NewTable.ImportRow(row)
        Next
        ds.Tables.RemoveAt(0)
        ds.Tables.Add(NewTable)
        ds1 = ds
        ' Accepting here makes every loaded row Unchanged, so only later edits count as changes in
        ' Closing and OK.
        ds1.AcceptChanges()
        '
        bs1.DataSource = ds1.Tables(0) 'Recordsource --> BindingSource
        grdEdit1.DataSource = bs1
        grdEdit1.Update()
        ' Must run after cnn is set, because each command is bound to cnn1.
        Call DeleteCommand()
        Call UpdateCommand()
        Call InsertCommand()
    End Sub

    Sub InsertCommand()
        Try
            ' The parameters are added in the same order as the columns and values in the SQL.
            Dim sql As String = _
            "INSERT INTO INPUTS (type,name,descr,oldval,unit,maxdif) " & _
            "VALUES (@type,@name,@descr,@oldval,@unit,@maxdif) "
            da1.InsertCommand = New OleDb.OleDbCommand(sql)
            da1.InsertCommand.Connection = cnn1
            da1.InsertCommand.Parameters.Add("@type", OleDb.OleDbType.VarChar, 4, "type")
            da1.InsertCommand.Parameters.Add("@name", OleDb.OleDbType.VarChar, 16, "name")
            da1.InsertCommand.Parameters.Add("@descr", OleDb.OleDbType.VarChar, 64, "descr")
            da1.InsertCommand.Parameters.Add("@oldval", OleDb.OleDbType.Double, 8, "oldval")
            da1.InsertCommand.Parameters.Add("@unit", OleDb.OleDbType.VarChar, 16, "unit")
            da1.InsertCommand.Parameters.Add("@maxdif", OleDb.OleDbType.Double, 8, "maxdif")
        Catch ex As Exception
            ErrBeep()
            Windows.Forms.MessageBox.Show(ex.Message)
        Finally
        End Try
    End Sub

    Sub UpdateCommand()
        Try
            ' The WHERE clause reuses the @type and @name parameters from the SET list, so the row
            ' is found by the row's current type and name.
            Dim sql As String = _
            "UPDATE INPUTS SET " & _
            "type = @type," & _
            "name = @name," & _
            "descr = @descr," & _
            "oldval = @oldval," & _
            "unit = @unit," & _
            "maxdif = @maxdif" & _
            " WHERE type = @type AND name = @name "
            da1.UpdateCommand = New OleDb.OleDbCommand(sql)
            da1.UpdateCommand.Connection = cnn1
            da1.UpdateCommand.Parameters.Add("@type", OleDb.OleDbType.VarChar, 4, "type")
            da1.UpdateCommand.Parameters.Add("@name", OleDb.OleDbType.VarChar, 16, "name")
            da1.UpdateCommand.Parameters.Add("@descr", OleDb.OleDbType.VarChar, 64, "descr")
            da1.UpdateCommand.Parameters.Add("@oldval", OleDb.OleDbType.Double, 8, "oldval")
            da1.UpdateCommand.Parameters.Add("@unit", OleDb.OleDbType.VarChar, 16, "unit")
            da1.UpdateCommand.Parameters.Add("@maxdif", OleDb.OleDbType.Double, 8, "maxdif")
        Catch ex As Exception
            ErrBeep()
            Windows.Forms.MessageBox.Show(ex.Message)
        Finally
        End Try
    End Sub

    Sub DeleteCommand()
        Dim del As String = "DELETE FROM INPUTS WHERE type = @type AND name = @name "
        da1.DeleteCommand = New OleDb.OleDbCommand(del)
        da1.DeleteCommand.Connection = cnn1
        da1.DeleteCommand.Parameters.Add("@type", OleDb.OleDbType.VarChar, 4, "type")
        da1.DeleteCommand.Parameters.Add("@name", OleDb.OleDbType.VarChar, 16, "name")
    End Sub

    Sub OnUpdate()
        'UPDATES A CELL IN THE GRID, WHICH WAS ALREADY EXITED
        If grdEdit1.RowCount = 0 Then Exit Sub
        If grdEdit1.CurrentCell.ColumnIndex <> 5 Then Exit Sub
        Dim Row0 As Integer = grdEdit1.CurrentRow.Index
        'Active row:
        Dim DdbType As String = grdEdit1.Rows(Row0).Cells(0).Value.ToString
        Dim DdbName As String = grdEdit1.Rows(Row0).Cells(1).Value.ToString
        ' The OrigIn2D index is also used as the row index in ds1.Tables(0), so both must keep the
        ' same row order.
        Dim DdbIndex As Integer = GetValArrayRow(0, DdbType, DdbName, OrigIn2D)
        If DdbIndex < 0 Then Exit Sub
        Dim strTemp As String
        '   NAUJAS MAXDIF
        strTemp = ""
        With grdEdit1.Rows(Row0).Cells(5)
            ' The cell's stored value is the old MaxDif; DBNull or Nothing is treated as empty
            ' text.
            If Not IsDBNull(.Value) Then If Not IsNothing(.Value) Then strTemp = grdEdit1.Rows(Row0).Cells(5).Value.ToString
        End With
        Dim strNewVal As String = ""    'DefNewVal Value
        With grdEdit1.CurrentCell
            ' The formatted text still being edited is the new MaxDif.
            If Not IsDBNull(.EditedFormattedValue) Then If Not IsNothing(.EditedFormattedValue) Then strNewVal = .EditedFormattedValue.ToString
        End With
        Dim DblOldG As Double
        Dim DblNewT As Double
        Dim blnOldG As Boolean = IsAppDbl(strTemp, DblOldG)      'CUR VAL
        Dim blnNewT As Boolean = IsAppDbl(strNewVal, DblNewT)     'NEW VAL
        '
        If Not blnOldG And Not blnNewT Then Exit Sub
        If blnOldG Then
            If blnNewT Then
                Dim m As Double = DblOldG - DblNewT
                If IsEQZero(m) Then Exit Sub
            End If
        End If
        '
        Dim DrTable As DataRow = ds1.Tables(0).Rows(DdbIndex)
        If blnNewT Then
            ' A numeric entry is rounded by RoundOff with 4 and written to both the table row and
            ' OrigIn2D, so later comparisons use the rounded value.
            DblNewT = RoundOff(DblNewT, 4)
            DrTable(5) = DblNewT
            OrigIn2D(DdbIndex, 5) = DblNewT.ToString
        Else    'Otherwise defaults to originals:
            ' A non-numeric or blank entry clears MaxDif to DBNull in the table; OrigIn2D keeps
            ' its old text.
            DrTable(5) = System.DBNull.Value
        End If
        grdEdit1.Update()
        grdEdit1.EndEdit()
        Call ResizeGrid1()
    End Sub

End Class
End Namespace
