' Runs the record form's main window: it loads and lays out two linked grids, keeps them in sync
' as the user moves through them, and routes the toolbar commands (new, save, delete, Excel
' export, help) to the section of the record being edited. L_Part is the shared switch for that
' routing: 0 is the main grid, 1 is the second grid, 2 is refused with a beep, and 3 to 6 are the
' tab sections. L_Part is reset by clicks, key presses and focus changes before a command reads
' it. L_RowIdx and L_RowIdx2 hold the selected rows of Grid and Grid2, and every rebuild of Grid2
' depends on L_RowIdx. Form_Load must set L_Activated before Form_Resize will do any layout. The
' combustion-heat buttons compute a heat of formation and then save it through cmdSave as part 5.
Imports System.Data.SqlClient
Imports Microsoft.Data.Sqlite
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Namespace Torlafen.Net
Partial Public Class frmFchC

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the control arrays, loads both grids and selects row 0, column 1. Any runtime error
    ''' jumps to Err_, which reports it and then falls into Exit_Sub. There G_LoadErr is set from
    ''' Err.Number, and a load error cancels the dialog, which also stops Form_Resize from doing
    ''' later layout.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FoundNew As Boolean
        On Error GoTo Err_ 'Form_Load

        CursorWait2Current()

        ' Kept False during setup so the Resize events raised while controls are filled return at
        ' once.
        L_Activated = False

        ' Each Title index matches an L_Part value, so Title(L_Part) gives the heading of the
        ' current section. Slot 2 holds Nothing, so code must not read Title(2).Text.
        ReDim Title(6)
        Title(0) = lblTitle
        Title(1) = lblTitle1
        Title(2) = Nothing
        Title(3) = lblTitle3
        Title(4) = lblTitle4
        Title(5) = lblTitle5
        Title(6) = lblTitle6

        ' Text1(0) and Text1(1) hold the main record's counter and name, and Text1(6) and Text1(7)
        ' hold the second-grid counter and name. The New, Save and Command17 handlers read them by
        ' these indexes.
        ReDim Label1(8)
        Label1(0) = Label10
        Label1(1) = Label11
        Label1(2) = Label12
        Label1(3) = Label13
        Label1(4) = Label14
        Label1(5) = Label15
        Label1(6) = Label16
        Label1(7) = Label17
        Label1(8) = Label18

        ReDim Text1(8)
        Text1(0) = Text10
        Text1(1) = Text11
        Text1(2) = Text12
        Text1(3) = Text13
        Text1(4) = Text14
        Text1(5) = Text15
        Text1(6) = Text16
        Text1(7) = Text17
        Text1(8) = Text18

        ReDim Label3(4)
        Label3(0) = Label30
        Label3(1) = Label31
        Label3(2) = Label32
        Label3(3) = Label33
        Label3(4) = Label34

        ReDim Text3(4)
        Text3(0) = Text30
        Text3(1) = Text31
        Text3(2) = Text32
        Text3(3) = Text33
        Text3(4) = Text34

        ReDim Label4(3)
        Label4(0) = Label40
        Label4(1) = Label41
        Label4(2) = Label42
        Label4(3) = Label43

        ReDim Text4(3)
        Text4(0) = Text40
        Text4(1) = Text41
        Text4(2) = Text42
        Text4(3) = Text43

        ReDim Label6(3)
        Label6(0) = Label60
        Label6(1) = Label61
        Label6(2) = Label62
        Label6(3) = Label63

        ReDim Text6(3)
        Text6(0) = Text60
        Text6(1) = Text61
        Text6(2) = Text62
        Text6(3) = Text63

        ' The passive color is the form's own background at load time, so it tracks whatever the
        ' designer set.
        L_ActiveColor = Color.White
        L_PasiveColor = Me.BackColor

        ' Any open data is closed before ProvideFchs prepares it again. If IsChemMissing reports
        ' that the chemical element data is missing, the form cancels before anything is shown.
        CloseFCH()
        ProvideFchs(FoundNew)
        If IsChemMissing("CHEMELEM", True) Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName)

        ' Each row of the 3x2 table pairs a message text in column 0 with its index in column 1.
        ' The integers 0, 1 and 2 are stored as strings because Data is a String array.
        Dim Data(,) As String
        ReDim Data(2, 1)
        Data(0, 0) = Msg(1844) : Data(0, 1) = 0
        Data(1, 0) = Msg(1845) : Data(1, 1) = 1
        Data(2, 0) = Msg(1846) : Data(2, 1) = 2
        AddArrayItems2(Combo14, Data, 0, 1)
        L_Part = 0

        ' Grid is filled first, so that row 0 exists before it is selected and Grid2 can be filled
        ' for the current L_Counter and L_Name.
        FillGrid()
        L_RowIdx = 0
        L_ColIdx = 1
        UpdateGrid()

        FillGrid2(L_Counter, L_Name)
        UpdateGrid2()

        ' The form opens with part 0, the main grid, active.
        SetEnabled(0)
        SetButtons()

        Object_TabIndex(Me, Text1, 0)

        DescForm()

        ' The flag is set first and the layout is run by hand, because every Resize event raised
        ' during setup was ignored.
        L_Activated = True
        Call Form_Resize(Nothing, Nothing)
        Me.CenterToParent()
Exit_Sub:
        CursorDefault2Current()
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Exit Sub
Err_:
        ShowErrorVBW("Form_Load")
        GoTo Exit_Sub
    End Sub

    ''' <summary>
    ''' Lays out the two grids side by side across the width left beside the toolstrip, and keeps
    ''' the selected Grid row scrolled into view. The form is held to at least 635 x 435.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim W1, W2, formMinW As Integer

        If Not L_Activated Then Exit Sub
        If G_LoadErr Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        formMinW = 635
        Dim formMinH As Integer = 435

        If Me.Width < formMinW Then Me.Width = formMinW
        If Me.Height < formMinH Then Me.Height = formMinH

        ' Example: a form 1000 wide with a 50-wide toolstrip gives W1 = 950. Grid.Width is then
        ' CInt(570 - 8 - 8) = 554, Grid2.Left is 8 + 554 + 8 = 570, and Grid2.Width is CInt(380 -
        ' 8 - 4) = 368.
        W1 = Me.Width - ToolStrip1.Width
        W2 = TabControl1.Height

        Dim GridW1 As Double = 0.6
        Dim L1 As Int32 = 8

        Dim ButtonW As Int32 = 17
        Dim ButtonH As Int32 = 30

        Grid.Left = L1
        Grid.Width = CInt(GridW1 * W1 - L1 - L1 / 1)

        ' The rows that fit in the tab height, minus the grid's top and room for two button rows,
        ' set the grid height. The height never drops below the column header height, so the grid
        ' cannot collapse to nothing.
        Dim RowN As Int32 = GetGridRows(Grid, W2 - Grid.Top - 2 * ButtonH)
        Dim gridHMin As Int32 = GetGridHeight(Grid, RowN)
        Grid.Height = GetMaxInt(New Integer() {gridHMin, Grid.ColumnHeadersHeight})

        Grid2.Left = L1 + Grid.Width + L1
        Grid2.Width = CInt((1 - GridW1) * W1 - L1 - L1 / 2)

        ResizeCols()
        ResizeTexts()
        ResizeCols2()
        ResizeTexts2()

        ' Scrolls so the selected row is first when its cell is hidden or the row lies outside the
        ' displayed range. DisplayedRowCount(True) also counts a partly visible last row. A header
        ' click leaves L_RowIdx at -1, which skips this block.
        With Grid
            If L_RowIdx >= 0 Then
                If Not .Rows.Item(L_RowIdx).Cells(L_ColIdx).Visible Then
                    .FirstDisplayedScrollingRowIndex = L_RowIdx
                End If
                If L_RowIdx < .FirstDisplayedScrollingRowIndex Then
                    .FirstDisplayedScrollingRowIndex = L_RowIdx
                ElseIf L_RowIdx >= .FirstDisplayedScrollingRowIndex + .DisplayedRowCount(True) Then
                    .FirstDisplayedScrollingRowIndex = L_RowIdx
                End If
            End If
        End With

        UpdateScrollbar()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Releases the data handled by CloseFCH and then the connection. Errors from closing or
    ''' disposing the connection are swallowed, so the form always finishes closing.
    ''' </summary>
    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Dim ex As Exception

        CloseFCH()

        Try
            If L_cnnFCH IsNot Nothing Then
                L_cnnFCH.Close()
                L_cnnFCH.Dispose()
            End If
        Catch ex
        End Try

    End Sub

    ''' <summary>
    ''' Grid heights depend on TabControl1.Height, so the layout is run again whenever a tab is
    ''' clicked.
    ''' </summary>
    Private Sub TabControl1_Click(sender As Object, e As EventArgs) _
       Handles TabControl1.Click

        Form_Resize(Nothing, Nothing)

    End Sub

    Private Sub Grid_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
        Handles Grid.CellContentClick
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    ''' <summary>
    ''' Any click on the main grid makes part 0 active. Grid2 is rebuilt only when the row actually
    ''' changes, and SetEnabled runs again after the rebuild so the buttons match the refilled
    ''' Grid2.
    ''' </summary>
    Private Sub Grid_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
        Handles Grid.CellClick
        L_Part = 0
        SetEnabled(L_Part)
        If L_RowIdx <> e.RowIndex Then
            L_RowIdx = e.RowIndex
            RefillGrid2()
            SetEnabled(L_Part)
        End If
        L_ColIdx = e.ColumnIndex
    End Sub

    Private Sub Grid_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Grid.KeyDown
        Grid_KeyDownInside(Grid, 0, e, L_ColIdx)
    End Sub

    ''' <summary>
    ''' Every typed character is marked handled, so keys such as letters never reach the grid as
    ''' edits.
    ''' </summary>
    Private Sub Grid_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles Grid.KeyPress
        e.KeyChar = "0"c
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Catches row changes made with the keyboard, which CellClick does not see. L_RowIdx2 is
    ''' cleared so that no Grid2 row counts as selected for the new main row.
    ''' </summary>
    Private Sub Grid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Grid.KeyUp
        L_Part = 0
        SetEnabled(L_Part)
        If Grid.CurrentCell Is Nothing Then Exit Sub
        If L_RowIdx = Grid.CurrentCell.RowIndex Then Exit Sub
        L_RowIdx = Grid.CurrentCell.RowIndex
        L_RowIdx2 = -1
        RefillGrid2()
        SetEnabled(L_Part)
    End Sub
    Private Sub Grid2_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles Grid2.CellContentClick

        L_Part = 1
        SetEnabled(L_Part)

    End Sub

    ''' <summary>
    ''' A header click gives RowIndex -1. The handler returns without switching parts, but L_RowIdx2
    ''' keeps the -1, and cmdDelete's part-1 branch then refuses to delete.
    ''' </summary>
    Private Sub Grid2_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
        Handles Grid2.CellClick

        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex

        If L_RowIdx2 >= 0 Then
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
            FillTexts2(L_RowIdx2)
        Else
            Exit Sub
        End If

        L_Part = 1
        SetEnabled(L_Part)

    End Sub

    Private Sub Grid2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Grid2.KeyDown
        Grid_KeyDownInside(Grid2, 0, e, L_ColIdx2)
    End Sub

    Private Sub Grid2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles Grid2.KeyPress
        e.KeyChar = "0"c
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, and the caller sees Cancel.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdClose.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' IsRecordOK and IsRecordSame guard every part. Rec starts empty and is passed to
    ''' IsRecordSame, and the add routines receive the same array. The key always comes from
    ''' Text1(0) and Text1(1). Part 1 also needs the second key, Text1(6) and Text1(7). Parts 3 to 6
    ''' add nothing here.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdNew.Click
        Dim Rec() As String = {}

        If Not IsRecordOK(L_Part) Then Exit Sub
        If IsRecordSame(L_Part, Rec) Then Exit Sub

        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text

        Select Case L_Part
            Case 0
                AddNewItem(L_Counter, L_Name, Rec)
            Case 1
                L_Counter2 = Text1(6).Text
                L_Name2 = Text1(7).Text
                AddNewItem2(L_Counter, L_Name, L_Counter2, L_Name2, Rec)
            Case 2
                ErrBeep()
            Case 3
            Case 4
            Case 5
            Case 6
        End Select

        SetButtons()

    End Sub

    ''' <summary>
    ''' Saves the active part. Parts 0 and 1 update through their own routines. For parts 3 to 6,
    ''' Rec must already hold the section's fields after IsRecordSame, because Rec(0) and up are
    ''' read below. The record is rebuilt as the name followed by those fields.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdSave.Click

        Dim Ret As String
        Dim Rec() As String = {}

        If Not IsRecordOK(L_Part) Then Exit Sub
        If IsRecordSame(L_Part, Rec) Then Exit Sub

        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text

        Select Case L_Part
            Case 0
                UpdateRec(L_Counter, L_Name, Rec)
            Case 1
                L_Counter2 = Text1(6).Text
                L_Name2 = Text1(7).Text
                UpdateRec2(L_Counter, L_Name, L_Counter2, L_Name2, Rec)
            Case 2
                ErrBeep()
            Case 3
                ' A blank result from GetFullString_Arr over the section's stored array is treated
                ' as "no record yet", so it is inserted with SaveRecNew. Otherwise the existing
                ' record is overwritten with SaveRecOld. Return codes are not acted on.
                Ret = GetFullString_Arr(L_Array3, 0, 0, 4, Nothing, False)
                ' Part 3 carries five fields (Rec(0) to Rec(4)), parts 4 and 6 carry four, and
                ' part 5 carries one, matching the column bounds passed to GetFullString_Arr.
                Rec = New String() {L_Name, Rec(0), Rec(1), Rec(2), Rec(3), Rec(4)}
                If Trim(Ret) <> "" Then
                    If SaveRecOld(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                Else
                    If SaveRecNew(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                End If
            Case 4
                Ret = GetFullString_Arr(L_Array4, 0, 0, 3, Nothing, False)
                Rec = New String() {L_Name, Rec(0), Rec(1), Rec(2), Rec(3)}
                If Trim(Ret) <> "" Then
                    If SaveRecOld(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                Else
                    If SaveRecNew(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                End If
            Case 5
                Ret = GetFullString_Arr(L_Array5, 0, 0, 0, Nothing, False)
                Rec = New String() {L_Name, Rec(0)}
                If Trim(Ret) <> "" Then
                    If SaveRecOld(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                Else
                    If SaveRecNew(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                End If
                ' Only part 5 reloads its text boxes from the main row after saving.
                FillTexts5(L_RowIdx)
            Case 6
                Ret = GetFullString_Arr(L_Array6, 0, 0, 3, Nothing, False)
                Rec = New String() {L_Name, Rec(0), Rec(1), Rec(2), Rec(3)}
                If Trim(Ret) <> "" Then
                    If SaveRecOld(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                Else
                    If SaveRecNew(L_Part, L_Counter, "", Rec) <> 0 Then
                    End If
                End If
        End Select

        SetButtons()

    End Sub
    ''' <summary>
    ''' The counter and name always come from the selected main-grid row, even when a section or
    ''' Grid2 row is being deleted. The handler exits if Grid is empty or no row is selected.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdDelete.Click
        Dim intUserDef As Integer
        Dim Tit As String
        Dim Tx As String

        With Grid
            If .Rows.Count = 0 OrElse L_RowIdx < 0 Then Exit Sub
            L_Counter = .Rows.Item(L_RowIdx).Cells(0).Value.ToString
            L_Name = .Rows.Item(L_RowIdx).Cells(1).Value.ToString
        End With

        Tit = Msg(445, -1) & ":  '" & L_Name & "'"

        Select Case L_Part

            Case 0
                ' GetCompUserDef returning 0 blocks the delete with a message. Any other value
                ' goes on to a Critical-style confirmation.
                intUserDef = GetCompUserDef(L_Counter)
                If intUserDef = 0 Then
                    ErrBeep()
                    MsgBox(Msg(865, -1), MsgBoxStyle.Exclamation, Tit)
                    Exit Sub
                Else
                    ErrBeep()
                    Tx = Msg(614, -1)
                    If MsgBox(Tx, MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, Tit) <> MsgBoxResult.Ok Then Exit Sub

                    ' Dependent data goes first, sections 6 down to 2 and then the Grid2 rows,
                    ' before the main record. Only the final main delete can stop the handler, and
                    ' only it passes True as the last argument.
                    For i As Integer = 6 To 2 Step -1
                        If DeleteMix(i, L_Counter, "", False) = 0 Then
                        End If
                    Next

                    If Grid2.Rows.Count > 0 Then
                        If DeleteMix(1, L_Counter, "", False) = 0 Then
                        End If
                    End If

                    If DeleteMix(0, L_Counter, "", True) <> 0 Then Exit Sub

                    ClearTexts()
                    FillGrid()
                    If Grid.Rows.Count = 0 Then
                        ClearGrid2()
                        L_RowIdx = -1
                        Grid.Rows.Clear()
                        Exit Sub
                    Else
                        ' Clamps the selection after the refill. Example: with 5 rows and row 4
                        ' deleted, 4 rows remain, so L_RowIdx becomes 3.
                        If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1
                        UpdateGrid()
                        FillGrid2(L_Counter, L_Name)
                        UpdateGrid2()
                    End If
                End If

            Case 1

                If Grid2.Rows.Count = 0 OrElse L_RowIdx2 < 0 Then Exit Sub

                L_Counter2 = Grid2.Rows.Item(L_RowIdx2).Cells(0).Value.ToString
                L_Name2 = Grid2.Rows.Item(L_RowIdx2).Cells(1).Value.ToString

                Tit = Title(1).Text
                Tx = Msg(1859, -1) & ": '" & L_Name2 & "'" & vbCrLf
                Tx = Tx & Msg(1850, -1)

                ErrBeep()
                If MsgBox(Tx, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, Tit) <> MsgBoxResult.Ok Then Exit Sub

                ' The row to delete is read again from Grid2's current cell.
                L_RowIdx2 = Grid2.CurrentCell.RowIndex
                If DeleteMix(1, L_Counter, L_Counter2, True) <> 0 Then Exit Sub

                If Grid2.Rows.Count = 1 Then
                    ClearGrid2()
                Else
                    ' Grid2 has not been refilled yet, so Rows.Count still includes the deleted
                    ' row, which is why the last valid index is Count - 2. Example: with 3 rows
                    ' and index 2 deleted, L_RowIdx2 becomes 1.
                    If L_RowIdx2 > Grid2.Rows.Count - 2 Then
                        L_RowIdx2 = Grid2.Rows.Count - 2
                    End If
                End If

                If Grid2.Rows.Count > 1 Then
                    RefillGrid2()
                    Grid2.Rows.Item(L_RowIdx2).Cells(1).Selected = True
                    SetEnabled(1)
                End If

                ' Called after every successful Grid2 delete, with the main record's counter.
                UpdateMW(L_Counter)

            Case 2
                ErrBeep()

            Case Else

                ' Covers parts 3 to 6, the ones with a Title label. After the delete, the
                ' section's text boxes are cleared.
                Tx = Title(L_Part).Text & ": " & vbCrLf
                Tx = Tx & Msg(1850, -1)

                ErrBeep()
                If MsgBox(Tx, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, Tit) <> MsgBoxResult.Ok Then Exit Sub

                If DeleteMix(L_Part, L_Counter, "", False) = 0 Then
                End If

                Select Case L_Part
                    Case 3
                        ClearTexts3()
                        ' ReDim without Preserve keeps the same bounds but resets every element to
                        ' Nothing, so the next Save sees a blank array and inserts.
                        ReDim L_Array3(L_Array3.GetUpperBound(0), L_Array3.GetUpperBound(1))
                    Case 4
                        ClearTexts4()
                        ReDim L_Array4(L_Array4.GetUpperBound(0), L_Array4.GetUpperBound(1))
                    Case 5
                        ClearTexts5()
                        ReDim L_Array5(L_Array5.GetUpperBound(0), L_Array5.GetUpperBound(1))
                    Case 6
                        ClearTexts6()
                        ReDim L_Array6(L_Array6.GetUpperBound(0), L_Array6.GetUpperBound(1))
                End Select
        End Select

        SetEnabled(L_Part)

    End Sub

    ''' <summary>
    ''' Exports the active part to an Excel sheet. WRK.JustName is saved, blanked for the export and
    ''' restored afterwards. Index 0 of TitleNames and FormatSpecial is never filled, because every
    ''' loop starts at 1.
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExcel.Click

        Dim i As Integer
        Dim UserName As String
        Dim SheetName As String
        Dim TitleNames() As String
        Dim FormatSpecial() As String
        Dim ReportTitle As String
        Dim Arr1(,) As String

        PrepareExcelPath("PRINT")
        UserName = WRK.JustName
        WRK.JustName = ""

        Select Case L_Part

            Case 0
                ReportTitle = Title(0).Text
                SheetName = Msg(242, 0)

                ReDim TitleNames(4)
                ReDim FormatSpecial(4)
                ' "@" is Excel's text format, which keeps counters and names from being turned
                ' into numbers. The loop stops at UBound - 1, so columns 1 to 3 become text and
                ' column 4 keeps the default format.
                For i = 1 To UBound(FormatSpecial) - 1
                    FormatSpecial(i) = "@"
                Next

                TitleNames(1) = Label1(1).Text
                TitleNames(2) = Label1(2).Text
                TitleNames(3) = Label1(4).Text
                TitleNames(4) = Label1(5).Text
                G_Exc.Arr = GetGridArray(4, L_Array)

            Case 1

                ReportTitle = Msg(242, -1) & " - " & Msg(1863, -1)
                SheetName = Msg(1863, 0)

                ReDim TitleNames(5)
                ReDim FormatSpecial(5)

                ' Columns 1, 2, 3 and 5 get text format, and column 4 stays numeric. The headings
                ' reuse Label1 entries 1, 2, 4, 5 and 7.
                For i = 1 To UBound(FormatSpecial)
                    If i < 3 Then
                        TitleNames(i) = Label1(i).Text
                    ElseIf i = 3 Then
                        TitleNames(i) = Label1(4).Text
                    ElseIf i = 4 Then
                        TitleNames(i) = Label1(5).Text
                    Else
                        TitleNames(i) = Label1(7).Text & ":" & Msg(1863, -1)
                    End If
                    If i >= 1 AndAlso i <= 3 Then
                        FormatSpecial(i) = "@"
                    Else
                        If i = 5 Then
                            FormatSpecial(i) = "@"
                        End If
                    End If
                Next

                G_Exc.Arr = GetGridGrid2Array(1)
                Arr1 = GetFchArray(1, True)
                ' The sheet receives the array returned by GetFchArrayModif, built from the part-1
                ' data in Arr1.
                G_Exc.Arr = GetFchArrayModif(1, True, Arr1)

            Case 2
                ErrBeep()

            Case 3

                ReportTitle = Title(3).Text
                SheetName = "FCH"

                ReDim TitleNames(8)
                ReDim FormatSpecial(8)

                ' The first three headings are shared: name labels Label1(1) and Label1(2), then
                ' Label1(5). From i = 4 the section labels follow with an offset of 4, so part 3
                ' maps i = 4..8 onto Label3(0..4).
                For i = 1 To UBound(FormatSpecial)
                    If i < 3 Then
                        TitleNames(i) = Label1(i).Text
                    ElseIf i = 3 Then
                        TitleNames(i) = Label1(5).Text
                    Else
                        TitleNames(i) = Label3(i - 4).Text
                    End If
                    If i >= 1 AndAlso i <= 2 Then
                        FormatSpecial(i) = "@"
                    End If
                Next

                G_Exc.Arr = GetFchArray(L_Part, True)

            Case 4

                ReportTitle = Title(4).Text
                SheetName = "FCH"

                ReDim TitleNames(7)
                ReDim FormatSpecial(7)

                ' The same layout as part 3, with four section columns Label4(0..3) on i = 4..7.
                For i = 1 To UBound(FormatSpecial)
                    If i < 3 Then
                        TitleNames(i) = Label1(i).Text
                    ElseIf i = 3 Then
                        TitleNames(i) = Label1(5).Text
                    Else
                        TitleNames(i) = Label4(i - 4).Text
                    End If
                    If i >= 1 AndAlso i <= 2 Then
                        FormatSpecial(i) = "@"
                    End If
                Next

                G_Exc.Arr = GetFchArray(L_Part, True)

            Case 5

                ReportTitle = Title(5).Text
                SheetName = "FCH"

                ReDim TitleNames(4)
                ReDim FormatSpecial(4)

                ' Part 5 has only one extra column, headed by the Grid2 name label plus a message
                ' suffix.
                For i = 1 To UBound(FormatSpecial)
                    If i < 3 Then
                        TitleNames(i) = Label1(i).Text
                    ElseIf i = 3 Then
                        TitleNames(i) = Label1(5).Text
                    Else
                        TitleNames(i) = Label1(7).Text & ":" & Msg(1863, -1)
                    End If
                    If i >= 1 AndAlso i <= 2 Then
                        FormatSpecial(i) = "@"
                    End If
                Next

                G_Exc.Arr = GetFchArray(L_Part, True)

            Case 6

                ReportTitle = Title(6).Text
                SheetName = "FCH"

                ReDim TitleNames(7)
                ReDim FormatSpecial(7)

                ' Four section columns, Label6(0..3), on i = 4..7.
                For i = 1 To UBound(FormatSpecial)
                    If i < 3 Then
                        TitleNames(i) = Label1(i).Text
                    ElseIf i = 3 Then
                        TitleNames(i) = Label1(5).Text
                    Else
                        TitleNames(i) = Label6(i - 4).Text
                    End If
                    If i >= 1 AndAlso i <= 2 Then
                        FormatSpecial(i) = "@"
                    End If
                Next

                G_Exc.Arr = GetFchArray(L_Part, True)

        End Select

        SaveExcelSheets(Me, _
                        New String() {ReportTitle}, _
                        New String() {SheetName}, _
                        New String()() {TitleNames}, _
                        New String()() {FormatSpecial}, _
                        New String()(,) {G_Exc.Arr}, _
                        7)
        WRK.JustName = UserName

    End Sub

#Region "Help"
    ''' <summary>
    ''' The help topic is chosen by the form's Tag.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click

        Dim F As Form = Me
        ShowHelpByID(F, Me.Tag.ToString)

    End Sub
#End Region

    ''' <summary>
    ''' Opens the element picker for the Grid2 row, starting from the name already in Text1(7). On
    ''' OK, the element's counter and name go into Text1(6) and Text1(7). Str gives non-negative
    ''' numbers a leading space, hence the Trim.
    ''' </summary>
    Private Sub Command17_Click(sender As Object, e As EventArgs) Handles Command17.Click

        L_Part = 1
        SetEnabled(L_Part)

        Dim f As New frmSelec
        SEL.DstTP = "EA"
        SEL.SelID = Text1(7).Text

        Dim dr As DialogResult = f.ShowDialog()
        f.Dispose()
        ' The dialog is disposed before its result is tested, so every path releases it.
        If dr <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        Dim n As Integer = GetElemCounter(SEL.SelID)

        Text1(6).Text = Trim(Str(n))
        Text1(7).Text = SEL.SelID

        Text1(8).Focus()

    End Sub


    ''' <summary>
    ''' Computes a heat of formation from the combustion heat in TextA51 and stores it in Text51,
    ''' then saves it as part 5. The input is scaled by 1000 for IsTableFHeatCalc and the result is
    ''' divided by 1000 again. For example, an entry of 5.5 is passed as 5500.
    ''' </summary>
    Private Sub CommandA52_Click(sender As Object, e As EventArgs) _
        Handles CommandA52.Click

        L_Part = 5

        Dim s51 As String
        Dim s52 As String

        Dim calcF, dHeat As Double
        Dim ErrNum As Integer
        Dim strH As String

        Dim mw As Double

        Dim s41 As String = Trim(TextA51.Text)

        Dim CHeat As Double
        If Not IsAppDbl(s41, CHeat) Then
            ErrBeep()
            Exit Sub
        End If

        CHeat *= 1000
        Dim strCCounter As String = Text1(0).Text

        Dim compType As Integer
        Dim compName As String = GetCompName(strCCounter, compType)

        ' Compound types 0 and 1 take the molecular weight from the table. Other types compute it
        ' from the four Text6 fields, passed in the order 1, 0, 2, 3.
        If compType <= 1 Then
            mw = GetTableMW(compName, compType, strCCounter)
        Else
            mw = GetPetroMW(Val(Text6(1).Text), Val(Text6(0).Text), _
                            Val(Text6(2).Text), Val(Text6(3).Text))
        End If

        ' True here is the only argument that differs from CommandB52, apart from the source text
        ' box.
        Dim FHeatOK As Boolean = IsTableFHeatCalc(mw, strCCounter, True, CHeat, calcF, ErrNum)

        If FHeatOK Then

            calcF /= 1000


            s52 = Str(RoundAdv(calcF, 1))

            ' When Text51 already holds a number, both the old and the new value are shown rounded
            ' to one decimal, and the user must confirm the replacement. A blank or non-numeric
            ' Text51 is simply overwritten.
            If IsAppDbl(Text51.Text, dHeat) Then
                s51 = Str(RoundAdv(dHeat, 1))
                strH = Msg(1823, -1) & " " & s51 & vbCrLf
                strH &= Msg(1822, -1) & " " & s52 & vbCrLf & vbCrLf
                strH &= Msg(892, -1)

                If MsgBox(strH, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, Msg(1842, -1)) _
                        <> MsgBoxResult.Ok Then Exit Sub
            End If

            Text51.Text = s52
            ' L_Part was set to 5 above, so the save goes down cmdSave's part-5 branch.
            cmdSave.PerformClick()
        Else
            strH = "Heat of formation can't be calculated!"
            ErrBeep()
            MsgBox(strH, MsgBoxStyle.Critical, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Same calculation as CommandA52, but reads TextB51 and passes False to IsTableFHeatCalc. The
    ''' result is written to the same Text51 box.
    ''' </summary>
    Private Sub CommandB52_Click(sender As Object, e As EventArgs) _
        Handles CommandB52.Click

        L_Part = 5

        Dim s51 As String
        Dim s52 As String

        Dim calcF, dHeat As Double
        Dim ErrNum As Integer
        Dim strH As String

        Dim mw As Double

        Dim s41 As String = Trim(TextB51.Text)

        Dim CHeat As Double
        If Not IsAppDbl(s41, CHeat) Then
            ErrBeep()
            Exit Sub
        End If

        CHeat *= 1000
        Dim strCCounter As String = Text1(0).Text

        Dim compType As Integer
        Dim compName As String = GetCompName(strCCounter, compType)

        If compType <= 1 Then
            mw = GetTableMW(compName, compType, strCCounter)
        Else
            mw = GetPetroMW(Val(Text6(1).Text), Val(Text6(0).Text), _
                            Val(Text6(2).Text), Val(Text6(3).Text))
        End If

        Dim FHeatOK As Boolean = IsTableFHeatCalc(mw, strCCounter, False, CHeat, calcF, ErrNum)

        If FHeatOK Then

            calcF /= 1000

            s52 = Str(RoundAdv(calcF, 1))

            If IsAppDbl(Text51.Text, dHeat) Then
                s51 = Str(RoundAdv(dHeat, 1))
                strH = Msg(1823, -1) & " " & s51 & vbCrLf
                strH &= Msg(1822, -1) & " " & s52 & vbCrLf & vbCrLf
                strH &= Msg(892, -1)

                If MsgBox(strH, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, Msg(1842, -1)) _
                        <> MsgBoxResult.Ok Then Exit Sub
            End If

            Text51.Text = s52
            cmdSave.PerformClick()
        Else
            strH = "Heat of formation can't be calculated!"
            ErrBeep()
            MsgBox(strH, MsgBoxStyle.Critical, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' The two options are kept mutually exclusive by hand. Unchecking the other option raises its
    ''' own handler, which only refreshes the buttons and returns, so CalcCombustionHeats runs once
    ''' per selection.
    ''' </summary>
    Private Sub optCalculateA5_CheckedChanged(sender As Object, e As EventArgs) _
        Handles optCalculateA5.CheckedChanged
        SetButtons()
        If optCalculateA5.Checked = False Then Exit Sub
        optCalculateB5.Checked = False
        CalcCombustionHeats()
    End Sub

    Private Sub optCalculateB5_CheckedChanged(sender As Object, e As EventArgs) Handles optCalculateB5.CheckedChanged
        SetButtons()
        If optCalculateB5.Checked = False Then Exit Sub
        optCalculateA5.Checked = False
        CalcCombustionHeats()
    End Sub

    ''' <summary>
    ''' Focusing the name box makes the main record the active part, so toolbar commands act on it.
    ''' </summary>
    Private Sub Text11_GotFocus(sender As Object, e As EventArgs) Handles Text11.GotFocus
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    Private Sub Text11_TextChanged(sender As Object, e As EventArgs) Handles Text11.TextChanged
        SetButtons()
    End Sub

    ''' <summary>
    ''' L_KeyDownText keeps the text as it was before the key takes effect. Pressing Right with the
    ''' caret at the end of the text moves on to Text12.
    ''' </summary>
    Private Sub Text11_KeyDown(sender As Object, e As KeyEventArgs) Handles Text11.KeyDown
        L_KeyDownText = Text11.Text
        If Text11.SelectionStart = Text11.Text.Length Then
            If e.KeyCode = Keys.Right Then Text12.Focus()
        End If
    End Sub

End Class
End Namespace
