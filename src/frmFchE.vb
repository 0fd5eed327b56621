' Maintains the chemical element records of the RFCH.ACCDB database in a dialog. The records are
' read into L_Array, shown in a read-only grid, and edited through six text boxes and a type combo
' laid out under the grid columns. Clicking a grid row copies that row of L_Array into the boxes
' through FillTexts. New and Save validate the boxes with IsRecordOK and check them with
' IsRecordSame/IsRecordNew, write through SaveRecNew or SaveRecOld, then reload everything with
' FillGrid and find the row again by name. Delete confirms, deletes by counter and reloads.
' L_RowIdx, L_ColIdx, L_Counter and L_Name are shared selection state that most handlers read and
' rewrite.
Namespace Torlafen.Net
Public Class frmFchE
    ''' <summary>
    ''' Becomes True only at the end of Form_Load, so Resize events raised while the controls are
    ''' still being wired do nothing.
    ''' </summary>
    Dim L_Activated As Boolean
    '
    Dim L_KeyDownText As String
    ''' <summary>
    ''' Last clicked grid column; UpdateGrid raises it to at least 1 because column 0 is hidden.
    ''' </summary>
    Dim L_ColIdx As Integer   ' grid columns
    ''' <summary>
    ''' Index into both the grid rows and the first dimension of L_Array; -1 means no row, which
    ''' UpdateGrid and FillTexts skip.
    ''' </summary>
    Dim L_RowIdx As Integer   ' grid
    Dim L_Counter As String
    Dim L_Name As String
    '
    Dim L_Array(,) As String
    '
    Dim Label1() As Windows.Forms.Label
    Dim Text1() As Windows.Forms.TextBox
    '
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' 04.10.2019
        Dim blnFchs As Boolean
        ' errHandler is also reached on normal completion, so Err.Number there tells success from
        ' failure.
        On Error GoTo errHandler
        CursorWait2Current()
        L_Activated = False
        '
        ReDim Label1(0 To 5)
        ' Mapping Text10..Text15 to Text1(0..5) lets loops and index-based helpers such as
        ' GetMissing_Txt address the boxes by field number.
        ReDim Text1(0 To 5)
        Label1(0) = Label10
        Label1(1) = Label11
        Label1(2) = Label12
        Label1(3) = Label13
        Label1(4) = Label14
        Label1(5) = Label15
        '
        Text1(0) = Text10
        Text1(1) = Text11
        Text1(2) = Text12
        Text1(3) = Text13
        Text1(4) = Text14
        Text1(5) = Text15
        '
        CloseFCH()
        Call ProvideFchs(blnFchs)
        '
        Me.Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        '
        Dim LOParr(1, 1) As String
        ' Each row pairs a caption with a type code "0" or "1"; Combo14 gets these items, and
        ' FillTexts and Combo14_Click read the selected item's Value into Text1(3).
        LOParr(0, 0) = Msg(1844, 0) : LOParr(0, 1) = "0"  ' "Basic"
        LOParr(1, 0) = Msg(1845, 0) : LOParr(1, 1) = "1"  ' "Used for esticalc
        '
        AddArrayItems2(Combo14, LOParr, 0, 1)
        ' 
        DescForm()
        FillGrid()
        ' FillGrid selects cell (0,1) but does not move L_RowIdx; setting row 0 and column 1 here
        ' lets UpdateGrid copy the first record into the text boxes.
        L_RowIdx = 0
        L_ColIdx = 1
        UpdateGrid()
        Call SetEnabled()
        Call SetButtons()
        '
        Object_TabIndex(Me, Text1, 0)
        '
        L_Activated = True
        ' Called after L_Activated is set, so the layout runs once with every control in place.
        Call Form_Resize(Nothing, Nothing)
        CenterToParent()
        '
errHandler:
        CursorDefault2Current()
        ' G_LoadErr also stops Form_Resize, so a form whose load failed is never laid out.
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Not L_Activated Then Exit Sub
        If G_LoadErr Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        '
        Dim wFrm As Integer, hFrm As Integer
        Dim wMax As Integer, hMax As Integer
        Dim ff As Double
        Dim DW As Integer, DH As Integer
        Dim intRowsMax As Integer
        '
        wMax = 635
        hMax = 435
        If Me.Width < wMax Then Me.Width = wMax
        If Me.Height < hMax Then Me.Height = hMax
        wFrm = Me.Width - ToolStrip1.Width
        hFrm = Me.Height
        ff = 0.9
        ' DW is a tenth of the form width, used as both margins. Example: Width 1000 and a 100 px
        ' toolstrip give wFrm 900 and DW 100, so the grid is 0.9*900 - 100 - 100 = 610 wide.
        DW = CInt(Me.Width / 10)
        DH = 30
        '
        Grid.Left = DW
        Grid.Width = CInt(ff * wFrm - DW - DW / 1)
        ' As many rows as fit between Grid.Top and 60 px above the form bottom; the height is
        ' never less than the header height, so the headers stay visible even when no row fits.
        intRowsMax = GetGridRows(Grid, hFrm - Grid.Top - 2 * DH)
        Grid.Height = GetMaxInt(New System.Int32() {GetGridHeight(Grid, intRowsMax), Grid.ColumnHeadersHeight})
        '
        Call ResizeCols()
        Call ResizeTexts()
        '
    End Sub
    Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        CloseFCH()
    End Sub
    Private Sub Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellContentClick
        Call SetEnabled()
    End Sub
    Private Sub Grid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellClick
        Call SetEnabled()
        ' RowIndex -1 is a header click, which changes no record.
        If e.RowIndex > -1 Then
            ' The boxes are refilled only when the row changes, so clicking another cell of the
            ' same row keeps edits that have not been saved.
            If L_RowIdx <> e.RowIndex Then
                L_RowIdx = e.RowIndex
                L_Counter = L_Array(L_RowIdx, 0)
                L_Name = L_Array(L_RowIdx, 1)
                Call FillTexts(L_RowIdx)
                Call SetEnabled()
            End If
        End If
        L_ColIdx = e.ColumnIndex
    End Sub
    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
        Call Grid_KeyDownInside(Grid, 0, e, L_ColIdx)
    End Sub
    Private Sub Grid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid.KeyPress
        ' Every character typed into the grid is swallowed; editing happens only in the boxes.
        e.KeyChar = "0"c
        e.Handled = True
    End Sub
    Private Sub Grid_KeyUp(sender As Object, e As KeyEventArgs) Handles Grid.KeyUp
        Call SetEnabled()
        If Grid.CurrentCell Is Nothing Then Exit Sub
        ' Only L_RowIdx follows keyboard navigation; the boxes are refilled only by a click.
        ' cmdDelete reads counter and name from the grid at L_RowIdx, so it acts on the row
        ' reached by keyboard.
        If L_RowIdx <> Grid.CurrentCell.RowIndex Then
            L_RowIdx = Grid.CurrentCell.RowIndex
            Call SetEnabled()
        End If
    End Sub
    '
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click
        ' 07.06.2021
        Dim NewVals() As String
        '
        ReDim NewVals(0 To -1)
        ' NewVals starts empty and is passed ByRef to IsRecordSame, which fills it with the values
        ' of Text1(1..5).
        If Not IsRecordOK() Then Exit Sub
        ' True means either an unchanged record or a name already used by another record, which
        ' IsRecordNew has reported; in both cases nothing is written.
        If IsRecordSame(NewVals) Then Exit Sub
        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text
        Call AddNewItem(L_Counter, L_Name, NewVals)
        Call SetButtons()
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim NewVals() As String
        '
        ReDim NewVals(0 To -1)
        If Not IsRecordOK() Then Exit Sub
        If IsRecordSame(NewVals) Then Exit Sub
        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text
        Call UpdateRec(L_Counter, L_Name, NewVals)
        Call SetButtons()
    End Sub
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        ' 26.04.2021
        Dim intUserDef As Integer  ' element is user defined
        Dim S2 As String
        Dim vbResp As MsgBoxResult
        '
        If Grid.Rows.Count = 0 Then Exit Sub
        ' Counter and name come from the grid row, not from the boxes, which may hold edits that
        ' have not been saved.
        L_Counter = Grid.Rows(L_RowIdx).Cells(0).Value.ToString
        L_Name = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
        S2 = Msg(1859, -1) & ":  '" & L_Name & "'"  ' "Element
        '
        intUserDef = GetElemUserDef(L_Counter)
        If intUserDef = 0 Then
            ErrBeep()
            MsgBox(Msg(865, -1), vbExclamation, S2)  ' "Unable to delete selected record:
            '---------------------------------------------------------------------------
        Else
            ErrBeep()
            Dim S As String = Msg(614, -1)  ' " Do you realy want to delete 
            vbResp = MsgBox(S, vbOKCancel + vbCritical, S2)
            If vbResp <> vbOK Then Exit Sub
            '
            If DeleteRec(L_Counter, "", True) <> 0 Then Exit Sub
            '
            Call ClearTexts()
            ' After the reload L_RowIdx keeps its index; an emptied grid sets it to -1 so later
            ' calls skip the selection.
            Call FillGrid()
            If Grid.Rows.Count = 0 Then
                L_RowIdx = -1
                Grid.Rows.Clear()
            Else
                ' Clamped to the last row. Example: deleting row 4 of 5 leaves rows 0..3, so
                ' L_RowIdx becomes 3.
                If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1
                Call UpdateGrid()
                Call SetEnabled()
                Call SetButtons()
            End If
        End If
    End Sub
    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        ' Send to Excel
        Dim I As Integer
        '
        Call PrepareExcelPath("PRINT")
        '
        Dim wrn As String = WRK.JustName : WRK.JustName = ""
        '
        Dim strWrkSheets() As String
        Dim strWrkTitles() As String
        Dim strTitle2() As String
        Dim strForms2() As String
        '
        ReDim strWrkSheets(0)
        ' One sheet named after the form title; the inline comment gives the sheet name limits.
        ReDim strWrkTitles(0)
        strWrkSheets(0) = lblTitle.Text ' sheet name (error if longer than 31 characters) - no specials ": \ / ? * ] ["
        strWrkTitles(0) = Msg(1718, 0) ' Title
        ReDim strTitle2(0 To 4)
        ReDim strForms2(0 To 4)
        ' UBound is 4, so entries 1 to 3 get "@"; entries 0 and 4 stay Nothing.
        For I = 1 To UBound(strForms2) - 1
            strForms2(I) = "@"
        Next I
        ' Headers follow GetItemArray's field order: name, Id, type caption, AW, which are L_Array
        ' columns 1, 2, 4 and 5.
        strTitle2(1) = Label1(1).Text
        strTitle2(2) = Label1(2).Text
        strTitle2(3) = Label1(4).Text
        strTitle2(4) = Label1(5).Text
        '
        G_Exc.Arr = GetItemArray(4, L_Array)
        Call SaveExcelSheets(Me, strWrkSheets, strWrkTitles, _
                             New String()() {strTitle2}, New String()() {strForms2}, _
                             New String()(,) {G_Exc.Arr}, 7)
        ' Restores the value saved in wrn and blanked for the export.
        WRK.JustName = wrn
    End Sub
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, CStr(Me.Tag))
    End Sub
    '
    Private Sub Text11_GotFocus(sender As Object, e As EventArgs) Handles Text11.GotFocus
        Call SetEnabled()
    End Sub
    Private Sub Text11_TextChanged(sender As Object, e As EventArgs) Handles Text11.TextChanged
        Call SetButtons()
    End Sub
    Private Sub Text11_KeyDown(sender As Object, e As KeyEventArgs) Handles Text11.KeyDown
        L_KeyDownText = Text11.Text
        ' With the caret at the end, Right moves to the next box, so the boxes can be walked like
        ' a grid row.
        If Text11.SelectionStart = Len(Text11.Text) Then
            If e.KeyCode = Keys.Right Then Text12.Focus()
        End If
    End Sub
    Private Sub Text11_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text11.KeyPress
        ' name of chemical element
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' The filter adjusts KeyAscii by reference; the changed code replaces the typed character.
        Call NameWithoutDiacritics(KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub
    Private Sub Text12_GotFocus(sender As Object, e As EventArgs) Handles Text12.GotFocus
        Call SetEnabled()
    End Sub
    Private Sub Text12_KeyDown(sender As Object, e As KeyEventArgs) Handles Text12.KeyDown
        L_KeyDownText = Text12.Text
        ' Left at the start goes back to Text11 and Right at the end goes on to Combo14, which
        ' covers Text14.
        If Text12.SelectionStart = 0 Then
            If e.KeyCode = Keys.Left Then Text11.Focus()
        End If
        If Text12.SelectionStart = Len(Text12.Text) Then
            If e.KeyCode = Keys.Right Then Combo14.Focus()
        End If
    End Sub
    Private Sub Text12_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text12.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Call UpperAndNoSpace(KeyAscii)
        Call NameWithoutDelim(KeyAscii)
        Call NameWithoutDiacritics(KeyAscii)
        ' The filters run in turn on the same KeyAscii, and the final UCase makes every typed Id
        ' character upper case.
        e.KeyChar = UCase(Chr(KeyAscii))
    End Sub
    Private Sub Text12_TextChanged(sender As Object, e As EventArgs) Handles Text12.TextChanged
    End Sub
    Private Sub Combo14_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Combo14.SelectedIndexChanged
    End Sub
    Private Sub Combo14_GotFocus(sender As Object, e As EventArgs) Handles Combo14.GotFocus
        Call SetEnabled()
    End Sub
    Private Sub Combo14_Click(sender As Object, e As EventArgs) Handles Combo14.Click
        If IgnoreClick Then Exit Sub
        Call SetEnabled()
        ' Text1(4) gets the caption and Text1(3) the type code; Text1(3) stays empty when no item
        ' is selected.
        Text1(4).Text = Combo14.Text
        Text1(3).Text = ""
        If Combo14.SelectedIndex >= 0 Then
            Text1(3).Text = CType(Combo14.SelectedItem, clsItemMembers).Value
        End If
        Call SetButtons()
    End Sub
    Private Sub Text15_GotFocus(sender As Object, e As EventArgs) Handles Text15.GotFocus
        Call SetEnabled()
    End Sub
    Private Sub Text15_KeyDown(sender As Object, e As KeyEventArgs) Handles Text15.KeyDown
        ' Left and Right always move focus whatever the caret position; Right wraps round to
        ' Text1(1), the first visible box.
        Select Case e.KeyCode
            Case Keys.Left
                Combo14.Focus()
            Case Keys.Right
                Text1(1).Focus()
            Case Else
                ' Saved only for other keys, just before KeyPress validates the new character
                ' against it.
                L_KeyDownText = Text1(5).Text
        End Select
    End Sub
    Private Sub Text15_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text15.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Call NumberWithDot(KeyAscii, L_KeyDownText)
        e.KeyChar = Chr(KeyAscii)
    End Sub
    '
    Sub DescForm()
        Text = Msg(1852, -1) & ": " & Msg(1718, -1) & " (RFCH.ACCDB)"
        ' Administration of elem./compositions - (RFCH.ACCDB)
        lblTitle.Text = Msg(1718, -1) ' Elements
        lblClose.Text = Msg(183, -1)
        lblNew.Text = Msg(1382, -1)
        lblSave.Text = Msg(624, -1)
        lblDelete.Text = Msg(621, -1)
        lblExcel.Text = Msg(1301, -1)
        lblHelp.Text = Msg(643, -1)
        cmdClose.ToolTipText = Msg(577, -1)
        cmdNew.ToolTipText = Msg(220, -1)
        cmdSave.ToolTipText = Msg(1397, -1) ' "Save changed data"
        cmdDelete.ToolTipText = Msg(219, -1)
        cmdExcel.ToolTipText = Msg(1464, -1)
        cmdHelp.ToolTipText = Msg(1460, -1)
        '
        Label1(0).Text = "Counter"
        Label1(1).Text = Msg(1991, -1)  ' "Chemical element
        Label1(2).Text = Msg(781, -1)   ' "Id
        Label1(3).Text = Msg(1866, -1)  ' Type
        Label1(4).Text = Msg(1866, -1)  ' Type
        Label1(5).Text = "AW"
        ' Typing is limited to the column sizes that GetDefColSize returns for CHEMELEM.
        Text1(1).MaxLength = GetDefColSize("CHEMELEM", "NAME")
        Text1(2).MaxLength = GetDefColSize("CHEMELEM", "ID")
        '
        Call SetTooltips()
        lblHelpBar.Text = Msg(11, -1)  ' "F1 - Help"
    End Sub
    Sub ResizeTexts()
        ' 22.10.2015
        Dim ColIdx As Integer, wCol As Integer
        Dim I As Integer
        '
        On Error Resume Next
        Label1(0).Left = Grid.Left
        Label1(0).Width = Grid.Columns(0).Width
        For I = 1 To 5
            ColIdx = I - 1
            wCol = Grid.Columns(ColIdx).Width
            If wCol < 7 Then wCol = 0
            Label1(I).Left = Label1(ColIdx).Left + wCol
            Label1(I).Width = Grid.Columns(I).Width
        Next I
        '
        For I = 0 To 5 : Text1(I).Left = Label1(I).Left : Text1(I).Width = Label1(I).Width : Next I
        ' The combo lies exactly over Text1(4), so the type caption is picked from the list
        ' instead of typed.
        Combo14.Left = Text1(4).Left
        Combo14.Top = Text1(4).Top
        Combo14.Width = Text1(4).Width
        '
        lblTitle.Left = Label1(0).Left
        On Error GoTo 0
    End Sub
    Sub SetTooltips()
        Dim I As Integer
        For I = 0 To Label1.GetUpperBound(0)
            Select Case I
                Case 0, 3, 6
                    ' no tool tip
                Case 1, 7
                    SetTooltipText(Text1(I), Msg(1469, -1), True)  ' Can include letters and numbers
                Case 2
                    SetTooltipText(Text1(I), Msg(1469, -1), True)  ' Can include letters and numbers
                Case 4
                    ' For index 4 the tooltip goes to Combo14, which covers Text1(4).
                    SetTooltipText(Combo14, Msg(1469, -1), True)
                Case 5
                    SetTooltipText(Label1(I), "Atomic weight", True)
                    SetTooltipText(Text1(I), Msg(1469, -1), True)  ' Can include letters and numbers
                    '
            End Select
        Next I
    End Sub
    Sub SetButtons()
        ' New and Save need a non-blank name; Delete needs at least one row.
        cmdNew.Enabled = (Trim(Text1(1).Text) <> "")
        cmdSave.Enabled = (Trim(Text1(1).Text) <> "")
        cmdDelete.Enabled = (Grid.Rows.Count > 0)
    End Sub
    '
    Sub FillGrid()
        ' Reloads from the database and rebuilds columns and rows; callers set L_RowIdx afterwards
        ' and then call UpdateGrid.
        Call ReadGArray()
        Call CreateColumns()
        Call FillRows()
        If Grid.Rows.Count = 0 Then Exit Sub
        Grid.Rows(0).Cells(1).Selected = True
    End Sub
    Sub UpdateGrid()
        ' With a negative index no cell is selected and FillTexts only clears the boxes.
        If L_RowIdx >= 0 Then
            L_Counter = L_Array(L_RowIdx, 0)
            L_Name = L_Array(L_RowIdx, 1)
            If L_ColIdx < 1 Then L_ColIdx = 1
            ' An empty name marks an empty record, so no cell is selected.
            If L_Name <> "" Then Grid.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
        End If
        Call FillTexts(L_RowIdx)
        Call ResizeCols()
        Call ResizeTexts()
    End Sub
    '
    Private Sub ReadGArray()
        Dim strSQL As String
        '
        strSQL = GetChemCompsSQL(0, "", "", "", False, "")
        ' FileToArray fills L_Array as record by column.
        Call FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array)
        '
        Dim N As Integer
        N = L_Array.GetUpperBound(1)
        ' Guarantees columns 0..5, which FillRows, FillTexts and GetItemArray index; ReDim
        ' Preserve may change only the last dimension, which here is the column one.
        If N < 5 Then
            ReDim Preserve L_Array(0 To L_Array.GetUpperBound(0), 0 To 6 - 1)
        End If
    End Sub
    '
    Sub CreateColumns()
        With Grid
            .Rows.Clear()
            .Columns.Clear()
            ' The column names given here are the keys ResizeCols uses.
            .Columns.Add(GetTextColumn("COUNT", Label1(0).Text, "")) ' CHEMELEM.COUNTER - hidden
            .Columns.Add(GetTextColumn("NAME", Label1(1).Text, "")) ' "Name of element")
            .Columns.Add(GetTextColumn("ID", Label1(2).Text, "Must be unique")) ' "Chemical ID of element")
            .Columns.Add(GetTextColumn("TYPE", Label1(3).Text, "")) ' "Chemical type of element = BASIC - hidden
            .Columns.Add(GetTextColumn("TP_DESC", Label1(4).Text, "")) ' "Chemical type of element")
            .Columns.Add(GetTextColumn("AW", Label1(5).Text, "")) ' "Atomic weight of element")
            ' All columns are read-only; values change only through the boxes and the Save and New
            ' buttons.
            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(2).ReadOnly = True
            .Columns(3).ReadOnly = True
            .Columns(4).ReadOnly = True
            .Columns(5).ReadOnly = True
            .MultiSelect = False
            .BackgroundColor = BackColor
        End With
    End Sub
    Sub ResizeCols()
        Dim CWidth As Integer
        With Grid
            If .Columns.Count = 0 Then Exit Sub
            '
            CWidth = .Width - 17
            .RowHeadersVisible = False
            .Columns("COUNT").Width = .Columns("COUNT").MinimumWidth
            .Columns("NAME").Width = 0.48 * CWidth
            .Columns("ID").Width = 0.17 * CWidth
            .Columns("TYPE").Width = .Columns("TYPE").MinimumWidth
            .Columns("TP_DESC").Width = 0.17 * CWidth
            .Columns("AW").Width = 0.18 * CWidth
            .Columns("COUNT").Visible = False
            .Columns("TYPE").Visible = False
        End With
    End Sub
    Sub FillRows()
        '
        If Not IsArrayOK(L_Array) Then Exit Sub
        Grid.Rows.Clear()
        ' An empty first counter means there are no records, and the grid stays empty.
        If Trim(L_Array(0, 0) & "") = "" Then Exit Sub
        '
        Dim I As Integer, rx As Integer
        With Grid
            For I = 0 To L_Array.GetUpperBound(0)
                rx = .Rows.Add()
                With .Rows(rx)
                    .Cells(0).Value = L_Array(I, 0)
                    .Cells(1).Value = L_Array(I, 1)
                    .Cells(2).Value = L_Array(I, 2)
                    .Cells(3).Value = L_Array(I, 3)
                    .Cells(4).Value = L_Array(I, 4)
                    .Cells(5).Value = L_Array(I, 5)
                End With
            Next I
            .ScrollBars = ScrollBars.Vertical
        End With
    End Sub
    '
    Sub FillTexts(RowIdx As Integer)
        ' 05.09.2020
        ClearTexts()
        If RowIdx < 0 Then Exit Sub
        ' An empty counter marks the empty record and leaves the boxes cleared.
        If L_Array(RowIdx, 0) = "" Then Exit Sub
        Text1(0).Text = L_Array(RowIdx, 0)
        Text1(1).Text = L_Array(RowIdx, 1)
        Text1(2).Text = L_Array(RowIdx, 2)
        Text1(3).Text = L_Array(RowIdx, 3)
        Text1(4).Text = L_Array(RowIdx, 4)
        ' AW is shown through PutDot before it is edited and validated.
        Text1(5).Text = PutDot(L_Array(RowIdx, 5))
        ' Setting the combo text selects the matching caption, and Text1(3) is then taken from
        ' that item, not from L_Array; a caption missing from the list leaves it empty.
        Combo14.Text = Text1(4).Text
        Text1(3).Text = ""
        If Combo14.SelectedIndex >= 0 Then
            Text1(3).Text = CType(Combo14.SelectedItem, clsItemMembers).Value
        End If
    End Sub
    Sub SetEnabled()
        ' 22.02.2014
        Dim I As Integer
        Dim bkColor, txColor As System.Drawing.Color
        '
        txColor = System.Drawing.Color.White
        bkColor = Me.BackColor
        ' The last loops leave every box and visible grid cell white; cells 0 and 3 are skipped
        ' because those columns are hidden.
        For I = 0 To Label1.GetUpperBound(0)
            Text1(I).BackColor = bkColor
        Next I
        For I = 0 To Grid.Rows.Count - 1
            With Grid.Rows(I)
                .Cells(1).Style.BackColor = bkColor
                .Cells(2).Style.BackColor = bkColor
                .Cells(4).Style.BackColor = bkColor
                .Cells(5).Style.BackColor = bkColor
            End With
        Next I
        For I = 0 To 5 : Text1(I).BackColor = txColor : Next I
        For I = 0 To Grid.Rows.Count - 1
            With Grid.Rows(I)
                .Cells(1).Style.BackColor = txColor
                .Cells(2).Style.BackColor = txColor
                .Cells(4).Style.BackColor = txColor
                .Cells(5).Style.BackColor = txColor
            End With
        Next I
        ' The combo follows Text1(4), which it covers.
        Combo14.BackColor = Text1(4).BackColor
        Call SetButtons()
    End Sub
    '
    Sub ClearTexts()
        ' 01.12.2020
        Text1(0).Text = ""
        Text1(1).Text = ""
        Text1(2).Text = ""
        ' Defaults to code "0" with its caption, matching the first LOParr row in Form_Load.
        Text1(3).Text = "0"
        Text1(4).Text = Msg(1844, 0)  ' "Basic"
        Text1(5).Text = "0"
    End Sub
    '
    Function IsRecordOK() As Boolean
        ' 01.12.2020 - missing or wrong data in texts
        Dim intIdx As Integer, strTitle As String, I As Integer
        Dim blnIncomplete As Boolean
        Dim blnBad As Boolean
        Dim badValues() As String
        Dim miss() As String
        Dim strHead As String
        '
        strHead = Msg(3, -1)    ' "Attention, missing value(s)"
        strTitle = lblTitle.Text  ' "Administration of elem./compositions"
        If Trim(Text1(1).Text) <> "" Then strTitle = Msg(1859, -1) & ":  '" & Text1(1).Text & "'"  ' Element
        ' Indexes 1, 2, 3 and 5 (name, Id, type code, AW) are required; only the first missing one
        ' is reported, after which focus moves to its box.
        miss = GetMissing_Txt(Text1, New System.Int32() {1, 2, 3, 5}, blnIncomplete)
        For I = 0 To UBound(miss)
            If Not blnIncomplete Then Exit For
            intIdx = CInt(Val(miss(I)))
            strHead = strHead & Label1(intIdx).Text & "' !"
            Call ShowError(strHead, strTitle)
            Text1(intIdx).Focus()
            Return False
        Next I
        ' Index 5 is checked against the bounds 0 and 250; the first bad value is reported and
        ' focused.
        badValues = GetBadNum_Txt(Text1, _
                                  New System.Int32() {5}, _
                                  New Object() {0}, _
                                  New Object() {250}, _
                                  blnBad)
        '
        For I = 0 To UBound(badValues)
            If Not blnBad Then Exit For
            intIdx = CInt(Val(badValues(I)))
            strHead = strHead & Label1(intIdx).Text & "' !"
            Call ShowError(strHead, strTitle)
            Text1(intIdx).Focus()
            Return False
        Next
        Return True
    End Function
    Function IsRecordSame(ByRef NewVals() As String) As Boolean
        ' 01.12.2020
        Dim strNew As String, strOld As String
        Dim isNew As Boolean, isUpdate As Boolean
        '
        strNew = "" : strOld = ""
        ' False from IsRecordNew means the name belongs to another record and has been reported;
        ' returning True stops the caller.
        If Me.IsRecordNew(isUpdate) Then
            ' NewVals is filled with the values of Text1(1..5); strNew holds them as one string.
            strNew = GetFullString_Txt(Text1, 1, 5, NewVals, False) '  6-(Text10.Text, Text11.Text)
            If isUpdate Then
                ' The stored values come from grid row L_RowIdx, columns 1..5, the same span as
                ' the boxes.
                strOld = GetFullString_Rst(Grid, L_RowIdx, 1, 5, Nothing, False)
            End If
        Else
            Return True
        End If
        ' Both empty counts as different. The comparison ignores case, so "Fe" against "FE" counts
        ' as unchanged. When they differ the function reaches its end and returns False, the
        ' Boolean default, so the caller saves.
        If Trim(strNew) = "" And Trim(strOld) = "" Then
            Return False
        ElseIf UCase(strNew) = UCase(strOld) Then
            Return True
        End If
    End Function
    Function IsRecordNew(ByRef blnUpdate As Boolean) As Boolean
        ' 25.04.2013
        Dim Idx As Integer
        Dim S As String
        '
        IsRecordNew = False
        blnUpdate = False
        ' Also updates the shared L_Counter and L_Name from the boxes.
        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text
        ' With an empty grid every record is new, never an update.
        If Grid.Rows.Count <= 0 Then
            IsRecordNew = True
            Exit Function
        End If
        '
        Idx = GetArrayIdx(0, L_Name, L_Array, 1)
        If Idx >= 0 Then
            ' A match counts as an update only when the grid row at the same index holds this
            ' counter. Otherwise the name belongs to another record: an error is shown and False
            ' is returned.
            If L_Counter = Grid.Rows(Idx).Cells(0).Value.ToString Then
                ' update record - Idx = number of record
                blnUpdate = True
            Else
                ' already exists record with given name : Idx = number of that record
                S = Me.Text
                S = Msg(1859, -1) & " '" & L_Name & "' " & Msg(426, -1) & vbCrLf & Msg(273, -1) ' "Element 'S' already exists"
                Call ShowError(S, Me.Text)
                Exit Function
            End If
        End If
        IsRecordNew = True
    End Function
    '
    '
    '
    Function SaveRecNew(strCCounter As String, _
                        strCCounter2 As String, _
                        vntVal() As String) As Integer
        ' 21.04.2021 - save new record into CHEMELEM
        Dim CN As System.Data.OleDb.OleDbConnection
        '
        Dim strCName As String
        Dim strSQL As String
        Dim strSQLU As String
        Dim strError As String = ""
        Dim intResp As Integer = 0
        '
        On Error GoTo errHandler
        ' Each save opens its own connection and closes it at the end.
        CN = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
        '
        strCName = Text1(1).Text
        strSQL = GetInsertFchSQL(0, False, strCCounter, "", vntVal)
        strSQLU = GetUpdateFchSQL(0, False, strCCounter, "", vntVal)
        ' Insert is tried first and update on failure; result 0 means written, 1 both failed, 2 a
        ' runtime error.
        If Not ExecuteDML(CN, strSQL, False) Then
            If Not ExecuteDML(CN, strSQLU, False) Then intResp = 1
        End If
' Reached also without error; Err.Number tells the two cases apart.
errHandler:
        If Err.Number > 0 Then
            strError = Msg(2016, -1)  ' "Program error occurred:"
            intResp = 2
        End If
        CN.Close()
        CN.Dispose()
        CN = Nothing
        '
        If intResp = 1 Then
            ' Replaces the message only for code 1; code 2 keeps the error text set above.
            strError = Msg(1179, -1) & " '" & strCName & "':" & vbCrLf & Msg(273, -1)  ' "Element 'S' already exists"
            '----------------------------------------------------------
        End If
        If strError <> "" Then Call ShowError(strError, "")
        SaveRecNew = intResp
    End Function
    Function SaveRecOld(strCCounter As String, _
                        strCCounter2 As String, _
                        vntVal() As String) As Integer
        ' 21.04.2021
        Dim CN As System.Data.OleDb.OleDbConnection
        '
        Dim strCName As String
        Dim strSQL As String
        Dim strSQLI As String
        Dim strError As String = ""
        Dim intResp As Integer = 0
        '
        On Error GoTo errHandler
        CN = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
        strCName = Text1(1).Text
        strSQL = GetUpdateFchSQL(0, False, strCCounter, "", vntVal)
        strSQLI = GetInsertFchSQL(0, False, strCCounter, "", vntVal)
        ' Same pattern as SaveRecNew but with update first and insert as fallback.
        If Not ExecuteDML(CN, strSQL, False) Then
            If Not ExecuteDML(CN, strSQLI, False) Then intResp = 1
        End If
errHandler:
        If Err.Number > 0 Then
            strError = Msg(2016, -1)  ' "Program error occurred:"
            intResp = 2
        End If
        CN.Close()
        CN.Dispose()
        CN = Nothing
        '
        If intResp = 1 Then
            strError = Msg(1179, -1) & " '" & strCName & "':" & vbCrLf & Msg(273, -1)  ' "Element 'S' already exists"
            '----------------------------------------------------------
        End If
        If strError <> "" Then Call ShowError(strError, "")
        SaveRecOld = intResp
    End Function
    '
    Function DeleteRec(strCCounter As String, _
                       strCCounter2 As String, _
                       Optional blnShowInfo As Boolean = True) As Integer
        ' 26.04.2021
        Dim errText As String = Nothing
        On Error GoTo errHandler
        Dim CN As System.Data.OleDb.OleDbConnection
        Dim strCName As String, strSQL As String
        Dim errCode As Integer = 0
        '
        CN = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
        ' The name shown in a failure message comes from grid row L_RowIdx, which must therefore
        ' be valid.
        strCName = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
        strSQL = GetDeleteFchSQL2(strCCounter)
        If Not ExecuteDML(CN, strSQL, False) Then errCode = 1
        '
errHandler:
        If Err.Number > 0 Then
            errText = Msg(2016, -1)  ' "Program error occurred:"
            errCode = 2
        End If
        CN.Close()
        CN.Dispose()
        CN = Nothing
        If errCode = 1 Then
            errText = lblTitle.Text & ":" & vbCrLf & Msg(891, -1)  ' Unable to delete
            errText = Msg(1179, -1) & " '" & strCName & "':" & vbCrLf & Msg(891, -1)  ' "Element 'S'": unable to delete
        End If
        ' Errors are shown only when blnShowInfo is True; the caller reads the code either way, 0
        ' meaning deleted.
        If errText <> "" And blnShowInfo Then Call ShowError(errText, "")
        DeleteRec = (errCode)
    End Function
    Sub AddNewItem(strMCounter As String, _
                   strMName As String, _
                   NewVals() As String)
        ' 26.04.2021
        Dim N As Integer
        '
        N = UBound(NewVals) + 1
        ReDim Preserve NewVals(0 To N)
        NewVals(N) = "-1"
        ' With an empty grid the counter is passed as "NULL".
        If Grid.Rows.Count = 0 Then strMCounter = "NULL"
        '
        If SaveRecNew(strMCounter, "NULL", NewVals) = 0 Then
            Call FillGrid()
            ' The reload may reorder rows, so the new record is found again by its name.
            L_RowIdx = GetArrayIdx(0, strMName, L_Array, 1)  ' column with element names
            L_ColIdx = 1
            Call UpdateGrid()
        End If
    End Sub
    Sub UpdateRec(strMCounter As String, _
                  strMName As String, _
                  NewVals() As String)
        '
        Dim N As Integer, strOldName As String, intTP As Integer
        Dim strMsg As String
        Dim bln As Boolean
        Dim vbResp As MsgBoxResult
        '
        N = UBound(NewVals) + 1
        ReDim Preserve NewVals(0 To N)
        ' Unlike AddNewItem, the appended value is the record's existing GetElemUserDef result.
        intTP = GetElemUserDef(strMCounter)
        NewVals(N) = intTP.ToString
        If Grid.Rows.Count = 0 Then
            If SaveRecNew("NULL", "", NewVals) = 0 Then NewVals = Nothing
        Else
            strOldName = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
            ' A rename needs confirmation; Cancel leaves the database unchanged.
            bln = (strMName <> strOldName)
            If bln Then
                ' 18.06.2010 - changed names - asking user
                strMsg = Msg(284, -1) & " " & strOldName & vbCrLf  ' "Chemical element:"
                strMsg = strMsg & Msg(225, -1) & " " & strMName & vbCrLf & vbCrLf ' "The same name exists already:"
                strMsg = strMsg & Msg(1851, -1)   ' "Do you want to change associated values?"
                Call ErrBeep()
                vbResp = MsgBox(strMsg, vbQuestion + vbOKCancel, Me.Text)
                If vbResp <> vbOK Then Exit Sub
            End If
        End If
        If IsArrayOK(NewVals) Then
            If SaveRecOld(strMCounter, "", NewVals) <> 0 Then Exit Sub
        End If
        Call FillGrid()
        ' Found again by the name just saved, then selected and copied into the boxes.
        L_RowIdx = GetArrayIdx(0, strMName, L_Array, 1)  ' column with element names
        L_ColIdx = 1
        Call UpdateGrid()
    End Sub
    '
    Function GetItemArray(intColCount As Integer, _
                          ByRef Arr2D(,) As String) As String(,)
        ' 07.11.2014
        Dim Arr(,) As String, I As Integer, idx As Integer
        '
        ReDim Arr(0 To 0, 0 To UBound(Arr2D, 1))
        If intColCount < 1 Then
            ' error - the first column is always Id (never visible)
            Return Arr
        End If
        ReDim Arr(0 To intColCount - 1, 0 To UBound(Arr2D, 1))
        For I = 0 To UBound(Arr2D, 1)
            idx = I
            Arr(0, I) = Arr2D(idx, 1) '
            Arr(1, I) = Arr2D(idx, 2) '
            Arr(2, I) = Arr2D(idx, 4)
            Arr(3, I) = Arr2D(idx, 5)
        Next I
        '
        Return Arr
    End Function
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Escape and F1 act as the Close and Help buttons; the base method still handles the key
        ' afterwards.
        If keyData = Keys.Escape Then
            cmdClose.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    '
End Class
End Namespace
