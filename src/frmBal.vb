' Shows a read-only balance table for either a node (PAR.TabIdx = 2) or an exchanger (PAR.TabIdx =
' 3) in three stacked grids, grdIn, grdOut and grdSum, each filled from the matching form-level
' string array In2d, Out2D or Sum2D. Loading reads the sources and picks the balance mode in
' BAL.CompBal and the raw or reconciled view in BAL.Solved. It then builds columns through SetGrid
' and checks a data option, whose handler computes the arrays (node and environment routines, or
' ExchBal) and fills the rows. Resize sizes the grids from the array row counts, and HScroll1
' hides leading value columns through SynchronGrids. The shared IgnoreClick flag mutes option and
' scroll handlers while code changes controls itself, and L_Activated keeps Resize, Scroll and the
' SetGrid call in the show routines idle until Load has finished.
Namespace Torlafen.Net
Partial Public Class frmBal

    ''' <summary>
    ''' Set True only near the end of Load. Until then Resize and HScroll1_Scroll return at once,
    ''' and ShowRawData/ShowRecData skip SetGrid because Load has already built the columns.
    ''' </summary>
    Dim L_Activated As Boolean
    ''' <summary>
    ''' Balance tables as (row, column) arrays: FillRows turns dimension 0 into grid rows and
    ''' dimension 1 into cells, with column 0 holding the row label. They are replaced with ReDim or
    ''' by the balance routines on every recompute, so no values survive from an earlier mode.
    ''' </summary>
    Dim In2d(,) As String
    Dim Out2D(,) As String
    Dim Sum2D(,) As String
    ''' <summary>
    ''' Control arrays that map an index to the designer radio buttons, so the shared CheckedChanged
    ''' routines and BAL.CompBal can address a button by number.
    ''' </summary>
    Dim optData() As RadioButton
    Dim optBalance() As RadioButton


#Region "  Private Methods  "

    Private Sub frmBal_Load(sender As Object, e As System.EventArgs) _
        Handles Me.Load
        ' Load order matters: sources are read before BDT is consulted, captions are set before
        ' the option buttons are checked, and columns exist before any rows are filled.
        CursorWait2Current()
        FrmChanged = False
        FrmCanceled = True
        L_Activated = False
        GridEdit = False

        ' ReDim with upper bound 1 gives two slots, 0 and 1; optBalance below gets three, 0 to 2,
        ' matching the values BAL.CompBal can take.
        ReDim optData(1)
        optData(0) = optData0
        optData(1) = optData1

        ReDim optBalance(2)
        optBalance(0) = optBalance0
        optBalance(1) = optBalance1
        optBalance(2) = optBalance2

        ReadSources("", "")
        ' A reconciled balance needs a solved BDT, so the remembered choice is dropped and the raw
        ' option is checked further down.
        If Not BDT.Solved Then BAL.Solved = False
        ' Modes 1 and 2 only exist in the node view and only when BDT.C.n exceeds 1; in every
        ' other case the mode falls back to 0.
        If (BDT.C.n = 1) Or (PAR.TabIdx <> 2) Then BAL.CompBal = 0

        optData(1).Enabled = BDT.Solved
        optBalance(1).Enabled = (BDT.C.n > 1) And (PAR.TabIdx = 2)
        optBalance(2).Enabled = (BDT.C.n > 1) And (PAR.TabIdx = 2)
        Dim i As Integer
        ' Mode 2 also needs every BDT.C.DtbID entry to be non-empty; the first empty one disables
        ' it and ends the search.
        If optBalance(2).Enabled Then
            For i = 1 To BDT.C.n
                If BDT.C.DtbID(i) = "" Then
                    optBalance(2).Enabled = False
                    Exit For
                End If
            Next
        End If

        SetFontObj(Me, CFG.Charset, CFG.FName, 0)
        DescForm()

        ' IgnoreClick stops optBalance_CheckedChanged from computing a balance while the saved
        ' mode is restored. If the saved button is disabled (for example CompBal 2 with an empty
        ' DtbID), button 0 is checked and the mode is reset to 0.
        IgnoreClick = True
        If optBalance(BAL.CompBal).Enabled Then
            optBalance(BAL.CompBal).Checked = True
        Else
            optBalance(0).Checked = True
            BAL.CompBal = 0
        End If
        IgnoreClick = False

        ' Columns must exist before a data option is checked, because the option handler fills
        ' rows through FillRows and skips SetGrid while L_Activated is still False.
        SetGrid()
        ' Any error raised while the option handlers compute and fill the balance is passed over
        ' here, so the dialog still opens.
        On Error Resume Next
        If Not BAL.Solved Then
            optData(0).Checked = True
        Else
            optData(1).Checked = True
        End If
        On Error GoTo 0

        ' The value labels start 10 pixels to the right of the widest of the three caption labels,
        ' so all three line up in one column.
        lblName1.Left = lblName.Left + GetMaxInt(lblName.Width, lblDesc.Width, lblType.Width) + 10
        lblDesc1.Left = lblName1.Left
        lblType1.Left = lblName1.Left

        ' The node view has no stream captions or summary title, so those labels are hidden. The
        ' exchanger view places each stream ID 50 pixels to the right of its caption.
        If PAR.TabIdx = 2 Then
            lblHotStrm.Visible = False
            lblHotStrm1.Visible = False
            lblColdStrm.Visible = False
            lblColdStrm1.Visible = False
            lblSum.Visible = False
            lblSum.Visible = False
        ElseIf PAR.TabIdx = 3 Then
            lblHotStrm1.Left = lblHotStrm.Left + lblHotStrm.Width + 50
            lblColdStrm1.Left = lblColdStrm.Left + lblColdStrm.Width + 50
        End If

        ' The heat-capacity, HTC, LMTD and minimum-TD labels belong only to the exchanger view;
        ' ExchBal writes their text.
        lblHotCp.Visible = (PAR.TabIdx = 3)
        lblColdCp.Visible = (PAR.TabIdx = 3)
        lblHTC.Visible = (PAR.TabIdx = 3)
        lblLMTD.Visible = (PAR.TabIdx = 3)
        lblMinTD.Visible = (PAR.TabIdx = 3)

        ' L_Activated is set before the explicit Resize call, because Resize returns at once while
        ' the flag is False.
        L_Activated = True
        frmBal_Resize(Nothing, Nothing)
        Me.CenterToParent()
        ' Clearing the current-cell highlight in grdOut and grdSum and selecting row 0, column 1
        ' of grdIn leaves exactly one visible selection across the three grids.
        With grdOut
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
        With grdSum
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
        With grdIn
            .Rows(0).Cells(1).Selected = True
            .CurrentCell = .Rows(0).Cells(1)
            .Focus()
        End With
        CursorDefault2Current()
    End Sub

    Private Sub frmBal_Resize(sender As Object, e As System.EventArgs) _
        Handles Me.Resize
        ' Layout is skipped before Load has finished and while the form is minimized, when its
        ' size is meaningless.
        If Not L_Activated Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        Dim i, availWidth, availHeight As Integer
        ' The form is held to at least 800 by 475 pixels, or 520 high in the exchanger view for
        ' its extra result labels. Growing the form here raises Resize again, and that nested call
        ' finds the minimum already met.
        Dim minFormWidth As Integer = 800 'ToolStrip1.Width
        Dim minFormHeight As Integer = 475
        If PAR.TabIdx = 3 Then minFormHeight = 520
        If Me.Width < minFormWidth Then Me.Width = minFormWidth
        If Me.Height < minFormHeight Then Me.Height = minFormHeight
        availHeight = Me.Height - 4
        ' The usable width excludes ToolStrip1, which takes space beside the grids.
        availWidth = Me.Width - ToolStrip1.Width - 3

        Dim LeftMargin As Integer = 8
        Dim RightMargin As Integer = 17
        Dim shift As Integer = 8
        grdIn.Left = LeftMargin
        grdOut.Left = grdIn.Left
        grdSum.Left = grdIn.Left
        grdIn.Width = availWidth - 2 * LeftMargin
        grdOut.Width = grdIn.Width
        grdSum.Width = grdIn.Width

        'Column_0_Width
        Dim col0Width As Integer
        ' Column 0 gets an equal share of the grid width, divided by the column count each mode
        ' builds: 8 for mode 0, BDT.C.n + 2 for mode 1, ELM.n + 2 for mode 2. Example: grdIn.Width
        ' 900 in mode 0 gives (900 - 17 - 2) / 8 = 110.125, stored as 110.
        Select Case BAL.CompBal
            Case 0 : col0Width = 1 / 8 * (grdIn.Width - RightMargin - 2)
            Case 1 : col0Width = 1 / (BDT.C.n + 2) * (grdIn.Width - RightMargin - 2)
            Case 2 : col0Width = 1 / (ELM.n + 2) * (grdIn.Width - RightMargin - 2)
        End Select
        ' The width never drops below 63 pixels. For example, mode 1 with BDT.C.n = 20 and width
        ' 900 gives 881 / 22 ≈ 40, which is raised to 63; the columns then overflow and HScroll1
        ' is shown.
        If col0Width < 63 Then col0Width = 63
        grdIn.Columns(0).Width = col0Width

        ' Every column in all three grids uses column 0's width, so matching columns line up
        ' vertically across grdIn, grdOut and grdSum.
        For i = 1 To grdIn.Columns.Count - 1
            grdIn.Columns(i).Width = grdIn.Columns(0).Width
        Next
        grdOut.Columns(0).Width = grdIn.Columns(0).Width
        For i = 1 To grdOut.Columns.Count - 1
            grdOut.Columns(i).Width = grdIn.Columns(0).Width
        Next
        grdSum.Columns(0).Width = grdIn.Columns(0).Width
        For i = 1 To grdSum.Columns.Count - 1
            grdSum.Columns(i).Width = grdSum.Columns(0).Width
        Next

        grdSum.Height = GetGridHeight(grdSum, 2)
        If PAR.TabIdx = 2 Then
            ' Row counts come from the first dimension of each array. A table whose first label
            ' cell is blank is counted one row shorter.
            Dim NrIn As Integer = UBound(In2d) + 1
            Dim NrOut As Integer = UBound(Out2D) + 1
            Dim NrSum As Integer = UBound(Sum2D) + 1
            Dim nr, nri, nro As Integer
            If In2d(0, 0) = "" Then NrIn -= 1
            If Out2D(0, 0) = "" Then NrOut -= 1
            grdIn.Top = fraBalance.Top + fraBalance.Height + 9
            grdSum.Height = GetGridHeight(grdSum, NrSum)
            ' Counts how many grid rows fit in the height left below grdIn's top after one header
            ' row and grdSum are taken away.
            nr = GetGridRows(grdIn, availHeight - grdIn.Top - grdIn.Rows(0).Height - grdSum.Height)
            ' Four more rows are held back from the space that grdIn and grdOut share.
            nr -= 1
            nr -= 1
            nr -= 1
            nr -= 1
            ' When both tables fit, each grid is sized exactly to its own rows. Otherwise the rows
            ' are shared out below.
            If nr >= NrIn + NrOut Then
                grdIn.Height = GetGridHeight(grdIn, NrIn)
                grdOut.Height = GetGridHeight(grdOut, NrOut)
            Else
                ' If one table has no rows, the other takes the whole allowance and the empty one
                ' keeps only its header height.
                If NrIn = 0 Then
                    grdIn.Height = GetGridHeight(grdIn, 0)
                    grdOut.Height = GetGridHeight(grdOut, nr)
                ElseIf NrOut = 0 Then
                    grdIn.Height = GetGridHeight(grdIn, nr)
                    grdOut.Height = GetGridHeight(grdOut, 0)
                Else
                    ' The rows are split in proportion to the table sizes, with at least one row
                    ' each. Example: nr 10, NrIn 6, NrOut 9 gives nri = CInt(10 * 6 / 15) = 4 and
                    ' nro = 6.
                    nri = CInt(nr * NrIn / (NrIn + NrOut))
                    If nri < 1 Then nri = 1
                    nro = nr - nri
                    If nro < 1 Then nro = 1
                    Dim dif_nri As Integer = UBound(In2d) + 1 - nri
                    Dim dif_nro As Integer = UBound(Out2D) + 1 - nro
                    ' If one grid was given more rows than its array holds while the other is
                    ' short, the surplus moves across, capped at the receiving array's size.
                    ' Example: nri 4 and nro 3 with arrays of 6 and 2 rows give dif_nro = -1, so
                    ' nro becomes 2 and nri becomes Min(5, 6) = 5.
                    If (dif_nro < 0) And (dif_nri > 0) Then
                        nro += dif_nro
                        nri = GetMin(nri - dif_nro, UBound(In2d) + 1)
                    ElseIf (dif_nro > 0) And (dif_nri < 0) Then
                        nri += dif_nri
                        nro = GetMin(nro - dif_nri, UBound(Out2D) + 1)
                    ElseIf (dif_nro > 0) And (dif_nri > 0) Then
                    End If
                    grdIn.Height = GetGridHeight(grdIn, nri)
                    grdOut.Height = GetGridHeight(grdOut, nro)
                End If
            End If
            ' The grids are stacked with 12-pixel gaps in the order In, Out, Sum.
            grdOut.Top = grdIn.Top + grdIn.Height + 12
            grdSum.Top = grdOut.Top + grdOut.Height + 12
        ElseIf PAR.TabIdx = 3 Then
            ' The exchanger tables always have 3, 3 and 2 rows, matching the ReDim sizes in
            ' ExchBal, so the heights are fixed.
            grdIn.Height = GetGridHeight(grdIn, 3)
            grdOut.Height = GetGridHeight(grdOut, 3)
            grdSum.Height = GetGridHeight(grdSum, 2)
            ' The result labels share one left edge, 20 pixels to the right of the wider of the
            ' two stream ID labels.
            lblHotCp.Left = GetMaxInt(lblHotStrm1.Left + lblHotStrm1.Width, lblColdStrm1.Left + lblColdStrm1.Width) + 20
            lblColdCp.Left = lblHotCp.Left
            lblHTC.Left = lblHotCp.Left
            lblLMTD.Left = lblHotCp.Left
            lblMinTD.Left = lblHotCp.Left
            lblHotStrm1.Top = lblHotStrm.Top
            lblHotCp.Top = lblHotStrm.Top
            ' Vertical stack for the exchanger view: grdIn, then the cold-stream caption, grdOut,
            ' lblSum and grdSum, then room for HScroll1 before the three result labels.
            grdIn.Top = fraBalance.Top + fraBalance.Height + 8
            lblColdStrm.Top = grdIn.Top + grdIn.Height + shift
            lblColdStrm1.Top = lblColdStrm.Top
            lblColdCp.Top = lblColdStrm.Top
            grdOut.Top = lblColdStrm.Top + lblColdStrm.Height
            lblSum.Top = grdOut.Top + grdOut.Height + lblSum.Height
            grdSum.Top = lblSum.Top + lblSum.Height
            lblHTC.Top = grdSum.Top + grdSum.Height + HScroll1.Height + shift
            lblLMTD.Top = lblHTC.Top + lblHTC.Height
            lblMinTD.Top = lblLMTD.Top + lblLMTD.Height
        End If
        ' HScroll1 sits under grdSum and starts after column 0, so the label column stays fixed
        ' while the value columns scroll.
        HScroll1.Top = grdSum.Top + grdSum.Height
        HScroll1.Left = grdSum.Left + grdSum.Columns(0).Width
        HScroll1.Width = grdSum.Width - HScroll1.Left + LeftMargin
        Dim SumColumnsWidth As Integer
        For i = 1 To grdSum.Columns.Count - 1
            SumColumnsWidth += grdSum.Columns(i).Width
        Next
        ' fraBalance takes a quarter of the grid width and fraData three sixteenths. They are
        ' right-aligned 17 pixels inside the scrollbar's end, with fraData directly to the left of
        ' fraBalance.
        fraBalance.Width = (grdIn.Width) / 4
        fraData.Width = (3 * grdIn.Width) / 16
        fraBalance.Left = HScroll1.Left + HScroll1.Width - fraBalance.Width - 17
        fraData.Left = fraBalance.Left - fraData.Width
        ' The scrollbar appears only when the value columns together are wider than it. Example:
        ' grdIn.Width 900 gives columns of 110, HScroll1.Left 118 and Width 790, while the columns
        ' sum to 7 × 110 = 770, so the bar stays hidden.
        HScroll1.Visible = (HScroll1.Width < SumColumnsWidth)
    End Sub

    Private Sub frmBal_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing is ignored while IgnoreClick is set. Otherwise the sources opened by ReadSources
        ' in Load are closed.
        If IgnoreClick Then Exit Sub
        GridEditOld = GridEdit
        CloseSources()
        FrmCanceled = True
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdExcel_Click(sender As Object, e As System.EventArgs) Handles cmdExcel.Click
        Dim VarID As String
        Dim sheetname As String
        ' The sheet title is built from the node ID, its description when there is one, the chosen
        ' data option and the balance mode. The exchanger view uses only the exchanger ID, and any
        ' other tab only beeps.
        If PAR.TabIdx = 2 Then
            VarID = Msg(437, -1) + " " + BDT.Node.ID(PAR.VarIdx)
            If BDT.Node.Desc(PAR.VarIdx) <> "" Then
                VarID += " (" + BDT.Node.Desc(PAR.VarIdx) + ")"
            End If
            If optData(0).Checked Then
                VarID += " - " + PrunedText(optData(0).Text, "&")
            Else
                VarID += " - " + PrunedText(optData(1).Text, "&")
            End If
            VarID += "  (" + optBalance(BAL.CompBal).Text + ")"
            sheetname = Msg(50, 0)
        ElseIf PAR.TabIdx = 3 Then
            VarID = Msg(436, -1) + " " + BDT.Exch.ID(PAR.VarIdx)
            sheetname = Msg(542, 0)
        Else
            ErrBeep()
            Exit Sub
        End If
        ' Both arrays have Columns.Count + 1 slots. Slot 0 is unused, and slot n holds the header
        ' of grid column n - 1.
        Dim headers(grdIn.Columns.Count) As String
        Dim exceltypes(UBound(headers)) As String
        Dim ncol As Integer
        For ncol = 1 To UBound(exceltypes)
            headers(ncol) = grdIn.Columns(ncol - 1).HeaderText
        Next
        headers(1) = Msg(132, -1)
        ' "@" is the Excel text format, applied only to the first exported column so its labels
        ' are not read as numbers.
        exceltypes(1) = "@"
        ' The flattened table is kept in G_Exc.Arr and passed on as the single sheet's data.
        G_Exc.Arr = GetBalanceArray()
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Me, New String() {VarID}, New String() {sheetname}, New String()() {headers}, New String()() {exceltypes}, New String()(,) {G_Exc.Arr}, 7)
    End Sub

    Private Sub cmdImports_Click(sender As Object, e As System.EventArgs) Handles cmdImports.Click
        ' PAR is retargeted for the import dialog (VarTP "S", same VarIdx) and assigned back from
        ' PAR_Old once the dialog closes. Only the node and exchanger tabs are accepted.
        PAR_Old = PAR
        Select Case PAR_Old.TabIdx
            Case 2 : PAR.TabIdx = 2
            Case 3 : PAR.TabIdx = 3
            Case Else : ErrBeep() : Exit Sub
        End Select
        PAR.VarTP = "S"
        PAR.VarIdx = PAR.VarIdx
        Dim form As New frmImp()
        Dim frmresult As DialogResult = form.ShowDialog()
        form.Dispose()
        PAR = PAR_Old
        ' The import buttons are enabled only while the raw view is shown (ShowRecData disables
        ' them), so an accepted import reloads the raw balance.
        If frmresult = Windows.Forms.DialogResult.OK Then
            ShowRawData()
        End If
    End Sub

    Private Sub cmdExports_Click(sender As Object, e As System.EventArgs) Handles cmdExports.Click
        ' Follows the same PAR save-and-restore pattern as cmdImports_Click, but opens the export
        ' dialog instead.
        PAR_Old = PAR
        Select Case PAR_Old.TabIdx
            Case 2 : PAR.TabIdx = 2
            Case 3 : PAR.TabIdx = 3
            Case Else : ErrBeep() : Exit Sub
        End Select
        PAR.VarTP = "S"
        PAR.VarIdx = PAR.VarIdx
        Dim form As New frmExp()
        Dim frmresult As DialogResult = form.ShowDialog()
        form.Dispose()
        PAR = PAR_Old
        If frmresult = Windows.Forms.DialogResult.OK Then
            ShowRawData()
        End If
    End Sub


    Private Sub cmdHelp_Click(sender As Object, e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub


    Private Sub HScroll1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScroll1.Scroll
        If Not L_Activated Then Exit Sub
        ' SynchronGrids sets HScroll1.Value itself under IgnoreClick; this guard keeps those
        ' changes from re-entering it.
        If IgnoreClick Then Exit Sub
        SynchronGrids()
    End Sub

    Private Sub optData0_CheckedChanged(sender As Object, e As System.EventArgs) Handles optData0.CheckedChanged
        optData_CheckedChanged(0)
    End Sub

    Private Sub optData1_CheckedChanged(sender As Object, e As System.EventArgs) Handles optData1.CheckedChanged
        optData_CheckedChanged(1)
    End Sub

    Private Sub optBalance0_CheckedChanged(sender As Object, e As System.EventArgs) Handles optBalance0.CheckedChanged
        optBalance_CheckedChanged(0)
    End Sub

    Private Sub optBalance1_CheckedChanged(sender As Object, e As System.EventArgs) Handles optBalance1.CheckedChanged
        optBalance_CheckedChanged(1)
    End Sub

    Private Sub optBalance2_CheckedChanged(sender As Object, e As System.EventArgs) Handles optBalance2.CheckedChanged
        optBalance_CheckedChanged(2)
    End Sub

    ''' <summary>
    ''' Giving the grid focus raises its GotFocus handler, which clears the selection in the other
    ''' two grids.
    ''' </summary>
    Private Sub grdIn_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdIn.CellContentClick
        grdIn.Focus()
    End Sub

    Private Sub grdOut_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdOut.CellContentClick
        grdOut.Focus()
    End Sub

    Private Sub grdSum_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSum.CellContentClick
        grdSum.Focus()
    End Sub

    ''' <summary>
    ''' Removes the current-cell highlight from the other two grids, so only the focused grid shows
    ''' a selection.
    ''' </summary>
    Private Sub grdIn_GotFocus(sender As System.Object, e As System.EventArgs) Handles grdIn.GotFocus
        With grdOut
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
        With grdSum
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
    End Sub

    Private Sub grdOut_GotFocus(sender As System.Object, e As System.EventArgs) Handles grdOut.GotFocus
        With grdIn
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
        With grdSum
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
    End Sub

    Private Sub grdSum_GotFocus(sender As System.Object, e As System.EventArgs) Handles grdSum.GotFocus
        With grdIn
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
        With grdOut
            If Not IsNothing(.CurrentCell) Then
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End If
        End With
    End Sub

#End Region 'Form Methods

#Region "  Private Sub  "

    ''' <summary>
    ''' Makes every column read-only and right-aligns every header except column 0. Column 0 takes
    ''' the form's background so it reads as a caption column. Header visual styles must be off for
    ''' the gray header BackColor to take effect.
    ''' </summary>
    Sub GridProp(ByVal Grd As DataGridView)
        Dim Ncol As Integer
        With Grd
            For Ncol = 0 To Grd.Columns.Count - 1
                .Columns(Ncol).ReadOnly = True
                .Columns(Ncol).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            Next
            .Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(255, 224, 224, 224)
            .Columns(0).DefaultCellStyle.BackColor = Me.BackColor
            .EnableHeadersVisualStyles = False

        End With
    End Sub

    ''' <summary>
    ''' Builds the eight columns used by mode 0 and by ExchBal, whose arrays write indices 1 to 7 in
    ''' this order of unit keys: MF, HF, T, P, X, SE (under VarTP.H) and CP. Existing rows and
    ''' columns are removed first, so FillRows starts from an empty grid.
    ''' </summary>
    Sub CreateColumns(ByVal Grd As DataGridView)
        With Grd
            If .Rows.Count > 0 Then .Rows.Clear()
            If .Columns.Count > 0 Then .Columns.Clear()

            .Columns.Add(GetTextColumn("S", "", ""))
            .Columns.Add(GetTextColumn((VarTP.MF), VarTP.MF & GetTaskUnit("MF", True), ""))
            .Columns.Add(GetTextColumn(VarTP.HF, VarTP.HF & GetTaskUnit("HF", True), ""))
            .Columns.Add(GetTextColumn(VarTP.T, VarTP.T & GetTaskUnit("T", True), ""))
            .Columns.Add(GetTextColumn(VarTP.P, VarTP.P & GetTaskUnit("P", True), ""))
            .Columns.Add(GetTextColumn((VarTP.X), VarTP.X & GetTaskUnit("X", True), ""))
            .Columns.Add(GetTextColumn((VarTP.H), VarTP.H & GetTaskUnit("SE", True), ""))
            .Columns.Add(GetTextColumn(VarTP.CP, VarTP.CP & GetTaskUnit("CP", True), ""))

            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' Builds a label column, an MF column, and one column per BDT.C entry, so entry i lands at
    ''' column 1 + i; DescExch relies on that offset when it sets the headers.
    ''' </summary>
    Sub CreateColumns2(ByVal Grd As DataGridView)
        With Grd
            If .Rows.Count > 0 Then .Rows.Clear()
            If .Columns.Count > 0 Then .Columns.Clear()

            .Columns.Add(GetTextColumn("", "", ""))
            .Columns.Add(GetTextColumn((VarTP.MF), VarTP.MF & GetTaskUnit("MF", True), ""))

            For col As Integer = 1 To BDT.C.n
                .Columns.Add(GetTextColumn("_" + BDT.C.ID(col), BDT.C.ID(col), ""))
            Next

            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' The same layout as CreateColumns2, with one column per ELM entry at column 1 + i.
    ''' </summary>
    Sub CreateColumns3(ByVal Grd As DataGridView)
        With Grd
            If .Rows.Count > 0 Then .Rows.Clear()
            If .Columns.Count > 0 Then .Columns.Clear()

            .Columns.Add(GetTextColumn("", "", ""))
            .Columns.Add(GetTextColumn((VarTP.MF), VarTP.MF & GetTaskUnit("MF", True), ""))

            For col As Integer = 1 To ELM.n
                .Columns.Add(GetTextColumn("_" + ELM.ID(col), ELM.ID(col), ""))
            Next

            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' Appends one grid row per array row without clearing first, so a CreateColumns routine must
    ''' have emptied the grid beforehand. The array's second dimension must not exceed the grid's
    ''' last column index. Only the vertical scrollbar is enabled; horizontal scrolling goes through
    ''' HScroll1.
    ''' </summary>
    Sub FillRows(ByVal Grd As DataGridView, ByVal Array2D As String(,))
        Dim Nrow, Ncol As Integer
        For Nrow = 0 To Array2D.GetUpperBound(0)
            Dim n As Integer = Grd.Rows.Add()
            With Grd.Rows(n)
                For Ncol = 0 To Array2D.GetUpperBound(1)
                    .Cells(Ncol).Value = Array2D(Nrow, Ncol)
                    .Cells(Ncol).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                Next
                .Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            End With
        Next
        Grd.ScrollBars = ScrollBars.Vertical
    End Sub

    ''' <summary>
    ''' Computes the two-stream exchanger balance into In2d (hot side), Out2D (cold side) and Sum2D.
    ''' InputVals selects input values or computed results. BDT is cloned first and restored at
    ''' ErrPath2, on normal completion and on any error alike, so any changes made to BDT during the
    ''' calculation do not outlast the call.
    ''' </summary>
    Sub ExchBal(ByVal ExchPos As Integer, ByVal InputVals As Boolean)
        Dim RecoverBDT As New TypeBDT
        On Error GoTo ErrPath2
        RecoverBDT = CloneObj(BDT)

        Dim EN, ci, Si, MflowBase, i1, i2, i3 As Integer
        Dim er As Boolean
        Dim In1tot, In1pres, In1wetn As Double
        Dim OutAtot, OutApres, OutAwetn As Double
        Dim InBtot, InBpres, InBwetn As Double
        Dim OutBtot, OutBpres, OutBwetn As Double
        Dim T_In, P_In, X_In, T_Out, P_Out, X_Out As Double

        Dim In1mflo, In2mflo, Out_Mflo As Double
        Dim Corr_Flow As Double
        Dim StrmMW, StrmMW2, StrmDens, StrmDens2 As Double
        Dim MolSe, MolCP, MolSe2, MolCP2 As Double
        Dim M_In, M_Out As Double
        Dim In2tot, In1rem, difNL As Double
        Dim CP_Bal1, CP_Bal2 As Double

        Dim DLMTD, minDT, HtcVal As Double
        Dim ws_LMTD, ws_minDT, ws_HTC As String
        Dim hu, MFu, DataU As String

        ' A multiplier of 1 leaves the heat flow unchanged when BalBas selects neither molecular
        ' weight nor density, or when their lookup reports an error.
        StrmMW = 1
        StrmMW2 = 1
        StrmDens = 1
        StrmDens2 = 1
        ' Both flows start at 8*10^29 and are overwritten only when their stream passes the
        ' EnS/StS test; the IsValMissing checks further down test these variables before the
        ' summary is written.
        In1mflo = 8 * 10 ^ 29
        In2mflo = 8 * 10 ^ 29
        CP_Bal1 = 0
        CP_Bal2 = 0

        ' Computed results with a non-zero BDT_Solv.nViA first call TakeVirtResults. Whatever it
        ' changes in BDT is replaced by the clone at ErrPath2.
        If Not InputVals Then
            If BDT_Solv.nViA > 0 Then TakeVirtResults(True)
        End If

        hu = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
        ' Rows 0 and 1 take the inlet (HI/CI) and outlet (HO/CO) values and row 2 their
        ' difference. Columns follow CreateColumns, and cells never written stay Nothing.
        ReDim Out2D(2, 7)
        ReDim In2d(2, 7)
        ReDim Sum2D(1, 7)

        ' Hot stream
        EN = BDT.Exch.HS(ExchPos)
        In2d(0, 0) = Msg(443, -1)
        In2d(1, 0) = Msg(444, -1)
        In2d(2, 0) = Msg(447, -1)

        ' A stream is processed only when both BDT.EnS and BDT.StS are 0 for it; otherwise its
        ' table keeps only the row labels.
        If BDT.EnS(EN) = 0 And BDT.StS(EN) = 0 Then

            MflowBase = BDT.FlowBas(EN)
            ' The flow is converted from the stream's unit to kg/s, multiplied by the correction
            ' factor (a zero factor counts as 1), and then expressed in BDT.U.Flow for display.
            ' The outlet shows the same flow because it is the same stream.
            In1mflo = GetStrmFlow(EN, InputVals)
            CalcFlowCor(EN, Corr_Flow, er, InputVals, True)
            If IsEQZero(Corr_Flow) Then Corr_Flow = 1
            MFu = GetStreamUnit("MF", MflowBase, False)
            In1mflo = GetKgPerSec(MFu, In1mflo, 0) * Corr_Flow
            DataU = BaseUnit("MF")
            Out_Mflo = RecalcMF(DataU, BDT.U.Flow, In1mflo)
            In2d(0, 1) = Round(Out_Mflo)
            In2d(1, 1) = In2d(0, 1)

            ' The three indices decide whether the T, P and X cells are filled. Each value is also
            ' converted to K, Pa and a fraction for the property calls.
            i1 = BDT.Exch.HI(ExchPos, 1)
            i2 = BDT.Exch.HI(ExchPos, 2)
            i3 = BDT.Exch.HI(ExchPos, 3)
            ParamsHE(ExchPos, "HI", InputVals, 0, In1tot, In1pres, In1wetn, 0, 0, 0)
            If i1 > 0 Then
                In2d(0, 3) = Round(In1tot)
                T_In = GetKelvin(BDT.U.Temp, In1tot, 0, 1) ' calculaciones en unidades K
            End If
            If i2 > 0 Then
                In2d(0, 4) = Round(In1pres)
                P_In = GetPascal(BDT.U.Pres, In1pres, 0, 1)
            End If
            If i3 > 0 Then
                In2d(0, 5) = Round(In1wetn)
                X_In = GetFraction(BDT.U.Wetn, In1wetn, 1)
            End If

            i1 = BDT.Exch.HO(ExchPos, 1)
            i2 = BDT.Exch.HO(ExchPos, 2)
            i3 = BDT.Exch.HO(ExchPos, 3)
            ParamsHE(ExchPos, "HO", InputVals, 0, OutAtot, OutApres, OutAwetn, 0, 0, 0)
            If i1 > 0 Then
                In2d(1, 3) = Round(OutAtot)
                T_Out = GetKelvin(BDT.U.Temp, OutAtot, 0, 1) ' calculaciones en unidades K
            End If
            If i2 > 0 Then
                In2d(1, 4) = Round(OutApres)
                P_Out = GetPascal(BDT.U.Pres, OutApres, 0, 1)
            End If
            If i3 > 0 Then
                In2d(1, 5) = Round(OutAwetn)
                X_Out = GetFraction(BDT.U.Wetn, OutAwetn, 1)
            End If

            ' BalBas 1 scales the heat flow by the molecular weight at inlet conditions, and
            ' BalBas 2 by the density. Any lookup error falls back to 1.
            If BDT.BalBas = 1 Then
                StrmMW = GetStrmMW(EN, T_In, P_In, er, InputVals, True)
                If er Then StrmMW = 1
            ElseIf BDT.BalBas = 2 Then
                Call ParamsS(EN, Si, 0, 0, 0, False, False)
                StrmDens = GetStrmDens(EN, Si, T_In, P_In, X_In, 0, er, False)
                If er Then StrmDens = 1
            End If

            ci = BDT.Exch.HI(ExchPos, 0)
            MolSe = GetStrmEnthX(EN, ci, T_In, P_In, X_In, False, InputVals, True)
            MolCP = GetStrmHCapacX(EN, ci, T_In, P_In, X_In, False, InputVals, True)

            ' Heat flow is flow × specific enthalpy × StrmMW × StrmDens, converted from the base
            ' HF unit to hu. Example: flow 2, enthalpy 100 and both multipliers at 1 give 200 in
            ' the base unit.
            M_In = RecalcHF(BaseUnit("HF"), hu, In1mflo * MolSe * StrmMW * StrmDens)
            In2d(0, 2) = Round(M_In)

            ' The enthalpy and heat capacity are converted to task units only after the heat flow
            ' has used them, so the difference at the end of this stream is also in task units.
            MolSe = RecalcToTaskUnits("SE", BaseUnit("SE"), MolSe, 0)
            In2d(0, 6) = Round4(MolSe)
            MolCP = RecalcToTaskUnits("CP", BaseUnit("CP"), MolCP, 0)
            In2d(0, 7) = Round4(MolCP)

            ' For the outlet, the density is recomputed at outlet conditions, while the inlet
            ' molecular weight is kept.
            If BDT.BalBas = 2 Then
                Call ParamsS(EN, Si, 0, 0, 0, False, False)
                StrmDens = GetStrmDens(EN, Si, T_Out, P_Out, X_Out, 0, er, False)
                If er Then StrmDens = 1
            End If

            ci = BDT.Exch.HO(ExchPos, 0)
            MolSe2 = GetStrmEnthX(EN, ci, T_Out, P_Out, X_Out, False, InputVals, True)
            MolCP2 = GetStrmHCapacX(EN, ci, T_Out, P_Out, X_Out, False, InputVals, True)

            M_Out = RecalcHF(BaseUnit("HF"), hu, In1mflo * MolSe2 * StrmMW * StrmDens)
            In2d(1, 2) = Round(M_Out)

            MolSe2 = RecalcToTaskUnits("SE", BaseUnit("SE"), MolSe2, 0)
            In2d(1, 6) = Round4(MolSe2)
            MolCP2 = RecalcToTaskUnits("CP", BaseUnit("CP"), MolCP2, 0)
            In2d(1, 7) = Round4(MolCP2)

            ' Both running totals start from the hot-side drop M_In - M_Out; the cold side adds to
            ' them below.
            In2tot = M_In - M_Out
            In1rem = M_In - M_Out

            In2d(2, 2) = Round(M_In - M_Out)
            In2d(2, 3) = GetStrDif(In2d(0, 3), In2d(1, 3))
            In2d(2, 4) = GetStrDif(In2d(0, 4), In2d(1, 4))
            In2d(2, 5) = GetStrDif(In2d(0, 5), In2d(1, 5))

            ' The hot row's enthalpy difference and heat capacity are filled only when the
            ' enthalpy falls. Heat capacity is the enthalpy drop divided by the displayed
            ' temperature drop, e.g. (300 - 250) / (120 - 70) = 1.
            If IsGTZero(MolSe - MolSe2) Then
                In2d(2, 6) = Round4(MolSe - MolSe2)
                difNL = In1tot - OutAtot
                If IsNonZero(difNL) Then
                    CP_Bal1 = (MolSe - MolSe2) / difNL
                End If
            End If

        End If

        ' Cold stream
        EN = BDT.Exch.CS(ExchPos)

        Out2D(0, 0) = Msg(443, -1)
        Out2D(1, 0) = Msg(444, -1)
        Out2D(2, 0) = Msg(447, -1)

        If BDT.EnS(EN) = 0 And BDT.StS(EN) = 0 Then

            MflowBase = BDT.FlowBas(EN)
            In2mflo = GetStrmFlow(EN, InputVals)
            CalcFlowCor(EN, Corr_Flow, er, InputVals, True)
            If IsEQZero(Corr_Flow) Then Corr_Flow = 1
            MFu = GetStreamUnit("MF", MflowBase, False)
            In2mflo = GetKgPerSec(MFu, In2mflo, 0) * Corr_Flow
            DataU = BaseUnit("MF")
            Out_Mflo = RecalcMF(DataU, BDT.U.Flow, In2mflo)
            Out2D(0, 1) = Round(Out_Mflo)
            Out2D(1, 1) = Out2D(0, 1)

            i1 = BDT.Exch.CI(ExchPos, 1)
            i2 = BDT.Exch.CI(ExchPos, 2)
            i3 = BDT.Exch.CI(ExchPos, 3)
            ParamsHE(ExchPos, "CI", InputVals, 0, InBtot, InBpres, InBwetn, 0, 0, 0)
            If i1 > 0 Then
                Out2D(0, 3) = Round(InBtot)
                T_In = GetKelvin(BDT.U.Temp, InBtot, 0, 1) ' calculaciones en unidades K
            End If
            If i2 > 0 Then
                Out2D(0, 4) = Round(InBpres)
                P_In = GetPascal(BDT.U.Pres, InBpres, 0, 1)
            End If
            If i3 > 0 Then
                Out2D(0, 5) = Round(InBwetn)
                X_In = GetFraction(BDT.U.Wetn, InBwetn, 1)
            End If
            ' On the cold side, BalBas 1 takes the molecular weight at cold inlet conditions.
            If BDT.BalBas = 1 Then
                StrmMW2 = GetStrmMW(EN, T_In, P_In, er, InputVals, True)
                If er Then StrmMW2 = 1
            ElseIf BDT.BalBas = 2 Then
                StrmDens2 = StrmDens2
            End If

            i1 = BDT.Exch.CO(ExchPos, 1)
            i2 = BDT.Exch.CO(ExchPos, 2)
            i3 = BDT.Exch.CO(ExchPos, 3)
            ParamsHE(ExchPos, "CO", InputVals, 0, OutBtot, OutBpres, OutBwetn, 0, 0, 0)
            If i1 > 0 Then
                Out2D(1, 3) = Round(OutBtot)
                T_Out = GetKelvin(BDT.U.Temp, OutBtot, 0, 1) ' calculaciones en unidades K
            End If
            If i2 > 0 Then
                Out2D(1, 4) = Round(OutBpres)
                P_Out = GetPascal(BDT.U.Pres, OutBpres, 0, 1)
            End If
            If i3 > 0 Then
                Out2D(1, 5) = Round(OutBwetn)
                X_Out = GetFraction(BDT.U.Wetn, OutBwetn, 1)
            End If

            ' The cold-side density is taken at inlet conditions for the inlet heat flow and
            ' recomputed at outlet conditions below.
            If BDT.BalBas = 2 Then
                Call ParamsS(EN, Si, 0, 0, 0, False, False)
                StrmDens2 = GetStrmDens(EN, Si, T_In, P_In, X_In, 0, er, False)
                If er Then StrmDens2 = 1
            End If

            ci = BDT.Exch.CI(ExchPos, 0)
            MolSe = GetStrmEnthX(EN, ci, T_In, P_In, X_In, False, InputVals, True)
            MolCP = GetStrmHCapacX(EN, ci, T_In, P_In, X_In, False, InputVals, True)

            M_In = RecalcHF(BaseUnit("HF"), hu, In2mflo * MolSe * StrmMW2 * StrmDens2)
            Out2D(0, 2) = Round(M_In)

            MolSe = RecalcToTaskUnits("SE", BaseUnit("SE"), MolSe, 0)
            Out2D(0, 6) = Round4(MolSe)
            MolCP = RecalcToTaskUnits("CP", BaseUnit("CP"), MolCP, 0)
            Out2D(0, 7) = Round4(MolCP)

            In2tot = In2tot - M_In

            If BDT.BalBas = 2 Then
                Call ParamsS(EN, Si, 0, 0, 0, False, False)
                StrmDens2 = GetStrmDens(EN, Si, T_Out, P_Out, X_Out, 0, er, False)
                If er Then StrmDens2 = 1
            End If

            ci = BDT.Exch.CO(ExchPos, 0)
            MolSe2 = GetStrmEnthX(EN, ci, T_Out, P_Out, X_Out, False, InputVals, True)
            MolCP2 = GetStrmHCapacX(EN, ci, T_Out, P_Out, X_Out, False, InputVals, True)

            M_Out = RecalcHF(BaseUnit("HF"), hu, In2mflo * MolSe2 * StrmMW2 * StrmDens2)
            Out2D(1, 2) = Round(M_Out)

            MolSe2 = RecalcToTaskUnits("SE", BaseUnit("SE"), MolSe2, 0)
            Out2D(1, 6) = Round4(MolSe2)
            MolCP2 = RecalcToTaskUnits("CP", BaseUnit("CP"), MolCP2, 0)
            Out2D(1, 7) = Round4(MolCP2)

            ' After both streams, In2tot = hot drop + cold gain and In1rem = hot drop - cold gain.
            ' If the cold stream was skipped, both stay at the hot drop.
            In2tot = In2tot + M_Out
            In1rem = In1rem + M_In - M_Out

            Out2D(2, 2) = Round(M_In - M_Out)
            Out2D(2, 3) = GetStrDif(Out2D(0, 3), Out2D(1, 3))
            Out2D(2, 4) = GetStrDif(Out2D(0, 4), Out2D(1, 4))
            Out2D(2, 5) = GetStrDif(Out2D(0, 5), Out2D(1, 5))

            ' The cold row's enthalpy difference and heat capacity are filled only when its
            ' enthalpy rises, i.e. the inlet-minus-outlet difference is negative.
            If IsLTZero(MolSe - MolSe2) Then
                Out2D(2, 6) = Round4(MolSe - MolSe2)
                difNL = InBtot - OutBtot
                If IsNonZero(difNL) Then
                    CP_Bal2 = (MolSe - MolSe2) / difNL
                End If
            End If
        End If

        If IsValMissing(In1mflo) Then GoTo ErrPath2
        If IsValMissing(In2mflo) Then GoTo ErrPath2

        Sum2D(0, 0) = Msg(439, -1)  'Balance

        Sum2D(0, 1) = GetStrSum(In2d(2, 1), Out2D(2, 1))
        Sum2D(0, 2) = Round(In1rem)
        Sum2D(1, 0) = Sum2D(0, 0)
        Sum2D(1, 1) = ""
        Sum2D(1, 2) = ""
        ' The percentage is the imbalance over the mean of the two duties. Example: hot drop 100
        ' and cold gain 90 give 200 × 10 / 190 ≈ 10.53 before Round; a skipped cold stream gives
        ' 200.
        If IsNonZero(In2tot) Then
            In1rem = 200 * In1rem / In2tot
            Sum2D(1, 2) = Round(In1rem) & "%"
        End If

        lblHotCp.Text = ""
        lblColdCp.Text = ""
        ' The result labels are filled only when BDT.Exch.BAL is non-zero for this exchanger.
        ' Their prefixes come from the Tag values that DescForm set during Load.
        If BDT.Exch.BAL(ExchPos) = 0 Then
            lblHTC.Text = ""
            lblLMTD.Text = ""
            lblMinTD.Text = ""
        Else
            If IsNonZero(CP_Bal1) Then
                lblHotCp.Text = lblHotCp.Tag.ToString() & Round(CP_Bal1)
            End If
            If IsNonZero(CP_Bal2) Then lblColdCp.Text = lblColdCp.Tag.ToString() & Round(CP_Bal2)

            ws_HTC = ""
            ws_LMTD = ""
            ws_minDT = ""
            MFu = GetHtcTaskUnit(BDT.U.Heat, BDT.U.Flow, BDT.U.Leng, BDT.U.Temp)

            ' The temperature differences come from InValTD for input values and OutValTD for
            ' results. HTC = -(M_In - M_Out) / DLMTD / Area uses the last M_In and M_Out assigned,
            ' e.g. a gain of 500 with DLMTD 25 and area 10 gives 2 before unit conversion.
            If InputVals Then
                If InValTD(ExchPos, DLMTD, minDT) Then
                    If IsNonZero(DLMTD) Then
                        HtcVal = -(M_In - M_Out) / DLMTD / BDT.Exch.Area(ExchPos)
                        HtcVal = RecalcHTC(MFu, GetTaskUnit("HTC", False), HtcVal)
                        ws_HTC = Round(HtcVal)
                        ws_LMTD = Round(DLMTD)
                        ws_minDT = Round(minDT)
                    End If
                End If
            Else
                If OutValTD(ExchPos, DLMTD, minDT, True) Then
                    If IsNonZero(DLMTD) Then
                        HtcVal = -(M_In - M_Out) / DLMTD / BDT.Exch.Area(ExchPos)

                        HtcVal = RecalcHTC(MFu, GetTaskUnit("HTC", False), HtcVal)

                        ws_HTC = Round(HtcVal)
                        ws_LMTD = Round(DLMTD)
                        ws_minDT = Round(minDT)
                    End If
                End If
            End If

            lblHTC.Text = lblHTC.Tag.ToString() & ws_HTC
            lblLMTD.Text = lblLMTD.Tag.ToString() & ws_LMTD
            lblMinTD.Text = lblMinTD.Tag.ToString() & ws_minDT
        End If

' Reached by falling through and by every error jump, so the BDT snapshot is always put back.
ErrPath2:
        BDT = CloneObj(RecoverBDT)
    End Sub

    ''' <summary>
    ''' Rebuilds the columns of all three grids for the current BAL.CompBal and sets their headers.
    ''' Each case builds all three grids with the same routine, so the final loop can index them in
    ''' parallel.
    ''' </summary>
    Sub DescExch()
        Dim i As Integer
        Select Case BAL.CompBal
            Case 0
                Call CreateColumns(grdIn)
                Call CreateColumns(grdOut)
                Call CreateColumns(grdSum)
                If PAR.TabIdx = 2 Then
                    grdIn.Columns(0).HeaderText = Msg(443, -1)
                    grdIn.Columns(2).HeaderText = VarTP.HF & GetShortUnitJ(GetTaskUnit("HF", True))
                    grdOut.Columns(0).HeaderText = Msg(444, -1)

                    grdSum.Columns(0).HeaderText = Msg(462, -1)
                ElseIf PAR.TabIdx = 3 Then
                    grdIn.Columns(0).HeaderText = ""
                    grdIn.Columns(2).HeaderText = Msg(1288, 0) & GetShortUnitJ(GetTaskUnit("HF", True))
                    grdOut.Columns(0).HeaderText = ""
                    grdSum.Columns(0).HeaderText = ""
                End If
            Case 1
                Call CreateColumns2(grdIn)
                Call CreateColumns2(grdOut)
                Call CreateColumns2(grdSum)
                grdIn.Columns(0).HeaderText = Msg(443, -1)
                grdIn.Columns(1).HeaderText = VarTP.MF & GetTaskUnit("MF", True)
                grdOut.Columns(0).HeaderText = Msg(444, -1)

                grdSum.Columns(0).HeaderText = Msg(462, -1)
                For i = 1 To BDT.C.n
                    grdIn.Columns(1 + i).HeaderText = BDT.C.ID(i)
                Next
            Case 2
                Call CreateColumns3(grdIn)
                Call CreateColumns3(grdOut)
                Call CreateColumns3(grdSum)
                grdIn.Columns(0).HeaderText = Msg(443, -1)
                grdIn.Columns(1).HeaderText = VarTP.MF & GetTaskUnit("MF", True)
                ' With BalBas 1, the flow header shows a KG-per-time unit built from the time part
                ' returned by GetMassUnit.
                If BDT.BalBas = 1 Then
                    Dim s1 As String = ""
                    Dim MassUnitJ As String = GetMassUnit(BDT.U.Flow, s1)
                    Dim MassUnitJK As String = "[" & "KG/" & s1 & "]"
                    grdIn.Columns(1).HeaderText = VarTP.MF & MassUnitJK
                End If
                grdOut.Columns(0).HeaderText = Msg(444, -1)

                grdSum.Columns(0).HeaderText = Msg(462, -1)
                For i = 1 To ELM.n
                    grdIn.Columns(1 + i).HeaderText = ELM.ID(i)
                Next
        End Select
        ' Headers from column 1 onward are copied from grdIn, while column 0 keeps each grid's own
        ' caption.
        For i = 0 To grdIn.Columns.Count - 1
            If i > 0 Then
                grdOut.Columns(i).HeaderText = grdIn.Columns(i).HeaderText
                grdSum.Columns(i).HeaderText = grdIn.Columns(i).HeaderText
            End If
            grdIn.Columns(i).ReadOnly = True
            grdOut.Columns(i).ReadOnly = grdIn.Columns(i).ReadOnly
            grdSum.Columns(i).ReadOnly = grdIn.Columns(i).ReadOnly
        Next
    End Sub

    ''' <summary>
    ''' The node view uses the same column builder as the exchanger view.
    ''' </summary>
    Sub DescNode()
        DescExch()
    End Sub

    ''' <summary>
    ''' Fills the title, captions and tooltips for the current tab. It also sets the Tag prefixes
    ''' that ExchBal reads, so it must run before any exchanger balance.
    ''' </summary>
    Sub DescForm()
        Me.Text = GetTaskCapt(False, True)
        lblType.Text = Msg(276, -1) + ":"
        lblType1.Text = ""
        lblType.Visible = False
        lblType1.Visible = False

        fraData.Text = Msg(186, -1) + ":"
        optData(0).Text = Msg(433, -1) 'Raw Data"
        optData(1).Text = Msg(434, -1) 'Reconciled Data"

        fraBalance.Text = Msg(439, -1) + ":"
        optBalance(0).Text = Msg(163, -1) 'Flowrates"

        Dim IsReac, IsReac2, IsExch As Integer
        Select Case PAR.TabIdx
            Case 2
                Me.Text += "  [" + Msg(437, -1) + " " + BDT.Node.ID(PAR.VarIdx) + "]"
                lblName.Text = Msg(50, -1) + ": "
                lblName1.Text = BDT.Node.ID(PAR.VarIdx)

                lblDesc.Text = Msg(1219, -1) 'description
                lblDesc1.Text = BDT.Node.Desc(PAR.VarIdx)

                ' Node index 0 gets a fixed description instead of BDT.Node.Desc(0); ShowRawData
                ' and ShowRecData also route this index through the environment routines.
                If PAR.VarIdx = 0 Then lblDesc1.Text = Msg(411, -1) '": ENVIRONMENT"

                ' Or, unlike OrElse, evaluates all three calls, so IsReac, IsReac2 and IsExch can
                ' each be set before they are tested below.
                If IsReacNode(PAR.VarIdx, IsReac) Or IsReacNode2(PAR.VarIdx, IsReac2) Or IsHeatNode(PAR.VarIdx, IsExch) Then
                    lblType.Visible = True
                    lblType1.Visible = True
                End If
                If IsExch > 0 Then
                    lblType1.Text = Msg(377, -1) 'Exchanger
                    If IsReac > 0 Then
                        lblType1.Text = lblType1.Text + "  (" + Msg(874, -1) + ")" 'reactor
                    ElseIf IsReac2 > 0 Then
                        lblType1.Text = lblType1.Text + "  (" + Msg(817, -1) + ")" 'conversor
                    End If
                    ' A doubled ampersand shows one literal & in a control's Text instead of
                    ' marking a mnemonic.
                    optBalance(0).Text = Msg(163, -1) + " && " + Msg(1577, -1) 'Heats&Works
                ElseIf IsReac > 0 Then
                    lblType1.Text = Msg(2022, -1) ' Reactor/Column
                ElseIf IsReac2 > 0 Then
                    lblType1.Text = Msg(2022, -1) + "  (" + Msg(817, -1) + ")" ' Reactor/Column (conversor)
                End If

            Case 3
                Me.Text += "  [" + Msg(436, -1) + " " + BDT.Exch.ID(PAR.VarIdx) + "]"
                lblName.Text = Msg(542, -1) + ": "
                lblName1.Text = BDT.Exch.ID(PAR.VarIdx)
                lblDesc.Text = Msg(1219, -1) 'description
                lblDesc1.Text = BDT.Exch.Desc(PAR.VarIdx)

                lblHotStrm.Text = Msg(441, -1) 'stream
                lblHotStrm1.Text = BDT.Strm.ID(BDT.Exch.HS(PAR.VarIdx))
                lblColdStrm.Text = Msg(442, -1) 'stream
                lblColdStrm1.Text = BDT.Strm.ID(BDT.Exch.CS(PAR.VarIdx))

                lblSum.Text = Msg(436, -1) 'Exchanger
                ' The Tags hold caption prefixes with units; ExchBal appends the computed numbers
                ' to them.
                lblHotCp.Tag = Msg(1289, 0) + GetTaskUnit("CP", True) + ":  " 'capacidad calorífica"
                lblColdCp.Tag = lblHotCp.Tag
                lblHTC.Tag = Msg(1290, -1) + GetShortUnitJ(GetTaskUnit("HTC", True)) + ":  " 'HTC
                lblLMTD.Tag = Msg(1291, -1) + GetTaskUnit("T", True) + ":  " 'MTD
                lblMinTD.Tag = Msg(1292, -1) + GetTaskUnit("T", True) + ":  " 'min TD
                optBalance(0).Text = Msg(163, -1) + " && " + Msg(537, -1) 'Fluids
        End Select

        optData(0).Text = Msg(433, -1) 'Raw Data"
        optData(1).Text = Msg(434, -1) 'Reconciled Data"

        optBalance(1).Text = Msg(408, -1) 'components"
        optBalance(2).Text = Msg(1718, -1) 'Elements
        cmdOK.ToolTipText = Msg(22, -1) 'close
        cmdExcel.ToolTipText = Msg(1464, -1) 'Export to Excel"
        cmdHelp.ToolTipText = Msg(962, -1) 'Help F1
        ' Removing & drops the mnemonic marker, so the plain labels under the tool buttons show
        ' clean text.
        lblOK.Text = Msg(183, -1).Replace("&", "") 'Close
        lblHelp.Text = Msg(643, -1).Replace("&", "") 'Help F1
        lblExcel.Text = Msg(2004, -1).Replace("&", "") 'Export to Excel"

        cmdImports.ToolTipText = Msg(500, -1) '"Import parameters..."
        lblImports.Text = Msg(498, -1).Replace("&", "") '"Import"
        cmdExports.ToolTipText = Msg(1647, -1) '"Export the results"
        lblExports.Text = Msg(1646, -1).Replace("&", "") '"Export"

        SetHelpID(Me, 62)
    End Sub

    ''' <summary>
    ''' Both tab values end in DescExch. GridProp runs afterwards because it styles columns that
    ''' must already exist.
    ''' </summary>
    Sub SetGrid()  ' PREPARA Y CONFIGURA LAS GRILLAS
        If PAR.TabIdx = 2 Then
            Call DescNode()
        ElseIf PAR.TabIdx = 3 Then
            Call DescExch()
        End If

        GridProp(grdIn)
        GridProp(grdOut)
        GridProp(grdSum)
    End Sub

    Sub ShowRawData()
        ' Bound -1 declares empty Double arrays for the element routines to fill.
        Dim ElmIn1(-1) As Double
        Dim ElmOut(-1) As Double
        If PAR.TabIdx = 2 Then
            Select Case BAL.CompBal
                Case 0 : NodeBal(PAR.VarIdx, True, In2d, Out2D, Sum2D, 0, 0)
                Case 1 : NodeCBal(PAR.VarIdx, In2d, Out2D, Sum2D, True)
                Case 2 : NodeEBal(PAR.VarIdx, In2d, Out2D, Sum2D, ElmIn1, ElmOut, True)
            End Select
            ' For index 0, the environment routine runs after the node routine and writes into the
            ' same three arrays.
            If PAR.VarIdx = 0 Then
                Select Case BAL.CompBal
                    Case 0 : EnviBal(PAR.VarIdx, True, In2d, Out2D, Sum2D, 0, 0)
                    Case 1 : EnviCBal(PAR.VarIdx, In2d, Out2D, Sum2D, True)
                    Case 2 : EnviEBal(PAR.VarIdx, In2d, Out2D, Sum2D, ElmIn1, ElmOut, True)
                End Select
            End If
        ElseIf PAR.TabIdx = 3 Then
            ExchBal(PAR.VarIdx, True)
        End If
        ' Once the form is active, columns are rebuilt first so FillRows appends to empty grids;
        ' during Load, SetGrid has already done this.
        If L_Activated Then SetGrid()
        FillRows(grdIn, In2d)
        FillRows(grdOut, Out2D)
        FillRows(grdSum, Sum2D)
        ' Import and export appear only when TSK.AppVersion is at least 3 and WorkMode.wMode is
        ' neither 6 nor 7; the buttons, their labels and separators are hidden together.
        Dim okImportsExports As Boolean = (TSK.AppVersion >= 3) And (WorkMode.wMode <> 6) And (WorkMode.wMode <> 7)
        cmdImports.Enabled = okImportsExports
        cmdExports.Enabled = cmdImports.Enabled
        lblImports.Visible = cmdImports.Enabled
        cmdImports.Visible = cmdImports.Enabled
        sepImports.Visible = cmdImports.Enabled
        lblExports.Visible = cmdExports.Enabled
        cmdExports.Visible = cmdExports.Enabled
        sepExports.Visible = cmdExports.Enabled
    End Sub

    ''' <summary>
    ''' The reconciled counterpart of ShowRawData, passing False instead of True. Import and export
    ''' are always hidden here.
    ''' </summary>
    Sub ShowRecData()
        Dim ElmIn1(), ElmOut() As Double
        If PAR.TabIdx = 2 Then
            Select Case BAL.CompBal
                Case 0 : NodeBal(PAR.VarIdx, False, In2d, Out2D, Sum2D, 0, 0)
                Case 1 : NodeCBal(PAR.VarIdx, In2d, Out2D, Sum2D, False)
                Case 2 : NodeEBal(PAR.VarIdx, In2d, Out2D, Sum2D, ElmIn1, ElmOut, False)
            End Select
            If PAR.VarIdx = 0 Then
                Select Case BAL.CompBal
                    Case 0 : EnviBal(PAR.VarIdx, False, In2d, Out2D, Sum2D, 0, 0)
                    Case 1 : EnviCBal(PAR.VarIdx, In2d, Out2D, Sum2D, False)
                    Case 2 : EnviEBal(PAR.VarIdx, In2d, Out2D, Sum2D, ElmIn1, ElmOut, False)
                End Select
            End If
        ElseIf PAR.TabIdx = 3 Then
            ExchBal(PAR.VarIdx, False)
        End If
        If L_Activated Then SetGrid()
        FillRows(grdIn, In2d)
        FillRows(grdOut, Out2D)
        FillRows(grdSum, Sum2D)
        cmdImports.Enabled = False
        cmdExports.Enabled = cmdImports.Enabled
        lblImports.Visible = cmdImports.Enabled
        cmdImports.Visible = cmdImports.Enabled
        sepImports.Visible = cmdImports.Enabled
        lblExports.Visible = cmdExports.Enabled
        cmdExports.Visible = cmdExports.Enabled
        sepExports.Visible = cmdExports.Enabled
    End Sub

    Sub SynchronGrids()
        ' IgnoreClick keeps the property changes below from re-entering through HScroll1_Scroll.
        IgnoreClick = True
        '::::::CAMBIAR CAPTION A COLUMNAS DE LA DERECHA:::::::::::::::::::
        HScroll1.Minimum = 1
        HScroll1.SmallChange = 1
        HScroll1.LargeChange = 1

        ' Maximum follows the last column index of Sum2D, and Value returns to 1 whenever that
        ' changes. With LargeChange at 1, the bar can reach Maximum.
        If HScroll1.Maximum <> UBound(Sum2D, 2) Then
            HScroll1.Maximum = UBound(Sum2D, 2)
            HScroll1.Value = HScroll1.Minimum
        End If
        If HScroll1.Value > HScroll1.Maximum Then HScroll1.Value = HScroll1.Maximum
        IgnoreClick = False

        ' Value-column indices below HScroll1.Value are hidden in all three grids, while column 0
        ' always stays; e.g. Value 3 hides columns 1 and 2.
        For i As Integer = 1 To grdIn.Columns.Count - 1
            grdIn.Columns(i).Visible = (i >= HScroll1.Value)
            grdOut.Columns(i).Visible = (i >= HScroll1.Value)
            grdSum.Columns(i).Visible = (i >= HScroll1.Value)
        Next
    End Sub

    ''' <summary>
    ''' Flattens the three tables into one transposed array for Excel: each array row becomes an
    ''' export column, and each array column becomes an export row. The row count comes from In2d,
    ''' so Out2D and Sum2D must not have more columns.
    ''' </summary>
    Public Function GetBalanceArray() As String(,)
        Dim i, j As Integer
        Dim ncol As Integer = UBound(In2d) + UBound(Out2D) + UBound(Sum2D) + 8

        Dim nrow As Integer
        nrow = UBound(In2d, 2)

        ' Exchanger example: In2d and Out2D with bound 2 and Sum2D with bound 1 give ncol 13.
        ' Column 1 and the In block at 2–4 come first, then column 6 and the Out block at 7–9,
        ' then column 11 and the Sum block at 12–13, leaving 0, 5 and 10 empty.
        Dim Arr(nrow, ncol) As String

        Dim v As Double
        Dim nc As Integer
        nc = 1
        Arr(0, nc) = grdIn.Columns(0).HeaderText
        If PAR.TabIdx = 3 Then
            Arr(0, nc) = BDT.Strm.ID(BDT.Exch.HS(PAR.VarIdx))
        End If
        nc += 1
        For i = 0 To UBound(In2d, 2)
            For j = 0 To UBound(In2d, 1)
                ' Export row 0 holds the row labels as text. Other cells that IsAppDbl accepts are
                ' rewritten from the parsed Double, and the rest are copied unchanged.
                If i = 0 Then
                    Arr(i, nc + j) = In2d(j, i)
                Else
                    If IsAppDbl(In2d(j, i), v) Then
                        Arr(i, nc + j) = v.ToString()
                    Else
                        Arr(i, nc + j) = In2d(j, i)
                    End If
                End If
            Next
        Next

        nc += UBound(In2d) + 2
        Arr(0, nc) = grdOut.Columns(0).HeaderText
        If PAR.TabIdx = 3 Then
            Arr(0, nc) = BDT.Strm.ID(BDT.Exch.CS(PAR.VarIdx))
        End If
        nc += 1
        For i = 0 To UBound(Out2D, 2)
            For j = 0 To UBound(Out2D, 1)
                If i = 0 Then
                    Arr(i, nc + j) = Out2D(j, i)
                Else
                    If IsAppDbl(Out2D(j, i), v) Then
                        Arr(i, nc + j) = v.ToString()
                    Else
                        Arr(i, nc + j) = Out2D(j, i)
                    End If
                End If
            Next
        Next

        ' The summary caption position is computed from the bounds, not from nc, leaving exactly
        ' one blank column after the Out block.
        nc = UBound(In2d) + UBound(Out2D) + 7
        Arr(0, nc) = grdSum.Columns(0).HeaderText
        If PAR.TabIdx = 3 Then
            Arr(0, nc) = Msg(436, -1)
        End If
        nc += 1
        For i = 0 To UBound(Sum2D, 2)
            For j = 0 To UBound(Sum2D, 1)
                If i = 0 Then
                    Arr(i, nc + j) = Sum2D(j, i)
                Else
                    If IsAppDbl(Sum2D(j, i), v) Then
                        Arr(i, nc + j) = v.ToString()
                    Else
                        Arr(i, nc + j) = Sum2D(j, i)
                    End If
                End If
            Next
        Next
        Return Arr
    End Function

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Esc acts as the close button and F1 as help. The key is still passed to the base
        ' handler.
        If (keyData = Keys.Escape) Then
            cmdOK.PerformClick()
        ElseIf (keyData = Keys.F1) Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Each button raises CheckedChanged both when checked and when unchecked, so the unchecked
    ''' call returns early. BAL.Solved records the view so Load can restore it next time.
    ''' </summary>
    Sub optData_CheckedChanged(Index As Integer)
        Select Case Index
            Case 0
                If Not optData(0).Checked Then Exit Sub
                optData(1).Checked = False
                BAL.Solved = False
                ShowRawData()
            Case 1
                If Not optData(1).Checked Then Exit Sub
                optData(0).Checked = False
                BAL.Solved = True
                ShowRecData()
        End Select
        ' Row counts differ between raw and reconciled tables, so the layout is redone once the
        ' form is active.
        If L_Activated Then Call frmBal_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sets BAL.CompBal, which Resize also reads for column widths, and recomputes the current
    ''' view. Columns are rebuilt inside the show routines, so the grids are laid out again and
    ''' HScroll1's range is reset to the new column count.
    ''' </summary>
    Sub optBalance_CheckedChanged(Index As Integer)
        If IgnoreClick Then Exit Sub
        BAL.CompBal = Index
        If optData(0).Checked Then
            ShowRawData()
        Else
            ShowRecData()
        End If
        If L_Activated Then Call frmBal_Resize(Nothing, Nothing)
        SynchronGrids()
    End Sub


#End Region 'Private Sub

End Class
End Namespace
