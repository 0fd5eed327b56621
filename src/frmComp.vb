' Edits the list of components held in the shared BDT structure. A left grid shows each
' component's ID, description and database name. A right grid shows the composition looked up for
' the selected component, its auxiliary-variable links and its heat values. Load snapshots BDT
' into BDT_Old, and edits are written into BDT as they happen; the OK path keeps them, while other
' close paths end by setting BDT back to the snapshot. Row r of the left grid and of L_Comp is
' component r + 1 in the BDT.C arrays, and the recorded cell positions decide which component
' RefillGrid2, DefDatabaseName and DefAuxName act on.
Namespace Torlafen.Net
Public Class frmComp

    ''' <summary>
    ''' Caption text set in DescForm; it is also used as the title of the save question in
    ''' FormClosing.
    ''' </summary>
    Dim L_Title As String
    Dim L_Activated As Boolean
    Dim KeyDownTxt, KeyUpTxt As String
    ''' <summary>
    ''' Current cell of grdComp. Row index r maps to component position r + 1, and a negative row
    ''' makes Delete and Find do nothing.
    ''' </summary>
    Dim L_ColIdx As Integer, L_RowIdx As Integer
    ''' <summary>
    ''' Current cell of grdComp2, recorded only by its CellClick handler and read by DefAuxName.
    ''' </summary>
    Dim L_ColIdx2 As Integer, L_RowIdx2 As Integer
    Dim L_ID As String
    Dim L_CName As String
    ''' <summary>
    ''' Type code taken from the first lookup row of the selected component. An empty value means no
    ''' lookup result, "0" disables the heat buttons and the auxiliary column, and "-1" is the type
    ''' the mixture query assigns to its rows.
    ''' </summary>
    Dim L_CType As String
    ''' <summary>
    ''' One-based position of the selected component in the BDT.C arrays, kept equal to L_RowIdx + 1
    ''' by RefillGrid2.
    ''' </summary>
    Dim L_CompPos As Integer
    ''' <summary>
    ''' OLE colour integer from RGB, turned into a Color with ColorTranslator.FromOle for the
    ''' highlighted third column of both grids.
    ''' </summary>
    Dim L_LightBlueGreen As Integer
    ''' <summary>
    ''' The text box that grdComp uses while a cell is edited. Its KeyPress filter is attached when
    ''' editing starts and detached on CellLeave.
    ''' </summary>
    Dim L_EditBox As TextBox
    Dim BDT_Old As New TypeBDT
    ''' <summary>
    ''' Mirror of grdComp: zero-based rows by three columns (ID, description, database name). A
    ''' single row with an empty ID means there are no components.
    ''' </summary>
    Dim L_Comp(,) As String
    ''' <summary>
    ''' Composition rows for the selected component: name, fraction and, after AppendCompFormula,
    ''' the linked auxiliary variable ID in column 2.
    ''' </summary>
    Dim L_Comp2(,) As String

    Private Sub frmComp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            CursorWait2Current()

            ' The form stays hidden while it is built and is shown again in Finally, whether or
            ' not loading failed.
            Me.Visible = False
            ' The first snapshot lets the Catch branch restore BDT if anything below throws.
            BDT_Old = CloneObj(BDT)
            L_Activated = False
            L_LightBlueGreen = RGB(220, 255, 255)

            Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)

            AddHandler grdComp.EditingControlShowing, AddressOf grdComp_EditingControlShowing
            AddHandler grdComp.CellLeave, AddressOf grdComp_CellLeave

            IgnoreClick = False

            Dim blnSuccess As Boolean
            ProvideFchs(blnSuccess)
            If blnSuccess = False Then ErrBeep()

            ' An empty list gets one component with a free ID so the grid has a row to edit. The
            ' snapshot is retaken so that this default does not count as a user change when
            ' closing.
            If BDT.C.n = 0 Then
                BDT.C.n = 1
                UpdateArrays()
                FreeName("C", BDT.C.ID(1))
                BDT.C.Desc(1) = ""
                BDT.C.DtbID(1) = ""
                BDT_Old = CloneObj(BDT)
            End If
            FillGrid()
            L_RowIdx = 0
            L_ColIdx = 0

            ' L_RowIdx is 0 here, so the right grid shows component 1.
            RefillGrid2()
            ' The resize handler is called directly to lay out all controls once before the form
            ' becomes visible.
            frmComp_Resize(Nothing, Nothing)

            Me.CenterToParent()

        Catch
            ' On any load failure the flag is raised, BDT returns to the snapshot and the dialog
            ' result becomes Cancel; Finally still runs.
            G_LoadErr = True
            BDT = CloneObj(BDT_Old)
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Finally
            DescForm()
            ' OK is enabled only when TSK.AppVersion is 0 or a user ID is set. FormClosing uses
            ' this to decide whether edits may be kept.
            Me.cmdOK.Enabled = TSK.AppVersion = 0 OrElse USR.ID <> ""
            Me.lblOK.Enabled = Me.cmdOK.Enabled
            CursorDefault2Current()
            Me.Visible = True
        End Try
    End Sub
    Private Sub frmComp_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim k As Double, w As Integer

        ' A minimized window is skipped so that the minimum-size clamp and the layout do not act
        ' on it.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        If Me.Width < 650 Then Me.Width = 650
        If Me.Height < 300 Then Me.Height = 300

        ' The left grid takes 60 % of the width that ToolStrip1 leaves. For example, form width
        ' 1000 and toolbar width 100 give a grid width of 540.
        k = 0.6
        grdComp.Width = k * (Me.Width - ToolStrip1.Width)
        cmdAdd.Left = grdComp.Left + grdComp.Width + 1
        cmdDelete.Left = cmdAdd.Left
        cmdExcel.Left = cmdAdd.Left
        cmdInfo.Left = cmdAdd.Left

        grdComp2.Left = cmdAdd.Left + cmdAdd.Width + 8
        grdComp2.Width = cmdExcel2.Left - grdComp2.Left - 1
        ' Each row of the heat area is two labels of width w followed by a button. A right grid
        ' 400 wide with a 40-wide button gives w = 180, so the labels sit at offsets 0 and 180 and
        ' the button at 360.
        w = (grdComp2.Width - cmdCHeatLow.Width) / 2
        lblCHeatLow.Width = w
        lblCHeatLowAux.Width = w
        lblLHV.Width = w
        lblLowAux.Width = w
        lblCHeatHigh.Width = w
        lblCHeatHighAux.Width = w
        lblHHV.Width = w
        lblHighAux.Width = w
        lblFH.Width = w
        lblFHeat.Width = w

        lblLHV.Left = grdComp2.Left
        lblCHeatLow.Left = grdComp2.Left
        lblHHV.Left = grdComp2.Left
        lblCHeatHigh.Left = grdComp2.Left
        lblLowAux.Left = lblLHV.Left + w
        lblCHeatLowAux.Left = lblCHeatHigh.Left + w
        lblHighAux.Left = lblHHV.Left + w
        lblCHeatHighAux.Left = lblCHeatHigh.Left + w
        cmdCHeatLow.Left = lblCHeatLowAux.Left + w
        cmdCHeatHigh.Left = lblCHeatHighAux.Left + w
        lblFH.Left = lblCHeatLow.Left + w
        lblFHeat.Left = lblFH.Left
        ' Column widths depend on the grid widths set above, so they are recomputed last.
        ResizeDBGridCols()
        ResizeDBGridCols2()
    End Sub

    Private Sub frmComp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The OK path has already written and checked BDT, so nothing is restored.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        ' With OK disabled, edits cannot be kept and BDT returns to the snapshot without asking.
        If Not (cmdOK.Enabled) Then
            BDT = CloneObj(BDT_Old)
        Else
            ' Called with ShowError False for its side effects: it commits the current cell's edit
            ' and, through IsDtbNameOK, writes database names into BDT.C.DtbID. Its result does
            ' not change the path taken.
            If Not (IsGridAccepted(False)) Then
            End If

            TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)

            If TSK.TaskChanged Then
                Dim s As String
                s = Msg(894, -1) & vbCrLf
                s = s & Msg(938, -1)
                'TskChg#. The task has been changed. Save the changes ?
                If MsgBox(s, vbQuestion + vbYesNo, L_Title & ":") <> vbYes Then
                    Me.DialogResult = Windows.Forms.DialogResult.None     'no save requested
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            ' Reached when nothing changed or the user answered Yes; in both cases BDT is set back
            ' to the snapshot.
            BDT = CloneObj(BDT_Old)
        End If
    End Sub

    Private Sub grdComp_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp.CellContentClick
    End Sub
    Private Sub grdComp_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp.CellEnter
        ' L_RowIdx is set before RefillGrid2 because RefillGrid2 reads it. Moving within the same
        ' row only updates the column and leaves the right grid alone.
        If Not (L_RowIdx = e.RowIndex) Then
            L_RowIdx = e.RowIndex
            RefillGrid2()
        End If
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

    End Sub

    Private Sub grdComp_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp.CellClick
        ' Acts only when the clicked cell matches the position recorded by the cell enter and
        ' leave handlers. A click in column 2 opens the database picker.
        If Not (L_RowIdx = e.RowIndex) Then Exit Sub
        If Not (L_ColIdx = e.ColumnIndex) Then Exit Sub
        If L_ColIdx = 2 Then DefDatabaseName()

    End Sub
    Private Sub grdComp_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp.CellLeave
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex
        ' Detaching here keeps the filter from being attached twice when the grid reuses its
        ' editing control for the next cell.
        If L_EditBox IsNot Nothing Then RemoveHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
    End Sub
    Private Sub grdComp_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp.CellEnter
    End Sub
    Private Sub grdComp_KeyDown(sender As Object, e As KeyEventArgs) Handles grdComp.KeyDown
        Dim EnterKey As Boolean
        Dim Pism As String
        ' True only for Return on the last cell of the last row. For example, with 3 rows and 3
        ' columns that is row 2, column 2.
        EnterKey = L_RowIdx = grdComp.Rows.Count - 1 AndAlso L_ColIdx = grdComp.ColumnCount - 1 AndAlso e.KeyCode = Keys.Return
        ' For letter keys the Keys value equals the uppercase character code, so this gives "A" to
        ' "Z". DefDatabaseName then does nothing unless column 2 is current.
        Pism = ChrW(e.KeyCode)

        If EnterKey Then
            e.Handled = True
            cmdAdd.PerformClick()
        ElseIf Pism Like "[A-Z]" Then
            DefDatabaseName()
        Else
            Grid_KeyDownInside(grdComp, 0, e, L_ColIdx)
        End If
    End Sub
    Private Sub grdComp_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdComp.KeyPress
        ' nepoužito
    End Sub
    Private Sub grdComp_KeyUp(sender As Object, e As KeyEventArgs) Handles grdComp.KeyUp
    End Sub
    Private Sub grdComp_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdComp.EditingControlShowing
        Dim tb As TextBox
        ' Only the ID and description columns get a key filter; column 2 is a button column.
        If L_ColIdx > 1 Then Exit Sub

        tb = e.Control
        L_EditBox = tb
        If tb IsNot Nothing Then AddHandler L_EditBox.KeyPress, AddressOf L_EditBox_KeyPress
    End Sub
    Private Sub L_EditBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim k As Integer
        k = Asc(e.KeyChar)

        ' Backspace always passes. For other keys, the value k holds after the Select is written
        ' back as the key character.
        If k = Keys.Back Then Exit Sub
        Select Case L_ColIdx
            Case 0 : AllowedKeys("NAME", k)
            Case 1 : AllowedKeys("DESC", k)
            ' A zero code replaces any character typed in the database column with Chr(0).
            Case 2 : k = 0
        End Select

        e.KeyChar = Chr(k)
    End Sub
    Private Sub grdComp2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp2.CellContentClick
    End Sub

    Private Sub grdComp2_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdComp2.CellClick
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex
        ' Only the auxiliary-variable column opens a picker; clicks elsewhere just record the
        ' position.
        If Not (L_ColIdx2 = 2) Then Exit Sub
        DefAuxName()

    End Sub

    Private Sub grdComp2_KeyDown(sender As Object, e As KeyEventArgs) Handles grdComp2.KeyDown
        Dim Pism As String
        Pism = ChrW(e.KeyCode)

        ' A letter key opens the auxiliary picker, which itself returns unless column 2 is
        ' current. Other keys go to the shared grid navigation with grid type 2.
        If Pism Like "[A-Z]" Then
            DefAuxName()
        Else
            Grid_KeyDownInside(grdComp2, 2, e, L_ColIdx2)
        End If
    End Sub
    Private Sub grdComp2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdComp2.KeyPress


    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        ' Adds a component with a free ID as the last row; row r stays component r + 1.
        If IsLimitReached("C") Then Exit Sub
        Dim TheName As String = ""
        ' Grid edits are copied into BDT first, so that increasing the count and resizing the
        ' arrays keep them.
        AcceptComponents()
        EnhanceVarCount("C")
        UpdateArrays()
        ' TheName receives an unused component ID and is stored at the new last position, n.
        FreeName("C", TheName)
        PutName("C", TheName)
        BDT.C.Desc(BDT.C.n) = ""
        BDT.C.DtbID(BDT.C.n) = ""
        ' L_Comp is rebuilt from BDT and the whole grid is refilled. The new row is n - 1, so
        ' going from 3 to 4 components selects row 3, column 0.
        CompArray()
        FillRows()
        L_RowIdx = BDT.C.n - 1
        L_ColIdx = 0
        grdComp.CurrentCell = grdComp.Rows(L_RowIdx).Cells(L_ColIdx)
        RefillGrid2()
        ResizeDBGridCols()
        grdComp.Focus()
    End Sub

    Private Sub cmdDelete_Click(sender As System.Object, e As System.EventArgs) Handles cmdDelete.Click
        Dim id As String, s As String, strCTp As String, i As Integer, z As String
        If L_RowIdx < 0 Then Exit Sub
        ' The ID is read from the current row before AcceptComponents, and the row is then found
        ' again by that ID in L_Comp.
        id = grdComp.Rows(grdComp.CurrentCell.RowIndex).Cells(0).FormattedValue.ToString
        AcceptComponents()

        L_RowIdx = GetArrayIdx(0, id, L_Comp, 0)
        s = ""
        z = Msg(408, -1) 'ComDlTtl#.Delete variable
        ' Removing one of exactly two components triggers warnings. The first appears when
        ' reactions exist; the second appears once, for the first stream whose BDT.MS entry
        ' differs from its own index. Declining either question stops the delete.
        If BDT.C.n = 2 Then
            If BDT.Reac.n > 0 Then
                s = Msg(412, -1)  'ComDlWrnRct#.One of the specified products must be a gas mixture.
                s = s & vbCrLf & Msg(162, -1)  'Continue ?
                If MsgBox(s, vbQuestion + vbYesNo, z) <> vbYes Then Exit Sub
            End If
            For i = 1 To BDT.Strm.n
                If BDT.MS(i) <> i Then
                    s = Msg(413, -1)  'ComDlWrnGas#.Only gases can be defined as exit.
                    s = s & vbCrLf & Msg(162, -1)  'Continue ?
                    If MsgBox(s, vbQuestion + vbYesNo, z) <> vbYes Then Exit Sub
                    Exit For
                End If
            Next
        End If

        strCTp = ""
        ' The component at one-based position L_RowIdx + 1 is checked for references. If it is in
        ' use and IsAccessoryFree left no message in s, VariableInUse reports where it is used and
        ' nothing is removed.
        If IsAccessoryFree("C", L_RowIdx + 1, L_Comp, s, strCTp, True) = False Then
            If s = "" Then VariableInUse("C", L_Comp(L_RowIdx, 0), strCTp)
        Else
            ' The row is removed from L_Comp, from the BDT component data through DelAccessory,
            ' and from the grid, so all three stay aligned.
            DelRowsArray2D(L_Comp, L_RowIdx, 1)
            DelAccessory("C", L_RowIdx + 1)

            grdComp.Rows.RemoveAt(L_RowIdx)
            ResizeDBGridCols()
            ' Deleting the last row moves the selection to the new last row. An emptied grid
            ' leaves L_RowIdx at -1 and the right grid is not refilled.
            If L_RowIdx > grdComp.Rows.Count - 1 Then L_RowIdx = grdComp.Rows.Count - 1
            If L_RowIdx < 0 Then Exit Sub
            L_ColIdx = 0
            grdComp.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
            grdComp.CurrentCell = grdComp.Rows(L_RowIdx).Cells(L_ColIdx)
            RefillGrid2()

            grdComp.Focus()
        End If
    End Sub

    Private Sub cmdCHeatLow_Click(sender As Object, e As EventArgs) Handles cmdCHeatLow.Click
        ' Heat links are offered only for a looked-up type other than "0".
        If L_CType = "" Then Exit Sub
        If L_CType = "0" Then Exit Sub
        SEL.DstTP = "V*"
        SEL.SelID = lblCHeatLowAux.Text

        Dim frmX As New frmSelec
        Dim ret As DialogResult
        ret = frmX.ShowDialog()
        If Not (ret = Windows.Forms.DialogResult.OK) Then Exit Sub
        ' The low and high slots are exclusive: choosing a low link clears the high label, and the
        ' link is stored in BDT.C.CHL without a prefix.
        lblCHeatLowAux.Text = SEL.SelID
        lblCHeatHighAux.Text = ""
        AcceptCHeatFormula(L_CompPos, SEL.SelID)

    End Sub
    Private Sub cmdCHeatHigh_Click(sender As Object, e As EventArgs) Handles cmdCHeatHigh.Click
        If L_CType = "" Then Exit Sub
        If L_CType = "0" Then Exit Sub
        SEL.DstTP = "V*"
        SEL.SelID = lblCHeatHighAux.Text
        Dim frmX As New frmSelec
        Dim ret As DialogResult

        ret = frmX.ShowDialog()
        If Not (ret = Windows.Forms.DialogResult.OK) Then Exit Sub
        lblCHeatLowAux.Text = ""
        lblCHeatHighAux.Text = SEL.SelID

        AcceptCHeatFormula(L_CompPos, SEL.SelID)
        ' A leading "+" marks the stored link as the high-heat one; AppendCHeatFormula and
        ' GetCompArray2 test this first character. An empty choice clears CHL and gets no prefix.
        If SEL.SelID <> "" Then BDT.C.CHL(L_CompPos) = "+" & BDT.C.CHL(L_CompPos)

    End Sub
    Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
        Dim sTit0(), sSeq0() As String
        Dim sTit(), sSeq() As String
        Dim Arr0()(,) As String
        Dim ColCapt()() As String
        Dim ColSeq()() As String
        Dim j As Integer

        ' Up to three sheets are built: the usage list, the component list and, only when some
        ' component has a database name, a database review. Title and sequence arrays are filled
        ' from index 1, and Arr0(2) stays Nothing when there is no review.
        ReDim sTit0(2)
        ReDim sSeq0(2)
        ReDim Arr0(2)
        ReDim ColCapt(2)
        ReDim ColSeq(2)

        Arr0(0) = Nothing
        Arr0(1) = Nothing
        Arr0(2) = Nothing

        sTit0(0) = Msg(242, 0) & " - " & Msg(2277, -1)    '.Components
        sSeq0(0) = "Use"
        Arr0(0) = GetUsedArray("C", L_Comp)

        ReDim sTit(5)
        ReDim sSeq(UBound(sTit))
        For j = 1 To UBound(sSeq)
            sSeq(j) = "@"
        Next
        sTit(1) = Me.grdComp.Columns.Item(0).HeaderText
        sTit(2) = Me.grdComp.Columns.Item(1).HeaderText
        sTit(3) = Msg(2277, -1)    '.Components
        sTit(4) = Msg(781, -1)    '.ID
        sTit(5) = Msg(1141, -1)    '.Database
        ColCapt(0) = sTit
        ColSeq(0) = sSeq

        sTit0(1) = lblTitle0.Text    '.Components in analysed media
        sSeq0(1) = Msg(242, 0)
        ' The component sheet takes one title per grid column; index j holds the header of column
        ' j - 1.
        ReDim sTit(Me.grdComp.Columns.Count)
        ReDim sSeq(Me.grdComp.Columns.Count)
        For j = 1 To UBound(sSeq)
            sTit(j) = Me.grdComp.Columns.Item(j - 1).HeaderText
            sSeq(j) = "@"
        Next
        ColCapt(1) = sTit
        ColSeq(1) = sSeq
        AcceptComponents()
        ' AcceptComponents runs first so the exported rows include any uncommitted cell edit.
        Arr0(1) = GetCompArray(UBound(sSeq), L_Comp)

        ' The loop ends at the first component with a database name, so the review sheet is added
        ' at most once.
        For j = 1 To BDT.C.n     'check if there are any database variables
            If BDT.C.DtbID(j) <> "" Then
                '+.Components identified and matched in database
                sTit0(2) = Msg(1693, -1)
                sSeq0(2) = Msg(85, 0)
                Arr0(2) = GetCompReview(sTit, sSeq)    'get informations about selected analysis
                ColCapt(2) = sTit
                ColSeq(2) = sSeq
                Exit For
            End If
        Next

        PrepareExcelPath("PRINT")   'the path is created automatically. Old files are deleted
        SaveExcelSheets(Nothing, sTit0, sSeq0, ColCapt, ColSeq, Arr0, 7)
    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click
        Dim VarID As String = L_Comp(L_CompPos - 1, 0)
        Dim NewPos As Integer = L_CompPos

        ' The component under the current selection, at position L_CompPos, is looked up by
        ' WhereVarUsed.
        WhereVarUsed("C", NewPos)
        Exit Sub
    End Sub

    Private Sub cmdExcel_ClickOld()     'old solution - only components in one sheet
        Dim j As Integer
        Dim sTitle As String
        Dim sSeq As String
        Dim sTit(), sSeq2() As String

        sTitle = lblTitle0.Text    'in .frmTitles
        sSeq = Msg(242, 0)   'Components
        ReDim sTit(Me.grdComp.Columns.Count)
        ReDim sSeq2(Me.grdComp.Columns.Count)
        For j = 1 To UBound(sSeq2)
            sTit(j) = Me.grdComp.Columns.Item(j - 1).HeaderText
            sSeq2(j) = "@"
        Next

        AcceptComponents()
        G_Exc.Arr = GetCompArray(UBound(sSeq2), L_Comp)
        PrepareExcelPath("PRINT")   'the path is created automatically. Old files are deleted
        SaveExcelSheets(Me, {sTitle}, {sSeq}, {sTit}, {sSeq2}, {G_Exc.Arr}, 7)

    End Sub

    Private Sub cmdExcel2_Click(sender As Object, e As EventArgs) Handles cmdExcel2.Click
        Dim sTitle As String, sSeq As String
        Dim sTit(), sSeq2() As String
        Dim j As Integer
        Dim Arr(,) As String

        sTitle = Msg(242, -1) & " - " & Msg(1837, -1)   'Components - Composition and properties
        sSeq = Msg(1837, 0)

        ' One sheet with seven titled columns. Every column gets "@" in sSeq2 except column 4, the
        ' fraction column, which is left blank.
        ReDim sTit(7)
        ReDim sSeq2(UBound(sTit))
        For j = 1 To UBound(sSeq2)
            sSeq2(j) = "@"
        Next
        sTit(1) = Msg(445, -1)   'Formula
        sTit(2) = Msg(124, -1)   'Description
        sTit(3) = Msg(1859, -1)   'Chemical component
        sTit(4) = "X"    '.Molga1
        sTit(5) = "X-" & Msg(833, -1)   '.Auxiliary parameter
        sTit(6) = "LHV-" & Msg(833, -1)   '.Auxiliary parameter
        sTit(7) = "HHV-" & Msg(833, -1)  '.Auxiliary parameter
        sSeq2(4) = ""
        ' GetCompArray2 queries the database for each component and returns its rows already
        ' transposed to columns by rows.
        Arr = GetCompArray2(L_Comp)
        PrepareExcelPath("PRINT")   'the path is created automatically. Old files are deleted
        SaveExcelSheets(Me, {sTitle}, {sSeq}, {sTit}, {sSeq2}, {Arr}, 7)

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' A dialog with no components cannot be confirmed.
        If BDT.C.n = 0 Then
            ErrBeep()
            Exit Sub
        End If

        Dim blnChange As Boolean
        Dim s As String

        AcceptComponents()
        ' Validation here shows its messages; on failure the dialog stays open, with the failing
        ' cell recorded in L_RowIdx and L_ColIdx.
        If IsGridAccepted() = False Then Exit Sub

        ' The count comes from L_Comp: rows 0 to 3 give 4 components.
        BDT.C.n = UBound(L_Comp) + 1
        UpdateArrays()
        ' A new component gets the stream editor's default in every stream: type f, value 0, error 0.
        For i As Integer = 1 To BDT.Strm.n
            For j As Integer = 1 To BDT.C.n
                If BDT.C.Tp(i, j) = "" Then BDT.C.Tp(i, j) = ValTP.f : BDT.C.InV(i, j) = 0 : BDT.C.MErr(i, j) = 0
            Next
        Next
        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)

        ' When anything changed, per-component arrays are re-dimensioned to the new count and
        ' their valid flags are cleared. CloseFCH runs and the counts of Api, CRT, THP and ELM are
        ' zeroed.
        If TSK.TaskChanged Then
            ReDim BDT.C.MW(BDT.C.n)
            ReDim BDT.C.DtbTp(BDT.C.n)
            ReDim BDT.C.DtbPos(BDT.C.n)
            ReDim BDT.C.FHeat(BDT.C.n)
            BDT.C.MwOK = False
            BDT.C.FHeatOK = False

            CloseFCH()

            Api.n = 0
            CRT.n = 0
            THP.n = 0
            ELM.n = 0
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdFind_Click(sender As Object, e As EventArgs) Handles cmdFind.Click
        Dim id As String

        ' Find needs a current row. The chosen ID is located in L_Comp, and nothing is selected
        ' when it is not found, which gives -1.
        If L_RowIdx < 0 Then
            ErrBeep()
            Exit Sub
        End If

        AcceptComponents()
        id = FindItem(L_Comp(L_RowIdx, 0))
        If id = "" Then Exit Sub

        L_RowIdx = GetArrayIdx(0, id, L_Comp, 0)
        If L_RowIdx < 0 Then Exit Sub
        grdComp.Rows(L_RowIdx).Cells(0).Selected = True
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Sub DescForm()
        L_Title = Msg(1848, -1)  '.Components and properties
        Me.Text = GetTaskCapt(False, True) & " [" & L_Title & "]"

        Me.lblTitle0.Text = Msg(27, -1)   'List of components
        Me.lblLHV.Text = Msg(1989, -1)    '.lblLHV.Caption = "LHV"
        Me.lblLowAux.Text = Msg(833, -1)   '.lblLowAux.Caption = "Auxiliary para."
        Me.lblHighAux.Text = Msg(833, -1)   '.lblHighAux.Caption = "Auxiliary para."
        Me.lblHHV.Text = Msg(1869, -1)   'HHV
        Me.lblFH.Text = Msg(1990, -1)   'FH
        SetTooltipText(cmdCHeatLow, Msg(833, -1), True)
        SetTooltipText(cmdCHeatHigh, Msg(833, -1), True)

        ' The "&" access-key markers are removed because these labels show plain text.
        Me.lblOK.Text = Msg(616, -1).Replace("&", "")
        Me.lblCancel.Text = Msg(619, -1).Replace("&", "")
        Me.lblHelp.Text = Msg(643, -1).Replace("&", "")
        Me.cmdOK.ToolTipText = Msg(22, -1)   'Accept your changes.
        Me.cmdCancel.ToolTipText = Msg(23, -1)   'Leave the dialog box and cancel changes
        Me.cmdFind.ToolTipText = "Find item"
        SetTooltipText(cmdExcel, Msg(1464, -1), True)   'Export to Excel
        Me.cmdHelp.ToolTipText = Msg(962, -1)   'Print table of users.

        Me.cmdAdd.Text = ""
        Me.cmdDelete.Text = ""
        Me.cmdInfo.Text = "?"
        SetTooltipText(cmdAdd, Msg(418, -1), True)   'Previous information for current variable will be lost. Set the values of current variable to: 1
        SetTooltipText(cmdDelete, Msg(419, -1), True)   'Delete the value set for current variable.
        SetTooltipText(cmdInfo, Msg(2277, -1), True)   'Where this variable is used?

        SetHelpID(Me, 25)
    End Sub

    ''' <summary>
    ''' Copies the one-based BDT.C entries into zero-based L_Comp rows. With n = 0 a single row
    ''' remains, and Trim turns its Nothing ID into "" so the empty-list tests elsewhere work.
    ''' </summary>
    Private Sub CompArray()
        Dim j As Integer

        ReDim L_Comp(0, 2)
        If BDT.C.n > 0 Then ReDim L_Comp(BDT.C.n - 1, 2)
        L_Comp(0, 0) = Trim(L_Comp(0, 0))
        For j = 1 To BDT.C.n
            L_Comp(j - 1, 0) = BDT.C.ID(j)
            L_Comp(j - 1, 1) = BDT.C.Desc(j)
            L_Comp(j - 1, 2) = BDT.C.DtbID(j)
        Next
    End Sub

    Private Sub CompArray2(CompPos As Integer, strCName As String, ByRef strCType As String)
        Dim i As Integer, j As Integer, z As String
        Dim SQL, SQL1, SQL2 As String
        Dim strCNO As String
        Dim dblHeatLow, dblHeatHigh, dblFHeat, dblFH As Double
        Dim ErrNum As Integer
        Dim blnCHLRes As Boolean

        ' Resets the outputs and heat labels first, so every early exit to L0 leaves an empty type
        ' and disabled heat buttons.
        strCType = ""
        lblCHeatLow.Text = ""
        lblCHeatLowAux.Text = ""
        lblCHeatHigh.Text = ""
        lblCHeatHighAux.Text = ""
        lblFHeat.Text = ""

        ReDim L_Comp2(0, 2)
        L_Comp2(0, 0) = Trim(L_Comp2(0, 0))
        If CompPos = 0 Then GoTo L0
        strCName = Trim(strCName)
        If strCName = "" Then GoTo L0
        z = strCName
        ' The database name is resolved to a counter; "0" means no match, so no composition is
        ' shown.
        strCNO = GetCompCounter(z, 0)
        If strCNO = "0" Then GoTo L0

        SQL1 = GetMixCompsSQL(strCNO, "CC2.NAME,M.FRACT,-1 AS TYPE", "CC2.NAME")
        SQL2 = GetChemCompsSQL(1, strCNO, "CE.ID AS NAME,E.ATOMS AS FRACT,CC.TYPE", "NAME", True, "")
        ' The mixture query and the chemical-element query are combined, so the rows come from
        ' whichever applies. Each row has a name, a fraction and a type.
        SQL = SQL1 & "UNION " & SQL2
        FileToArray(PathTo.Data, "RFCH.ACCDB", SQL, L_Comp2)

        ' ReDim Preserve may change only the last dimension, so this keeps every row and exactly
        ' three columns.
        ReDim Preserve L_Comp2(UBound(L_Comp2), 2)     'only identification and molar fraction
        For j = 0 To UBound(L_Comp2)
            L_Comp2(j, 1) = PutDot(L_Comp2(j, 1))
        Next

        ' The type is read from the first row before AppendCompFormula overwrites column 2 with
        ' auxiliary IDs.
        strCType = L_Comp2(0, 2)    'see FCH_RF.mdb: strSQLFrm2, 3
        If strCType = "" Then GoTo L0
        AppendCompFormula(strCType, CompPos, L_Comp2)

        lblCHeatLow.Text = ""
        lblCHeatHigh.Text = ""
        lblFHeat.Text = ""
        blnCHLRes = IsTableCHeatCalc(strCNO, dblFHeat, dblHeatLow, dblHeatHigh, ErrNum)
        If blnCHLRes Then
            ' Table values are divided by 1000 and rounded to one decimal. For example, 50012.3
            ' becomes 50.0123 and shows as " 50" followed by the unit, because Str puts a leading
            ' space before positive numbers.
            dblHeatLow /= 1000
            dblHeatHigh /= 1000
            dblFHeat /= 1000

            lblCHeatLow.Text = Str(RoundAdv(dblHeatLow, 1)) & " " & Msg(1855, -1)   'MJ/kg)
            lblCHeatHigh.Text = Str(RoundAdv(dblHeatHigh, 1)) & " " & Msg(1855, -1)   'MJ/kg)
            lblFHeat.Text = Str(RoundAdv(dblFHeat, 1)) & " " & Msg(1988, -1)   'kJ/kmole)
        End If
        ' Puts any stored low or high heat link back into its auxiliary label.
        AppendCHeatFormula(strCType, CompPos)

L0:
        cmdCHeatLow.Tag = strCType
        cmdCHeatLow.Enabled = strCType <> "0" And strCType <> ""
        cmdCHeatHigh.Enabled = cmdCHeatLow.Enabled

    End Sub

    ''' <summary>
    ''' Builds the left grid on load. CreateColumns adds columns without clearing, so this runs
    ''' once, while FillRows clears rows itself.
    ''' </summary>
    Sub FillGrid()
        CompArray()
        CreateColumns()
        FillRows()

        If Me.grdComp.Rows.Count = 0 Then Exit Sub
        Me.grdComp.Rows(0).Cells(0).Selected = True
        Me.grdComp.Focus()
    End Sub
    ''' <summary>
    ''' CTp is passed ByRef as L_CType by both callers. The new type is therefore set before
    ''' CreateColumns2 and ResizeDBGridCols2 read L_CType.
    ''' </summary>
    Sub FillGrid2(CompPos As Integer, ID As String, CName As String, ByRef CTp As String)

        CompArray2(CompPos, CName, CTp)
        CreateColumns2()
        FillRows2()

        If Me.grdComp2.Rows.Count > 0 Then Me.grdComp2.Rows(0).Cells(0).Selected = True

        lblTitle1.Text = Msg(1837, -1)  '.Composition and properties of chemical component
        lblTitle2.Text = Msg(2222, -1).Replace("&", "")  '.Properties
        If ID <> "" Then
            lblTitle1.Text = ID & ": " & Msg(1837, -1)  '.Composition and properties of chemical component
            lblTitle2.Text = ID & ": " & Msg(2222, -1).Replace("&", "")  '.Properties
        End If

    End Sub
    Sub RefillGrid2()
        ' L_RowIdx must be a valid row of L_Comp, because the ID and database name of the selected
        ' component are read from it.
        L_CompPos = L_RowIdx + 1
        L_ID = L_Comp(L_RowIdx, 0)
        L_CName = L_Comp(L_RowIdx, 2)
        FillGrid2(L_CompPos, L_ID, L_CName, L_CType)
        ResizeDBGridCols2()
    End Sub
    Sub ResizeDBGridCols()
        With Me.grdComp
            If .Columns.Count = 0 Then Exit Sub
            Dim w As Integer
            ' Sixteen pixels are kept back and the rest is split 20/45/35. For example, width 516
            ' gives 100, 225 and 175.
            w = .Width - 16
            .RowHeadersVisible = False
            .Columns(0).Width = 0.2 * w  'ID
            .Columns(1).Width = 0.45 * w  ' ComName
            .Columns(2).Width = 0.35 * w   'ComDtb
        End With
    End Sub
    Sub ResizeDBGridCols2()
        With Me.grdComp2
            If .Columns.Count = 0 Then Exit Sub
            Dim w As Integer
            w = .Width - 16
            .RowHeadersVisible = False

            ' Without a usable type, only name and value are shown, at half width each. Otherwise
            ' the auxiliary column takes 40 %.
            Select Case L_CType
                Case "0", ""
                    .Columns(0).Width = 0.5 * w
                    .Columns(1).Width = 0.5 * w
                    .Columns(2).Visible = False

                Case Else
                    .Columns(0).Width = 0.35 * w
                    .Columns(1).Width = 0.25 * w
                    .Columns(2).Width = 0.4 * w   'ComDtb
                    .Columns(2).Visible = True
            End Select

        End With

        Me.lblTitle1.Left = grdComp2.Left
        Me.lblTitle2.Left = grdComp2.Left
        ' The heat area is shown only when the right grid has rows.
        Me.lblTitle2.Visible = grdComp2.Rows.Count > 0
        Me.lblLHV.Visible = grdComp2.Rows.Count > 0
        Me.lblLowAux.Visible = grdComp2.Rows.Count > 0
        Me.lblHHV.Visible = grdComp2.Rows.Count > 0
        Me.lblHighAux.Visible = grdComp2.Rows.Count > 0
        Me.lblFH.Visible = grdComp2.Rows.Count > 0
        Me.lblFHeat.Visible = grdComp2.Rows.Count > 0
        Me.lblCHeatLow.Visible = grdComp2.Rows.Count > 0
        Me.lblCHeatLowAux.Visible = grdComp2.Rows.Count > 0
        Me.cmdCHeatLow.Visible = grdComp2.Rows.Count > 0
        Me.lblCHeatHigh.Visible = grdComp2.Rows.Count > 0
        Me.lblCHeatHighAux.Visible = grdComp2.Rows.Count > 0
        Me.cmdCHeatHigh.Visible = grdComp2.Rows.Count > 0


        If grdComp2.Rows.Count = 0 Then Exit Sub
        ' Sized for the larger of the left grid's rows minus six and the right grid's own rows,
        ' then capped at six row heights less than the left grid. For example, 20 left rows and 3
        ' right rows size it for 14 rows.
        grdComp2.Height = GetGridHeight(grdComp2, GetMaxInt(grdComp.Rows.Count - 6, grdComp2.Rows.Count))
        If grdComp2.Height > grdComp.Height - 6 * grdComp2.Rows(0).Height Then
            grdComp2.Height = grdComp.Height - 6 * grdComp2.Rows(0).Height
        End If

        ' The property labels are stacked below the right grid one row height apart, in a fixed
        ' order: FH, LHV pair, low heat row, HHV pair, high heat row.
        Me.lblTitle2.Top = grdComp2.Top + grdComp2.Height + grdComp2.Rows(0).Height
        Me.lblFH.Top = Me.lblTitle2.Top + Me.lblTitle2.Height - Me.lblFH.Height
        Me.lblFHeat.Top = Me.lblTitle2.Top + Me.lblTitle2.Height

        Me.lblLHV.Top = Me.lblFHeat.Top + Me.lblFHeat.Height + Me.lblLHV.Height
        Me.lblLowAux.Top = Me.lblLHV.Top
        Me.lblCHeatLow.Top = Me.lblLHV.Top + Me.lblLHV.Height
        Me.lblCHeatLowAux.Top = Me.lblCHeatLow.Top
        Me.cmdCHeatLow.Top = Me.lblCHeatLow.Top

        Me.lblHHV.Top = Me.lblCHeatLow.Top + Me.lblCHeatLow.Height
        Me.lblHighAux.Top = Me.lblHHV.Top
        Me.lblCHeatHigh.Top = Me.lblHHV.Top + Me.lblHHV.Height
        Me.lblCHeatHighAux.Top = Me.lblCHeatHigh.Top
        Me.cmdCHeatHigh.Top = Me.lblCHeatHigh.Top

    End Sub
    Sub CreateColumns()
        With Me.grdComp
            .Columns.Add(GetTextColumn("ID", Msg(781, -1), "Must be unique"))  '.ID
            .Columns.Add(GetTextColumn("Desc", Msg(124, -1), "Any description text"))  '.Component name
            ' The database column holds buttons, so clicks and letter keys open a picker instead
            ' of typing.
            .Columns.Add(GetButtonColumn("DtbID", Msg(879, -1), Msg(1740, -1)))  '.Chemical component
            .EnterPressed = False
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub
    Sub CreateColumns2()
        With Me.grdComp2
            ' Clearing first lets this run on every selection change. The headers depend on
            ' L_CType: mixture, chemical component, or no lookup.
            .Columns.Clear()
            .Rows.Clear()

            If L_CType = "-1" Then
                .Columns.Add(GetTextColumn("ID", Msg(445, -1), ""))   'Formula
                .Columns.Add(GetTextColumn("X", Msg(1871, -1), "Mole fractions"))   'X
            Else
                If L_CType <> "" Then
                    .Columns.Add(GetTextColumn("ID", Msg(1859, -1), ""))   'Chemical component
                    .Columns.Add(GetTextColumn("X", Msg(1871, -1), "Atoms in molecule"))   'X
                Else
                    .Columns.Add(GetTextColumn("ID", Msg(781, -1), ""))   'ID
                    .Columns.Add(GetTextColumn("X", Msg(1871, -1), ""))   'X
                End If
            End If
            ' The auxiliary column is a button only when the type is usable. All three columns are
            ' read-only because values come from pickers.
            If L_CType <> "0" And L_CType <> "" Then
                .Columns.Add(GetButtonColumn("V", Msg(833, -1), Msg(1740, -1)))  '.Auxiliary para.
            Else
                .Columns.Add(GetTextColumn("V", "", ""))  '.Auxiliary para.
            End If
            .Columns.Item(0).ReadOnly = True        'not editable
            .Columns.Item(1).ReadOnly = True        'not editable
            .Columns.Item(2).ReadOnly = True        'not editable
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub
    Sub FillRows()
        Dim i As Integer, j As Integer

        If L_Comp.Length = 0 Then Exit Sub
        Me.grdComp.Rows.Clear()
        ' An empty first ID means there are no components, so the grid is left empty after
        ' clearing.
        If Trim(L_Comp(0, 0)) = "" Then Exit Sub
        For j = 0 To L_Comp.GetUpperBound(0)
            i = Me.grdComp.Rows.Add
            With Me.grdComp.Rows(i)
                .Cells(0).Value = L_Comp(j, 0)
                .Cells(1).Value = L_Comp(j, 1)
                .Cells(2).Value = L_Comp(j, 2)
                .Cells(2).Style.BackColor = ColorTranslator.FromOle(L_LightBlueGreen)
            End With
        Next
        Me.grdComp.ScrollBars = ScrollBars.Vertical
    End Sub
    Sub FillRows2()
        Dim i As Integer, j As Integer

        If L_Comp2.Length = 0 Then Exit Sub
        Me.grdComp2.Rows.Clear()
        ' An empty first name means the lookup returned nothing.
        If L_Comp2(0, 0) = "" Then Exit Sub
        For j = 0 To L_Comp2.GetUpperBound(0)
            i = Me.grdComp2.Rows.Add
            With Me.grdComp2.Rows(i)
                .Cells(0).Value = L_Comp2(j, 0)
                .Cells(1).Value = L_Comp2(j, 1)
                .Cells(2).Value = L_Comp2(j, 2)
                .Cells(0).Style.BackColor = Me.BackColor   'V1.4.35
                .Cells(1).Style.BackColor = Me.BackColor   'V1.4.35
                .Cells(2).Style.BackColor = ColorTranslator.FromOle(L_LightBlueGreen)
            End With
        Next
        Me.grdComp2.ScrollBars = ScrollBars.Vertical
    End Sub
    ''' <summary>
    ''' Transposes L_Comp so the first index is the column and the second the row. For example, 4
    ''' components and 3 columns give Arr0(2, 3). A count below 1 returns a single empty column, and
    ''' the loop writes columns 0 to 2.
    ''' </summary>
    Function GetCompArray(intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
        Dim Arr0(,) As String
        Dim j As Integer, k As Integer

        ReDim Arr0(0, UBound(Arr2D))
        If intColCount < 1 Then
            GetCompArray = Arr0
        Else
            ReDim Arr0(intColCount - 1, UBound(Arr2D))
            For j = 0 To UBound(Arr2D)
                k = j
                Arr0(0, j) = Arr2D(k, 0)   '.ID
                Arr0(1, j) = Arr2D(k, 1)   '.Component's name
                Arr0(2, j) = Arr2D(k, 2)   '.Data_Base_Name
            Next
            GetCompArray = Arr0
        End If
    End Function
    Function FindItem(strVarID As String) As String
        'NOTE: new call must keep the row order from the frmMain grid ! 
        Dim frmX As frmSelec, ret As DialogResult
        Dim strID As String = ""
        ' SEL is saved and restored around the picker, so the picker's changes never leak out. A
        ' cancelled search returns "".
        SEL_Old = CloneObj(SEL)     'to allow to return a canceled DialogResult = False

        SEL.DstTP = "C"
        SEL.SelID = strVarID
        frmX = New frmSelec
        ret = frmX.ShowDialog()
        If ret = Windows.Forms.DialogResult.OK Then
            strID = SEL.SelID
        End If

        SEL = CloneObj(SEL_Old)   'to allow to return a canceled DialogResult = False
        FindItem = strID
    End Function
    Private Sub AcceptComponents()
        Dim j As Integer
        Dim r2 As DataGridViewRow
        ' The count comes from L_Comp, not from the grid, so the grid must have the same rows. An
        ' empty first ID gives n = 0 and copies nothing.
        BDT.C.n = 0
        L_Comp(0, 0) = Trim(L_Comp(0, 0))
        If L_Comp(0, 0) <> "" Then BDT.C.n = L_Comp.GetUpperBound(0) + 1
        UpdateArrays()
        For j = 1 To BDT.C.n
            r2 = Me.grdComp.Rows(j - 1)
            ' EditedFormattedValue includes text still being typed in the current cell, so
            ' uncommitted edits are kept.
            L_Comp(j - 1, 0) = r2.Cells(0).EditedFormattedValue    '.ID
            L_Comp(j - 1, 1) = r2.Cells(1).EditedFormattedValue    '.Component's name
            L_Comp(j - 1, 2) = r2.Cells(2).EditedFormattedValue   '.Data_Base_Name
        Next

        For j = 1 To BDT.C.n
            BDT.C.ID(j) = L_Comp(j - 1, 0)
            BDT.C.Desc(j) = L_Comp(j - 1, 1)
            BDT.C.DtbID(j) = L_Comp(j - 1, 2)
        Next
        'NOTE: L_Comp,     BDT.C.n      are changed 
    End Sub

    Sub AcceptCompFormula(strCType As String, CompPos As Integer, ByRef Comp2(,) As String)
        'in this array, there is always in 1.st column the ID
        Dim i As Integer, j As Integer
        Dim S As String, z As String

        ' Writes the auxiliary links of one component from Comp2 into BDT.C. It is the reverse of
        ' AppendCompFormula.
        ReDim Preserve Comp2(UBound(Comp2), 2)   'shorter
        If strCType = "" Then Exit Sub
        If strCType = "0" Then Exit Sub
        If Comp2(0, 0) = "" Then Exit Sub

        ' Counts rows that carry an auxiliary ID. For example, three rows with two IDs give NEC 2,
        ' or -2 for a mixture type.
        j = 0
        For i = 0 To UBound(Comp2)
            If Trim(Comp2(i, 2)) <> "" Then j = j + 1
        Next
        BDT.C.NEC(CompPos) = j  '.No. of entries
        If strCType = "-1" Then
            BDT.C.NEC(CompPos) = -BDT.C.NEC(CompPos)
        End If

        ' Resized before writing because NEC sets how many EC entries the component has.
        UpdateArrays()   'to change No. of entries in BDT.C.EC
        j = 0
        For i = 0 To UBound(Comp2)
            S = Trim(Comp2(i, 2))
            If S <> "" Then
                ' Each ID is wrapped as "[V<id>]" and converted to the internal reference form. EC
                ' gets the row name and ECX the reference in slots 1 to j, and later slots are
                ' cleared.
                S = "[V<" & S & ">]"
                j = j + 1
                z = Trim(Comp2(i, 0))
                S = ConvertReferences(S, True)         'convert references from user to internal
                BDT.C.EC(CompPos, j) = z    'variable ID
                BDT.C.ECX(CompPos, j) = S   'variable ID
            End If
        Next
        For i = j + 1 To UBound(BDT.C.EC, 2)
            BDT.C.EC(CompPos, i) = ""
            BDT.C.ECX(CompPos, i) = ""
        Next
    End Sub
    Sub AcceptCHeatFormula(CompPos As Integer, AuxID As String)
        If AuxID = "" Then
            BDT.C.CHL(CompPos) = ""
        Else
            ' The low form has no prefix; the high button adds "+" afterwards.
            BDT.C.CHL(CompPos) = ConvertReferences("[V<" & AuxID & ">]", True)
        End If
    End Sub

    Sub AppendCompFormula(strCType As String, CompPos As Integer, ByRef Comp2(,) As String)
        'in this array, there is always in 1.st column the ID
        Dim i As Integer, j As Integer
        Dim S As String, z As String

        ' Shrinking to two columns and growing back to three empties column 2 before it is
        ' refilled from BDT.
        ReDim Preserve Comp2(UBound(Comp2), 1)   'shorter
        ReDim Preserve Comp2(UBound(Comp2), 2)   'shorter
        If strCType = "" Then Exit Sub
        If strCType = "0" Then Exit Sub

        For i = 0 To UBound(Comp2)
            S = Comp2(i, 0)
            ' The row name is searched for in component CompPos's EC entries. When found, the
            ' matching ECX reference is converted back and the ID between "<" and ">" is shown.
            ' UCase makes "a1" appear as "A1".
            j = GetMatrixColIdx(1, S, BDT.C.EC, CompPos)
            If j > 0 Then
                z = UCase(Trim(OdstranBileZnaky(BDT.C.ECX(CompPos, j))))
                z = ConvertReferences(z, False)
                Comp2(i, 2) = GetSubstring(z, "<", ">", 0, 0)   'new mark1
            End If
        Next
    End Sub

    Sub AppendCHeatFormula(strCType As String, CompPos As Integer)
        Dim s As String, CHLow As Boolean
        Dim AuxID As String

        lblCHeatLowAux.Text = ""
        lblCHeatHighAux.Text = ""
        If strCType = "" Then Exit Sub
        If strCType = "0" Then Exit Sub
        s = UCase(Trim(OdstranBileZnaky(BDT.C.CHL(CompPos))))
        ' A space is appended so that reading the first character also works when CHL is empty;
        ' that case counts as a low link with an empty ID.
        s = ConvertReferences(s, False) & " "
        AuxID = GetSubstring(s, "<", ">", 0, 0)   'new mark1

        CHLow = s.Substring(0, 1) <> "+"
        If CHLow Then
            lblCHeatLowAux.Text = AuxID
        Else
            lblCHeatHighAux.Text = AuxID
        End If
    End Sub

    Sub DefDatabaseName()
        If L_RowIdx < 0 Then Exit Sub
        ' Only the database column opens the name picker.
        If Not (L_ColIdx = 2) Then Exit Sub

        SEL.DstTP = "NMA*"
        SEL.SelID = L_Comp(L_RowIdx, L_ColIdx)
        Dim frmX As New frmSelec
        Dim ret As DialogResult
        ret = frmX.ShowDialog()
        If ret = Windows.Forms.DialogResult.OK Then
            Me.Refresh()
            ' L_CompPos must already point to this row's component; RefillGrid2 sets it when the
            ' row is entered. A different database name clears the component's composition links
            ' and heat link, because they belong to the old composition.
            If (BDT.C.DtbID(L_CompPos) <> SEL.SelID) Then

                For i As Integer = 0 To UBound(BDT.C.EC, 2)
                    BDT.C.EC(L_CompPos, i) = ""
                    BDT.C.ECX(L_CompPos, i) = ""
                Next
                BDT.C.CHL(L_CompPos) = ""
            End If
            L_Comp(L_RowIdx, 2) = SEL.SelID
            BDT.C.DtbID(L_CompPos) = SEL.SelID

            Me.grdComp.Rows(L_RowIdx).Cells(2).Value = SEL.SelID

            L_CompPos = L_RowIdx + 1
            L_ID = L_Comp(L_RowIdx, 0)
            L_CName = L_Comp(L_RowIdx, 2)
            ' The right grid is rebuilt for the new name, which also refreshes L_CType.
            FillGrid2(L_CompPos, L_ID, L_CName, L_CType)
            ResizeDBGridCols2()

        End If
    End Sub
    Sub DefAuxName()
        Dim nID As Integer

        If L_RowIdx2 < 0 Then    'NOTE: switched rou is L_ColIdx2,L_ RowIdx2
            Exit Sub
        End If

        If Not (L_ColIdx2 = 2) Then Exit Sub
        SEL.DstTP = "V*"
        ' The current auxiliary ID is preselected. On OK it is written into L_Comp2, and
        ' AcceptCompFormula then rewrites every link of the component from L_Comp2.
        SEL.SelID = L_Comp2(L_RowIdx2, 2)
        Dim frmX As New frmSelec
        Dim ret As DialogResult
        ret = frmX.ShowDialog()
        If Not (ret = Windows.Forms.DialogResult.OK) Then Exit Sub
        L_Comp2(L_RowIdx2, 2) = SEL.SelID
        AcceptCompFormula(L_CType, L_CompPos, L_Comp2)
        Me.grdComp2.Rows(L_RowIdx2).Cells(2).Selected = True
        Me.grdComp2.Rows(L_RowIdx2).Cells(2).Value = SEL.SelID
    End Sub

    Function IsGridAccepted(Optional ShowError As Boolean = True) As Boolean
        Dim row As DataGridViewRow
        Dim i As Integer, j As Integer, k As Integer

        With Me.grdComp
            IsGridAccepted = False
            ' An empty grid or no current cell fails at once. Otherwise the current cell's edited
            ' text is committed so that the checks below see it.
            If .Rows.Count = 0 Then Exit Function
            If IsNothing(.CurrentCell) Then Exit Function
            If Not IsNothing(.CurrentCell.EditedFormattedValue) Then
                .CurrentCell.Value = .CurrentCell.EditedFormattedValue
            End If
        End With

        i = -1
        For Each row In grdComp.Rows
            j = grdComp.Columns.Count - 1
            i = i + 1
            ' Every column except the last is checked by IsGridCellOK; the last, the database
            ' name, is checked by IsDtbNameOK. The first failure records its cell and returns
            ' False.
            For k = 0 To j
                If k < j Then
                    If Not (IsGridCellOK(grdComp, "COMP", lblTitle0.Text, i, k, ShowError, 0)) Then
                        L_RowIdx = i : L_ColIdx = k : Exit Function
                    End If
                End If
                If k = j Then
                    If Not (IsDtbNameOK(grdComp, lblTitle0.Text, i, k, ShowError)) Then
                        L_RowIdx = i : L_ColIdx = k : Exit Function
                    End If
                End If
            Next k
        Next
        IsGridAccepted = True

    End Function
    Function IsDtbNameOK(ByRef Grd As ClsDataGridView, Capt As String, RowIdx As Integer, ColIdx As Integer, Optional ShowError As Boolean = True) As Boolean
        Dim CNm As String, CNo As Integer
        Dim ErrMsg As String, Col(0) As String, i As Integer, i0 As Integer, k As Integer
        Dim blnChem As Boolean

        With Grd
            CNm = ""
            If Not (IsNothing(.Rows(RowIdx).Cells(ColIdx).Value)) Then
                CNm = .Rows(RowIdx).Cells(ColIdx).Value.ToString
            End If
            i0 = RowIdx + 1
            ErrMsg = ""
            If CNm <> "" Then
                Dim s As String
                s = CNm
                ' A name that resolves to no counter below 1 is an error. With ShowError False it
                ' is still stored, while a valid name is always stored in BDT.C.DtbID at position
                ' RowIdx + 1.
                i = GetCompCounter(s, 0)
                If i < 1 Then
                    'ComDlMsgNam#Data_base_name '{0}': specified '{1}' is not a name of chemical component.
                    ErrMsg = .Columns(0).HeaderText & " '" & CNm & "':" & vbCrLf
                    ErrMsg = ErrMsg & Msg(984, -1)
                    If ShowError = False Then
                        BDT.C.DtbID(i0) = CNm
                    End If
                Else
                    BDT.C.DtbID(i0) = CNm
                End If    'getCompCounter 
            End If
            .Rows(RowIdx).Cells(ColIdx).Selected = False
            If (ErrMsg <> "") Then
                If (ShowError) Then
                    .Rows(RowIdx).Cells(ColIdx).Selected = True
                    .FirstDisplayedCell = .CurrentCell
                    ErrBeep()
                    MsgBox(ErrMsg, vbCritical, Capt)
                End If
                Return False
            Else
                'check all DBName OK
                blnChem = False
                For i = 0 To UBound(L_Comp)
                    ReDim Col(0)
                    EnhanceVector(Col, L_Comp(i, ColIdx))
                    If Col(0) <> "" Then
                        blnChem = True
                        Exit For
                    End If
                Next

                For k = 0 To UBound(L_Comp)
                    If Not (blnChem) Then Exit For
                    CNm = Trim(L_Comp(k, ColIdx))
                    RowIdx = k
                    .Rows(RowIdx).Cells(ColIdx).Selected = False
                    If CNm = "" Then
                        ' ErrMsg is set only while messages are shown, so with ShowError False an
                        ' empty name does not make the result False.
                        If (ShowError) Then
                            .Rows(RowIdx).Cells(ColIdx).Selected = True
                            .FirstDisplayedCell = .CurrentCell
                            ErrMsg = .Columns(0).HeaderText & " '" & L_Comp(k, 0) & "' - " & .Columns(2).HeaderText & ": " & vbCrLf
                            ErrMsg = ErrMsg & Msg(1611, -1)
                            ErrBeep()
                            MsgBox(ErrMsg, vbCritical, Capt)
                        End If
                    End If
                Next
                Return ErrMsg = ""
            End If
        End With
    End Function
    Function GetCompArray2(Comp(,) As String) As String(,)
        Dim i As Integer, j As Integer, k As Integer, j2 As Integer, h As Integer
        Dim Cmp As Double, Cmp1 As Double, Nr As Integer
        Dim AuxLow As Boolean
        Dim S As String, s1 As String

        ' An invalid or empty list returns Nothing.
        If Not (IsArrayOK(Comp)) Then Exit Function
        If Comp(0, 0) = "" Then Exit Function

        Dim SQL, SQL1, SQL2 As String
        Dim strCNO As String
        Dim ErrNum As Integer
        Dim blnCHLRes As Boolean
        ' The buffer allows about 20 output rows per component. Each matched component uses one
        ' separator row, one row per composition entry and an optional summary row.
        Dim Arr((UBound(Comp) + 1) * 20, 6) As String
        Dim vbp() As String
        Dim CP As Integer
        Dim arr0(6) As String

        h = -1
        For i = 0 To UBound(Comp)
            S = Comp(i, 2)

            ' Str adds a leading space before positive numbers, which Trim removes; for example,
            ' 12 gives "12". "0" means no database match, and such components are skipped.
            strCNO = Trim(Str(GetCompCounter(S, 0)))  '0=didn't find
            If Val(strCNO) <> 0 Then
                ' This increment leaves one empty row before each matched component's rows.
                h = h + 1
                CP = GetVarPos("C", "", Comp(i, 0))
                SQL1 = GetMixCompsSQL(strCNO, "CC2.NAME,M.FRACT,-1 AS TYPE", "CC2.NAME")
                SQL2 = GetChemCompsSQL(1, strCNO, "CE.ID AS NAME,E.ATOMS AS FRACT,CC.TYPE", "NAME", True, "")
                SQL = SQL1 & "UNION " & SQL2
                Dim mfp(-1, -1) As String

                FileToArray(PathTo.Data, "RFCH.ACCDB", SQL, mfp)   'only identification and molar fraction
                ReDim Preserve mfp(UBound(mfp), 2)

                ReDim Preserve vbp(UBound(mfp, 1))
                For j2 = 0 To UBound(mfp, 1)
                    vbp(j2) = mfp(j2, 2)
                Next

                arr0 = New String(6) {}
                Cmp = 0
                For j2 = 0 To UBound(mfp, 1)
                    If vbp(j2) <> "" Then
                        ' Puts the stored auxiliary IDs into column 2 of mfp before the row is
                        ' copied.
                        AppendCompFormula(vbp(j2), CP, mfp)
                        blnCHLRes = IsTableCHeatCalc(strCNO, 0, 0, 0, ErrNum)
                        If blnCHLRes Then
                            h = h + 1
                            Arr(h, 0) = Comp(i, 0)
                            Arr(h, 1) = Comp(i, 1)
                            Arr(h, 2) = mfp(j2, 0)
                            Arr(h, 3) = mfp(j2, 1)
                            Arr(h, 4) = mfp(j2, 2)
                            ' Fractions of rows whose type is not "0" are summed in Cmp. The heat
                            ' link goes to column 5 when low and column 6 when high, read from the
                            ' "+" prefix.
                            If vbp(j2) <> "0" Then
                                If (IsAppDbl(mfp(j2, 1), Cmp1)) Then
                                    Cmp = Cmp + Cmp1   'to cmp
                                End If
                                S = ConvertReferences(UCase(Trim(OdstranBileZnaky(BDT.C.CHL(CP)))), False)
                                s1 = GetSubstring(S, "<", ">", 0, 0)
                                AuxLow = (S + " ").Substring(0, 1) <> "+"
                                If AuxLow Then
                                    arr0(5) = s1
                                Else
                                    arr0(6) = s1
                                End If
                                ' The summary row's ID, description, label and rounded total are
                                ' set only when a heat link exists or the total is above zero.
                                If s1 <> "" Or IsGTZero(Cmp) Then
                                    arr0(0) = Comp(i, 0)
                                    arr0(1) = Comp(i, 1)
                                    arr0(2) = Msg(446, -1)    'Chem. component
                                    arr0(3) = Str(RoundAdv(Cmp, 1))
                                End If
                            End If

                        End If

                    End If
                Next j2

                If arr0(0) <> "" Then
                    h = h + 1
                    Arr(h, 0) = arr0(0)
                    Arr(h, 1) = arr0(1)
                    Arr(h, 2) = arr0(2)
                    Arr(h, 3) = arr0(3)
                    Arr(h, 5) = arr0(5)
                    Arr(h, 6) = arr0(6)
                End If


            End If
        Next i
        k = UBound(Arr, 2)
        ' Trims the buffer to the h + 1 rows used, or one empty row, then transposes it into the
        ' column-by-row layout that SaveExcelSheets receives.
        If h < 0 Then ReDim Arr(0, k) Else RedimPreserveStr2(Arr, h, k)
        Arr = GetTranspArray(Arr)
        Return Arr

    End Function


    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean    '.ProcessDialogK
        ' Escape acts as Cancel and F1 as Help; the base class still processes the key afterwards.
        If keyData = Keys.Escape Then
            Me.cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            Me.cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
