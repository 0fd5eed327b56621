' Lets the user edit the IDs and descriptions of one kind of variable held in BDT: nodes, streams
' or exchanges, as chosen by PAR.VarTP "N", "S" or "E". Load copies BDT into BDT_Old and builds
' L_Arr2D with one row per variable (column 0 ID, column 1 description). It maps each row to its
' position in the BDT vectors through L_SortPos and shows the rows in grdEdit. Grid edits flow
' into L_Arr2D through CellValueChanged, and cmdOK validates the IDs before writing L_Arr2D back
' into BDT. Any other close compares L_Arr2D with BDT, asks before discarding differences, and
' restores BDT from BDT_Old.
Namespace Torlafen.Net
Public Class frmEdit

    ''' <summary>
    ''' WorkMode.wMode 7 shows a task for review (the schema is drawn inverted): the table is read-only.
    ''' </summary>
    Friend Enum enumWorkModes
        foReadOnly = 7
    End Enum

    ''' <summary>
    ''' Text of the cell being edited, captured on each key down and key up of the ID editor; the
    ''' key-up copy is trimmed.
    ''' </summary>
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String
    ''' <summary>
    ''' Row and column of the current cell. cmdOK commits the pending edit at this position, and the
    ''' key filter picks its rule set from L_ColIdx.
    ''' </summary>
    Dim L_ColIdx As Integer
    Dim L_RowIdx As Integer
    Dim L_Activated As Boolean  'To enable CellValueChanged execution

    ''' <summary>
    ''' BDT vector index of each grid row, 1-based: L_SortPos(i + 1) belongs to row i of L_Arr2D,
    ''' and index 0 is not used.
    ''' </summary>
    Dim L_SortPos() As Integer
    ''' <summary>
    ''' One row per variable in display order, with column 0 the ID and column 1 the description;
    ''' the grid mirrors it and cmdOK copies it into BDT.
    ''' </summary>
    Dim L_Arr2D(,) As String


    ''' <summary>
    ''' Editor of the ID cell while it is being edited, held so CellLeave can remove its key
    ''' handlers.
    ''' </summary>
    Dim L_EditBox As TextBox = Nothing

    ''' <summary>
    ''' Copy of BDT taken on load; FormClosing puts it back whenever the form closes without OK.
    ''' </summary>
    Dim BDT_Old As M02_Declar.TypeBDT = Nothing

    Private Sub frmEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        CursorWait2Current()

        Me.Font = M96_CharSet.GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)

        ' CellValueChanged is muted while the grid is filled, so FillRows does not write its own
        ' values back into L_Arr2D.
        L_Activated = False

        BDT_Old = M03_Declar2.CloneObj(BDT)


        ' Nodes and exchanges are read with Univ_Array and sorted on column 0, while streams come
        ' from Strms_AllArray without that sort. Any other type beeps and leaves L_Arr2D unset.
        Select Case PAR.VarTP
            Case "N"
                Univ_Array(PAR.VarTP, L_Arr2D)  '2Д-массив вар.
                SortAndOrderArray(0, L_Arr2D, 0)
            Case "S"
                Strms_AllArray(L_Arr2D)
            Case "E"
                Univ_Array(PAR.VarTP, L_Arr2D)  '2Д-массив вар.
                SortAndOrderArray(0, L_Arr2D, 0)
            Case Else
                ErrBeep()
        End Select

        ' Each row's ID is looked up in the matching ID vector. Example: if row 0 holds the ID
        ' stored at BDT.Node.ID(3), then L_SortPos(1) = 3, and OK writes row 0 back to index 3.
        ' The loop needs L_Arr2D to have at least n rows.
        Select Case PAR.VarTP
            Case "N"
                ReDim L_SortPos(BDT.Node.n)
                For i = 1 To BDT.Node.n
                    L_SortPos(i) = GetVectorIdx(1, L_Arr2D(i - 1, 0), BDT.Node.ID)
                Next
            Case "S"
                ReDim L_SortPos(BDT.Strm.n)
                For i = 1 To BDT.Strm.n
                    L_SortPos(i) = GetVectorIdx(1, L_Arr2D(i - 1, 0), BDT.Strm.ID)
                Next
            Case "E"
                ReDim L_SortPos(BDT.Exch.n)
                For i = 1 To BDT.Exch.n
                    L_SortPos(i) = GetVectorIdx(1, L_Arr2D(i - 1, 0), BDT.Exch.ID)
                Next
        End Select

        FillRows()

        ' The first cell is selected and the position fields point to it, since CellEnter may not
        ' have fired yet.
        If grdEdit.Rows.Count > 0 Then
            grdEdit.Rows.Item(0).Cells(0).Selected = True
            L_ColIdx = 0
            L_RowIdx = 0
        End If

        DescForm()

        L_Activated = True

        ' Called directly to apply the minimum size and column widths once the grid is filled.
        frmEdit_Resize(Nothing, Nothing)
        Me.CenterToParent()
        ' In review mode OK is disabled, so edits cannot reach BDT; Cancel still closes the form.
        cmdOK.Enabled = (WorkMode.wMode <> enumWorkModes.foReadOnly)

        CursorDefault2Current()
        
    End Sub

    Private Sub frmEdit_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

        ' Minimized windows are skipped so the minimum size is not forced onto them.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        Dim W0 As Integer = 550
        Dim H0 As Integer = 280

        ' The form is held to at least 550 × 280 before the grid columns are recomputed.
        If Me.Width < W0 Then Me.Width = W0
        If Me.Height < H0 Then Me.Height = H0

        ResizeDBGrid()
    End Sub

    Private Sub frmEdit_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' After OK, BDT already holds the edits and must not be restored.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        Dim IsChanged As Boolean = False

        ' Any row whose ID or description differs from the BDT entry it maps to counts as a
        ' change; the first difference ends the scan.
        Select Case PAR.VarTP
            Case "N"
                For i = 0 To UBound(L_Arr2D)
                    Dim idx As Integer = L_SortPos(i + 1)
                    If BDT.Node.ID(idx) <> L_Arr2D(i, 0) _
                        Or BDT.Node.Desc(idx) <> L_Arr2D(i, 1) _
                     Then
                        IsChanged = True
                        Exit For
                    End If
                Next
            Case "S"
                For i = 0 To UBound(L_Arr2D)
                    Dim idx As Integer = L_SortPos(i + 1)
                    If BDT.Strm.ID(idx) <> L_Arr2D(i, 0) _
                        Or BDT.Strm.Desc(idx) <> L_Arr2D(i, 1) _
                     Then
                        IsChanged = True
                        Exit For
                    End If
                Next
                
            Case "E"
                For i = 0 To UBound(L_Arr2D)
                    Dim idx As Integer = L_SortPos(i + 1)
                    If BDT.Exch.ID(idx) <> L_Arr2D(i, 0) _
                        Or BDT.Exch.Desc(idx) <> L_Arr2D(i, 1) _
                     Then
                        IsChanged = True
                        Exit For
                    End If
                Next
            Case Else
                ErrBeep()
        End Select

        If IsChanged Then

            Dim answ As Integer

            answ = MsgBox(
                Msg(894, -1) + vbCrLf +
                Msg(938, -1),
                vbQuestion + vbYesNo, Me.Text
            )

            ' Only Yes lets the close go on. Any other answer cancels it and resets DialogResult,
            ' so the form stays open with the edits intact.
            If answ <> vbYes Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                e.Cancel = True
                Exit Sub
            End If

        End If


        ' Reached on every close other than OK, whether or not anything changed; BDT is replaced
        ' by a fresh clone of the load-time copy.
        BDT = M03_Declar2.CloneObj(BDT_Old)

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        ' An edit still in the editor has not raised CellValueChanged yet, so its text is pushed
        ' into the cell and into L_Arr2D before checking.
        With grdEdit
            If Not IsNothing(.CurrentCell.EditedFormattedValue) Then
                .CurrentCell.Value = .CurrentCell.EditedFormattedValue
                L_Arr2D(L_RowIdx, L_ColIdx) = .CurrentCell.EditedFormattedValue.ToString
            End If
        End With


        'ASSERTIONS
        Dim VarIDs(UBound(L_Arr2D)) As String
        ' IDs are gathered into a flat list so IsVarIdOK can check each one against all the
        ' others.
        For i = 0 To UBound(L_Arr2D)
            VarIDs(i) = L_Arr2D(i, 0)
        Next
        For i = 0 To UBound(VarIDs)
            Dim ermes As String = ""
            ' On the first bad ID the grid moves to that row's ID cell and scrolls it into view,
            ' and the message from IsVarIdOK is shown. The form then stays open with nothing
            ' written to BDT.
            If Not IsVarIdOK(grdEdit, VarIDs, VarIDs(i), ermes) Then
                With grdEdit
                    .CurrentCell = .Rows(i).Cells(0)
                    .FirstDisplayedCell = .CurrentCell
                End With
                ErrBeep()
                MsgBox(ermes, vbCritical, Me.lblTitle.Text)
                L_RowIdx = i
                L_ColIdx = 0
                Exit Sub
            End If
        Next

        ' Each row goes back to the BDT index it came from, so the display order never changes the
        ' stored order.
        Select Case PAR.VarTP

            Case "N"

                For i = 0 To UBound(L_Arr2D)
                    Dim idx As Integer = L_SortPos(i + 1)
                    BDT.Node.ID(idx) = L_Arr2D(i, 0)
                    BDT.Node.Desc(idx) = L_Arr2D(i, 1)
                Next

            Case "S"

                For i = 0 To UBound(L_Arr2D)
                    Dim idx As Integer = L_SortPos(i + 1)
                    BDT.Strm.ID(idx) = L_Arr2D(i, 0)
                    BDT.Strm.Desc(idx) = L_Arr2D(i, 1)
                Next

            Case "E"

                For i = 0 To UBound(L_Arr2D)
                    Dim idx As Integer = L_SortPos(i + 1)
                    BDT.Exch.ID(idx) = L_Arr2D(i, 0)
                    BDT.Exch.Desc(idx) = L_Arr2D(i, 1)
                Next
            Case Else
                ErrBeep()
        End Select

        ' Setting DialogResult closes the form, and FormClosing then leaves BDT as written.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click


        Dim L_RepTitle As String = lblTitle.Text
        Dim L_modul As String = PAR.VarTP
        Dim i As Integer

        PrepareExcelPath("PRINT")

        ' Header names and types are 1-based with index 0 unused, and every column gets the type
        ' "@".
        Dim namDat(grdEdit.Columns.Count) As String
        Dim typDat(grdEdit.Columns.Count) As String

        For i = 1 To grdEdit.Columns.Count
            namDat(i) = grdEdit.Columns.Item(i - 1).HeaderText
            typDat(i) = "@"
        Next

        With grdEdit
            ' The same commit of a pending edit as in cmdOK, here at the current cell's own
            ' indices.
            If Not IsNothing(.CurrentCell.EditedFormattedValue) Then
                .CurrentCell.Value = .CurrentCell.EditedFormattedValue
                L_Arr2D(.CurrentCell.RowIndex, .CurrentCell.ColumnIndex) = .CurrentCell.EditedFormattedValue.ToString
            End If
        End With

        ' UBound(typDat) equals the column count, so GetTxtArray returns the data transposed to
        ' columns × rows.
        G_Exc.Arr = GetTxtArray(UBound(typDat), L_Arr2D)

        SaveExcelSheets(Me, {L_RepTitle}, {L_modul}, {namDat}, {typDat}, {G_Exc.Arr}, 7)

    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' The help topic is taken from the form's Tag.
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


#Region "GRID EVENTS"

    Private Sub grdEdit_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit.CellContentClick

    End Sub

    Private Sub grdEdit_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit.CellEnter
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex
    End Sub

    Private Sub grdEdit_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit.CellClick

    End Sub

    Private Sub grdEdit_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit.CellValueChanged

        ' Ignores changes raised while FillRows loads the grid.
        If L_Activated = False Then Exit Sub

        Dim tmpStr As String = ""
        ' A cleared cell has a Nothing value and is stored as an empty string.
        If Not IsNothing(grdEdit.CurrentCell.Value) Then
            tmpStr = grdEdit.CurrentCell.Value.ToString
        End If
        L_Arr2D(e.RowIndex, e.ColumnIndex) = tmpStr

    End Sub

    Private Sub grdEdit_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdEdit.CellLeave

        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        ' DataGridView reuses its editing control, so the handlers are removed here. Otherwise
        ' each new edit would attach another copy of them.
        If Not IsNothing(L_EditBox) Then
            RemoveHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
            RemoveHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
            RemoveHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp
        End If


    End Sub

    Private Sub grdEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles grdEdit.KeyDown
        ' ChrW of the key code turns letter keys into "A"–"Z". With Control held nothing happens,
        ' and a letter only records the current cell. Any other key goes to Grid_KeyDownInside
        ' with the current column.
        Dim L_KeyStr As String = ChrW(e.KeyCode)

        If e.Control Then
        ElseIf L_KeyStr Like "[A-Z]" Then
            L_RowIdx = grdEdit.CurrentCell.RowIndex
            L_ColIdx = grdEdit.CurrentCell.ColumnIndex
        Else
            Grid_KeyDownInside(grdEdit, 0, e, L_ColIdx)
        End If

    End Sub

    Private Sub grdEdit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdEdit.KeyPress

    End Sub

    Private Sub grdEdit_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdEdit.EditingControlShowing

        ' Column 0 falls through to hook the key handlers, while column 1 leaves its editor
        ' unfiltered.
        Select Case L_ColIdx
            Case 0
            Case 1
                Exit Sub
        End Select

        L_EditBox = e.Control
        If Not IsNothing(L_EditBox) Then
            AddHandler L_EditBox.KeyDown, AddressOf L_EditBox_KeyDown
            AddHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
            AddHandler L_EditBox.KeyUp, AddressOf L_EditBox_KeyUp
        End If

    End Sub

    Private Sub L_EditBox_KeyDown(sender As Object, e As KeyEventArgs)

        L_KeyDownTxt = grdEdit.CurrentCell.EditedFormattedValue.ToString

    End Sub

    Private Sub L_EditBox_KeyPress(sender As Object, e As KeyPressEventArgs)

        Dim Ascii As Integer
        Ascii = Asc(e.KeyChar)

        ' Backspace (8) passes through untouched, so deleting is never blocked.
        If Ascii = 8 Then Exit Sub

        ' AllowedKeys gets the character code with rule set "NAME" for the ID column or "DESC" for
        ' the description. e.KeyChar is then rebuilt from Ascii, so a value placed in it replaces
        ' the typed character.
        Select Case L_ColIdx
            Case 0
                Call AllowedKeys("NAME", Ascii)
            Case 1
                Call AllowedKeys("DESC", Ascii)
        End Select

        e.KeyChar = Chr(Ascii)

    End Sub

    Private Sub L_EditBox_KeyUp(sender As Object, e As KeyEventArgs)

        L_KeyUpTxt = grdEdit.CurrentCell.EditedFormattedValue.ToString.Trim

    End Sub

#End Region

    Sub DescForm()

        ' The window caption joins the task caption with message 1181, and the title names the
        ' variable kind and appends message 1408.
        Me.Text = GetTaskCapt(False, False) + ": " + Msg(1181, -1) + " "

        Select Case PAR.VarTP
            Case "N"
                lblTitle.Text = Msg(100, -1)
            Case "S"
                lblTitle.Text = Msg(877, -1)  'Входные потоки
            Case "E"
                lblTitle.Text = Msg(153, -1)  'Обменные процессы
        End Select

        lblTitle.Text += ": " + Msg(1408, -1)

        With grdEdit
            .Columns.Item(0).HeaderText = NameVarType(PAR.VarTP)
            .Columns.Item(1).HeaderText = Msg(124, -1)  'Description
        End With

        SetHelpID(Me, 132)


    End Sub


    Sub FillRows()
        Dim i As Integer = 0

        With Me.grdEdit
            ' Rows are cleared first so refilling does not duplicate them. Each array row becomes
            ' the grid row with the same index, which CellValueChanged relies on.
            .Rows.Clear()

            ' Цикл по строкам массива
            For i = 0 To L_Arr2D.GetUpperBound(0)


                ' Добавление нового ряда и сохранение его индекса
                Dim rowIdx As Integer = .Rows.Add()
                ' Указание ссылки на строку для облегчения доступа к отдельным свойствам
                Dim rw As DataGridViewRow = .Rows(rowIdx)

                rw.Cells(0).Value = L_Arr2D(i, 0)
                rw.Cells(0).Style.Alignment = DataGridViewContentAlignment.TopLeft
                rw.Cells(1).Value = L_Arr2D(i, 1)
                rw.Cells(1).Style.Alignment = DataGridViewContentAlignment.TopLeft


            Next

            .BackgroundColor = Me.BackColor

        End With

        Dim scr As ScrollBars = Me.grdEdit.ScrollBars

    End Sub

    Sub ResizeDBGrid()

        With Me.grdEdit
            Dim horizBorder As Integer = 16

            Dim WC As Integer
            WC = .Width - horizBorder

            ' The columns share the grid width less a 16-pixel border, 20% to the ID and 80% to
            ' the description. For example, a width of 516 gives WC 500 and columns of 100 and
            ' 400.
            .Columns.Item(0).Width = 0.2 * WC
            .Columns.Item(1).Width = 0.8 * WC


            .RowHeadersVisible = False

        End With

    End Sub

    ''' <summary>
    ''' Transposes Arr2D into intColCount rows by one column per Arr2D row, copying the ID and
    ''' description. Example: 3 variables with intColCount 2 give a 2 × 3 result, where (0, k) is
    ''' the ID and (1, k) the description of variable k. A count below 1 returns the empty one-row
    ''' array.
    ''' </summary>
    Function GetTxtArray(intColCount As Integer, ByRef Arr2D As String(,)) As String(,)

        Dim Arr2D_Res(0, UBound(Arr2D)) As String
        Dim k As Integer, t As Integer

        If intColCount < 1 Then Return Arr2D_Res

        ReDim Arr2D_Res(intColCount - 1, UBound(Arr2D))

        For k = 0 To UBound(Arr2D)
            t = k
            Arr2D_Res(0, k) = Arr2D(t, 0)
            Arr2D_Res(1, k) = Arr2D(t, 1)
        Next k

        GetTxtArray = Arr2D_Res

    End Function

    Protected Overrides Function ProcessDialogKey(keyData As System.Windows.Forms.Keys) As Boolean

        ' Esc goes through the Cancel button, so FormClosing still asks before dropping changes.
        If keyData = Keys.Escape Then
            ' case esc - emulate click of Cancel Button
            Me.cmdCancel.PerformClick()

        ElseIf keyData = Keys.F1 Then

            Me.cmdHelp.PerformClick()

        End If

        ' After Esc or F1 the key still goes on to base processing.
        Return MyBase.ProcessDialogKey(keyData) ' allow default processing
    End Function


End Class
End Namespace
