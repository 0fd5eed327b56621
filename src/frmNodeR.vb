' Dialog for editing a two-level list kept in BDT: the left grid lists RNode entries by ID, and
' the right grid lists the reactions attached to whichever left row is selected. Both grids are
' rebuilt from BDT into the string arrays L_Grid and L_Grid2 and then copied into rows, so each
' add or delete edits BDT first and then reruns FillGrid and/or RefillGrid2. L_RowIdx links the
' two: RefillGrid2 reads the ID at that row of L_Grid, so it must name a valid row or be negative
' before Grid2 is refilled. On load BDT is cloned into BDT_Old; closing without OK either restores
' that copy or is cancelled, while OK first checks every entry.
Namespace Torlafen.Net
Public Class frmNodeR

    ''' <summary>
    ''' WorkMode.wMode 7 shows a task for review (the schema is drawn inverted): nothing is accepted.
    ''' </summary>
    Friend Enum eWorkMode
        REVIEW = 7
    End Enum

#Region "Declarations of module variables"

    ''' <summary>
    ''' Caption used for the discard prompt when closing; set in DescForm.
    ''' </summary>
    Private L_Title As String
    ''' <summary>
    ''' Stays False while the form loads so Resize events do nothing until the controls and arrays
    ''' are ready.
    ''' </summary>
    Private L_Activated As Boolean
    Private L_ColIdx As Integer
    ''' <summary>
    ''' Selected row of Grid and of L_Grid; a negative value means no row, and handlers that read
    ''' L_Grid(L_RowIdx, 0) check for that first.
    ''' </summary>
    Private L_RowIdx As Integer
    Private L_ColIdx2 As Integer
    ''' <summary>
    ''' Selected row of Grid2, kept so it can be scrolled back into view after a rebuild.
    ''' </summary>
    Private L_RowIdx2 As Integer

    ''' <summary>
    ''' Snapshot of BDT taken at load; it drives the change test and is copied back into BDT when
    ''' the user discards edits.
    ''' </summary>
    Private BDT_Old As TypeBDT = New TypeBDT
    ''' <summary>
    ''' Sorted IDs of the left list in column 0; when the list is empty the first cell is blank,
    ''' which FillRows and other checks treat as empty.
    ''' </summary>
    Private L_Grid(,) As String
    ''' <summary>
    ''' Entries for the selected left row: column 0 is the ID shown, column 1 becomes that cell's
    ''' tooltip in FillRows2.
    ''' </summary>
    Private L_Grid2(,) As String

#End Region

#Region "Private procedures"

    Private Sub frmNodeR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any error in the steps below jumps to L0, where Err.Number decides whether the dialog
        ' cancels itself.
        On Error GoTo L0

        CursorWait2Current()
        L_Activated = False

        Me.Font = GetFontObj(Font, CFG.Charset, CFG.FName)

        IgnoreClick = False

        ' A deep copy is needed here; keeping a reference would let edits to BDT alter the
        ' snapshot as well.
        BDT_Old = CType(CloneObj(BDT), TypeBDT)

        ' Accepting is blocked in review mode, so the only way out is the cancel path.
        cmdOK.Enabled = WorkMode.wMode <> eWorkMode.REVIEW
        L_Activated = True

        ' IsRHeatAvail and IsElemAvail decide which check boxes can be used; FillGrid2 only writes
        ' to enabled ones.
        chkRHeat.Enabled = IsRHeatAvail("")
        chkElements.Enabled = IsElemAvail("")

        ' Start on the first left row so RefillGrid2 has an ID to show.
        L_RowIdx = 0
        FillGrid()
        RefillGrid2()

        DescForm()

        ' Called directly because the Resize handler ignored every event raised before L_Activated
        ' became True.
        frmNodeR_Resize(Nothing, Nothing)
        CenterToParent()

L0:
        ' Also reached when no error occurred, since L0 follows the normal steps; Err.Number is
        ' then 0 and the cursor is simply restored.
        G_LoadErr = Err.Number > 0

        If G_LoadErr Then
            ErrBeep()
            ' Setting DialogResult closes a modal form, so a failed load closes at once.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            CursorDefault2Current()
        End If
    End Sub

    Private Sub frmNodeR_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If Not L_Activated Then Exit Sub
        If WindowState = FormWindowState.Minimized Then Exit Sub

        ' Enforces a 650 by 300 minimum; changing Width or Height here raises Resize again, and
        ' the second pass then meets the limits.
        If Width < 650 Then Width = 650
        If Height < 300 Then Height = 300

        Dim GridProp As Double = 0.45
        ' The left grid takes 45% of the width left after ToolStrip1; for Width 1000 and a
        ' 100-wide strip it gets 405. The Double result is rounded to Integer on assignment.
        Grid.Width = GridProp * (Width - ToolStrip1.Width)
        cmdAdd.Left = Grid.Left + Grid.Width + 1
        cmdDelete.Left = cmdAdd.Left
        cmdExcel.Left = cmdAdd.Left
        ' The right-hand buttons sit just left of ToolStrip1, and Grid2 then fills the gap between
        ' the two button columns.
        cmdAdd2.Left = ToolStrip1.Left - 8 - cmdExcel2.Width - 1
        cmdDelete2.Left = cmdAdd2.Left
        cmdExcel2.Left = cmdAdd2.Left
        Grid2.Left = cmdAdd.Left + cmdAdd.Width + 16
        Grid2.Width = cmdExcel2.Left - Grid2.Left - 1

        ResizeDBGridCols()
        ResizeDBGridCols2()

        ' Rows may have moved out of view after the size change, so both selections are scrolled
        ' back in.
        MakeCellDisplayed(Grid, L_RowIdx)
        MakeCellDisplayed(Grid2, L_RowIdx2)
    End Sub

    Private Sub frmNodeR_FormClosing(sender As Object, e As FormClosingEventArgs) _
    Handles MyBase.FormClosing
        Dim strMsg As String

        ' An accepted dialog keeps the edits in BDT; the checks below only run for Cancel, Escape
        ' or the window close box.
        If DialogResult = System.Windows.Forms.DialogResult.OK Then Exit Sub

        TSK.TaskChanged = IsBDTChanged(BDT_Old)

        If TSK.TaskChanged Then
            strMsg = Msg(894) & vbCrLf & Msg(938)
            ' Answering anything but Yes keeps the form open by clearing DialogResult and
            ' cancelling the close; Yes falls through to the restore.
            If MsgBox(strMsg, vbQuestion + vbYesNo, L_Title & ":") <> vbYes Then _
            DialogResult = System.Windows.Forms.DialogResult.None : e.Cancel = True : Exit Sub

        End If
        ' Discard: BDT gets a fresh copy of the snapshot and the task change flag goes back to
        ' TaskChangedOld.
        BDT = CType(CloneObj(BDT_Old), TypeBDT)
        TSK.TaskChanged = TaskChangedOld
    End Sub

    Private Sub Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) _
    Handles Grid.CellContentClick

    End Sub

    Private Sub Grid_CellClick(sender As Object, e As DataGridViewCellEventArgs) _
    Handles Grid.CellClick

        ' Grid2 is only rebuilt when the row really changes, since a rebuild resets its selection
        ' to its first row.
        If L_RowIdx <> e.RowIndex Then
            L_RowIdx = e.RowIndex
            RefillGrid2()
        End If
        L_ColIdx = e.ColumnIndex
    End Sub

    Private Sub Grid_CellLeave(sender As Object, e As DataGridViewCellEventArgs) _
    Handles Grid.CellLeave

    End Sub

    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
        ' Shared key handling for both grids; the number passed differs per grid, and the last
        ' argument carries the grid's current column.
        Grid_KeyDownInside(Grid, 0, e, L_ColIdx)
    End Sub

    Private Sub Grid_KeyPress(sender As Object, e As KeyPressEventArgs) _
    Handles Grid.KeyPress
        ' Every typed character is swallowed so nothing can be typed into the grid.
        e.KeyChar = "0"c
        e.Handled = True
    End Sub

    Private Sub Grid2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) _
    Handles Grid2.CellContentClick

    End Sub

    Private Sub Grid2_CellClick(sender As Object, e As DataGridViewCellEventArgs) _
    Handles Grid2.CellClick

        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex

        ' Grid_RowIsSet is called with the clicked row and column; nothing follows it here.
        If Not Grid_RowIsSet(Grid2, L_RowIdx2, L_ColIdx2) Then Exit Sub
    End Sub

    Private Sub Grid2_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid2.KeyDown
        Grid_KeyDownInside(Grid2, 4, e, L_ColIdx2)
    End Sub

    Private Sub Grid2_KeyPress(sender As Object, e As KeyPressEventArgs) _
    Handles Grid2.KeyPress
        e.KeyChar = "0"c
        e.Handled = True
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim frm As frmSelec
        Dim DlgRes As DialogResult
        Dim strVarID As String
        Dim i As Integer
        Dim n As Integer


        '-----------------
        frm = New frmSelec
        ' DstTP sets what the selector dialog offers; the chosen ID comes back in SEL.SelID.
        SEL.DstTP = "RNODE"

        DlgRes = frm.ShowDialog()

        If DlgRes = System.Windows.Forms.DialogResult.OK Then
            ' GetVectorIdx finds SEL.SelID in BDT.Node.ID; only a result above 0 is treated as a
            ' match and added.
            i = GetVectorIdx(1, SEL.SelID, BDT.Node.ID)
            If i > 0 Then
                strVarID = SEL.SelID
                n = i
                AddRNode(n, Nothing)
                ' L_Grid is rebuilt from BDT and sorted, so the new row's index is looked up by ID
                ' afterwards rather than assumed to be last.
                RNodes_CurrArray(L_Grid)
                SortAndOrderArray(0, L_Grid)

                L_RowIdx = GetArrayIdx(0, strVarID, L_Grid, 0)
                L_ColIdx = 0
                FillGrid()
                RefillGrid2()
                Grid.Focus()
            End If
        End If

    End Sub

    Private Sub cmdAdd2_Click(sender As Object, e As EventArgs) Handles cmdAdd2.Click
        Dim frm As frmSelec
        Dim DlgRes As DialogResult
        Dim RNodePos As Integer
        Dim NReacPos As Integer

        ' Reactions can only be added under a selected left row.
        If L_RowIdx < 0 Then ErrBeep() : Exit Sub
        RNodePos = GetRNodePos(L_Grid(L_RowIdx, 0))

        ' Blocks the add once L_Grid2 already holds as many entries as BDT.Reac.n; with 3
        ' reactions and 3 rows, UBound is 2, 2 + 1 = 3, and the add is refused.
        If L_RowIdx < 0 OrElse (L_Grid2(0, 0) <> "" And UBound(L_Grid2, 1) + 1 = BDT.Reac.n) Then
            ErrBeep() : Exit Sub
        End If
        SEL.DstTP = "NREAC"
        ' SelPos tells the selector which RNode the pick is for.
        SEL.SelPos = RNodePos

        '-----------------
        frm = New frmSelec
        DlgRes = frm.ShowDialog
        frm.Dispose()
        If DlgRes = System.Windows.Forms.DialogResult.OK Then
            NReacPos = GetVectorIdx(1, SEL.SelID, BDT.Reac.ID)
            ' NReacPos is the position of the picked ID in BDT.Reac.ID, taken from the selector
            ' result.
            AddRNodeReac(RNodePos, NReacPos)
            NReacs_CurrArray(RNodePos, L_Grid2)
            SortAndOrderArray(0, L_Grid2, 0)
            ' RefillGrid2 rebuilds L_Grid2 and selects its first row, so the new entry's row is
            ' found by ID first and then brought back into view by MakeCellDisplayed.
            L_RowIdx2 = GetArrayIdx(0, SEL.SelID, L_Grid2, 0)
            RefillGrid2()
            MakeCellDisplayed(Grid2, L_RowIdx2)
        End If
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Dim RNodePos As Integer
        Dim RNodeIdx As Integer

        If Not Grid_RowIsSet(Grid, L_RowIdx, L_ColIdx) Then Exit Sub
        RNodePos = GetRNodePos(L_Grid(L_RowIdx, 0))
        ' A position below 1 means the ID was not found in BDT, so nothing is deleted.
        If RNodePos < 1 Then Exit Sub
        ' DelRNode takes the node index stored at that position, not the position itself.
        RNodeIdx = BDT.RNode.Node(RNodePos)

        DelRNode(RNodeIdx)
        ' The local row is dropped too, and the selection is clamped so it still points inside
        ' L_Grid, for example row 4 of 5 deleted becomes row 3.
        DelRowsArray2D(L_Grid, L_RowIdx, 1)
        If L_RowIdx > UBound(L_Grid, 1) Then L_RowIdx = UBound(L_Grid, 1)
        FillGrid()
        RefillGrid2()
        MakeCellDisplayed(Grid, L_RowIdx)
        MakeCellDisplayed(Grid2, L_RowIdx2)

    End Sub

    Private Sub cmdDelete2_Click(sender As Object, e As EventArgs) Handles cmdDelete2.Click
        Dim RNodePos As Integer
        Dim NReacPos As Integer
        Dim cntr As Integer
        Dim NCount2 As Integer

        ' A blank first cell means the selected row has no entries to delete.
        If L_Grid2(0, 0) = "" Then ErrBeep() : Exit Sub
        If Not Grid_RowIsSet(Grid2, L_RowIdx2, L_ColIdx2) Then Exit Sub

        RNodePos = GetRNodePos(L_Grid(L_RowIdx, 0))
        NReacPos = GetNReacPos(RNodePos, L_Grid2(L_RowIdx2, 0))

        If NReacPos < 1 Then Exit Sub

        ' IsRNodeReacFree decides whether this entry may be removed; if it returns False the
        ' delete stops before anything changes.
        If Not IsRNodeReacFree(RNodePos, NReacPos) Then Exit Sub

        DelRowsArray2D(L_Grid2, L_RowIdx2, 1)

        DelRNodeReac(RNodePos, NReacPos)

        NCount2 = BDT.UDE.n
        ' Each UDE body, 1 to BDT.UDE.n, is passed through UpdateIndexesUDE with "R" and both
        ' positions of the removed entry, and the returned text replaces it.
        For cntr = 1 To NCount2
            BDT.UDE.Body(cntr) = UpdateIndexesUDE(BDT.UDE.Body(cntr), "R", NReacPos, RNodePos)
        Next

        ' With no RNode left the selection is cleared and adding reactions is switched off.
        If BDT.RNode.n = 0 Then
            L_RowIdx = -1
            FillGrid()
            RefillGrid2()
            cmdAdd2.Enabled = False
        Else
            RefillGrid2()
            If L_RowIdx2 > UBound(L_Grid2, 1) Then L_RowIdx2 = UBound(L_Grid2, 1)
            ' When the last entry of this row is gone, the left selection is clamped to UBound - 1
            ' and kept at or above 0 before both grids are rebuilt.
            If Trim(L_Grid2(0, 0)) = "" Then
                L_RowIdx2 = -1
                If L_RowIdx > UBound(L_Grid, 1) - 1 Then L_RowIdx = UBound(L_Grid, 1) - 1
                If L_RowIdx < 0 Then L_RowIdx = 0
                FillGrid()
                RefillGrid2()
            Else
                MakeCellDisplayed(Grid2, L_RowIdx2)
            End If
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim RNodePos As Integer
        Dim ReacIdx As Integer
        Dim Cell_Prev As Integer
        Dim Row_Prev As Integer
        Dim i As Integer
        Dim N As Integer
        Dim strMsg As String
        Dim strMsg2 As String
        Dim MsgCapt As String
        Dim StrVarId As String
        Dim NamesOK As Boolean

        'Exit function if any change has not been done
        '------------------------------------
        If Not IsBDTChanged(BDT_Old) Then DialogResult = System.Windows.Forms.DialogResult.OK : Exit Sub

        If BDT.RNode.n > 0 Then

            ' Grid_CheckNames clears NamesOK to stop the accept.
            Grid_CheckNames(Grid, L_Grid, 0, NamesOK)
            If Not NamesOK Then Exit Sub
        End If

        N = UBound(L_Grid, 1) + 1

        ' i runs from 1, so row i - 1 of L_Grid is checked; on a GoTo, i and ReacIdx still hold
        ' the failing row and entry for the PrintError block.
        For i = 1 To N
            If Trim(L_Grid(0, 0)) = "" Then Exit For
            RNodePos = GetRNodePos(L_Grid(i - 1, 0))
            MsgCapt = Msg(110) & BDT.Node.ID(BDT.RNode.Node(RNodePos)) & "':" & vbCrLf

            strMsg2 = ""
            ReacIdx = 0
            Cell_Prev = 0

            ' A row fails when it has no reactions and InvR is 0; with InvR set, an empty reaction
            ' list is accepted.
            If BDT.RNode.NR(RNodePos) < 1 And BDT.RNode.InvR(RNodePos) = 0 Then
                strMsg = Msg(112)
                GoTo PrintError
            End If

            'Is chemical reaction name is set? 
            '----------------------------------------------------------
            For ReacIdx = 1 To BDT.RNode.NR(RNodePos)
                If Trim(BDT.Reac.ID(BDT.RNode.Reac(RNodePos, ReacIdx))) = "" Then
                    strMsg = Msg(108)
                    GoTo PrintError
                End If
            Next
        Next

        '  Everything is good --> Exit function
        '--------------------------------------------
        DialogResult() = System.Windows.Forms.DialogResult.OK
        Exit Sub

PrintError:

        'Check if last Grid row is selected
        '----------------------------------------
        Grid.Rows(i - 1).Cells(0).Selected = True
        Grid.FirstDisplayedCell = Grid.CurrentCell
        L_RowIdx = i - 1
        RefillGrid2()

        'Check if last Grid2 row is selected
        '----------------------------------------
        If Trim(L_Grid2(0, 0)) <> "" Then
            StrVarId = BDT.Reac.ID(BDT.RNode.Reac(RNodePos, ReacIdx))
            Row_Prev = GetArrayIdx(0, StrVarId, L_Grid2, 0)
            Grid2.Rows(Row_Prev).Cells(Cell_Prev).Selected = True
            Grid2.FirstDisplayedCell = Grid2.CurrentCell
            Grid2.Focus()

        Else
            Grid.Focus()
        End If
        ' The message joins the row caption with the specific error; strMsg2 is empty on both
        ' error paths.
        ShowError(MsgCapt & strMsg & strMsg2, GetTaskCapt())
    End Sub

    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        Dim i As Integer
        Dim DescStr As String
        Dim CapStr As String
        ' Captions use indices 1 to 4; index 0 is left empty, and ColTypes is sized to match.
        Dim CapArray(4) As String
        Dim ColTypes() As String

        DescStr = Msg(107)
        CapStr = Msg(50, 0)

        CapArray(1) = Msg(50)
        ' String.First gives the first character of the caption, so this caption is that letter, a
        ' dash and Msg(124).
        CapArray(2) = CapArray(1).First & "-" & Msg(124)
        CapArray(3) = Msg(105)
        CapArray(4) = CapArray(3).First & "-" & Msg(124)

        ReDim ColTypes(UBound(CapArray))
        For i = 1 To UBound(ColTypes)
            ' "@" is the Excel text number format, so every exported column is written as text.
            ColTypes(i) = "@"
        Next i

        ' Exports the entries of every left row.
        G_Exc.Arr = GetNReacArray(L_Grid)

        PrepareExcelPath("PRINT")

        ' Each argument is wrapped in a one-element array, so one sheet is written.
        SaveExcelSheets(Me, {DescStr}, {CapStr}, {CapArray},
                        {ColTypes}, {G_Exc.Arr}, 7)
    End Sub

    Private Sub cmdExcel2_Click(sender As Object, e As EventArgs) Handles cmdExcel2.Click
        Dim i As Integer
        Dim DescStr As String
        Dim CapStr As String
        Dim CapArray() As String
        Dim ColTypes() As String
        Dim RNodeArray As String(,)

        ' A one-row, one-column array so GetNReacArray exports only the selected left row.
        ReDim RNodeArray(0, 0)

        If L_RowIdx < 0 Then Exit Sub

        RNodeArray(0, 0) = L_Grid(L_RowIdx, 0)


        DescStr = lblRNode2.Text
        CapStr = Msg(50, 0)

        ReDim CapArray(4)
        CapArray(1) = Msg(50)
        CapArray(2) = CapArray(1).First & "-" & Msg(124)
        CapArray(3) = Msg(105)
        CapArray(4) = CapArray(3).First & "-" & Msg(124)

        ReDim ColTypes(UBound(CapArray))
        For i = 1 To UBound(ColTypes)
            ColTypes(i) = "@"
        Next i

        G_Exc.Arr = GetNReacArray(RNodeArray)

        PrepareExcelPath("PRINT")

        SaveExcelSheets(Me, {DescStr}, {CapStr}, {CapArray},
                        {ColTypes}, {G_Exc.Arr}, 7)

    End Sub

    Private Sub cmdFind_Click(sender As Object, e As EventArgs) Handles cmdFind.Click
        Dim strVarID As String

        If L_RowIdx < 0 Then ErrBeep() : Exit Sub
        ' FindItem returns the chosen ID, or an empty string when the selector was cancelled.
        strVarID = FindItem(L_Grid(L_RowIdx, 0))
        If strVarID = "" Then Exit Sub
        L_RowIdx = GetArrayIdx(0, strVarID, L_Grid, 0)
        If L_RowIdx < 0 Then Exit Sub
        With Grid
            If L_RowIdx >= 0 Then
                ' Scrolls directly when the row's cell is hidden, then keeps the row inside the
                ' displayed range; FillGrid afterwards selects the same row through
                ' MakeCellDisplayed.
                If .Rows(L_RowIdx).Cells(L_ColIdx).Visible = False Then _
                .FirstDisplayedScrollingRowIndex = L_RowIdx

                If L_RowIdx < .FirstDisplayedScrollingRowIndex Then
                    .FirstDisplayedScrollingRowIndex = L_RowIdx
                ElseIf Not L_RowIdx < .FirstDisplayedScrollingRowIndex + .DisplayedRowCount(True) Then
                    .FirstDisplayedScrollingRowIndex = L_RowIdx
                End If
            End If
        End With
        FillGrid()
        RefillGrid2()
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub chkElements_CheckedChanged(sender As Object, e As EventArgs) Handles chkElements.CheckedChanged
        Dim RNodePos As Integer

        If L_RowIdx < 0 Then Exit Sub
        RNodePos = GetRNodePos(L_Grid(L_RowIdx, 0))
        ' The box writes InvR as 0 or 1 for the selected RNode; FillRows2 hides all entries and
        ' disables adding while it is checked.
        If chkElements.Checked = False Then
            BDT.RNode.InvR(RNodePos) = 0
        Else
            BDT.RNode.InvR(RNodePos) = 1
        End If
        ' FillGrid2 writes Checked from InvR again; that raises this handler only when the value
        ' differs, and then writes back the same value.
        RefillGrid2()
    End Sub

#End Region

#Region "Public procedures"

    ''' <summary>
    ''' Sets all captions and tooltips; the selected row's ID is appended in quotes to both titles.
    ''' </summary>
    Public Sub DescForm()

        L_Title = Msg(106)
        Text = GetTaskCapt() & " [" & Msg(106) & "]"
        lblTitle.Text = Msg(103) & ": "
        lblRNode.Text = Msg(102)
        lblRNode2.Text = Msg(109)

        If IsArrayOK(L_Grid) Then
            ' L_RowIdx must index a row of L_Grid here; at load it is 0.
            If L_Grid(L_RowIdx, 0) <> "" Then
                lblTitle.Text &= " """ & L_Grid(L_RowIdx, 0) & """ "
                lblRNode2.Text &= " """ & L_Grid(L_RowIdx, 0) & """"
            End If
        End If

        ' Msg texts carry "&" accelerator markers, which are removed for the plain labels.
        lblOK.Text = Msg(616).Replace("&", "")
        lblCancel.Text = Msg(619).Replace("&", "")
        lblHelp.Text = Msg(643).Replace("&", "")

        cmdOK.ToolTipText = Msg(22)
        cmdCancel.ToolTipText = Msg(23)
        cmdFind.ToolTipText = "Find item"
        cmdHelp.ToolTipText = Msg(962)

        cmdAdd.Text = ""
        cmdDelete.Text = ""
        cmdExcel.Text = ""
        cmdAdd2.Text = ""
        cmdDelete2.Text = ""
        cmdExcel2.Text = ""

        chkRHeat.Text = Msg(2015)
        chkElements.Text = Msg(817)

        SetTooltips()

        SetHelpID(Me, 24)
    End Sub

    Public Sub SetTooltips()
        SetTooltipText(cmdAdd, Msg(1196))
        SetTooltipText(cmdDelete, Msg(1197))
        SetTooltipText(cmdExcel, Msg(1464))
        SetTooltipText(cmdAdd2, Msg(414))
        SetTooltipText(cmdDelete2, Msg(415))
        SetTooltipText(cmdExcel2, Msg(1464))
    End Sub

    ''' <summary>
    ''' Rebuilds L_Grid from BDT and sorts it by column 0.
    ''' </summary>
    Private Sub CompArray()
        RNodes_CurrArray(L_Grid)

        SortAndOrderArray(0, L_Grid)
    End Sub

    ''' <summary>
    ''' Rebuilds L_Grid2 for L_Grid row CompPos; a negative CompPos passes an empty ID to
    ''' GetRNodePos.
    ''' </summary>
    Private Sub CompArray2(ByVal CompPos As Integer)
        Dim RNodeID As String

        ' The reset drops the old entries before NReacs_CurrArray fills the array again.
        ReDim L_Grid2(0, 0)
        RNodeID = ""

        If CompPos >= 0 Then
            RNodeID = L_Grid(CompPos, 0)
        End If

        Dim RNodePos As Integer
        RNodePos = GetRNodePos(RNodeID)
        NReacs_CurrArray(RNodePos, L_Grid2)

        SortAndOrderArray(0, L_Grid2, 0)
    End Sub

    Public Sub FillGrid()
        CompArray()

        CreateColumns()
        FillRows()

        ResizeDBGridCols()
        ' An empty grid has no row to select, so the scroll step is skipped.
        If Grid.Rows.Count = 0 Then Exit Sub
        MakeCellDisplayed(Grid, L_RowIdx)
    End Sub

    ''' <summary>
    ''' Must run after L_Grid is current, since CompArray2 reads the RNode ID from it.
    ''' </summary>
    Public Sub FillGrid2(ByVal CompPos As Integer, ByVal RNodeID As String)
        Dim RNodePos As Integer

        'CompPos - Pos. in composition array L_Grid
        '-------------------------------------------------------------------
        CompArray2(CompPos)

        CreateColumns2()
        FillRows2()

        ' Selection starts on the first row; callers that want another row call MakeCellDisplayed
        ' afterwards.
        If Grid2.Rows.Count > 0 Then
            Grid2.Rows(0).Cells(0).Selected = True
            Grid2.CurrentCell = Grid2.Rows(0).Cells(0)
        End If

        'Fill caption
        lblTitle.Text = Msg(103) & ": "
        lblRNode2.Text = Msg(109)

        If RNodeID <> "" Then
            lblTitle.Text &= " """ & RNodeID & """ "
            lblRNode2.Text &= " """ & RNodeID & """"
        End If

        ' Fill check boxes for reaction heat parameters
        RNodePos = GetRNodePos(RNodeID)
        ' No matching RNode leaves both check boxes as they are.
        If RNodePos = 0 Then Exit Sub
        If chkRHeat.Enabled = True Then chkRHeat.Checked = BDT.RNode.ReH(RNodePos)
        ' InvR is an Integer, so any nonzero value checks the box.
        If chkElements.Enabled = True Then _
        chkElements.Checked = BDT.RNode.InvR(RNodePos)

    End Sub

    ''' <summary>
    ''' Passes the selected left row and its ID, or -1 and an empty ID, to FillGrid2, then resizes
    ''' Grid2's columns.
    ''' </summary>
    Public Sub RefillGrid2()
        Dim strRNodeID As String

        strRNodeID = ""

        If L_RowIdx >= 0 Then
            strRNodeID = L_Grid(L_RowIdx, 0)
        End If


        FillGrid2(L_RowIdx, strRNodeID)
        ResizeDBGridCols2()
    End Sub

    Public Sub ResizeDBGridCols()
        Dim WdIn As Integer

        With Grid
            If .Columns.Count = 0 Then Exit Sub
            ' The single column gets the grid width minus 17 pixels.
            WdIn = .Width - 17

            .RowHeadersVisible = False

            .Columns(0).Width = 1 * WdIn
        End With
    End Sub

    Public Sub ResizeDBGridCols2()
        Dim WdIn As Integer
        Dim Cntr As Integer


        With Grid2
            If .Columns.Count = 0 Then Exit Sub
            WdIn = .Width - 17

            .RowHeadersVisible = False

            For Cntr = 0 To .Columns.Count - 1
                ' The width is shared evenly among all columns; with the single ID column it takes
                ' all of it.
                .Columns(Cntr).Width = WdIn / .Columns.Count
            Next
        End With
        lblRNode2.Left = Grid2.Left


        If Grid2.Rows.Count = 0 Then Exit Sub
        ' Grid2's height follows whichever grid has more rows, so the right grid grows along with
        ' the left list.
        Grid2.Height = GetGridHeight(Grid2, GetMaxInt(Grid.Rows.Count, Grid2.Rows.Count))
    End Sub

    Public Sub CreateColumns()
        With Grid
            ' Rows are cleared before columns so no rows are left without a column.
            .Rows.Clear()
            .Columns.Clear()

            .Columns.Add(GetTextColumn("ID", Msg(103), "Node ID"))
            .Columns(0).ReadOnly = True
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    Public Sub CreateColumns2()
        With Grid2
            .Columns.Clear()
            .Rows.Clear()

            .Columns.Add(GetTextColumn("ID", Msg(105), ""))
            .Columns(0).ReadOnly = True
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    Public Sub FillRows()
        Dim cntr As Integer
        Dim Indx As Integer

        ' Delete and export stay hidden unless at least one row is added below.
        cmdDelete.Visible = False
        cmdExcel.Visible = False
        If Not IsArrayOK(L_Grid) Then Exit Sub
        Grid.Rows.Clear()
        ' A blank first cell means an empty list, so no rows are added.
        If (L_Grid(0, 0) & "").Trim = "" Then Exit Sub
        For cntr = 0 To L_Grid.GetUpperBound(0)
            Indx = Grid.Rows.Add()
            With Grid.Rows.Item(Indx)
                .Cells(0).Value = L_Grid(cntr, 0)
            End With
        Next
        Grid.ScrollBars = ScrollBars.Vertical

        cmdDelete.Visible = (Grid.Rows.Count > 0)
        cmdExcel.Visible = (Grid.Rows.Count > 0)
    End Sub

    Public Sub FillRows2()
        Dim cntr As Integer
        Dim Indx As Integer
        Dim Cntr2 As Integer

        ' Controls start disabled or hidden and are set again at the end from the rows actually
        ' added.
        cmdAdd2.Enabled = False
        cmdDelete2.Visible = False
        cmdExcel2.Visible = False
        Grid2.Rows.Clear()
        ' With the box checked, L_Grid2 is emptied, so Grid2 shows no entries.
        If chkElements.Checked Then ReDim L_Grid2(0, 0)
        If IsArrayOK(L_Grid2) Then

            If (L_Grid2(0, 0) & "").Trim <> "" Then
                For cntr = 0 To L_Grid2.GetUpperBound(0)

                    Indx = Grid2.Rows.Add()

                    With Grid2.Rows.Item(Indx)
                        For Cntr2 = 0 To 0
                            .Cells(Cntr2).Value = L_Grid2(cntr, Cntr2)
                            ' Column 1 of L_Grid2 becomes the tooltip, so L_Grid2 needs at least
                            ' two columns.
                            .Cells(Cntr2).ToolTipText = L_Grid2(cntr, Cntr2 + 1)
                            .Cells(Cntr2).Style.BackColor = Color.White
                        Next
                    End With
                Next
                Grid2.ScrollBars = ScrollBars.Vertical
            End If
        End If
        cmdAdd2.Enabled = Not chkElements.Checked
        cmdDelete2.Visible = (Grid2.Rows.Count > 0)
        cmdExcel2.Visible = (Grid2.Rows.Count > 0)
    End Sub

    ''' <summary>
    ''' Transposes Arr2D: row r, column c becomes row c, column r, so intColCount should cover every
    ''' column of Arr2D.
    ''' </summary>
    Public Function GetCompArray(ByVal intColCount As Integer, _
                                 ByRef Arr2D(,) As String) As String(,)

        Dim cntr1 As Integer
        Dim cntr2 As Integer
        Dim MInd As Integer
        Dim Transp2D(0, UBound(Arr2D, 1)) As String

        ' A count below 1 returns a single blank row as wide as Arr2D has rows.
        If intColCount < 1 Then Return Transp2D

        ReDim Transp2D(intColCount - 1, UBound(Arr2D, 1))

        For cntr1 = 0 To UBound(Arr2D, 1)
            MInd = cntr1
            For cntr2 = 0 To UBound(Arr2D, 2)
                Transp2D(cntr2, cntr1) = Arr2D(MInd, cntr2)
            Next
        Next

        Return Transp2D

    End Function

    ''' <summary>
    ''' Builds the export table with four rows per record (RNode ID, node description, entry ID,
    ''' entry text) and one column per record.
    ''' </summary>
    Public Function GetNReacArray(ByVal Node2D(,) As String) As String(,)
        Dim cntr1 As Integer
        Dim cntr2 As Integer
        Dim cntr3 As Integer
        Dim RNodeID As String
        Dim RNodeDesc As String
        Dim RNodePos As Integer
        Dim NReacArray As String(,) = New String(,) {}
        Dim Arr2D As String(,) = New String(3, 0) {}

        For cntr1 = 0 To UBound(Node2D, 1)

            ' A blank first cell means there is nothing to export.
            If Trim(Node2D(0, 0)) = "" Then Exit For
            RNodeID = Node2D(cntr1, 0)
            RNodePos = GetRNodePos(RNodeID)

            RNodeDesc = BDT.Node.Desc(BDT.RNode.Node(RNodePos))
            ' With InvR set to 1 the entries are not read; a single "-" entry with Msg(817) is
            ' written instead.
            If BDT.RNode.InvR(RNodePos) = 1 Then
                RNodePos = 0
            End If

            NReacs_CurrArray(RNodePos, NReacArray)
            SortAndOrderArray(0, NReacArray, 0)

            If RNodePos = 0 Then
                ReDim NReacArray(0, 1)
                NReacArray(0, 0) = "-"
                NReacArray(0, 1) = Msg(817)

            End If

            For cntr2 = 0 To UBound(NReacArray, 1)
                If Trim(NReacArray(cntr2, 0)) <> "" Then
                    ' cntr3 starts at 0 and is raised before the first write, so column 0 stays
                    ' empty; when the RNode ID differs from the previous column, one more column
                    ' is skipped. Two nodes with two entries each fill columns 1, 2, 4 and 5.
                    cntr3 += 1


                    If Arr2D(0, cntr3 - 1) & "" <> "" Then
                        If Arr2D(0, cntr3 - 1) <> RNodeID Then
                            cntr3 = cntr3 + 1
                        End If
                    End If
                    ' Only the last dimension can grow with ReDim Preserve, which is why records
                    ' are stored as columns.
                    ReDim Preserve Arr2D(UBound(Arr2D, 1), cntr3)

                    Arr2D(0, cntr3) = RNodeID
                    Arr2D(1, cntr3) = RNodeDesc
                    Arr2D(2, cntr3) = NReacArray(cntr2, 0)
                    Arr2D(3, cntr3) = NReacArray(cntr2, 1)

                End If
            Next
        Next cntr1

        Return Arr2D
    End Function

    ''' <summary>
    ''' Opens the selector in "RN" mode starting at strVarID and returns the chosen ID, or an empty
    ''' string if cancelled.
    ''' </summary>
    Public Function FindItem(ByVal strVarID As String) As String
        Dim frm As Form
        Dim DlgRes As DialogResult

        FindItem = ""

        ' SEL is saved and restored around the dialog, so the caller's selection settings survive
        ' the search.
        SEL_Old = CType(CloneObj(SEL), TypeSel)
        SEL.DstTP = "RN"
        SEL.SelID = strVarID
        frm = New frmSelec
        DlgRes = frm.ShowDialog
        frm.Dispose()
        If DlgRes = System.Windows.Forms.DialogResult.OK Then
            FindItem = SEL.SelID
        End If
        SEL = CType(CloneObj(SEL_Old), TypeSel)
    End Function

    ''' <summary>
    ''' Writes the rows of Comp2 with a non-blank column 2 into BDT.C at CompPos; strCType "" or "0"
    ''' or an empty first cell writes nothing.
    ''' </summary>
    Public Sub AcceptComposition(ByVal strCType As String, ByVal CompPos As Integer, _
                                 ByRef Comp2(,) As String)

        Dim Cntr As Integer
        Dim GridRowN As Integer
        Dim VarID As String
        Dim FormulaX As String

        ' Makes sure Comp2 has three columns before column 2 is read.
        ReDim Preserve Comp2(UBound(Comp2, 1), 2)

        If strCType = "" Then Exit Sub
        If strCType = "0" Then Exit Sub
        If Comp2(0, 0) = "" Then Exit Sub

        GridRowN = 0
        For Cntr = 0 To UBound(Comp2, 1)
            If Trim(Comp2(Cntr, 2)) <> "" Then GridRowN = GridRowN + 1
        Next
        ' NEC holds the count of filled rows and is negated for type "-1"; for three rows with two
        ' filled IDs it becomes 2, or -2.
        BDT.C.NEC(CompPos) = GridRowN

        If strCType = "-1" Then BDT.C.NEC(CompPos) = -BDT.C.NEC(CompPos)

        ' Runs after NEC holds the new count and before any EC or ECX slot is written.
        UpdateArrays()

        GridRowN = 0

        For Cntr = 0 To UBound(Comp2, 1)

            VarID = Trim(Comp2(Cntr, 2))
            If VarID <> "" Then
                ' Each ID is wrapped as a variable reference before ConvertReferences turns it
                ' into the form kept in ECX.
                VarID = "[V<" & VarID & ">]"
                GridRowN = GridRowN + 1

                'Coefficient data item
                '-----------------------------------------------------------
                FormulaX = Trim(Comp2(Cntr, 0))

                VarID = ConvertReferences(VarID, True)
                ' Filled rows are packed into slots 1, 2 and so on, skipping blank rows; rows 0
                ' and 2 filled go to slots 1 and 2.
                BDT.C.EC(CompPos, GridRowN) = FormulaX
                BDT.C.ECX(CompPos, GridRowN) = VarID
            End If
        Next

        ' Slots after the last written one, up to the upper bound of EC, are cleared so old
        ' entries do not remain.
        For Cntr = GridRowN + 1 To UBound(BDT.C.EC, 2)
            BDT.C.EC(CompPos, Cntr) = ""
            BDT.C.ECX(CompPos, Cntr) = ""
        Next


    End Sub

    ''' <summary>
    ''' Scrolls dgv so RowIdx is shown, then selects its first cell and makes it current; hidden
    ''' grids and rows out of range are left alone.
    ''' </summary>
    Public Sub MakeCellDisplayed(ByRef dgv As DataGridView, ByVal RowIdx As Integer)
        With dgv

            If Not .Visible Then Exit Sub
            If RowIdx > .Rows.Count - 1 Then Exit Sub
            If RowIdx < 0 Then Exit Sub


            If RowIdx >= 0 Then

                If .Rows(RowIdx).Cells(0).Visible = False Then _
                .FirstDisplayedScrollingRowIndex = L_RowIdx

                ' Scrolls only when the row lies outside the displayed window; with rows 10 to 14
                ' shown, row 15 is not below 15 and becomes the first displayed row.
                If RowIdx < .FirstDisplayedScrollingRowIndex Then
                    .FirstDisplayedScrollingRowIndex = RowIdx
                ElseIf Not RowIdx < .FirstDisplayedScrollingRowIndex + .DisplayedRowCount(True) Then
                    .FirstDisplayedScrollingRowIndex = RowIdx
                End If

            End If

            .Rows(RowIdx).Cells(0).Selected = True
            .CurrentCell = .Rows(RowIdx).Cells(0)

        End With
    End Sub

    ''' <summary>
    ''' Processes a dialog key. This method is called during message pre-processing to 
    ''' handle dialog characters, such as TAB, RETURN, ESCAPE, and arrow keys. 
    ''' Escape cancels the dialog and F1 shows help.
    ''' </summary>
    ''' <param name="keyData">One of the System.Windows.Forms.Keys values that 
    ''' represents the key to process.</param>
    ''' <returns>Depends on the base class</returns>
    ''' <remarks></remarks>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) _
    As Boolean

        ' Escape and F1 trigger the matching buttons; the key still goes on to the base class.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region

End Class

End Namespace
