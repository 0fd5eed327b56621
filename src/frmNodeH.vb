' Edits, for each HNode entry of the shared BDT data, which F, T, P and X items apply to each
' stream of the entry's node. The left grid lists HNode IDs from L_Grid. Picking a row rebuilds
' L_Grid2 and the right grid with that node's streams, and clicking a button cell opens frmSelec
' and writes the choice straight into BDT.HNode.Func. BDT is cloned into BDT_Old on load so that
' Cancel or closing can restore it. OK first validates every stream whose EnS entry is 0, then
' calls CleanFTPX_Hnode for each entry. L_RowIdx links the two grids, so FillGrid must run before
' RefillGrid2.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Namespace Torlafen.Net
Public Class frmNodeH

    ''' <summary>
    ''' Caption text set in DescForm; it is also the title of the discard prompt shown when the form
    ''' closes.
    ''' </summary>
    Dim L_Title As String

    Dim L_Activated As Boolean

    ''' <summary>
    ''' Column last clicked in Grid. It is passed to Grid_KeyDownInside, and cmdFind uses it to test
    ''' whether the found row is visible.
    ''' </summary>
    Dim L_ColIdx As Integer
    ''' <summary>
    ''' Row of L_Grid and Grid whose streams Grid2 shows. RefillGrid2, cmdDelete, cmdOK's error path
    ''' and FillGrid's selection all depend on it.
    ''' </summary>
    Dim L_RowIdx As Integer

    ''' <summary>
    ''' Cell last clicked in Grid2, used as the row and column index into L_Grid2.
    ''' </summary>
    Dim L_ColIdx2 As Integer
    Dim L_RowIdx2 As Integer

    ''' <summary>
    ''' Copy of BDT taken at load. It is compared with BDT to detect changes and copied back when
    ''' the dialog closes without OK.
    ''' </summary>
    Dim BDT_Old As TypeBDT

    ''' <summary>
    ''' One row per HNode entry, with the node ID in column 0. A single row with an empty ID stands
    ''' for an empty list.
    ''' </summary>
    Dim L_Grid(,) As String
    ''' <summary>
    ''' One row per stream of the selected node. Columns 0 to 4 hold the signed stream ID and the F,
    ''' T, P and X IDs; columns 5 to 9 hold the matching descriptions shown as tooltips.
    ''' </summary>
    Dim L_Grid2(,) As String

    '**********************************************************************************
    '   frmNodeH_Load (Form - Event)
    '**********************************************************************************
    Private Sub frmNodeH_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '   Anpassung on controls
        On Error GoTo L0
        ' Any error in the steps below jumps to L0, where it sets G_LoadErr and cancels the
        ' dialog.
        CursorWait2Current()

        L_Activated = False

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)

        IgnoreClick = False
        ' The snapshot must be taken before any edit, so that FormClosing can restore BDT exactly
        ' as it was.
        BDT_Old = CloneObj(BDT)

        DescForm()
        ' In work mode 6 the dialog can be browsed but not confirmed.
        cmdOK.Enabled = Not WorkMode.wMode = 6

        L_Activated = True

        '   Ausfuellen der Grid  - Prozedur
        L_RowIdx = 0
        ' FillGrid builds L_Grid first, and RefillGrid2 reads L_Grid(L_RowIdx, 0), so the order
        ' matters. With L_RowIdx at 0, the first node's streams are shown.
        FillGrid()
        RefillGrid2()

        ' Runs the layout once by hand, because column widths are only set by the resize routines
        ' once the grids have columns.
        frmNodeH_Resize(Nothing, Nothing)

        Me.CenterToParent()

L0:
        ' Err.Number stays 0 when no jump happened, so only a real error sets G_LoadErr.
        G_LoadErr = Err.Number > 0
        If G_LoadErr Then
            ErrBeep()
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            CursorDefault2Current()
        End If
    End Sub
    Private Sub frmNodeH_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Minimized Then Exit Sub

        ' Keeps the form at least 650 by 300 pixels. Assigning Width or Height raises Resize
        ' again.
        If Width < 650 Then Width = 650
        If Height < 300 Then Height = 300

        Dim SCA_Grid As Double

        SCA_Grid = 0.2
        ' Grid takes 20 percent of the width left of the toolbar. With Width 1000 and a toolbar
        ' 100 wide, Grid becomes 180 pixels, and the buttons line up just to its right.
        Grid.Width = SCA_Grid * (Width - ToolStrip1.Width)
        cmdAdd.Left = Grid.Left + Grid.Width + 1
        cmdDelete.Left = cmdAdd.Left
        cmdExcel.Left = cmdAdd.Left

        cmdExcel2.Left = ToolStrip1.Left - 8 - cmdExcel2.Width - 1
        ' Grid2 fills the gap from 16 pixels right of the button column up to cmdExcel2, which
        ' sits next to the toolbar.
        Grid2.Left = cmdAdd.Left + cmdAdd.Width + 2 * 8
        Grid2.Width = cmdExcel2.Left - Grid2.Left - 1

        ResizeDBGridCols()
        ResizeDBGridCols2()
    End Sub
    ''' <summary>
    ''' Handles FormClosing despite its name, so it can veto the close. An OK result keeps the
    ''' edited BDT; every other way out, including Cancel and Escape, continues below.
    ''' </summary>
    Private Sub frmNodeH_FormClosed(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = DialogResult.OK Then Exit Sub

        Dim strMsg As String

        ' Compares the live BDT with the snapshot. When they differ the user must confirm
        ' discarding, and any answer but Yes keeps the form open with DialogResult reset.
        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
        If TSK.TaskChanged Then
            strMsg = Msg(894, -1) + vbCrLf + Msg(938, -1)
            If MsgBox(strMsg, VB.MsgBoxStyle.Question + VB.MsgBoxStyle.YesNo, L_Title + ":") <> VB.MsgBoxResult.Yes Then
                Me.DialogResult = DialogResult.None
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Discards all edits by restoring the snapshot and the task's previous changed flag.
        BDT = CloneObj(BDT_Old)
        TSK.TaskChanged = TaskChangedOld
    End Sub
    Private Sub Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellContentClick
    End Sub
    Private Sub Grid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellClick
        ' Header clicks come with row -1 and are ignored. Grid2 is rebuilt only when the selected
        ' row really changes.
        If e.RowIndex < 0 Then Exit Sub
        If Not L_RowIdx = e.RowIndex Then
            L_RowIdx = e.RowIndex
            RefillGrid2()
        End If

        L_ColIdx = e.ColumnIndex
    End Sub
    Private Sub Grid_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellLeave
    End Sub
    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
        Grid_KeyDownInside(Grid, 0, e, L_ColIdx)
    End Sub
    Private Sub Grid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid.KeyPress
        ' Swallows every typed character so cells are never edited by typing; navigation goes
        ' through KeyDown.
        e.KeyChar = "0"c
        e.Handled = True
    End Sub
    Private Sub Grid2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid2.CellContentClick
    End Sub
    Private Sub Grid2_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid2.CellClick
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex

        ' Column 0 holds the stream ID and opens nothing. Columns 1 to 4 set the item type
        ' frmSelec offers, with the cell's current value as the preselection.
        If Not Grid_RowIsSet(Grid2, L_RowIdx2, L_ColIdx2) Then Exit Sub

        Select Case L_ColIdx2
            Case 0
                Exit Sub
            Case 1
                SEL.DstTP = "EM"
            Case 2
                SEL.DstTP = "T*"
            Case 3
                SEL.DstTP = "P*"
            Case 4
                SEL.DstTP = "X*"
        End Select

        SEL.SelID = L_Grid2(L_RowIdx2, L_ColIdx2)
        SEL_Old = CloneObj(SEL)

        If IsVarMissing(SEL.DstTP) Then Exit Sub

        SEL = CloneObj(SEL_Old)

        Dim frmS As New frmSelec
        Dim Res As DialogResult
        Res = frmS.ShowDialog()

        If Res = System.Windows.Forms.DialogResult.OK Then
            If Not Grid_RowIsSet(Grid2, L_RowIdx2, L_ColIdx2) Then Exit Sub

            ' The chosen ID goes into the clicked column and its description into that column plus
            ' 5; both are then mirrored into the visible cell and its tooltip.
            L_Grid2(L_RowIdx2, L_ColIdx2) = SEL.SelID
            L_Grid2(L_RowIdx2, L_ColIdx2 + 5) = SEL.SelDesc
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Value = L_Grid2(L_RowIdx2, L_ColIdx2)
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).ToolTipText = L_Grid2(L_RowIdx2, L_ColIdx2 + 5)
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True

            Dim IVar As Integer
            Dim ISN As Integer
            Dim QStrID As String

            ' Maps the selected Grid row to its HNode position and node. It then drops the stream
            ' ID's first character, the sign, to find the stream's position among the node's
            ' streams. A position of 0 means not found, and nothing is stored.
            IVar = GetHNodePos((L_Grid(L_RowIdx, 0)))
            ISN = BDT.HNode.Node(IVar)
            QStrID = Trim(Mid(L_Grid2(L_RowIdx2, 0), 2))
            QStrID = GetIStrmPos(QStrID, ISN)
            If QStrID = 0 Then Exit Sub

            Select Case L_ColIdx2
                Case 1
                    ' An F ID ending in a parenthesised part is looked up in IHF2 and stored
                    ' negated, so IHF2 entry 3 is stored as -3. Any other F ID is stored as a
                    ' positive index into BDT.F. cmdOK reads the sign back the same way.
                    If L_Grid2(L_RowIdx2, 1) Like "*(*)" Then
                        BDT.HNode.Func(IVar, QStrID, 0) = -1 * GetVectorIdx(1, L_Grid2(L_RowIdx2, 1), IHF2.ID)
                    Else
                        BDT.HNode.Func(IVar, QStrID, 0) = GetVectorIdx(1, L_Grid2(L_RowIdx2, 1), BDT.F.ID)
                    End If
                Case 2
                    ' T, P and X go into Func slots 1 to 3 as indexes into BDT.T, BDT.P and BDT.X.
                    BDT.HNode.Func(IVar, QStrID, 1) = GetVectorIdx(1, SEL.SelID, BDT.T.ID)
                Case 3
                    BDT.HNode.Func(IVar, QStrID, 2) = GetVectorIdx(1, SEL.SelID, BDT.P.ID)
                Case 4
                    BDT.HNode.Func(IVar, QStrID, 3) = GetVectorIdx(1, SEL.SelID, BDT.X.ID)
            End Select
        End If

    End Sub
    Private Sub Grid2_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid2.KeyDown
        Grid_KeyDownInside(Grid2, 4, e, L_ColIdx2)
    End Sub
    Private Sub Grid2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid2.KeyPress
        ' As in Grid, typing never edits the stream cells.
        e.KeyChar = "0"c
        e.Handled = True
    End Sub
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim FrmS As New frmSelec
        ' Opens frmSelec for node selection. A node is added only if it is found in BDT.Node.ID
        ' with an index above 0.
        SEL.DstTP = "HNODE"
        Dim Res As DialogResult
        Res = FrmS.ShowDialog

        If Res = System.Windows.Forms.DialogResult.OK Then
            Dim IHNode As Integer
            Dim HNodeID As String

            IHNode = GetVectorIdx(1, SEL.SelID, BDT.Node.ID)
            If IHNode > 0 Then
                HNodeID = SEL.SelID
                AddHNode(IHNode, 0)

                ' Rebuilds and sorts L_Grid so the new ID can be found by value and selected after
                ' FillGrid.
                HNodes_CurrArray(L_Grid)
                SortAndOrderArray(0, L_Grid, 0)
                L_RowIdx = GetArrayIdx(0, HNodeID, L_Grid, 0)
                L_ColIdx = 0

                FillGrid()
                RefillGrid2()
                Grid.Focus()
            End If
        End If
    End Sub
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        If Not Grid_RowIsSet(Grid, L_RowIdx, L_ColIdx) Then Exit Sub

        Dim IVar As Integer
        IVar = GetHNodePos(L_Grid(L_RowIdx, 0))
        ' A position below 1 means the ID has no HNode entry, so nothing is deleted.
        If IVar < 1 Then Exit Sub

        Dim IHNode As Integer
        IHNode = BDT.HNode.Node(IVar)

        DelHNode(IHNode)
        DelRowsArray2D(L_Grid, L_RowIdx, 1)

        ' Keeps the index in range after the row is removed. For example, deleting the row at
        ' index 4 of 5 rows leaves L_RowIdx at 3.
        If L_RowIdx > UBound(L_Grid) Then L_RowIdx = UBound(L_Grid)

        FillGrid()
        RefillGrid2()
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' With nothing changed, the dialog closes at once and skips validation and cleanup.
        If Not IsBDTChanged(BDT_Old, "", Nothing) Then
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If

        Dim IHNode As Integer
        Dim IHF As Integer
        Dim i As Integer
        Dim IVar As Integer
        Dim NST As Integer
        Dim j As Integer
        Dim EHF As String
        Dim StrID As String
        Dim MsgA As String
        Dim MsgB As String
        Dim iST As Integer
        Dim iSgn As Integer
        Dim iCol As Integer
        Dim nRows As Integer
        Dim strID2 As String

        nRows = UBound(L_Grid) + 1

        ' Walks the HNode rows in grid order, so IHNode - 1 is also the Grid row highlighted on
        ' error. An empty list ends the loop at once.
        For IHNode = 1 To nRows
            If Trim(L_Grid(0, 0)) = "" Then Exit For

            IVar = GetHNodePos(L_Grid(IHNode - 1, 0))

            MsgA = Msg(253, -1) + BDT.Node.ID(BDT.HNode.Node(IVar)) + "'  -  " + Msg(258, -1)

            '   Uberprüfung der Angaben der Groesse 0.   13/11/2015
            NST = BDT.Node.nInS(BDT.HNode.Node(IVar))
            ' Only streams whose EnS entry is 0 are checked, and each must have an F item. A
            ' positive Func slot 0 names a BDT.F item and leaves IHF at 0; a negative value names
            ' IHF2 entry abs(value).
            For j = 1 To NST
                iST = Math.Abs(BDT.Node.InS(BDT.HNode.Node(IVar), j))
                iSgn = Math.Sign(BDT.Node.InS(BDT.HNode.Node(IVar), j))
                If BDT.EnS(iST) = 0 Then
                    StrID = BDT.Strm.ID(iST) + "' :" + vbNewLine
                    If BDT.HNode.Func(IVar, j, 0) > 0 Then
                        IHF = 0
                        EHF = Trim(BDT.F.ID(BDT.HNode.Func(IVar, j, 0)))
                    ElseIf BDT.HNode.Func(IVar, j, 0) < 0 Then
                        IHF = Math.Abs(BDT.HNode.Func(IVar, j, 0))
                        EHF = IHF2.ID(IHF)
                    Else
                        EHF = ""
                    End If
                    If EHF = "" Then
                        MsgB = Msg(255, -1)
                        iCol = 1
                        GoTo E_nHNode
                    End If

                    EHF = Trim(BDT.T.ID(BDT.HNode.Func(IVar, j, 1)))
                    ' T is required when F comes from BDT.F or when the IHF2 entry's first
                    ' coefficient is 1. P and X are required when its second or third coefficient
                    ' is 1. iCol records the Grid2 column to highlight.
                    If EHF = "" And (IHF = 0 Or IsEQZero(IHF2.Coef(IHF, 1) - 1)) Then
                        MsgB = Msg(256, -1)
                        iCol = 2
                        GoTo E_nHNode
                    End If

                    EHF = Trim(BDT.P.ID(BDT.HNode.Func(IVar, j, 2)))
                    If EHF = "" And IsEQZero(IHF2.Coef(IHF, 2) - 1) Then
                        MsgB = Msg(257, -1)
                        iCol = 3
                        GoTo E_nHNode
                    End If

                    EHF = Trim(BDT.X.ID(BDT.HNode.Func(IVar, j, 3)))
                    If EHF = "" And IsEQZero(IHF2.Coef(IHF, 3) - 1) Then
                        MsgB = Msg(254, -1)
                        iCol = 4
                        GoTo E_nHNode
                    End If
                End If
            Next
        Next

        ' Reached only after every check has passed; it cleans every entry in BDT.HNode.
        For IHNode = 1 To BDT.HNode.n
            CleanFTPX_Hnode(IHNode)
        Next

        Me.DialogResult = DialogResult.OK
        Exit Sub

E_nHNode:
        ' Selects the failing node row and rebuilds Grid2 for it. It then finds the stream row by
        ' its signed ID and highlights the missing column before showing the message.
        Grid.Rows(IHNode - 1).Cells(0).Selected = True
        Grid.FirstDisplayedCell = Grid.CurrentCell

        strID2 = AddSignToStream(iST, iSgn)

        L_RowIdx = IHNode - 1
        RefillGrid2()

        i = GetArrayIdx(0, strID2, L_Grid2, 0)

        Grid2.Rows(i).Cells(iCol).Selected = True
        Grid2.FirstDisplayedCell = Grid2.CurrentCell
        Grid2.Focus()
        ShowError(MsgA + StrID + MsgB, GetTaskCapt(False, True))
    End Sub
    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        Dim SheetTitle As String
        Dim SheetName As String
        Dim i As Integer
        Dim Headers() As String
        Dim Formats() As String

        SheetTitle = Msg(1198, -1)
        SheetName = Msg(50, 0)

        ' Headers index 0 stays unused. Index 1 names the node column, and indexes 2 to 6 copy
        ' Grid2's five headers; "@" formats every column as text in Excel.
        ReDim Headers(1 + Grid2.Columns.Count)
        For i = 2 To UBound(Headers)
            Headers(i) = Grid2.Columns(i - 2).HeaderText
        Next
        Headers(1) = Msg(50, -1)

        ReDim Formats(UBound(Headers))
        For i = 1 To UBound(Formats)
            Formats(i) = "@"
        Next

        ' GetNStrmArray lists all streams of all nodes in column-first order, matching the six
        ' headers.
        G_Exc.Arr = GetNStrmArray(L_Grid)

        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, {SheetTitle}, {SheetName}, {Headers}, {Formats}, {G_Exc.Arr}, 7)
    End Sub
    Private Sub cmdExcel2_Click(sender As Object, e As EventArgs) Handles cmdExcel2.Click
        Dim SheetTitle As String
        Dim SheetName As String
        Dim i As Integer
        Dim Headers(6) As String
        Dim Formats() As String

        SheetTitle = lblHNode2.Text
        SheetName = Msg(50, 0)

        ' Headers and Formats get indexes 0 to 5, with 1 to 5 taken from Grid2's columns.
        ' Formats(2), the F column, gets no text format.
        ReDim Headers(Grid2.Columns.Count)
        ReDim Formats(Grid2.Columns.Count)
        For i = 1 To UBound(Formats)
            Headers(i) = Grid2.Columns(i - 1).HeaderText
            Formats(i) = "@"
        Next
        Formats(2) = ""

        ' Transposes L_Grid2 into 5 rows, one per grid column.
        G_Exc.Arr = GetCompArray(UBound(Formats), L_Grid2)

        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, {SheetTitle}, {SheetName}, {Headers}, {Formats}, {G_Exc.Arr}, 7)
    End Sub
    Private Sub cmdFind_Click(sender As Object, e As EventArgs) Handles cmdFind.Click
        If L_RowIdx < 0 Then
            ErrBeep()
            Exit Sub
        End If

        Dim StrID As String

        ' FindItem lets the user pick another node, starting from the current one. An empty result
        ' means the choice was cancelled.
        StrID = FindItem(L_Grid(L_RowIdx, 0))
        If StrID = "" Then Exit Sub

        L_RowIdx = GetArrayIdx(0, StrID, L_Grid, 0)
        If L_RowIdx < 0 Then
            Exit Sub
        Else
            ' Scrolls only when the found row lies outside the displayed range. FillGrid then
            ' selects that row through L_RowIdx.
            With Grid
                If Not L_RowIdx < 0 Then
                    If Not .Rows(L_RowIdx).Cells(L_ColIdx).Visible Then .FirstDisplayedScrollingRowIndex = L_RowIdx
                    If L_RowIdx < .FirstDisplayedScrollingRowIndex Then
                        .FirstDisplayedScrollingRowIndex = L_RowIdx
                    ElseIf Not L_RowIdx < .FirstDisplayedScrollingRowIndex + .DisplayedRowCount(True) Then
                        .FirstDisplayedScrollingRowIndex = L_RowIdx
                    End If
                End If
            End With
        End If

        FillGrid()
        RefillGrid2()
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        Call ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
    Public Sub DescForm()
        '   Beschreibung der Controls auf der Form
        L_Title = Msg(252, -1)

        Text = GetTaskCapt(False, True) + " [" + L_Title + "]"
        Text = GetTaskCapt(True, True)

        lblTitle.Text = Msg(252, -1)
        lblHNode.Text = Msg(102, -1)
        lblHNode2.Text = Msg(251, -1) + "  "

        ' Strips the ampersand that marks access keys, since these labels show plain text.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")

        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdFind.ToolTipText = "Find item"
        cmdHelp.ToolTipText = Msg(962, -1)
        cmdAdd.Text = ""
        cmdDelete.Text = ""

        SetTooltips()

        SetHelpID(Me, 23)
    End Sub
    Public Sub SetTooltips()
        SetTooltipText(cmdExcel, Msg(1464, -1), True)
        SetTooltipText(cmdAdd, Msg(418, -1), True)
        SetTooltipText(cmdDelete, Msg(419, -1), True)
    End Sub
    Private Sub CompArray()
        '   Erzeugt Datenfeld fuer Anzeige der Teilelemente
        HNodes_CurrArray(L_Grid)
        SortAndOrderArray(0, L_Grid, 0)
    End Sub
    Private Sub CompArray2(ByVal CompPos As Integer)
        '   Erzeugt Datenfeld fuer Anzeige der Ströme des Heiznoten
        Dim i As Integer

        ' Resets L_Grid2 to one blank row of five columns before NStrms_CurrArray fills it for the
        ' node at CompPos.
        ReDim L_Grid2(0, 4)

        i = GetHNodePos(L_Grid(CompPos, 0))
        NStrms_CurrArray(BDT.HNode.Node(i), L_Grid2)
        SortAndOrderArray(0, L_Grid2, 0)
    End Sub
    Public Sub FillGrid()
        CompArray()

        CreateColumns()

        FillRows()

        If Grid.Rows.Count = 0 Then Exit Sub

        Dim RIdx As Integer

        RIdx = 0
        ' Selects row L_RowIdx, falling back to the first row when it is 0 or negative.
        If L_RowIdx > 0 Then RIdx = L_RowIdx
        Grid.Rows(RIdx).Cells(0).Selected = True
        Grid.CurrentCell = Grid.Rows(RIdx).Cells(0)
    End Sub
    Public Sub FillGrid2(ByVal CompPos As Integer, ByVal HNodeID As String)
        CompArray2(CompPos)

        CreateColumns2()

        FillRows2()

        If Grid2.Rows.Count = 0 Then Exit Sub

        Grid2.Rows(0).Cells(0).Selected = True
        Grid2.CurrentCell = Grid2.Rows(0).Cells(0)

        lblHNode2.Text = Msg(251, -1)
        ' The quoted node ID in this label also becomes the sheet title in cmdExcel2.
        lblHNode2.Text = Msg(251, -1) + " """ + HNodeID + """"
    End Sub
    Public Sub RefillGrid2()
        ' Needs a valid row L_RowIdx in L_Grid. Column widths are set again because CreateColumns2
        ' recreated the columns.
        FillGrid2(L_RowIdx, L_Grid(L_RowIdx, 0))
        ResizeDBGridCols2()
    End Sub
    Public Sub ResizeDBGridCols()
        With Grid
            If .Columns.Count = 0 Then Exit Sub

            Dim GridWidth As Integer

            ' Keeps 17 pixels free beside the single column.
            GridWidth = .Width - 17
            .RowHeadersVisible = False
            .Columns(0).Width = 1 * GridWidth
        End With
    End Sub
    Public Sub ResizeDBGridCols2()
        With Grid2
            If .Columns.Count = 0 Then Exit Sub

            Dim GridWidth As Integer

            GridWidth = .Width - 17

            .RowHeadersVisible = False
            For i As Integer = 0 To .Columns.Count - 1
                ' Splits the width equally: a grid 517 pixels wide gives 500 / 5 = 100 pixels per
                ' column.
                .Columns(i).Width = GridWidth / .Columns.Count
            Next
        End With
        lblHNode2.Left = Grid2.Left

        If Grid2.Rows.Count = 0 Then Exit Sub

        ' The height follows the larger row count of the two grids, so Grid2 grows with whichever
        ' list is longer.
        Grid2.Height = GetGridHeight(Grid2, GetMaxInt(Grid.Rows.Count, Grid2.Rows.Count))
    End Sub
    Public Sub CreateColumns()
        With Grid
            .Rows.Clear()
            .Columns.Clear()

            .Columns.Add(GetTextColumn("ID", Msg(781, -1), "Node ID"))

            .Columns(0).ReadOnly = True

            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub
    Public Sub CreateColumns2()
        With Grid2
            .CurrentCell = Nothing
            .Columns.Clear()
            .Rows.Clear()

            .Columns.Add(GetTextColumn("ID", Msg(132, -1), ""))
            ' Columns 1 to 4 are buttons whose values change only through the cell click handler,
            ' so all five columns are read-only.
            .Columns.Add(GetButtonColumn("F", Msg(133, -1), ""))
            .Columns.Add(GetButtonColumn("T", Msg(134, -1), ""))
            .Columns.Add(GetButtonColumn("P", Msg(135, -1), ""))
            .Columns.Add(GetButtonColumn("X", Msg(136, -1), ""))

            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(2).ReadOnly = True
            .Columns(3).ReadOnly = True
            .Columns(4).ReadOnly = True

            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub
    Public Sub FillRows()
        ' The Delete and Excel buttons stay hidden unless rows are added. A blank first ID stands
        ' for an empty list.
        cmdDelete.Visible = False
        cmdExcel.Visible = False

        If Not IsArrayOK(L_Grid) Then Exit Sub

        Grid.Rows.Clear()
        If (L_Grid(0, 0) & "").Trim = "" Then Exit Sub

        Dim IHNode As Integer
        Dim IVar As Integer

        For IHNode = 0 To L_Grid.GetUpperBound(0)
            IVar = Grid.Rows.Add()
            With Grid.Rows(IVar)
                .Cells(0).Value = L_Grid(IHNode, 0)
            End With
        Next

        Grid.ScrollBars = ScrollBars.Vertical

        cmdDelete.Visible = Grid.Rows.Count > 0
        cmdExcel.Visible = Grid.Rows.Count > 0
    End Sub
    Public Sub FillRows2()
        cmdExcel2.Visible = False

        If Not IsArrayOK(L_Grid2) Then Exit Sub

        Grid2.Rows.Clear()
        If (L_Grid2(0, 0) & "").Trim = "" Then Exit Sub

        Dim IHNode As Integer
        Dim IVar As Integer
        Dim j As Integer

        For IHNode = 0 To L_Grid2.GetUpperBound(0)
            IVar = Grid2.Rows.Add()
            With Grid2.Rows(IVar)
                j = 0
                Do
                    .Cells(j).Value = L_Grid2(IHNode, j)
                    ' Each tooltip comes from the description five columns further on. Column 0
                    ' takes the form's colour to set the ID apart from the selectable cells.
                    .Cells(j).ToolTipText = L_Grid2(IHNode, j + 5)
                    .Cells(j).Style.BackColor = Color.White
                    .Cells(0).Style.BackColor = Me.BackColor
                    j = j + 1
                Loop Until j > 4
            End With
        Next

        cmdExcel2.Visible = Grid2.Rows.Count > 0

        Grid2.ScrollBars = ScrollBars.Vertical
    End Sub
    Public Function GetCompArray(ByVal intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
        '   Erzeugt Datenarray fuer Anzeige oder Ueberschreibung
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' The result is column-first: row j of the result holds column j of Arr2D. With
        ' intColCount below 1, an unfilled single-row array is returned; otherwise only columns 0
        ' to 4 are copied.
        Dim Arr(0, UBound(Arr2D)) As String

        If intColCount < 1 Then Return Arr

        ReDim Arr(intColCount - 1, UBound(Arr2D))

        '   Kopieren des Feldes
        For i = 0 To UBound(Arr2D)
            k = i
            For j = 0 To 4
                Arr(j, i) = Arr2D(k, j)
            Next
        Next

        Return Arr
    End Function
    Public Function GetNStrmArray(ByVal Node2D(,) As String) As String(,)
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim IVar As Integer
        Dim strVarID As String

        Dim Strm2D(,) As String = {}
        Dim Node1D(,) As String = {}

        ' Builds a six-row, column-first table of node ID, stream ID and the four item IDs. Index
        ' 0 is never written, and one index is left blank whenever the node changes. For example,
        ' node A with two streams fills 1 and 2, and node B's first stream lands at 4.
        ReDim Node1D(5, 0)
        n = 0
        For i = 0 To UBound(Node2D)
            '   sort all streams of a component
            If Trim(Node2D(0, 0)) = "" Then Exit For
            strVarID = Node2D(i, 0)
            IVar = GetHNodePos(strVarID)
            NStrms_CurrArray(BDT.HNode.Node(IVar), Strm2D)
            SortAndOrderArray(0, Strm2D, 0)

            For j = 0 To UBound(Strm2D)
                ' Blank stream rows, such as a node without streams, add nothing.
                If Trim(Strm2D(j, 0)) = "" Then Continue For

                n = n + 1
                If Not Node1D(0, n - 1) & "" = "" Then
                    If Not Node1D(0, n - 1) = strVarID Then
                        n = n + 1
                    End If
                End If
                ReDim Preserve Node1D(UBound(Node1D), n)

                Node1D(0, n) = strVarID
                Node1D(1, n) = Strm2D(j, 0)         '   Stream ID
                Node1D(2, n) = Strm2D(j, 1)
                Node1D(3, n) = Strm2D(j, 2)
                Node1D(4, n) = Strm2D(j, 3)
                Node1D(5, n) = Strm2D(j, 4)
            Next
        Next

        Return Node1D
    End Function
    Public Function FindItem(ByVal strVarID As String) As String
        '   test if topology contains variables

        Dim Res As DialogResult
        Dim StrID As String = ""

        ' SEL is saved before the selector and restored after it, so the shared selection state is
        ' unchanged after the call; only SelID is read on OK.
        SEL_Old = CloneObj(SEL)
        SEL.DstTP = "HN"
        SEL.SelID = strVarID
        Dim frmS As New frmSelec
        Res = frmS.ShowDialog()

        If Res = System.Windows.Forms.DialogResult.OK Then
            StrID = SEL.SelID
        End If

        SEL = CloneObj(SEL_Old)

        Return StrID
    End Function
    Public Sub AcceptComposition(ByVal strCType As String, ByVal CompPos As Integer, ByRef Comp2(,) As String)
        '   Mit Plausibilitaet geprueft > ist OK

        ReDim Preserve Comp2(UBound(Comp2), 2)

        If strCType = "" Then Exit Sub
        If strCType = "0" Then Exit Sub

        If Comp2(0, 0) = "" Then Exit Sub

        Dim i As Integer
        Dim NEC As Integer = 0
        Dim VarID As String
        Dim VarEQ As String

        For i = 0 To UBound(Comp2)
            ' The first pass counts rows that have an equation to set NEC, negated for type "-1",
            ' before UpdateArrays. The second pass packs them from slot 1 and blanks the rest;
            ' equations in rows 0 and 2 only fill slots 1 and 2.
            If Not Trim(Comp2(i, 2)) = "" Then NEC = NEC + 1
        Next

        BDT.C.NEC(CompPos) = NEC
        If strCType = "-1" Then BDT.C.NEC(CompPos) = -BDT.C.NEC(CompPos)

        UpdateArrays()

        NEC = 0
        For i = 0 To UBound(Comp2)
            VarEQ = Trim(Comp2(i, 2))
            If VarEQ = "" Then Continue For

            ' Each equation is wrapped as [V<...>] before ConvertReferences.
            VarEQ = "[V<" & VarEQ & ">]"
            NEC = NEC + 1
            VarID = Trim(Comp2(i, 0))
            VarEQ = ConvertReferences(VarEQ, True)

            BDT.C.EC(CompPos, NEC) = VarID
            BDT.C.ECX(CompPos, NEC) = VarEQ
        Next

        For i = NEC + 1 To UBound(BDT.C.EC, 2)
            BDT.C.EC(CompPos, i) = ""
            BDT.C.ECX(CompPos, i) = ""
        Next
    End Sub
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Escape and F1 are routed to the Cancel and Help buttons, then still passed on to the
        ' base handler.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
End Namespace
