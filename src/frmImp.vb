' Edits the import settings of the variables held in BDT through a tabbed dialog with a main grid
' (grdImp, backed by Rate2D) and a subordinate grid (grdImpC, backed by Conc2D), which is used
' only on the "S" page (when BDT.C.n exceeds 1 and BDT.Strm.n exceeds BDT.nEnS) and on an "IMB"
' page with nodes. Loading snapshots BDT into BDT_Old and builds the pages. Selecting a page sets
' PAR.VarTP and refills Rate2D, and moving to another main row commits the previous row's Conc2D
' before loading the new one. Each edit goes from the cell into Rate2D or Conc2D, then through an
' Update_* or UpdateC_* routine into BDT; IgnoreClick and L_Checking keep cell writes made by code
' from re-entering the CellValueChanged handlers. OK validates every page before closing, and any
' other close restores BDT_Old, asking first when BDT has changed.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Public Class frmImp

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows of the subordinate grid for the current main row, Conc2D(row, column), with the same
    ''' column layout as Rate2D (column 0 is the ID). Put_Concs or Put_Imbals rebuild it for each
    ''' main row. Edits reach BDT through UpdateC_*, and a change of main row writes it back through
    ''' AcceptConcs or AcceptImbals.
    ''' </summary>
    Dim Conc2D(,) As String                 'Tablica z wierszami ze stężeniam
    ''' <summary>
    ''' Rows of grdImp for the current page, filled by RetrieveRates: 0 ID, 1 TP, 2 value, 3 error,
    ''' 4 source, 5 tag, 6 unit, 7 max error, 8 min value, 9 master. Cell edits are copied here
    ''' first, and the Update_* routines read the row from this array, not from the grid.
    ''' </summary>
    Dim Rate2D(,) As String                 'Tablica z wierszami ze strumieniami[1,1]
    ''' <summary>
    ''' Deep copy of BDT taken at load; frmImp_FormClosing compares BDT against it and copies it
    ''' back unless the dialog ended with OK.
    ''' </summary>
    Dim BDT_Old As New TypeBDT
    ''' <summary>
    ''' Position in BDT of the variable on the current main row, as found by GetRatePos or
    ''' GetVarPos; the Update_* and UpdateC_* routines and IsImpCCellEnabled all index with it.
    ''' </summary>
    Dim L_RatePos As Integer
    ''' <summary>
    ''' Position whose subordinate rows Conc2D currently holds; it is -1 after a page change, so the
    ''' next FillConcs performs its first fill instead of committing a previous row.
    ''' </summary>
    Dim L_RatePos_Old As Integer
    ''' <summary>
    ''' Position of the current subordinate row, from GetConcPos or a lookup in BDT.C.ID;
    ''' UpdateC_VAL and UpdateC_ERR use it as the second index.
    ''' </summary>
    Dim L_ConcPos As Integer
    ''' <summary>
    ''' True when the current page uses grdImpC; set in tabImp_Selected and read by FillRates,
    ''' FillConcs and SetButtonsC.
    ''' </summary>
    Dim L_ConcUsed As Boolean
    ''' <summary>
    ''' Trimmed edit text before and after the latest keystroke in either grid; the KeyUp handlers
    ''' put the earlier text back when the new one fails validation.
    ''' </summary>
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String
    ''' <summary>
    ''' False until frmImp_Load has finished, so the Resize and CellValueChanged events raised while
    ''' the grids are first filled do nothing.
    ''' </summary>
    Dim L_Activated As Boolean
    ''' <summary>
    ''' True while cmdOK_Click refills and checks every page; both CellValueChanged handlers ignore
    ''' changes during that time.
    ''' </summary>
    Dim L_Checking As Boolean
    ''' <summary>
    ''' Last clicked main-grid cell; AcceptLastChange, the KeyPress handlers and FillConcs read it.
    ''' </summary>
    Dim L_RowIdx As Integer
    Dim L_ColIdx As Integer
    ''' <summary>
    ''' Last clicked subordinate-grid cell, used the same way for grdImpC.
    ''' </summary>
    Dim L_RowIdxC As Integer
    Dim L_ColIdxC As Integer
    ''' <summary>
    ''' The editing TextBoxes whose key events are hooked while a text column is being edited, kept
    ''' so the handlers can be detached and the caret reset.
    ''' </summary>
    Dim L_EditBoxRate As TextBox
    Dim L_EditBoxConc As TextBox
    Dim L_SumLen As Integer
    Dim L_MaxLen() As Integer


    ''' <summary>
    ''' Builds the dialog: loads the font and sources, snapshots BDT, creates one page per variable
    ''' kind that has data, selects the page named by PAR.VarTP and primes the message bar from row
    ''' 0. Any exception sets G_LoadErr and cancels the dialog; G_LoadErr also makes frmImp_Resize
    ''' do nothing, so a half-built form is not laid out.
    ''' </summary>
    Private Sub frmImp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ii As Integer
        Dim VarArr() As String

        ' The wait cursor is put back in the Finally block, so it is reset on normal exit, on the
        ' early Cancel exits and after an exception.
        CursorWait2Current()
        Try
            Font = GetFontObj(Font, CFG.Charset, CFG.FName)
            G_LoadErr = False

            ' TSK.TaskChanged is remembered here because frmImp_FormClosing writes it back when
            ' the dialog is left without OK.
            TaskChangedOld = TSK.TaskChanged
            FrmChanged = False
            L_Activated = False
            L_Checking = False

            ' ReadSources refreshes src, and ImpTag is sized to src.n so a source index from
            ' GetSourceIdx (1 to src.n) can address it; with no sources only slot 0 exists, and
            ' ImpButtonClick rejects indexes below 1.
            ReadSources("", "")
            ReDim ImpTag(0)
            If src.n > 0 Then
                ReDim ImpTag(src.n)
            End If

            L_Activated = False

            '===== organizacja wewnętrzna

            BDT_Old = CloneObj(BDT)

            '===== organizacja tabeli

            For ii = tabImp.TabCount - 1 To 1 Step -1
                ' Pages are removed from the last index down to 1 so each RemoveAt leaves the
                ' remaining indexes valid; page 0 survives and is renamed, so the control always
                ' keeps one page.
                tabImp.TabPages.RemoveAt(ii)
            Next ii

            ' Page 0 defaults to "S"; with PAR.TabIdx 0 it is renamed below to the kind
            ' GetAnyForImport returns.
            tabImp.TabPages(0).Name = "S"
            tabImp.TabPages.Item(0).Text = "S"

            ReDim VarArr(-1)
            ' PAR.TabIdx decides which pages exist. With 0, a page is added for each BDT vector
            ' whose count is above 0, except the one already used for page 0. With 1, 2 or 3, the
            ' list routine for the entity at PAR.VarIdx is asked per kind and a page is added only
            ' when the last entry of VarArr is not empty; page 0 stays "S" there.
            Select Case PAR.TabIdx
                Case 0
                    Dim strTAB As String
                    strTAB = GetAnyForImport()

                    tabImp.TabPages(0).Name = strTAB
                    tabImp.TabPages.Item(0).Text = strTAB

                    With tabImp.TabPages
                        ' Example: if GetAnyForImport returns "T" and BDT.T.n and BDT.P.n are both
                        ' positive, page 0 becomes "T" and only "P" is added here, so "T" does not
                        ' appear twice.
                        If BDT.T.n > 0 And strTAB <> "T" Then .Add("T", "T")
                        If BDT.P.n > 0 And strTAB <> "P" Then .Add("P", "P")
                        If BDT.X.n > 0 And strTAB <> "X" Then .Add("X", "X")
                        If BDT.Eps.n > 0 And strTAB <> "EPS" Then .Add("EPS", "EPS")
                        If BDT.A.n > 0 And strTAB <> "V" Then .Add("V", "V")
                    End With
                Case 1
                    With tabImp.TabPages
                        ' VarArr is refilled by each list call and only its last entry is tested,
                        ' so an empty result means that kind has nothing for this entity and gets
                        ' no page.
                        StrmVarList(PAR.VarIdx, "T", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("T", "T")
                        StrmVarList(PAR.VarIdx, "EPS", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("EPS", "EPS")
                    End With
                Case 2
                    With tabImp.TabPages
                        NodeVarList(PAR.VarIdx, "T", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("T", "T")
                        NodeVarList(PAR.VarIdx, "P", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("P", "P")
                        NodeVarList(PAR.VarIdx, "X", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("X", "X")
                    End With
                Case 3
                    With tabImp.TabPages
                        ExchVarList(PAR.VarIdx, "T", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("T", "T")
                        ExchVarList(PAR.VarIdx, "P", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("P", "P")
                        ExchVarList(PAR.VarIdx, "X", VarArr) : If VarArr(UBound(VarArr)) <> "" Then .Add("X", "X")
                    End With
            End Select

            L_RatePos = 0
            L_ConcPos = 0

            With tabImp
                ' The selection is cleared first; the loop then picks the page whose Name equals
                ' PAR.VarTP in upper case, but only when the matching BDT vector has entries.
                ' tabImp_Selected handles the resulting selection and fills Rate2D and the grids;
                ' its guard skips the negative index.
                .SelectedIndex = -1
                For ii = 0 To .TabPages.Count - 1
                    If tabImp.TabPages.Item(ii).Name = UCase(PAR.VarTP) Then
                        Select Case .TabPages(ii).Name
                            Case "S" : If BDT.Strm.n > 0 Then .SelectedIndex = ii
                            Case "T" : If BDT.T.n > 0 Then .SelectedIndex = ii
                            Case "P" : If BDT.P.n > 0 Then .SelectedIndex = ii
                            Case "X" : If BDT.X.n > 0 Then .SelectedIndex = ii
                            Case "EPS" : If BDT.Eps.n > 0 Then .SelectedIndex = ii
                            Case "V" : If BDT.A.n > 0 Then .SelectedIndex = ii
                        End Select
                        If .SelectedIndex >= 0 Then Exit For
                    End If
                Next ii
            End With

            ' DescForm runs after the pages exist because it rewrites each page's caption and
            ' tooltip from its Name.
            DescForm()
            ' No page was created, or nothing at all is available for import: the form reports it
            ' and sets Cancel instead of showing empty grids.
            If tabImp.TabPages.Count = 0 Then
                ShowError(Msg(595), "")
                DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            ' BDT.C counts only from its second entry, so a task whose only content is one BDT.C
            ' entry is still empty: with every other count 0 and BDT.C.n = 1 the sum is 0 and the
            ' dialog cancels.
            If BDT.Strm.n + (BDT.C.n - 1) + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n < 1 Then
                ShowError(Msg(893), "")
                DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            IgnoreClick = False
            ' Current positions are primed from the first main row. The concentration position,
            ' its label and the message bar are set only when row 0 has an ID, because they need a
            ' real variable.
            L_RatePos = GetRatePos(0)
            L_ConcPos = 0
            If Rate2D(0, 0) <> "" Then
                L_ConcPos = GetConcPos(0)
                lblQtyC.Text = GetConcText()
                SetImportTag(Rate2D(0, 4), Rate2D(0, 5), PAR.VarTP, L_RatePos)
            End If

            ' L_Activated is set only now, so resize events raised while the grids were filled
            ' were ignored; the explicit frmImp_Resize call then lays everything out once before
            ' the form is centred on its owner.
            L_Activated = True
            IgnoreClick = False
            frmImp_Resize(Nothing, Nothing)
            CenterToParent()

        Catch eventExceptione As System.Exception
            ' Any failure leaves the dialog cancelled, and G_LoadErr stops later Resize handling.
            G_LoadErr = True
            Call ErrBeep()
            DialogResult = Windows.Forms.DialogResult.Cancel
        Finally
            Call CursorDefault2Current()
        End Try

    End Sub

    ''' <summary>
    ''' Puts the current cell at the top-left when the main grid is visible and its first column is
    ''' editable, then focuses the grid. On Error Resume Next covers a grid without rows, where
    ''' Rows(0) would raise.
    ''' </summary>
    Private Sub frmImp_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        On Error Resume Next
        If grdImp.Visible Then
            If Not grdImp.Columns(0).ReadOnly Then
                grdImp.Rows(0).Cells(0).Selected = True
                grdImp.CurrentCell = grdImp.Rows(0).Cells(0)
            End If
            grdImp.Focus()
        End If
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Lays out the two grids and the header labels. It does nothing before loading finishes, after
    ''' a load error or while minimised, and clamps the form to at least 635 by 410 pixels before
    ''' using its size.
    ''' </summary>
    Private Sub frmImp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim ii, FormMinWidth, gridHeight, FormMinHeight As Integer

        If Not L_Activated Then Exit Sub
        If G_LoadErr Then Exit Sub
        If WindowState = FormWindowState.Minimized Then Exit Sub

        FormMinWidth = 635
        FormMinHeight = 410

        If Width < FormMinWidth Then Width = FormMinWidth
        If Height < FormMinHeight Then Height = FormMinHeight

        ' The vertical space for the grids is taken from ToolStrip1's height, which therefore
        ' defines the whole grid area.
        gridHeight = ToolStrip1.Height

        '===== ustawienie rozmiarow i polozenia obu grids
        grdImpC.Height = gridHeight / 3
        ' grdImpC takes the bottom third of that area, lblQtyC sits directly above it and grdImp
        ' fills what is left above the label. Example: a height of 300 gives grdImpC 100 pixels
        ' ending at the bottom of ToolStrip1; with Option Strict Off the division result is
        ' converted to Integer on assignment.
        grdImpC.Top = ToolStrip1.Top + ToolStrip1.Height - grdImpC.Height
        lblQtyC.Top = grdImpC.Top - lblQtyC.Height
        grdImp.Height = lblQtyC.Top - grdImp.Top - lblQtyC.Height

        '===== jeżeli stream, to zawsze tylko jeden rate
        Select Case UCase(PAR.VarTP)
            ' grdImp is then given the whole height, except on the "S" page when BDT.C.n is not 1,
            ' which is the only case that keeps room for grdImpC.
            Case "S" : If BDT.C.n = 1 Then grdImp.Height = gridHeight
            Case Else : grdImp.Height = gridHeight
        End Select

        ' Column widths are measured after the heights change, so the header labels below can
        ' follow them.
        ResizeGrids()

        '===== ustawianie szerokości preambuły
        lblTask.Width = grdImp.Columns(0).Width
        ' lblTask spans grid columns 0 to 3, and lblQty starts at its right edge and spans column
        ' 4 to the last, so the two captions line up with the column groups.
        For ii = 1 To 3
            lblTask.Width = lblTask.Width + grdImp.Columns(ii).Width
        Next ii

        lblQty.Left = lblTask.Left + lblTask.Width
        lblQty.Width = grdImp.Columns(4).Width
        For ii = 5 To grdImp.Columns.Count - 1
            lblQty.Width = lblQty.Width + grdImp.Columns(ii).Width
        Next ii

    End Sub

    ''' <summary>
    ''' Runs on every close. After a successful OK it keeps BDT as edited; any other close (Cancel,
    ''' Escape, the close box) discards the edits, asking first when BDT differs from the snapshot.
    ''' </summary>
    Private Sub frmImp_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim StrTmp As String
        Dim ii As Integer

        If DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        ' AcceptLastChange moves the cell selection away and back before BDT is compared with the
        ' snapshot.
        AcceptLastChange()

        TSK.TaskChanged = IsBDTChanged(BDT_Old)
        If TSK.TaskChanged Then
            StrTmp = Msg(894) + vbNewLine + Msg(938)
            ii = MsgBox(StrTmp, MsgBoxStyle.YesNo + MsgBoxStyle.Question, Text)
            ' Any answer other than Yes keeps the form open: the close is cancelled and
            ' DialogResult is reset to None, so a DialogResult set by cmdCancel does not close the
            ' form after all.
            If ii <> MsgBoxResult.Yes Then
                DialogResult = Windows.Forms.DialogResult.None
                eventArgs.Cancel = True
                Exit Sub
            End If
        End If
        ' Yes restores the snapshot and the earlier TaskChanged flag, so nothing done in this
        ' dialog survives, and FrmCanceled is set.
        BDT = CloneObj(BDT_Old)
        TSK.TaskChanged = TaskChangedOld
        FrmCanceled = True
    End Sub

    ''' <summary>
    ''' Switches the grids to the kind named by the selected page. The page Name, not its caption
    ''' (which DescForm extends with units), becomes PAR.VarTP, which every Update_* routine and
    ''' lookup in this form reads.
    ''' </summary>
    Private Sub tabImp_Selected(sender As Object, e As System.Windows.Forms.TabControlEventArgs) Handles tabImp.Selected

        ' A negative index comes from clearing the selection, as frmImp_Load does before choosing
        ' a page.
        If e.TabPageIndex < 0 Then Exit Sub

        ' Runs before PAR.VarTP changes, so the selection handling still refers to the old page's
        ' grid rows.
        AcceptLastChange()

        PAR.VarTP = tabImp.TabPages.Item(tabImp.SelectedIndex).Name

        L_EditBoxConc = Nothing
        ' L_RatePos_Old = -1 makes the next FillConcs take its first-fill branch for the new page,
        ' and the cached editing box of grdImpC is dropped.
        L_RatePos_Old = -1
        L_ConcUsed = False

        Select Case PAR.VarTP
            Case "S"
                ' The subordinate grid is used on "S" only when BDT.C.n is above 1 and BDT.Strm.n
                ' exceeds BDT.nEnS, and on "IMB" only when nodes exist; every other page hides it.
                L_ConcUsed = (BDT.C.n > 1) And ((BDT.Strm.n - BDT.nEnS) > 0)
            Case "IMB"
                L_ConcUsed = (BDT.Node.n > 0)
        End Select

        ' Conc2D is discarded before FillRates, so the previous page's rows are not shown in
        ' grdImpC, and is then recreated as a single empty row of ten columns for FillConcs to
        ' overwrite.
        Erase Conc2D
        FillRates()
        ReDim Conc2D(0, 9)

        grdImpC.Visible = L_ConcUsed
        lblQtyC.Visible = L_ConcUsed

        ' FillConcs loads the rows for the current main row; headers and widths are set again
        ' afterwards because grdImpC copies its header texts and widths from grdImp.
        If L_ConcUsed Then
            FillConcs()
            DescDBGrid()
            ResizeGrids()
        End If

    End Sub

    Private Sub grdImp_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellContentClick

    End Sub

    ''' <summary>
    ''' Remembers the clicked cell and, for columns whose value is chosen from a list (1, 4, 5, 6,
    ''' 8, 9), opens the selector through ImpButtonClick when IsImpCellEnabled allows it. Columns 0,
    ''' 2, 3 and 7 are left to the grid's own editing. A click on another row first refreshes the
    ''' subordinate grid through FillConcs. Clicks on the header row (index -1) are ignored.
    ''' </summary>
    Private Sub grdImp_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellClick

        If e.RowIndex < 0 Then Exit Sub
        If L_RowIdx <> e.RowIndex Then FillConcs()
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex

        grdImp.CurrentCell = grdImp.Rows(e.RowIndex).Cells(e.ColumnIndex)
        grdImp.CurrentCell.Selected = True

        Select Case e.ColumnIndex
            Case 0, 2, 3   'ID, wartość, błąd
            Case 1
                If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 1)
            Case 4
                If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 4)
            Case 5
                If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 5)
            Case 6
                If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 6)
            Case 7
            Case 8
                If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 8)
            Case 9
                If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 9)
        End Select

    End Sub

    ''' <summary>
    ''' Copies a committed cell value into Rate2D and then into BDT. It is skipped before
    ''' activation, during OK validation and while IgnoreClick is set by code that writes cells
    ''' itself (ImpButtonClick, Update_Ref), which would otherwise re-enter this handler.
    ''' </summary>
    Private Sub grdImp_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellValueChanged
        Dim tmpStr As String

        If Not L_Activated Then Exit Sub
        If L_Checking Then Exit Sub
        If IgnoreClick Then Exit Sub

        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex < 0 Then Exit Sub

        '===== updatowanie zdefiniowanego importa na potrzeby grid
        tmpStr = ""
        ' A cell whose Value is Nothing is stored as "", so an edit never leaves Nothing in
        ' Rate2D.
        If Not IsNothing(grdImp.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then _
            tmpStr = grdImp.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
        ' Rate2D is updated before L_RatePos is recomputed and before the Update_* call, because
        ' those routines read the row from Rate2D, not from the grid.
        Rate2D(e.RowIndex, e.ColumnIndex) = tmpStr

        '===== jeżeli nie ma przeplywu, to tylko preambula
        L_RatePos = GetRatePos(e.RowIndex)

        '===== updtowanie importa w RAM
        Select Case e.ColumnIndex
            Case 0   'ID strumienia
            Case 1   'TP
                Update_TP(L_RatePos, e.RowIndex)
            Case 2   'iV
                Update_VAL(L_RatePos, e.RowIndex)
            Case 3   'iB
                Update_ERR(L_RatePos, e.RowIndex)
            ' Columns 4 to 9 all go through Update_Ref, which rebuilds the whole packed import
            ' reference from the row, so changing any one part rewrites all of them.
            Case 4   'Źródło
                Update_Ref(L_RatePos, e.RowIndex)
            Case 5   'Znacznik
                Update_Ref(L_RatePos, e.RowIndex)
            Case 6   'Jm.
                Update_Ref(L_RatePos, e.RowIndex)
            Case 7   'Max.błąd
                Update_Ref(L_RatePos, e.RowIndex)
            Case 8   'Min.wart.
                Update_Ref(L_RatePos, e.RowIndex)
            Case 9   'Master
                Update_Ref(L_RatePos, e.RowIndex)
        End Select
    End Sub

    ''' <summary>
    ''' Detaches the key handlers attached in grdImp_EditingControlShowing; the grid reuses its
    ''' editing TextBox, so handlers left attached would run once more each time editing starts
    ''' again.
    ''' </summary>
    Private Sub grdImp_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If L_EditBoxRate Is Nothing Then Exit Sub
        RemoveHandler L_EditBoxRate.KeyDown, AddressOf L_EditBoxRate_KeyDown
        RemoveHandler L_EditBoxRate.KeyPress, AddressOf L_EditBoxRate_KeyPress
        RemoveHandler L_EditBoxRate.KeyUp, AddressOf L_EditBoxRate_KeyUp

    End Sub

    ''' <summary>
    ''' Moves keyboard navigation between the two grids. With grdImpC hidden, Grid_KeyDownInside
    ''' keeps movement inside grdImp; otherwise Grid_KeyDownAcross reports whether the move ran off
    ''' the upper-left or bottom-right end, and the selection then jumps to the other grid.
    ''' </summary>
    Private Sub grdImp_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles grdImp.KeyDown
        Dim UpperLeft As Boolean
        Dim BottomRight As Boolean
        Dim strTMP As Integer

        If Not grdImpC.Visible Then Grid_KeyDownInside(grdImp, 1, e, L_ColIdx) : Exit Sub

        strTMP = L_RowIdx
        Grid_KeyDownAcross(grdImp, 1, e, L_ColIdx, UpperLeft, BottomRight)

        ' When navigation changed the row, the subordinate grid is refreshed for it, as a click on
        ' another row would do.
        If L_RowIdx <> grdImp.CurrentCell.RowIndex Then FillConcs()

        If UpperLeft Then
            With grdImp
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImpC
                ' Moving back lands on the other grid's last cell. Moving forward lands on row 0,
                ' column 1, the first column that is not the read-only ID.
                .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1)
                .Focus()
            End With
        ElseIf BottomRight Then
            With grdImp
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImpC
                .Rows(0).Cells(1).Selected = True
                .CurrentCell = .Rows(0).Cells(1)
                .Focus()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Handles typing while a cell is not in edit mode. Cells rejected by IsImpCellEnabled beep and
    ''' swallow the key (Chr(0)). In column 1 the key passes through AllowedKeys and, if kept,
    ''' becomes the cell's whole value, which grdImp_CellValueChanged then stores. In the
    ''' list-chosen columns a letter, digit or "/" opens the selector instead of being typed.
    ''' </summary>
    Private Sub grdImp_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles grdImp.KeyPress
        Dim Key As Integer

        ' Nothing happens until a valid cell position has been recorded.
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then
            Call ErrBeep()
            e.KeyChar = Chr(0)
            Exit Sub
        End If

        Key = Asc(e.KeyChar)

        Select Case L_ColIdx
            Case 0   'ID strumienia
            Case 1   'TP
                AllowedKeys("TP", Key)
                ' When AllowedKeys leaves Key at 0 the handler returns and nothing is written into
                ' the cell.
                If Key = 0 Then Exit Sub
                e.KeyChar = Chr(Key)
                grdImp.CurrentCell.Value = e.KeyChar
            Case 2   'iV
            Case 3   'iB
            Case 4   'Źródło
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 4)
                    e.KeyChar = Chr(0)
                End If
            Case 5   'Znacznik
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 5)
                    e.KeyChar = Chr(0)
                End If
            Case 6   'Jm.
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 6)
                    e.KeyChar = Chr(0)
                End If
            Case 7   'Max.błąd
            Case 8   'Min.wart.
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 8)
                    e.KeyChar = Chr(0)
                End If
            Case 9   'Master
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 9)
                    e.KeyChar = Chr(0)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Attaches the key filters only for columns typed as text: 0, 2, 3 and 7. Columns 1, 4, 5, 6,
    ''' 8 and 9 return early; FillRows makes them read-only and they are filled through the selector
    ''' or the direct-key path in grdImp_KeyPress.
    ''' </summary>
    Private Sub grdImp_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdImp.EditingControlShowing
        Select Case L_ColIdx
            Case 0
            Case 1 : Exit Sub
            Case 2
            Case 3
            Case 4, 5, 6
                Exit Sub
            Case 7
            Case 8, 9
                Exit Sub
        End Select

        ' The editing control is kept in L_EditBoxRate so the KeyUp handler can reset its caret
        ' and grdImp_CellLeave can detach the handlers.
        L_EditBoxRate = CType(e.Control, TextBox)
        If L_EditBoxRate Is Nothing Then Exit Sub
        AddHandler L_EditBoxRate.KeyDown, AddressOf L_EditBoxRate_KeyDown
        AddHandler L_EditBoxRate.KeyPress, AddressOf L_EditBoxRate_KeyPress
        AddHandler L_EditBoxRate.KeyUp, AddressOf L_EditBoxRate_KeyUp
    End Sub

    ''' <summary>
    ''' Captures the trimmed edit text before the key takes effect; L_EditBoxRate_KeyUp puts this
    ''' text back when the result is invalid.
    ''' </summary>
    Private Sub L_EditBoxRate_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        L_KeyDownTxt = grdImp.CurrentCell.EditedFormattedValue.ToString.Trim
    End Sub

    ''' <summary>
    ''' Filters characters during in-cell editing. Backspace (8) always passes. Columns 1, 2, 3 and
    ''' 7 keep only what AllowedKeys accepts for the "TP", "V" or "E" class; the ID and list-chosen
    ''' columns reject every key with a beep. Setting KeyChar to Chr(0) is what discards the
    ''' character.
    ''' </summary>
    Private Sub L_EditBoxRate_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        Dim Key As Integer

        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then
            Call ErrBeep()
            e.KeyChar = Chr(0)
            Exit Sub
        End If

        Key = Asc(e.KeyChar)
        If Key = 8 Then Exit Sub

        With grdImp
            Select Case .CurrentCell.ColumnIndex
                Case 0
                    Key = 0    'ID strumienia
                Case 1
                    AllowedKeys("TP", Key)
                Case 2
                    AllowedKeys("V", Key)
                Case 3
                    AllowedKeys("E", Key)
                Case 4
                    Key = 0    'Źródło
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 5
                    Key = 0    'Znacznik
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 6
                    Key = 0    'Jm.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 7
                    AllowedKeys("V", Key)
                Case 8
                    Key = 0    'Min.wart.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 9
                    Key = 0    'Master
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
            End Select
        End With

        e.KeyChar = Chr(Key)

    End Sub

    ''' <summary>
    ''' Validates the edit after each keystroke. Columns 2 and 7 must pass IsValueTextOK and column
    ''' 3 IsErrorTextOK; a failure beeps, puts the KeyDown text back and moves the caret to its end,
    ''' so the bad keystroke disappears. Example: a cell reading "3.5" before the key returns to
    ''' "3.5" with the caret at position 3. Valid text goes to Rate2D and BDT at once, before the
    ''' edit is committed.
    ''' </summary>
    Private Sub L_EditBoxRate_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        L_KeyUpTxt = grdImp.CurrentCell.EditedFormattedValue.ToString.Trim

        With grdImp
            Select Case .CurrentCell.ColumnIndex
                Case 0   'ID strumienia
                Case 1   'TP
                    Update_TP(L_RatePos, L_RowIdx)
                Case 2   'iV
                    If Not IsValueTextOK(L_KeyUpTxt) Then
                        Call ErrBeep()
                        .CurrentCell.Value = L_KeyDownTxt
                        .RefreshEdit()
                        L_EditBoxRate.SelectionLength = 0
                        L_EditBoxRate.SelectionStart = L_KeyDownTxt.Length
                    Else
                        Rate2D(L_RowIdx, 2) = L_KeyUpTxt
                        Update_VAL(L_RatePos, L_RowIdx)
                    End If
                Case 3   'iE
                    If Not IsErrorTextOK(L_KeyUpTxt) Then
                        Call ErrBeep()
                        .CurrentCell.Value = L_KeyDownTxt
                        .RefreshEdit()
                        L_EditBoxRate.SelectionLength = 0
                        L_EditBoxRate.SelectionStart = L_KeyDownTxt.Length
                    Else
                        Rate2D(L_RowIdx, 3) = L_KeyUpTxt
                        Update_ERR(L_RatePos, L_RowIdx)
                    End If
                Case 4   'Źródło
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 5   'Znacznik
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 6   'Jm.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 7   'Max.błąd
                    If Not IsValueTextOK(L_KeyUpTxt) Then
                        Call ErrBeep()
                        .CurrentCell.Value = L_KeyDownTxt
                        .RefreshEdit()
                        L_EditBoxRate.SelectionLength = 0
                        L_EditBoxRate.SelectionStart = L_KeyDownTxt.Length
                    Else
                        Rate2D(L_RowIdx, 7) = L_KeyUpTxt
                        Update_Ref(L_RatePos, L_RowIdx)
                    End If
                Case 8   'Min.wart.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 9   'Master
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
            End Select
        End With

        ' A KeyValue of 0 makes the earlier snapshot the current text.
        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt
    End Sub

    Private Sub grdImpC_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellContentClick

    End Sub

    ''' <summary>
    ''' Records the clicked subordinate cell, takes its position from GetVectorIdx over BDT.C.ID and
    ''' shows it on the message bar; passing a non-zero ConcPos makes SetImportTag describe it by
    ''' that position. List-chosen columns open ImpCButtonClick when IsImpCCellEnabled allows it.
    ''' </summary>
    Private Sub grdImpC_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellClick
        If e.RowIndex < 0 Then Exit Sub
        L_RowIdxC = e.RowIndex
        L_ColIdxC = e.ColumnIndex
        L_ConcPos = GetVectorIdx(1, Conc2D(L_RowIdxC, 0), BDT.C.ID)
        SetImportTag(Conc2D(L_RowIdxC, 4), Conc2D(L_RowIdxC, 5), "C", L_RatePos, L_ConcPos)
        Select Case e.ColumnIndex
            Case 0, 2, 3   'ID, wartość, błąd
            Case 1
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 1)
            Case 4
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 4)
            Case 5
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 5)
            Case 6
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 6)
            Case 7
            Case 8
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 8)
            Case 9
                If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 9)
        End Select


    End Sub

    ''' <summary>
    ''' Same flow as grdImp_CellValueChanged for the subordinate grid: the value goes into Conc2D,
    ''' L_ConcPos is recomputed from the row, and the matching UpdateC_* routine writes BDT. They
    ''' receive L_RatePos, the current main row's position, because BDT.C entries are addressed by
    ''' main position and concentration position together.
    ''' </summary>
    Private Sub grdImpC_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellValueChanged
        Dim tmpStr As String

        If Not L_Activated Then Exit Sub
        If L_Checking Then Exit Sub
        If IgnoreClick Then Exit Sub

        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex < 0 Then Exit Sub

        '===== updatowanie zdefiniowanego importa na potrzeby grid
        tmpStr = ""
        If Not IsNothing(grdImpC.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then _
            tmpStr = grdImpC.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
        Conc2D(e.RowIndex, e.ColumnIndex) = tmpStr

        '===== jeżeli nie ma przeplywu, to tylko preambula

        L_ConcPos = GetConcPos(e.RowIndex)


        '===== updtowanie importa w RAM
        Select Case e.ColumnIndex
            Case 0   'ID Stężenia  (nie może być zmieniane - readonly)
            Case 1   'TP
                UpdateC_TP(L_RatePos, e.RowIndex)
            Case 2   'iV
                UpdateC_VAL(L_RatePos, e.RowIndex)
            Case 3   'iB
                UpdateC_ERR(L_RatePos, e.RowIndex)
            Case 4   'Źródło
                UpdateC_Ref(L_RatePos, e.RowIndex)
            Case 5   'Znacznik
                UpdateC_Ref(L_RatePos, e.RowIndex)
            Case 6   'Jm.
                UpdateC_Ref(L_RatePos, e.RowIndex)
            Case 7   'Max.błąd
                UpdateC_Ref(L_RatePos, e.RowIndex)
            Case 8   'Min.wart.
                UpdateC_Ref(L_RatePos, e.RowIndex)
            Case 9   'Master
                UpdateC_Ref(L_RatePos, e.RowIndex)
        End Select

    End Sub


    ''' <summary>
    ''' Detaches the handlers attached in grdImpC_EditingControlShowing, for the same reason as
    ''' grdImp_CellLeave.
    ''' </summary>
    Private Sub grdImpC_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If L_EditBoxConc Is Nothing Then Exit Sub
        RemoveHandler L_EditBoxConc.KeyDown, AddressOf L_EditBoxConc_KeyDown
        RemoveHandler L_EditBoxConc.KeyPress, AddressOf L_EditBoxConc_KeyPress
        RemoveHandler L_EditBoxConc.KeyUp, AddressOf L_EditBoxConc_KeyUp
    End Sub

    ''' <summary>
    ''' Reverse of grdImp_KeyDown: leaving grdImpC at the upper-left lands on grdImp's last cell,
    ''' and leaving at the bottom-right lands on grdImp row 0, column 1.
    ''' </summary>
    Private Sub grdImpC_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles grdImpC.KeyDown
        Dim UpperLeft As Boolean
        Dim BottomRight As Boolean
        Dim strTMP As Integer

        strTMP = L_RowIdxC
        Grid_KeyDownAcross(grdImpC, 1, e, L_ColIdxC, UpperLeft, BottomRight)

        If UpperLeft Then
            With grdImpC
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImp
                .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1)
                .Focus()
            End With
        ElseIf BottomRight Then
            With grdImpC
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImp
                .Rows(0).Cells(1).Selected = True
                .CurrentCell = .Rows(0).Cells(1)
                .Focus()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Same direct-key handling as grdImp_KeyPress, applied to grdImpC through IsImpCCellEnabled
    ''' and ImpCButtonClick.
    ''' </summary>
    Private Sub grdImpC_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles grdImpC.KeyPress
        Dim Key As Integer

        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then
            Call ErrBeep()
            e.KeyChar = Chr(0)
            Exit Sub
        End If

        Key = Asc(e.KeyChar)

        Select Case L_ColIdxC
            Case 0   'ID Stężenia
            Case 1   'TP
                AllowedKeys("TP", Key)
                If Key = 0 Then Exit Sub
                e.KeyChar = Chr(Key)
                grdImpC.CurrentCell.Value = e.KeyChar
            Case 2   'iV
            Case 3   'iB
            Case 4   'Źródło
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 4)
                    e.KeyChar = Chr(0)
                End If
            Case 5   'Znacznik
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 5)
                    e.KeyChar = Chr(0)
                End If
            Case 6   'Jm.
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 6)
                    e.KeyChar = Chr(0)
                End If
            Case 7   'Max.błąd
            Case 8   'Min.wart
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 8)
                    e.KeyChar = Chr(0)
                End If
            Case 9   'Master
                If IsLetter(Key) Or IsNumeric(e.KeyChar) Or e.KeyChar = "/" Then
                    ImpCButtonClick(grdImpC.CurrentCell.RowIndex, 9)
                    e.KeyChar = Chr(0)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Attaches the key filters of grdImpC's editing TextBox for the same column set as the main
    ''' grid.
    ''' </summary>
    Private Sub grdImpC_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdImpC.EditingControlShowing
        Select Case L_ColIdx
            Case 0
            Case 1 : Exit Sub
            Case 2
            Case 3
            Case 4, 5, 6
                Exit Sub
            Case 7
            Case 8, 9
                Exit Sub
        End Select

        L_EditBoxConc = CType(e.Control, TextBox)
        If L_EditBoxConc Is Nothing Then Exit Sub
        AddHandler L_EditBoxConc.KeyDown, AddressOf L_EditBoxConc_KeyDown
        AddHandler L_EditBoxConc.KeyPress, AddressOf L_EditBoxConc_KeyPress
        AddHandler L_EditBoxConc.KeyUp, AddressOf L_EditBoxConc_KeyUp
    End Sub

    ''' <summary>
    ''' Snapshot of the edit text before the key, restored by L_EditBoxConc_KeyUp on invalid input.
    ''' </summary>
    Private Sub L_EditBoxConc_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        L_KeyDownTxt = grdImpC.CurrentCell.EditedFormattedValue.ToString.Trim
    End Sub

    ''' <summary>
    ''' Character filter for grdImpC editing, with the same per-column rules as
    ''' L_EditBoxRate_KeyPress.
    ''' </summary>
    Private Sub L_EditBoxConc_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        Dim Key As Integer

        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then
            Call ErrBeep()
            e.KeyChar = Chr(0)
            Exit Sub
        End If

        Key = Asc(e.KeyChar)
        If Key = 8 Then Exit Sub

        With grdImpC
            Select Case .CurrentCell.ColumnIndex
                Case 0
                    Key = 0    'Id szczegółu
                Case 1
                    AllowedKeys("TP", Key)
                Case 2
                    AllowedKeys("V", Key)
                Case 3
                    AllowedKeys("E", Key)
                Case 4
                    Key = 0    'Źródło
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 5
                    Key = 0    'Znacznik
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 6
                    Key = 0    'Jm.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 7
                    AllowedKeys("V", Key)
                Case 8
                    Key = 0    'Min.wart.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 9
                    Key = 0    'Master
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
            End Select
        End With

        e.KeyChar = Chr(Key)

    End Sub

    ''' <summary>
    ''' Per-keystroke validation for grdImpC, as in L_EditBoxRate_KeyUp; accepted values go to
    ''' Conc2D and through UpdateC_* into BDT for the current main row.
    ''' </summary>
    Private Sub L_EditBoxConc_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        L_KeyUpTxt = grdImpC.CurrentCell.EditedFormattedValue.ToString.Trim

        With grdImpC
            Select Case .CurrentCell.ColumnIndex
                Case 0   'ID szczegółu
                Case 1   'TP
                    UpdateC_TP(L_RatePos, L_RowIdxC)
                Case 2   'iV
                    If Not IsValueTextOK(L_KeyUpTxt) Then
                        Call ErrBeep()
                        .CurrentCell.Value = L_KeyDownTxt
                        .RefreshEdit()
                        L_EditBoxConc.SelectionLength = 0
                        L_EditBoxConc.SelectionStart = L_KeyDownTxt.Length
                    Else
                        Conc2D(L_RowIdxC, 2) = L_KeyUpTxt
                        UpdateC_VAL(L_RatePos, L_RowIdxC)
                    End If
                Case 3   'iE
                    If Not IsErrorTextOK(L_KeyUpTxt) Then
                        Call ErrBeep()
                        .CurrentCell.Value = L_KeyDownTxt
                        .RefreshEdit()
                        L_EditBoxConc.SelectionLength = 0
                        L_EditBoxConc.SelectionStart = L_KeyDownTxt.Length
                    Else
                        Conc2D(L_RowIdxC, 3) = L_KeyUpTxt
                        UpdateC_ERR(L_RatePos, L_RowIdxC)
                    End If
                Case 4   'Źródło
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 5   'Znacznik
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 6   'Jm.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 7   'Max.błąd
                    If Not IsValueTextOK(L_KeyUpTxt) Then
                        Call ErrBeep()
                        .CurrentCell.Value = L_KeyDownTxt
                        .RefreshEdit()
                        L_EditBoxConc.SelectionLength = 0
                        L_EditBoxConc.SelectionStart = L_KeyDownTxt.Length
                    Else
                        Conc2D(L_RowIdxC, 7) = L_KeyUpTxt
                        UpdateC_Ref(L_RatePos, L_RowIdxC)
                    End If
                Case 8   'Min.wart.
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
                Case 9   'Master
                    Call ErrBeep()  'Nowa klawiatura: comboboxy ain't no more
            End Select
        End With

        If e.KeyValue = 0 Then L_KeyUpTxt = L_KeyDownTxt
    End Sub


    ''' <summary>
    ''' Only sets Cancel; frmImp_FormClosing then decides, with the user, whether the edits are
    ''' discarded.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Validates the import settings of every page and closes with OK only when all pass. For each
    ''' page it sets PAR.VarTP, refills Rate2D through FillRates and makes three passes: value,
    ''' error and tag of each main row; the subordinate rows on "S" and "IMB"; and conflicts with
    ''' master variables. The first failure selects that page and cell, shows a message and ends at
    ''' ExitFunc without setting OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim ii, jj, kk, CurCol, TpIdx As Integer
        Dim RateID, ConcID, TagKey As String
        Dim ErrMsg As String
        Dim CheckConc As Boolean

        AcceptLastChange()

        ' On Error GoTo ExitFunc makes a runtime error end validation like a failed check, so
        ' L_Checking is cleared and DialogResult stays unset.
        On Error GoTo ExitFunc
        ' L_Checking keeps the cell writes done by FillRates from reaching the BDT updates in the
        ' CellValueChanged handlers.
        L_Checking = True

        Dim ValTagAr(), ValMinAr(), MasterTagAr(), KeyAr() As String
        Dim KeySYM As String
        ' MasterTagParams collects the master tags and ListOfMasterVariables turns them into
        ' KeyAr, the list of bracketed variable keys searched in the third pass.
        MasterTagParams(ValTagAr, ValMinAr, MasterTagAr)
        ListOfMasterVariables(MasterTagAr, KeyAr)     '1 - TABLICA ("Tn", "Pn"...)

        For kk = 0 To tabImp.TabPages.Count - 1
            PAR.VarTP = tabImp.TabPages.Item(kk).Name

            ' CheckConc follows the rule tabImp_Selected uses for L_ConcUsed, but for the page
            ' being checked rather than the page on screen.
            CheckConc = False
            Select Case PAR.VarTP
                Case "S"
                    CheckConc = (BDT.C.n > 1) And ((BDT.Strm.n - BDT.nEnS) > 0)
                Case "IMB"
                    CheckConc = (BDT.Node.n > 0)
            End Select

            ' Rate2D and grdImp now hold this page's rows, so row ii of the array is row ii of the
            ' grid when a failing cell is selected.
            FillRates()

            For ii = 0 To UBound(Rate2D)
                RateID = Rate2D(ii, 0)
                L_RatePos = GetRatePos(ii)

                ' Check_ValErr reports the failing column in CurCol; columns 2 (value) and 3
                ' (error) get specific messages, any other column shows only the row heading.
                If Not Check_ValErr(PAR.VarTP, L_RatePos, CurCol) Then
                    With tabImp
                        .SelectedIndex = kk
                    End With
                    grdImp.Rows(ii).Cells(CurCol).Selected = True
                    grdImp.FirstDisplayedCell = grdImp.CurrentCell
                    ErrMsg = grdImp.Columns(0).HeaderText & " '" & RateID & "':" & vbNewLine

                    Select Case CurCol
                        Case 2 : ErrMsg = ErrMsg & Msg(5) & grdImp.Columns(CurCol).HeaderText & "' !" & vbNewLine & vbNewLine & Msg(7) & " " & Msg(8) & "."
                        Case 3 : ErrMsg = ErrMsg & Msg(3) & grdImp.Columns(CurCol).HeaderText & "' !" & vbNewLine & vbNewLine & Msg(7) & " " & Msg(6) & "."
                    End Select
                    ShowError(ErrMsg)
                    grdImp.Focus()
                    GoTo ExitFunc
                End If

                ' Check_TagName builds its own ErrMsg; for a tag failure in column 5 the row and
                ' column names are appended to it.
                If Not Check_TagName(PAR.VarTP, L_RatePos, CurCol, ErrMsg) Then
                    With tabImp
                        .SelectedIndex = kk
                    End With
                    grdImp.Rows(ii).Cells(CurCol).Selected = True
                    grdImp.FirstDisplayedCell = grdImp.CurrentCell
                    Select Case CurCol
                        Case 5
                            ErrMsg = ErrMsg & grdImp.Columns(0).HeaderText & " '" & RateID & "':" & vbNewLine
                            ErrMsg = ErrMsg & Msg(1637) & grdImp.Columns(CurCol).HeaderText & "' !"
                            ErrMsg = ErrMsg & vbNewLine & vbNewLine & Msg(1638)
                    End Select
                    ShowError(ErrMsg)
                    grdImp.Focus()
                    GoTo ExitFunc
                End If
            Next ii

            '===== sprawdzenie zgodnosci z procedura przeliczen za pomoca sprawdznia czy jest MFR
            '      (nie jest potrzebne zabulzanie L_RatePos, bo poz zostala ustalona oddzielnie dla checktaska)
            For ii = 0 To UBound(Rate2D)
                ' Only "S" and "IMB" pages with CheckConc set have subordinate rows; the loop
                ' leaves at once otherwise.
                If PAR.VarTP <> "S" And PAR.VarTP <> "IMB" Then Exit For
                If CheckConc = False Then Exit For
                RateID = Rate2D(ii, 0)
                L_RatePos = GetRatePos(ii)
                Select Case PAR.VarTP
                    Case "S"
                        ' Rows whose BDT.EnS entry is 1 are skipped; the others load Conc2D for
                        ' that row through Put_Concs or Put_Imbals before it is checked.
                        If BDT.EnS(L_RatePos) = 1 Then Continue For
                        Put_Concs(True, L_RatePos, Conc2D)
                    Case "IMB"
                        Put_Imbals(False, L_RatePos, Conc2D)
                End Select

                ' Each subordinate row is checked for value and error and then for its tag, and on
                ' failure the cells of both grids are selected.
                For jj = 0 To UBound(Conc2D)
                    ConcID = Conc2D(jj, 0)
                    L_ConcPos = GetConcPos(jj)

                    If Not CheckC_ValErr(L_RatePos, L_ConcPos, CurCol) Then
                        With tabImp
                            .SelectedIndex = kk
                        End With
                        grdImp.Rows(ii).Cells(CurCol).Selected = True
                        grdImp.FirstDisplayedCell = grdImp.CurrentCell
                        grdImpC.Rows(jj).Cells(CurCol).Selected = True
                        grdImpC.FirstDisplayedCell = grdImpC.CurrentCell
                        ErrMsg = grdImp.Columns(0).HeaderText & " '" & RateID & "':" & vbNewLine
                        Select Case CurCol
                            Case 2 : ErrMsg = ErrMsg & grdImpC.Columns(0).HeaderText & " '" & ConcID & "':" & vbNewLine & vbNewLine & Msg(5) & grdImpC.Columns(CurCol).HeaderText & "' !" & vbNewLine & vbNewLine & Msg(7) & " " & Msg(8) & "."
                            Case 3 : ErrMsg = ErrMsg & grdImpC.Columns(0).HeaderText & " '" & ConcID & "':" & vbNewLine & vbNewLine & Msg(3) & grdImpC.Columns(CurCol).HeaderText & "' !" & vbNewLine & vbNewLine & Msg(7) & " " & Msg(6) & "."
                        End Select
                        ShowError(ErrMsg)
                        grdImpC.Focus()
                        GoTo ExitFunc
                    End If

                    If Not CheckC_TagName(L_RatePos, L_ConcPos, CurCol, ErrMsg) Then
                        With tabImp
                            .SelectedIndex = kk
                        End With
                        grdImp.Rows(ii).Cells(CurCol).Selected = True
                        grdImp.FirstDisplayedCell = grdImp.CurrentCell
                        grdImpC.Rows(jj).Cells(CurCol).Selected = True
                        grdImpC.FirstDisplayedCell = grdImpC.CurrentCell
                        Select Case CurCol
                            Case 5
                                ErrMsg = ErrMsg & grdImp.Columns(0).HeaderText & " '" & RateID & "':" & vbNewLine
                                ErrMsg = ErrMsg & grdImpC.Columns(0).HeaderText & " '" & ConcID & "':" & vbNewLine & vbNewLine
                                ErrMsg = ErrMsg & Msg(1637) & grdImpC.Columns(CurCol).HeaderText & "' !"
                                ErrMsg = ErrMsg & vbNewLine & vbNewLine & Msg(1638)
                        End Select
                        ShowError(ErrMsg)
                        grdImpC.Focus()
                        GoTo ExitFunc
                    End If

                Next jj
            Next ii


            '===== sprawdzanie, czy zadeklarowane importy nie generują konfliktów z master tag
            For ii = 0 To UBound(Rate2D)

                ' Third pass: the row's variable becomes a key in KeyAr's form, with the symbol
                ' from GetStrmSymbol replacing the page name on "S". Str puts a space before a
                ' positive number, which Trim removes; example: page "T" and position 3 give
                ' "[T<3>]".
                RateID = Rate2D(ii, 0)
                L_RatePos = GetVarPos(PAR.VarTP, RateID)

                KeySYM = PAR.VarTP
                If KeySYM = "S" Then KeySYM = GetStrmSymbol(L_RatePos)
                TagKey = "[" & KeySYM & "<" & Trim(Str(L_RatePos)) & ">]"
                TpIdx = GetVectorIdx(0, TagKey, KeyAr)
                ' A row found in KeyAr is used as a master and must itself have no master (column
                ' 9), a max error (column 7) and a tag (column 5). The checks run in that order
                ' and each failing one overwrites ErrMsg and CurCol, so the last failure is
                ' reported: a row with a master and no tag reports column 5.
                If TpIdx >= 0 Then
                    ErrMsg = ""
                    CurCol = -1
                    If Rate2D(ii, 9) <> "" Then
                        With tabImp
                            .SelectedIndex = kk
                        End With
                        ErrMsg = grdImp.Columns(0).HeaderText & " '" & RateID & "': " & Msg(1617) & vbNewLine
                        ErrMsg = ErrMsg & Msg(1616) & grdImp.Columns(9).HeaderText & "' !"
                        CurCol = 9
                    End If
                    If Rate2D(ii, 7) = "" Then
                        With tabImp
                            .SelectedIndex = kk
                        End With
                        ErrMsg = grdImp.Columns(0).HeaderText & " '" & RateID & "': " & Msg(1617) & vbNewLine
                        ErrMsg = ErrMsg & Msg(3) & grdImp.Columns(7).HeaderText & "' !"
                        CurCol = 7
                    End If
                    If Rate2D(ii, 5) = "" Then
                        With tabImp
                            .SelectedIndex = kk
                        End With
                        ErrMsg = grdImp.Columns(0).HeaderText & " '" & RateID & "': " & Msg(1617) & vbNewLine
                        ErrMsg = ErrMsg & Msg(3) & grdImp.Columns(5).HeaderText & "' !"
                        CurCol = 5
                    End If
                    If ErrMsg <> "" Then
                        grdImp.Rows(ii).Cells(CurCol).Selected = True
                        grdImp.FirstDisplayedCell = grdImp.CurrentCell
                        ShowError(ErrMsg)
                        grdImp.Focus()
                        GoTo ExitFunc
                    End If
                End If

                If CheckConc Then
                    Put_Concs(True, L_RatePos, Conc2D)
                    For jj = 0 To UBound(Conc2D)
                        L_ConcPos = GetVarPos("C", "", Conc2D(jj, 0))
                        TagKey = "[C<" & Trim(Str(L_RatePos)) & ":" & Trim(Str(L_ConcPos)) & ">]"
                    Next jj
                End If
            Next ii

        Next kk

        ' Reached only when every page passed; frmImp_FormClosing sees OK and keeps BDT as edited.
        DialogResult = Windows.Forms.DialogResult.OK

' Shared exit for success, failed checks and runtime errors.
ExitFunc:
        L_Checking = False
    End Sub

    ''' <summary>
    ''' Checks the task's sources in one run: the log is started with a heading and AreTaskSourcesOK
    ''' is run. Success shows an info box titled with the task caption; failure beeps, appends a
    ''' closing line to the log and opens it for reading. The wait cursor is reset before either
    ''' message appears.
    ''' </summary>
    Private Sub cmdCheck_Click(sender As System.Object, e As System.EventArgs) Handles cmdCheck.Click

        CursorWait2Current()
        StartError(RF.LOG, True, Msg(712))

        If AreTaskSourcesOK("") Then
            CursorDefault2Current()
            Dim Capt As String = GetTaskCapt(False, True)
            Dim Mess As String = Msg(2070)

            ShowInfo(Mess, Capt)
        Else
            CursorDefault2Current()
            ErrBeep()
            AppendToFile(RF.LOG, "", Msg(1924))
            BrowseText(RF.LOG)
        End If


    End Sub

    ''' <summary>
    ''' Opens frmImpST modally. Afterwards, if sources existed before but src.n is now 0, the
    ''' sources are read again and ImpTag is re-created for the new count, which also drops every
    ''' cached tag list.
    ''' </summary>
    Private Sub cmdEnbloc_Click(sender As System.Object, e As System.EventArgs) Handles cmdEnbloc.Click
        Dim srcCount As Integer
        Dim FormST As New frmImpST()
        Dim DLOGmanipulacja As System.Windows.Forms.DialogResult

        srcCount = src.n

        DLOGmanipulacja = FormST.ShowDialog()
        FormST = Nothing

        If src.n = 0 AndAlso srcCount > 0 Then
            Call ReadSources("", "")
            ReDim ImpTag(src.n)
        End If

    End Sub

    ''' <summary>
    ''' Builds the sheet heading from Msg(1635) plus, for PAR.TabIdx 1 to 3, a label and the ID of
    ''' the entity at PAR.VarIdx, then exports every page through ImportToExcel.
    ''' </summary>
    Private Sub cmdExcel_Click(sender As System.Object, e As System.EventArgs) Handles cmdExcel.Click
        Dim strHead As String
        strHead = Msg(1635)

        Select Case PAR.TabIdx
            Case 1 : strHead = strHead & " - " & Msg(132) & " " & BDT.Strm.ID(PAR.VarIdx)
            Case 2 : strHead = strHead & " - " & Msg(50) & " " & BDT.Node.ID(PAR.VarIdx)
            Case 3 : strHead = strHead & " - " & Msg(542) & " " & BDT.Exch.ID(PAR.VarIdx)
        End Select

        ImportToExcel(tabImp, grdImp, strHead)

    End Sub

    ''' <summary>
    ''' Opens help keyed by the text of the form's Tag.
    ''' </summary>
    Private Sub cmdHelp_Click(sender As System.Object, e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub


    ''' <summary>
    ''' Writes every visible text of the form: the title, page captions and tooltips, button
    ''' tooltips and labels, and the message bar. frmImp_Load calls it after the pages exist, since
    ''' page captions are rebuilt here from the page Names.
    ''' </summary>
    Public Sub DescForm()
        Dim ii As Integer
        Dim StrTmp As String
        StrTmp = ""
        Dim snTmp As String
        snTmp = ""

        ' The title is the task caption followed, in brackets, by Msg(945) and, for PAR.TabIdx 1
        ' to 3, the entity label and the ID at PAR.VarIdx.
        Me.Text = GetTaskCapt(False, True)    'TITLE= nazwa projektu + wariant
        StrTmp = Msg(945)
        snTmp = ""
        Select Case PAR.TabIdx
            Case 1 : snTmp = " - " & Msg(132) & ": " & BDT.Strm.ID(PAR.VarIdx)
            Case 2 : snTmp = " - " & Msg(50) & ": " & BDT.Node.ID(PAR.VarIdx)
            Case 3 : snTmp = " - " & Msg(542) & ": " & BDT.Exch.ID(PAR.VarIdx)
        End Select
        Me.Text = Me.Text & " [" & StrTmp & snTmp & "]"

        '====== Info o zakładce z rodzajem variable
        StrTmp = ""
        Dim oTab As System.Windows.Forms.TabPage

        '===== description of page header (column 0)
        For ii = 0 To tabImp.TabPages.Count - 1
            oTab = tabImp.TabPages.Item(ii)
            ' The "S" caption lists the groups present, each with a leading comma that Mid(..., 2)
            ' drops. Example: BDT.Strm.n = 10, BDT.nEnS = 2 and BDT.nStS = 1 give 7 for the first
            ' test and the caption "MF,M,HF"; with BDT.nStS and BDT.nEnS both 0 it is just "MF".
            If oTab.Name = "S" Then
                If BDT.Strm.n - BDT.nEnS - BDT.nStS > 0 Then StrTmp = StrTmp & ",MF"
                If BDT.nStS > 0 Then StrTmp = StrTmp & ",M"
                If BDT.nEnS > 0 Then StrTmp = StrTmp & ",HF"
            End If
            Select Case oTab.Name
                Case "S" : oTab.Text = Mid(StrTmp, 2)
                ' Other pages show their Name followed by the unit from GetTaskUnit, so captions
                ' follow the task's units while Names stay fixed for lookups such as PAR.VarTP.
                Case "T" : oTab.Text = oTab.Name & " " & GetTaskUnit("T", True)
                Case "P" : oTab.Text = oTab.Name & " " & GetTaskUnit("P", True)
                Case "X" : oTab.Text = oTab.Name & " " & GetTaskUnit("X", True)
                Case "EPS" : oTab.Text = oTab.Name & " " & GetTaskUnit("EPS", True)
                Case "V" : oTab.Text = oTab.Name & " " & GetTaskUnit("V", True)
            End Select

            '===== DESCRIPTION OF TAB TOOLTIPS
            Select Case oTab.Name
                Case "S" : oTab.ToolTipText = Msg(260) '"Strumienie"
                Case "T" : oTab.ToolTipText = Msg(243) '"Temperatura"
                Case "P" : oTab.ToolTipText = Msg(870)
                Case "X" : oTab.ToolTipText = Msg(872)
                Case "EPS" : oTab.ToolTipText = Msg(868)
                Case "V" : oTab.ToolTipText = Msg(261)
            End Select

        Next ii

        '===== Description of buttons
        cmdOK.ToolTipText = Msg(22)
        cmdExcel.ToolTipText = Msg(1464)
        cmdCancel.ToolTipText = Msg(23)
        cmdHelp.ToolTipText = Msg(962)
        cmdCheck.ToolTipText = Msg(2072)
        cmdEnbloc.ToolTipText = Msg(2073)

        lblQty.Text = Msg(156)
        lblTask.Text = Msg(159)

        ' Replace removes every "&" from these texts before they are shown on the labels.
        lblOK.Text = Msg(616).Replace("&", "")
        lblExcel.Text = Msg(1301).Replace("&", "")
        lblCancel.Text = Msg(619).Replace("&", "")
        lblHelp.Text = Msg(643).Replace("&", "")
        lblCheck.Text = Msg(1966)
        lblEnbloc.Text = Msg(2062)

        SetTooltips()

        ' Message-bar section 4 is cleared, section 2 shows the export target when BDT.ExpTarget
        ' is set and a single space otherwise, and section 3 is blanked.
        MessBar(Me, "", 4)
        If BDT.ExpTarget <> "" Then
            MessBar(Me, Msg(979) & ": " & BDT.ExpTarget, 2)
        Else
            MessBar(Me, " ", 2)
        End If

        MessBar(Me, " ", 3)

        SetHelpID(Me, 30)

    End Sub


    ''' <summary>
    ''' Both grids share the header tooltip Msg(74).
    ''' </summary>
    Public Sub SetTooltips()

        '===== TT for grid header
        SetTooltipText(grdImp, Msg(74), True)
        SetTooltipText(grdImpC, Msg(74), True)
    End Sub


    ''' <summary>
    ''' Loads the rows of the current page (PAR.VarTP) for the entity at PAR.VarIdx into Rate2D
    ''' through RetrieveRates and shows them in grdImp; grdImpC is refilled from whatever Conc2D
    ''' holds when L_ConcUsed is set.
    ''' </summary>
    Public Sub FillRates()
        Dim ConcUsed As Boolean
        Dim TmpArr(,) As String

        ConcUsed = False
        ReDim TmpArr(-1, -1)
        RetrieveRates(True, PAR.VarTP, PAR.VarIdx, Rate2D, TmpArr, ConcUsed)

        '===== wypełnienie wierszami
        FillRows(grdImp, Rate2D)
        If L_ConcUsed Then FillRows(grdImpC, Conc2D)

        ' Headers are set before widths because MeasureGridColumns measures the header texts.
        DescDBGrid()
        ResizeGrids()

        ' An "IMB" page gets its cell colours from UpdateGrid(True); since IsImpCellEnabled locks
        ' every "IMB" cell, all of them take the form's colour.
        Select Case PAR.VarTP
            Case "IMB" : UpdateGrid(True)
        End Select

    End Sub

    ''' <summary>
    ''' Keeps grdImpC in step with the current main row. The first call after a page change
    ''' (L_RatePos_Old &lt; 0) loads row 0 through FillConcs2. Later calls resolve the row at
    ''' L_RowIdx and, when its position differs from L_RatePos_Old, commit the previous row's
    ''' subordinate data to BDT before loading the new row. Either way grdImpC is recoloured so only
    ''' a row where L_RatePos equals BDT.MS(L_RatePos) looks editable.
    ''' </summary>
    Public Sub FillConcs()
        Dim tmpBool As Boolean

        ' Nothing happens until a valid main cell has been recorded.
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        If L_RatePos_Old < 0 Then
            '===== poczatkowe wypełnianie konc
            L_EditBoxConc = Nothing
            FillConcs2()

            If L_ConcUsed Then
                ' Conc2D is widened to ten columns because FillConcs2 sizes it to eight for "IMB",
                ' while MeasureGrid reads Conc2D for every column of grdImpC; ReDim Preserve keeps
                ' the rows.
                ReDim Preserve Conc2D(Conc2D.GetUpperBound(0), 9)
            End If

            UpdateGridC(L_RatePos = BDT.MS(L_RatePos))
            L_RatePos_Old = L_RatePos

        Else

            '===== przestawianie .CurrentCell na ten sam wiersz, co grdImp, ale w kolumny od 1
            L_EditBoxConc = Nothing
            ' The position comes from the ID in column 0 of the current row; the message bar and
            ' the label over grdImpC follow it.
            L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0))
            SetImportTag(Rate2D(L_RowIdx, 4), Rate2D(L_RowIdx, 5), PAR.VarTP, L_RatePos)
            If L_ConcUsed Then lblQtyC.Text = GetConcText()

            If L_RatePos <> L_RatePos_Old Then

                If L_ConcUsed Then
                    If PAR.VarTP = "S" Then
                        ' On "S" the old row's subordinate rows are checked in columns 1 to 3
                        ' (MaxColCount 4) before AcceptConcs writes them. If a check fails,
                        ' L_RatePos and L_RowIdx go back to the old row, so the old row is loaded
                        ' again instead of the new one.
                        CheckData(grdImpC, Conc2D, tmpBool, 4)      'sprawdzenie poprawnosci danych przed zapisaniem
                        If tmpBool Then
                            AcceptConcs(L_RatePos_Old)                      'akceptacja danych (wpisanie strumienia z <stream> do RAM)
                        Else
                            L_RatePos = L_RatePos_Old       'odkreslamy tabele
                            L_RowIdx = GetArrayIdx(0, BDT.Strm.ID(L_RatePos), Rate2D)
                        End If
                    ElseIf PAR.VarTP = "IMB" Then
                        ' For "IMB" the old node's data go through AcceptImbals without a prior
                        ' check.
                        AcceptImbals(L_RatePos_Old)                      'akceptacja danych dla bilansu strumieniowego (wpisanie strumienia z <stream> do RAM)
                    End If
                End If

                '=====  nowa struktura gridu z podrzednymi
                L_RatePos_Old = L_RatePos
                ' On "S", a row whose BDT.EnS entry is not 0 loads nothing and hides grdImpC;
                ' otherwise Conc2D is refilled and L_ConcPos points at its first row. On "IMB" the
                ' data come from Put_Imbals and L_ConcPos is fixed at 1.
                Select Case PAR.VarTP
                    Case "S"
                        If BDT.EnS(L_RatePos) = 0 Then
                            Call Put_Concs(True, L_RatePos, Conc2D)
                            L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                            DescDBGrid()
                            ResizeGrids()
                        End If
                        grdImpC.Visible = L_ConcUsed And (BDT.EnS(L_RatePos) = 0)
                    Case "IMB"
                        Put_Imbals(False, L_RatePos, Conc2D)
                        L_ConcPos = 1
                        DescDBGrid()
                        ResizeGrids()
                        grdImpC.Visible = L_ConcUsed
                End Select

            End If

            ' Conc2D is widened to ten columns again before it is shown, as in the first branch.
            If L_ConcUsed Then
                ReDim Preserve Conc2D(Conc2D.GetUpperBound(0), 9)
                FillRows(grdImpC, Conc2D)       'wypełnienie Tabeli podrzędnej ImportC danymi
            End If

            UpdateGridC(L_RatePos = BDT.MS(L_RatePos))
            SetButtons()

        End If

    End Sub

    ''' <summary>
    ''' First fill of grdImpC after a page change, always from main row 0. Conc2D starts as one
    ''' empty row (ten columns for "S", eight for "IMB"), so a valid array exists even when nothing
    ''' is loaded, as for an "S" row whose BDT.EnS entry is not 0. L_ConcPos is set only when it is
    ''' still 0, keeping a position already chosen.
    ''' </summary>
    Public Sub FillConcs2()

        '=====  initial (first time) filling of grd concentrations
        L_RatePos = GetVarPos(PAR.VarTP, Rate2D(0, 0))
        ' L_RatePos_Old is synchronised here so the next FillConcs compares against this row.
        L_RatePos_Old = L_RatePos
        lblQtyC.Text = GetConcText()
        Select Case PAR.VarTP
            Case "S"
                ReDim Conc2D(0, 9)
                If BDT.EnS(L_RatePos) = 0 Then
                    Put_Concs(True, L_RatePos, Conc2D)
                    If L_ConcUsed Then If L_ConcPos = 0 Then L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                End If
            Case "IMB"
                ReDim Conc2D(0, 7)
                Put_Imbals(False, L_RatePos, Conc2D)
                If L_ConcUsed Then If L_ConcPos = 0 Then L_ConcPos = 1
        End Select

        ResizeGrids()
        If L_ConcUsed Then FillRows(grdImpC, Conc2D)       'wypełnienie Tabeli podrzędnej ImportC danymi

    End Sub

    ''' <summary>
    ''' Shows the selected variable on message-bar section 4 as " ID - description [unit]", dropping
    ''' the description part when it is blank and the unit part when it is empty; example: ID "F1",
    ''' blank description and unit "kg/h" give " F1 [kg/h]". With ConcPos 0 the variable is found by
    ''' VarTP and RatePos, otherwise by ConcPos, with the unit taken for VarTP alone. Below
    ''' TSK.AppVersion 3 the bar is left untouched.
    ''' </summary>
    Public Sub SetImportTag(ByVal SrcID As String, ByVal TagID As String, ByVal VarTP As String, ByVal RatePos As Integer, Optional ByVal ConcPos As Integer = 0)
        Dim varID As String
        Dim varDesc As String
        Dim VarUnit As String

        If TSK.AppVersion < 3 Then Exit Sub
        If ConcPos = 0 Then
            varID = GetVarID(VarTP, RatePos)
            varDesc = GetVarDesc(VarTP, RatePos)
            VarUnit = GetVarUnit(VarTP, RatePos)
        Else
            varID = GetVarID(VarTP, , ConcPos)
            varDesc = GetVarDesc(VarTP, , ConcPos)
            VarUnit = GetVarUnit(VarTP)
        End If

        If VarUnit <> "" Then VarUnit = " [" & VarUnit & "]"
        If varDesc.Trim <> "" Then varDesc = " - " & varDesc
        MessBar(Me, " " & varID & varDesc & VarUnit, 4)

    End Sub

    ''' <summary>
    ''' Sets all header texts of grdImp from the message table, with column 0 named after the
    ''' current page. On "S" (when BDT.C.n is above 1) and on "IMB", grdImpC copies headers 1 onward
    ''' from grdImp, and on "S" its column 0 gets its own title, so the two grids read as one table.
    ''' </summary>
    Public Sub DescDBGrid()
        Dim ii As Integer

        With grdImp
            .Columns(1).HeaderText = Msg(121)
            .Columns(2).HeaderText = Msg(1626)
            .Columns(3).HeaderText = Msg(998)
            .Columns(4).HeaderText = Msg(953)
            .Columns(5).HeaderText = Msg(952)
            .Columns(6).HeaderText = Msg(721)
            .Columns(7).HeaderText = Msg(1449)
            .Columns(8).HeaderText = Msg(1969)
            .Columns(9).HeaderText = Msg(2127)

            Select Case PAR.VarTP
                Case "S"
                    .Columns(0).HeaderText = Msg(132)
                    If BDT.C.n > 1 Then
                        grdImpC.Columns(0).HeaderText = Msg(126)
                        For ii = 1 To grdImpC.Columns.Count - 1
                            grdImpC.Columns(ii).HeaderText = .Columns(ii).HeaderText
                        Next ii
                    End If

                Case "T" : .Columns(0).HeaderText = Msg(134)
                Case "P" : .Columns(0).HeaderText = Msg(135)
                Case "X" : .Columns(0).HeaderText = Msg(136)
                Case "EPS" : .Columns(0).HeaderText = Msg(191)
                Case "V" : .Columns(0).HeaderText = Msg(223)
                Case "IMB"
                    .Columns(0).HeaderText = Msg(50)
                    For ii = 1 To grdImpC.Columns.Count - 1
                        grdImpC.Columns(ii).HeaderText = .Columns(ii).HeaderText
                    Next ii
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Single entry point for column sizing used throughout this form.
    ''' </summary>
    Public Sub ResizeGrids()

        MeasureGridColumns()

    End Sub

    ''' <summary>
    ''' Sizes the columns of both grids as one table. Columns 0, 1 and 5 get a fixed width: the
    ''' wider of the two grids' measurements plus padding of 8, 8 and 24 pixels, with column 1 at
    ''' least 32 before padding. The rest of grdImp's width, less 16 pixels, is shared among columns
    ''' 2, 3, 4, 6, 7, 8 and 9 in proportion to their measured widths, and grdImpC copies every
    ''' width.
    ''' </summary>
    Public Sub MeasureGridColumns()
        Dim ii As Integer
        Dim MaxLen() As Integer
        Dim MaxLenC() As Integer
        Dim Lenk As Integer
        Dim SumLen As Integer

        ReDim MaxLen(-1)
        ReDim MaxLenC(-1)

        '===== pomiar wymiarow dla dwoch grids

        MeasureGrid(grdImp, Rate2D, MaxLen)
        ' Conc2D is measured too, so values in the subordinate grid can widen the shared fixed
        ' columns.
        MeasureGrid(grdImpC, Conc2D, MaxLenC)

        '===== pogrupowanie ID strumienia, obydwu ID masterów oraz wartości dla podrzędnego gridu

        ReDim Preserve MaxLenC(UBound(MaxLen))       'Konc2D(i,A or B)
        ' MaxLenC is first padded to grdImp's column count, so a grdImpC with fewer columns gives
        ' 0 for the missing ones.
        MaxLen(0) = GetMax({MaxLen(0), MaxLenC(0)}) + 8
        MaxLen(1) = GetMax({MaxLen(1), MaxLenC(1), 32}) + 8
        MaxLen(5) = GetMax({MaxLen(5), MaxLenC(5)}) + 24

        With grdImp
            .Columns(0).Width = MaxLen(0)
            .Columns(1).Width = MaxLen(1)
            .Columns(5).Width = MaxLen(5)
        End With

        '===== wypełnianie MaxLEN dla wszystkich kolumn
        Lenk = grdImp.Width - 16
        ' Example: grdImp 800 pixels wide with fixed columns of 100, 40 and 150 leaves 800 - 16 -
        ' 290 = 494 pixels for the others.
        Lenk = Lenk - MaxLen(0)
        Lenk = Lenk - MaxLen(1)
        Lenk = Lenk - MaxLen(5)

        ' The fixed columns are zeroed so GetVectSum adds only the proportional ones.
        MaxLen(0) = 0
        MaxLen(1) = 0
        MaxLen(5) = 0

        SumLen = GetVectSum(0, MaxLen)

        With grdImp
            ' Example: measured widths summing to 400 with column 2 at 80 give 80 / 400 * 494 =
            ' 98.8, which becomes 99 when converted to the Integer Width.
            .Columns(2).Width = MaxLen(2) / SumLen * Lenk
            .Columns(3).Width = MaxLen(3) / SumLen * Lenk
            .Columns(4).Width = MaxLen(4) / SumLen * Lenk
            .Columns(6).Width = MaxLen(6) / SumLen * Lenk
            .Columns(7).Width = MaxLen(7) / SumLen * Lenk
            .Columns(8).Width = MaxLen(8) / SumLen * Lenk
            .Columns(9).Width = MaxLen(9) / SumLen * Lenk
        End With

        ' grdImpC takes the same widths column by column, so it must not have more columns than
        ' grdImp.
        For ii = 0 To grdImpC.Columns.Count - 1
            grdImpC.Columns(ii).Width = grdImp.Columns(ii).Width
        Next ii

    End Sub

    ''' <summary>
    ''' Colours grdImp by editability. False paints every cell in the form's colour and switches to
    ''' whole-row selection; True paints cells that IsImpCellEnabled allows white and the rest in
    ''' the form's colour, and switches to single-cell selection.
    ''' </summary>
    Public Sub UpdateGrid(ByVal GrdEnabled As Boolean)
        Dim ii, jj As Integer

        With grdImp
            If GrdEnabled = False Then
                For ii = 0 To .Rows.Count - 1
                    For jj = 0 To .Columns.Count - 1
                        .Rows(ii).Cells(jj).Style.BackColor = Me.BackColor
                    Next jj
                Next ii

                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Else
                For ii = 0 To .Rows.Count - 1
                    For jj = 0 To .Columns.Count - 1
                        If IsImpCellEnabled(ii, jj) Then
                            .Rows(ii).Cells(jj).Style.BackColor = Color.White
                        Else
                            .Rows(ii).Cells(jj).Style.BackColor = Me.BackColor
                        End If
                    Next jj
                Next ii

                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End If
        End With

    End Sub

    ''' <summary>
    ''' Same colouring for grdImpC, driven by IsImpCCellEnabled, which depends on L_RatePos;
    ''' FillConcs passes whether L_RatePos equals BDT.MS(L_RatePos).
    ''' </summary>
    Public Sub UpdateGridC(ByVal GrdEnabled As Boolean)
        Dim ii, jj As Integer

        With grdImpC
            If GrdEnabled = False Then
                For ii = 0 To .Rows.Count - 1
                    For jj = 0 To .Columns.Count - 1
                        .Rows(ii).Cells(jj).Style.BackColor = Me.BackColor
                    Next jj
                Next ii
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Else
                For ii = 0 To .Rows.Count - 1
                    For jj = 0 To .Columns.Count - 1
                        If IsImpCCellEnabled(ii, jj) Then
                            .Rows(ii).Cells(jj).Style.BackColor = Color.White
                        Else
                            .Rows(ii).Cells(jj).Style.BackColor = Me.BackColor
                        End If
                    Next jj
                Next ii
                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End If

        End With
    End Sub

    ''' <summary>
    ''' Rebuilds a grid's rows from a 2-D array, one row per first index and one cell per second
    ''' index, with read-only flags, alignment and colours set per column. The grid stays empty when
    ''' the array fails IsArrayOK or its first ID is blank, which is how a single placeholder row
    ''' from ReDim (0, 9) shows as no rows.
    ''' </summary>
    Public Sub FillRows(ByVal Grd As DataGridView, ByVal Arr2D(,) As String)
        Dim ii, jj As Integer
        Dim iTmp As Integer

        Grd.BackgroundColor = Me.BackColor
        If Not IsArrayOK(Arr2D) Then Exit Sub

        With Grd
            ' L_RatePos is saved, set to -1 while Rows.Clear runs and then restored, so its value
            ' after the call is unchanged.
            iTmp = L_RatePos
            L_RatePos = -1   'nieużywana zmienna zabulzana w celu bezwarunkowego wyczyszczenia grid
            .Rows.Clear()
            L_RatePos = iTmp

            '===== wypełnienie danymi (jeżeli jest sterczący rekord, to też działa)
            If If(Arr2D(0, 0), "").Trim = "" Then Exit Sub

            For ii = 0 To Arr2D.GetUpperBound(0)
                iTmp = .Rows.Add()
                With .Rows.Item(iTmp)
                    For jj = 0 To Arr2D.GetUpperBound(1)
                        .Cells(jj).Value = Arr2D(ii, jj)
                        .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .Cells(jj).Style.BackColor = Color.White
                        ' Column 0 is the read-only ID on the form's colour; 1 and 8 are read-only
                        ' and centred; 4, 5, 6 and 9 are read-only because their values come from
                        ' the selector; 2, 3 and 7 stay editable and right-aligned as numbers.
                        Select Case jj
                            Case 0
                                .Cells(jj).Style.BackColor = Me.BackColor
                                .Cells(jj).ReadOnly = True
                            Case 1, 8
                                .Cells(jj).ReadOnly = True
                                .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                            Case 4, 5, 6, 9
                                .Cells(jj).ReadOnly = True
                            Case 2, 3, 7
                                .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                            Case Else
                                .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                        End Select
                        ' Below TSK.AppVersion 3 every cell takes the form's colour, matching
                        ' IsImpCellEnabled, which then locks all cells.
                        If TSK.AppVersion < 3 Then .Cells(jj).Style.BackColor = Me.BackColor
                    Next jj
                End With
            Next ii

            ' Only a vertical scroll bar is allowed.
            .ScrollBars = ScrollBars.Vertical     'zakazanie sterczacego recdordu

        End With

    End Sub

    ''' <summary>
    ''' Writes the subordinate rows in Conc2D back into BDT.C for the main position StrmPos. It does
    ''' nothing for position 0 or where StrmPos differs from BDT.MS(StrmPos). It walks BDT.C.n rows,
    ''' so Conc2D must hold one row per BDT.C entry, and each row is placed by the position of its
    ''' ID, not by its index.
    ''' </summary>
    Private Sub AcceptConcs(ByVal StrmPos As Integer)
        Dim jj As Integer   'indekse pozycji dla obydwu tabel
        Dim ColIdx As Integer
        Dim jjTP As Integer
        Dim dblTmp As Double

        If StrmPos = 0 Then Exit Sub
        If StrmPos <> BDT.MS(StrmPos) Then Exit Sub

        For jj = 0 To BDT.C.n - 1
            jjTP = GetVarPos("C", "", Conc2D(jj, 0))

            ColIdx = 1
            BDT.C.Tp(StrmPos, jjTP) = Conc2D(jj, ColIdx)

            ColIdx = 2
            ' A value that IsAppDbl cannot parse leaves the stored value unchanged.
            If IsAppDbl(Conc2D(jj, ColIdx), dblTmp) Then BDT.C.InV(StrmPos, jjTP) = dblTmp

            ColIdx = 3
            ' The error is derived by GetErrVal from the TP text (column 1) together with the
            ' error text (column 3).
            BDT.C.MErr(StrmPos, jjTP) = GetErrVal(Conc2D(jj, ColIdx - 2), Conc2D(jj, ColIdx))

            ColIdx = 4
            ' A blank tag clears source, tag and unit in Conc2D and the stored ExpTag. Otherwise a
            ' blank unit becomes BDT.U.Conc and ExpTag is the tag followed by the unit in
            ' brackets; example: tag "A1" with unit "ppm" stores "A1[ppm]".
            If Trim(Conc2D(jj, ColIdx + 1)) = "" Then
                Conc2D(jj, ColIdx) = "" : Conc2D(jj, ColIdx + 1) = "" : Conc2D(jj, ColIdx + 2) = ""  'jednostka usuwana 2 razy po taktycznym wyzerowaniu czesci cur w metodzie "f_cell..."
                BDT.C.ExpTag(StrmPos, jjTP) = ""
            Else
                If Conc2D(jj, ColIdx + 2) = "" Then Conc2D(jj, ColIdx + 2) = BDT.U.Conc
                BDT.C.ExpTag(StrmPos, jjTP) = Conc2D(jj, ColIdx + 1) & "[" & Conc2D(jj, ColIdx + 2) & "]"
            End If

        Next jj

    End Sub

    ''' <summary>
    ''' For a non-zero node position, applies the tag rule to row ii of Conc2D: a blank tag clears
    ''' source, tag and unit, otherwise a blank unit becomes BDT.U.Flow; it ends with ErrBeep.
    ''' </summary>
    Private Sub AcceptImbals(ByVal NodePos As Integer)
        If NodePos = 0 Then Exit Sub
        Dim ii As Integer

        If Trim(Conc2D(ii, 5)) = "" Then
            Conc2D(ii, 4) = ""      'Trzeba usunąć znacznik również tutaj. Jest on wpisywany do RAM-u.
            Conc2D(ii, 5) = ""      'Trzeba usunąć znacznik również tutaj. Jest on wpisywany do RAM-u.
            Conc2D(ii, 6) = ""      'Trzeba usunąć znacznik również tutaj. Jest on wpisywany do RAM-u.
        Else
            If Conc2D(ii, 6) = "" Then Conc2D(ii, 6) = BDT.U.Flow
        End If

        Call ErrBeep()
    End Sub

    ''' <summary>
    ''' Checks TP, value and error in every row of a 2-D array, at columns ColCount-3, ColCount-2
    ''' and ColCount-1, where ColCount is the grid's column count unless MaxColCount is given;
    ''' FillConcs passes 4, so columns 1, 2 and 3 are checked. Success stays False until all rows
    ''' pass; the first failure shows a message, selects and scrolls to the cell and focuses the
    ''' grid.
    ''' </summary>
    Public Sub CheckData(ByVal Grd As DataGridView, ByVal Arr2D(,) As String, ByRef Success As Boolean, Optional ByVal MaxColCount As Integer = 0)
        Dim ii As Integer
        Dim ColIdx As Integer
        Dim ColCount As Integer
        Dim dblTmp As Double
        Dim StrTmp As String
        Dim b_result As Boolean

        Success = False

        ColCount = Grd.Columns.Count
        If MaxColCount > 0 Then ColCount = MaxColCount

        For ii = 0 To UBound(Arr2D)
            ColIdx = ColCount - 3
            StrTmp = UCase(Trim(Arr2D(ii, ColIdx)))
            ' The TP text, trimmed and upper-cased, must be accepted by IsValTpProper.
            If (Not IsValTpProper(StrTmp)) Then
                StrTmp = Grd.Columns(0).HeaderText & " '" & Arr2D(ii, 0) & "':" & vbNewLine
                StrTmp = StrTmp & Msg(3) & Grd.Columns(ColIdx).HeaderText & "' !"
                StrTmp = StrTmp & vbNewLine & vbNewLine & Msg(4)
                GoTo LBL_ERROR
            End If

            ColIdx = ColCount - 2
            If Not IsAppDbl(Arr2D(ii, ColIdx), dblTmp) Then
                StrTmp = Grd.Columns(0).HeaderText & " '" & Arr2D(ii, 0) & "':" & vbNewLine
                StrTmp = StrTmp & Msg(3) & Grd.Columns(ColIdx).HeaderText & "' !"
                StrTmp = StrTmp & vbNewLine & vbNewLine & Msg(7) & "."
                GoTo LBL_ERROR
            End If

            ' A value of 0 is refused only when the TP text equals ValTP.n.
            If dblTmp = 0 Then
                If Trim(Arr2D(ii, ColIdx - 1)) = ValTP.n Then
                    StrTmp = Grd.Columns(0).HeaderText & " '" & Arr2D(ii, 0) & "':" & vbNewLine
                    StrTmp = StrTmp & Msg(5) & Grd.Columns(ColIdx).HeaderText & "' !"
                    StrTmp = StrTmp & vbNewLine & vbNewLine & Msg(7) & " " & Msg(8) & "."
                    GoTo LBL_ERROR
                End If
            End If

            ' When the TP text equals ValTP.M, the error text after MinusChar(..., "%") must parse
            ' and be above 0; example: "2" passes, "0" and "-2" fail.
            ColIdx = ColCount - 1
            If Trim(Arr2D(ii, ColIdx - 2)) = ValTP.M Then
                b_result = IsAppDbl(MinusChar(Arr2D(ii, ColIdx), "%"), dblTmp)
                If b_result = False Or dblTmp <= 0 Then
                    StrTmp = Grd.Columns(0).HeaderText & " '" & Arr2D(ii, 0) & "':" & vbNewLine
                    StrTmp = StrTmp & Msg(3) & Grd.Columns(ColIdx).HeaderText & "' !"
                    StrTmp = StrTmp & vbNewLine & vbNewLine & Msg(7) & " " & Msg(6) & "."
                    GoTo LBL_ERROR
                End If
            End If

        Next ii

        Success = True
        Exit Sub

' ii and ColIdx still hold the failing row and column when the jump arrives here.
LBL_ERROR:
        ShowError(StrTmp)
        Grd.CurrentCell = Grd.Rows(ii).Cells(ColIdx)
        Grd.Rows(ii).Cells(ColIdx).Selected = True
        Grd.FirstDisplayedCell = Grd.CurrentCell
        Grd.Focus()
    End Sub

    ''' <summary>
    ''' Opens frmSelec to choose the value of one main-grid cell. SEL.DstTP tells the selector what
    ''' to list and SEL.SelID carries the current value in and the choice out; Cancel returns with
    ''' nothing changed. After a choice the value is written to Rate2D and the cell, and BDT is
    ''' updated.
    ''' </summary>
    Private Sub ImpButtonClick(ByVal RowIndex As Integer, ByVal ColIndex As Integer)
        Dim strImp As String, strCmp As String, idxSrc As Integer, strSrc As String
        Dim strRedun As String, strTarg As String, intTarg As Integer
        Dim SelectDialogForm As New frmSelec
        Dim DLOGmanipulacja As System.Windows.Forms.DialogResult

        Select Case ColIndex
            Case 1
                ' Column 1 uses the "TPZ" list in quality mode and "TP" otherwise.
                If PAR.wMode = ComputationMode.QualityMode _
                    Then SEL.DstTP = "TPZ" Else SEL.DstTP = "TP"
                SEL.SelID = Rate2D(RowIndex, ColIndex)
                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 4
                SEL.DstTP = "DS+"
                SEL.SelID = Rate2D(RowIndex, 4)
                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 5
                ' A tag needs a source and TSK.AppVersion 3 or higher. The source's tag list is
                ' loaded once and cached in ImpTag; Known becomes True only when the first XTAG
                ' entry is non-blank, otherwise LoadTagList is tried again on the next click.
                If Trim(Rate2D(RowIndex, 4)) = "" OrElse TSK.AppVersion < 3 Then
                    ErrBeep() : Exit Sub
                Else
                    idxSrc = GetSourceIdx(Rate2D(RowIndex, 4))
                    If idxSrc < 1 Then ErrBeep() : Exit Sub

                    If Not ImpTag(idxSrc).Known Then
                        Call LoadTagList(idxSrc)
                        ImpTag(idxSrc).Known = Not (IsNothing(ImpTag(idxSrc).XTAG(0, 0)) OrElse _
                        ImpTag(idxSrc).XTAG(0, 0).ToString.Trim = "")
                    End If

                    ' G_ImpTag holds a clone of the source's entry only while the dialog is open
                    ' and is reset to ImpVal_Init afterwards; "TL*" is used when the list is known
                    ' and "TL" when it is not.
                    G_ImpTag = CloneObj(ImpTag(idxSrc))
                    SEL.DstTP = "TL*"
                    If Not ImpTag(idxSrc).Known Then SEL.DstTP = "TL"
                    SEL.SelID = Rate2D(RowIndex, 5)
                    DLOGmanipulacja = SelectDialogForm.ShowDialog()

                    G_ImpTag = CloneObj(ImpVal_Init)
                    If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                End If
            Case 6
                ' A unit needs a tag. The selector type is built per page: on "S" from the
                ' stream's symbol plus "U" or "U*" (by IsEachDtbNameOK), or "CTU" when BDT.BalBas
                ' is 4; "EPS" uses "LU"; "V" uses the auxiliary type of the current unit; any
                ' other page uses its name plus "U", e.g. "TU" for "T".
                If Trim(Rate2D(RowIndex, 5)) = "" OrElse TSK.AppVersion < 3 Then
                    ErrBeep() : Exit Sub
                Else
                    SEL.SelID = Rate2D(RowIndex, 6)
                    Select Case PAR.VarTP
                        Case "S"
                            intTarg = GetVectorIdx(1, Rate2D(RowIndex, 0), BDT.Strm.ID)
                            SEL.DstTP = GetStrmSymbol(intTarg)
                            strCmp = SEL.SelID
                            ' Without a current unit or symbol, the suggestion is a default unit:
                            ' GetHFlowUnit for a stream whose BDT.EnS entry is 1, otherwise
                            ' GetStreamUnit for the stream's flow basis.
                            If SEL.SelID = "" Or SEL.DstTP = "" Then
                                If BDT.EnS(intTarg) = 1 _
                                    Then strCmp = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat) _
                                    Else strCmp = GetStreamUnit(SEL.DstTP, BDT.FlowBas(intTarg), False)
                            End If
                            If BDT.BalBas <> 4 Then
                                If Not IsEachDtbNameOK Then
                                    SEL.DstTP = SEL.DstTP & "U"    'G - lista jednostek selektora
                                Else
                                    SEL.DstTP = SEL.DstTP & "U*"
                                End If
                            Else
                                SEL.DstTP = "CTU"
                            End If
                            SEL.SelID = strCmp
                        Case "EPS"
                            SEL.DstTP = "LU"
                            strCmp = BDT.U.Leng
                        Case "V"
                            If SEL.SelID = "" Or SEL.SelID = "1" Then
                                strTarg = "U"
                                If Not IsAuxTypeSelected(strTarg, strCmp) Then Exit Sub
                                SEL.DstTP = strTarg
                                SEL.SelID = strCmp
                            End If
                            If SEL.DstTP <> "U" Then
                                strTarg = GetAuxType(SEL.SelID, 0)
                                SEL.DstTP = strTarg & "U*"
                            Else
                                SEL.DstTP = "AU*"
                            End If
                        Case Else
                            SEL.DstTP = PAR.VarTP & "U"
                    End Select

                    ' An empty current value is replaced by the computed default in strCmp.
                    If SEL.SelID = "" Then SEL.SelID = strCmp

                    Select Case PAR.VarTP
                        Case "S"
                            ' On "S", a choice shaped like "<...>" means the flow basis is to be
                            ' picked first: the "SFT" selector opens with the current basis, its
                            ' result gives a new default unit, and the unit list opens again. The
                            ' loop ends on the first ordinary choice or on Cancel.
                            Do
                                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                                If LikeString(SEL.SelID, "<*>") Then
                                    SEL.DstTP = "SFT"
                                    SEL.SelID = Trim(Str(BDT.FlowBas(intTarg)))
                                    DLOGmanipulacja = SelectDialogForm.ShowDialog()
                                    If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                                    strCmp = GetStreamUnit(GetStrmSymbol(intTarg), Val(SEL.SelID), False)
                                    SEL.SelID = strCmp
                                    SEL.DstTP = GetStrmSymbol(intTarg) & "U*"
                                Else
                                    Exit Do
                                End If
                            Loop
                        Case "V"
                            Do
                                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                                ' On "V", a "<...>" choice reopens the auxiliary-type picker and a
                                ' "U" result rebuilds SEL.DstTP as in the setup above; the list
                                ' then opens again until an ordinary unit or Cancel is chosen.
                                If LikeString(SEL.SelID, "<*>") Or SEL.SelID = "U" Then
                                    If LikeString(SEL.SelID, "<*>") Then
                                        strTarg = "U"
                                        If Not IsAuxTypeSelected(strTarg, strCmp) Then Exit Sub
                                        SEL.DstTP = strTarg
                                        SEL.SelID = strCmp
                                    End If
                                    If SEL.DstTP <> "U" Then
                                        strTarg = GetAuxType(SEL.SelID, 0)
                                        SEL.DstTP = strTarg & "U*"
                                    Else
                                        SEL.DstTP = "AU*"
                                    End If
                                Else
                                    Exit Do
                                End If

                            Loop
                        Case Else
                            DLOGmanipulacja = SelectDialogForm.ShowDialog()
                            If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    End Select
                End If
            ' The min value column uses the "LV" list.
            Case 8
                SEL.DstTP = "LV"
                SEL.SelID = Rate2D(RowIndex, 8)
                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 9
                SEL.DstTP = "MVAR*"
                SEL.SelID = Rate2D(GridRow, GridCol)

                With SEL
                    .SelPos = GetVarPos(PAR.VarTP, Rate2D(GridRow, 0))
                End With     'ustawienie rodzaju i pozycji bieżącego qw
                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                If DLOGmanipulacja <> Windows.Forms.DialogResult.Cancel Then
                    If SEL.SelID = "" Then
                        Rate2D(GridRow, GridCol) = ""
                    Else
                        Rate2D(GridRow, GridCol) = SEL.SelID
                    End If
                    L_RatePos = GetVarPos(PAR.VarTP, Rate2D(GridRow, 0))
                    If Trim(Rate2D(GridRow, 4)) <> "" Then


                    ElseIf Trim(Rate2D(GridRow, 9)) <> "" Then
                        strImp = ConvertReferences(Rate2D(GridRow, 9), True)
                        BDT.Strm.ImpRef(L_RatePos) = "?:?[?]" & strImp

                    Else
                        BDT.Strm.ImpRef(L_RatePos) = ""
                    End If
                End If

            ' Case 99 builds a table link "[source<target>]" and is available only on "S". With no
            ' source in the current text the user first picks a variable type; a "<...>" choice
            ' repeats that pick, and an empty choice clears the link.
            Case 99                        'Table

                strImp = Rate2D(RowIndex, ColIndex)
                strSrc = GetSubstring(strImp, "[", "<")
                strTarg = GetSubstring(Rate2D(RowIndex, ColIndex), "<", ">")
                Select Case PAR.VarTP
                    Case "S"        'Table
                        If strSrc = "" Then
                            strSrc = "S"    'Table
                            If Not IsVarTypeSelected(strSrc, strRedun) Then Exit Sub
                            strSrc = strRedun
                        End If
                        SEL.DstTP = strSrc & "~"
                    Case Else
                        ErrBeep()
                        Exit Sub
                End Select

                ' Without a target, the first variable of the source type is suggested.
                If strTarg = "" Then strTarg = GetVarID(strSrc, 1)      'stream symbol should be exported

                SEL.SelID = strTarg
                Do
                    DLOGmanipulacja = SelectDialogForm.ShowDialog()
                    If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    If Not LikeString(SEL.SelID, "<*>") Then
                        If SEL.SelID = "" Then
                            SEL.SelID = ""
                        Else
                            SEL.SelID = "[" & strSrc & "<" & SEL.SelID & ">]"
                        End If
                        Exit Do
                    Else
                        Select Case PAR.VarTP
                            Case "S"    'Table
                                If LikeString(SEL.SelID, "<*>") Then
                                    strSrc = "S"
                                    If Not IsVarTypeSelected(strSrc, strRedun) Then Exit Sub
                                    strSrc = strRedun
                                End If
                                SEL.DstTP = strSrc & "~"
                            Case Else
                                ErrBeep()
                                Exit Sub
                        End Select

                    End If

                Loop

            Case Else
                ErrBeep() : Exit Sub
        End Select


        '===== wstawianie odchewionego strumieniowego linku do grid
        Rate2D(RowIndex, ColIndex) = SEL.SelID
        ' The cell is written with IgnoreClick set, so grdImp_CellValueChanged does not run for
        ' it; BDT is updated explicitly in what follows.
        grdImp.Rows(RowIndex).Cells(ColIndex).Selected = True
        IgnoreClickOld = IgnoreClick : IgnoreClick = True
        grdImp.Rows(RowIndex).Cells(ColIndex).Value = SEL.SelID
        IgnoreClick = IgnoreClickOld                            'i wstawianie jednostki bo z jakims returnem to nie idzie
        If ColIndex = 1 Then Update_TP(GetRatePos(RowIndex), RowIndex)

        '===== updatowaie importa w RAM
        If Trim(Rate2D(RowIndex, 4)) = "" Then                                  'Źródło
        ElseIf Trim(Rate2D(RowIndex, 5)) = "" Then                              'Tag
        Else
            ' The packed import reference is rebuilt once source and tag are filled; a blank unit
            ' takes the variable's task unit there.
            Update_Ref(L_RatePos, RowIndex)                                     'L_RatePos ustawiane w FillConc() w celu znalezienia odpowiedniego vectora <RE> i <T>
        End If

    End Sub


    ''' <summary>
    ''' Counterpart of ImpButtonClick for grdImpC rows, writing to Conc2D and updating through
    ''' UpdateC_*. Source uses the "DS" list; a unit on "S" uses "CU" and on "RE" uses "REU" with
    ''' GetRExtentUnit as default; on "IMB" and other pages no unit list opens, so the current unit
    ''' is written back unchanged; min value needs a tag; column 9 builds the
    ''' "[source&lt;target&gt;]" link on "S" only.
    ''' </summary>
    Private Sub ImpCButtonClick(ByVal RowIndex As Integer, ByVal ColIndex As Integer)
        Dim strImp As String, strSrc As String
        Dim strRedun As String, strTarg As String
        Dim SelectDialogForm As New frmSelec
        Dim DLOGmanipulacja As System.Windows.Forms.DialogResult

        Select Case ColIndex
            Case 1
                If PAR.wMode = ComputationMode.QualityMode Then SEL.DstTP = "TPZ" Else SEL.DstTP = "TP"
                SEL.SelID = Conc2D(RowIndex, ColIndex)
                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 4
                SEL.DstTP = "DS"
                SEL.SelID = Conc2D(RowIndex, ColIndex)
                DLOGmanipulacja = SelectDialogForm.ShowDialog()
                If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 5
                If Trim(Conc2D(RowIndex, 4)) = "" OrElse TSK.AppVersion < 3 Then
                    ErrBeep() : Exit Sub
                Else
                    SEL.SelID = Conc2D(RowIndex, 5)
                    Dim idxSrc As Integer
                    idxSrc = GetSourceIdx(Conc2D(RowIndex, 4))
                    If idxSrc < 1 Then ErrBeep() : Exit Sub
                    ' The tag list is loaded and cached per source exactly as in ImpButtonClick.
                    If Not ImpTag(idxSrc).Known Then
                        Call LoadTagList(idxSrc)
                        ImpTag(idxSrc).Known = Not (IsNothing(ImpTag(idxSrc).XTAG(0, 0)) OrElse _
                        ImpTag(idxSrc).XTAG(0, 0).ToString.Trim = "")
                    End If
                    G_ImpTag = CloneObj(ImpTag(idxSrc))
                    SEL.DstTP = "TL*"
                    If Not ImpTag(idxSrc).Known Then SEL.DstTP = "TL"
                    SEL.SelID = Conc2D(RowIndex, 5)
                    DLOGmanipulacja = SelectDialogForm.ShowDialog()
                    G_ImpTag = CloneObj(ImpVal_Init)
                    If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                End If
            Case 6
                If Trim(Conc2D(RowIndex, 5)) = "" OrElse TSK.AppVersion < 3 Then
                    ErrBeep() : Exit Sub
                Else
                    SEL.SelID = Conc2D(RowIndex, 6)
                    Select Case PAR.VarTP
                        Case "S"
                            SEL.DstTP = "CU"
                            DLOGmanipulacja = SelectDialogForm.ShowDialog()
                            If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                        Case "RE"
                            SEL.SelID = Conc2D(RowIndex, 6)
                            SEL.DstTP = "REU"
                            If SEL.SelID = "" Then SEL.SelID = GetRExtentUnit(BDT.U.Flow)
                            DLOGmanipulacja = SelectDialogForm.ShowDialog()
                            If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                        Case "IMB"
                        Case Else

                    End Select

                End If
            Case 8
                If Conc2D(RowIndex, 5) = "" Then
                    ErrBeep() : Exit Sub
                Else
                    SEL.DstTP = "LV"
                    SEL.SelID = Conc2D(RowIndex, 8)
                    DLOGmanipulacja = SelectDialogForm.ShowDialog()
                    If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                End If
            Case 9
                strImp = Conc2D(RowIndex, ColIndex)
                strSrc = GetSubstring(strImp, "[", "<") 'zwraca tekst od [ do <
                strTarg = GetSubstring(Conc2D(RowIndex, ColIndex), "<", ">") 'zwraca tekst od < do >
                Select Case PAR.VarTP
                    Case "S"
                        If strSrc = "" Then
                            strSrc = "S"
                            If Not IsVarTypeSelected(strSrc, strRedun) Then Exit Sub
                            strSrc = strRedun
                        End If
                        SEL.DstTP = strSrc & "~"
                    Case Else
                        ErrBeep()
                        Exit Sub
                End Select
                If strTarg = "" Then strTarg = GetVarID(strSrc, 1)    'stream symbol should be exported
                SEL.SelID = strTarg
                Do
                    DLOGmanipulacja = SelectDialogForm.ShowDialog()
                    If DLOGmanipulacja = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    If Not LikeString(SEL.SelID, "<*>") Then
                        If SEL.SelID = "" Then '"Empty table cell."
                            SEL.SelID = ""
                        Else
                            SEL.SelID = "[" & strSrc & "<" & SEL.SelID & ">]"
                        End If
                        Exit Do
                    Else
                        Select Case PAR.VarTP  'make a selector visible
                            Case "S"
                                If LikeString(SEL.SelID, "<*>") Then
                                    strSrc = "S"
                                    If Not IsVarTypeSelected(strSrc, strRedun) Then Exit Sub
                                    strSrc = strRedun
                                End If
                                SEL.DstTP = strSrc & "~"
                            Case Else
                                ErrBeep()
                                Exit Sub
                        End Select

                    End If

                Loop

            Case Else
                ErrBeep() : Exit Sub
        End Select


        '===== wstawianie odchewionego strumieniowego linku do grid
        Conc2D(RowIndex, ColIndex) = SEL.SelID
        grdImpC.Rows(RowIndex).Cells(ColIndex).Selected = True
        IgnoreClickOld = IgnoreClick : IgnoreClick = True
        grdImpC.Rows(RowIndex).Cells(ColIndex).Value = SEL.SelID
        IgnoreClick = IgnoreClickOld                            'i wstawianie jednostki bo z jakims returnem to nie idzie
        ' Only a TP change is pushed straight to BDT here; the reference is handled in the branch
        ' below.
        If ColIndex = 1 Then UpdateC_TP(L_RatePos, RowIndex)

        '===== updatowaie importa w RAM
        If Trim(Conc2D(RowIndex, 4)) = "" Then                                  'Źródło
        ElseIf Trim(Conc2D(RowIndex, 5)) = "" Then                              'Tag
        Else
            ' The concentration import reference is rebuilt once source and tag are filled; a blank
            ' unit takes the task's concentration unit there.
            UpdateC_Ref(L_RatePos, RowIndex)
        End If

    End Sub

#Region "----- updatowaniepolimportow"
    '----- Update do RAM poszczególne zmodyfikowane działy importow po zmianie rekordu (dotyczy obu tablic Grd)
    Private Sub Update_TP(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim strTmp As String
        ' Update_TP stores the row's TP text (column 1) in the Tp vector of the current page's BDT
        ' entry at RatePos; pages without a case here, such as "IMB", store nothing.
        strTmp = Rate2D(intRow, 1)

        '===== selekcja rodzajów zmiennych
        Select Case PAR.VarTP
            Case "S"
                BDT.Strm.Tp(RatePos) = strTmp
            Case "T"
                BDT.T.Tp(RatePos) = strTmp
            Case "P"
                BDT.P.Tp(RatePos) = strTmp
            Case "X"
                BDT.X.Tp(RatePos) = strTmp
            Case "EPS"
                BDT.Eps.Tp(RatePos) = strTmp
            Case "V"
                BDT.A.Tp(RatePos) = strTmp
        End Select


    End Sub

    '----- Update do RAM poszczególne zmodyfikowane działy importow po zmianie rekordu (dotyczy obu tablic Grd)
    Private Sub UpdateC_TP(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim strTmp As String

        ' UpdateC_TP stores nothing for a position below 1, on any page but "S", or when RatePos
        ' differs from BDT.MS(RatePos), matching the lock in IsImpCCellEnabled. It also refreshes
        ' L_ConcPos from the row's ID, which UpdateC_VAL and UpdateC_ERR then use.
        If RatePos < 1 Then Exit Sub

        '===== selekcja rodzajów zmiennych
        If PAR.VarTP <> "S" Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub

        strTmp = Conc2D(intRow, 1)
        L_ConcPos = GetVectorIdx(1, Conc2D(intRow, 0), BDT.C.ID)   'Aktualizacja numeru wiersza
        BDT.C.Tp(RatePos, L_ConcPos) = strTmp
    End Sub


    ''' <summary>
    ''' Stores the parsed value of column 2 for the current page; text that IsAppDbl rejects leaves
    ''' BDT unchanged, so a half-typed number is not stored.
    ''' </summary>
    Private Sub Update_VAL(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim strTmp As String
        Dim dblTmp As Double

        strTmp = Rate2D(intRow, 2)
        If Not IsAppDbl(strTmp, dblTmp) Then Exit Sub

        Select Case PAR.VarTP
            Case "S"
                BDT.Strm.InV(RatePos) = dblTmp
            Case "T"
                BDT.T.InV(RatePos) = dblTmp
            Case "P"
                BDT.P.InV(RatePos) = dblTmp
            Case "X"
                BDT.X.InV(RatePos) = dblTmp
            Case "EPS"
                BDT.Eps.InV(RatePos) = dblTmp
            Case "V"
                BDT.A.InV(RatePos) = dblTmp
        End Select

    End Sub

    ''' <summary>
    ''' Same for a subordinate row, with the BDT.MS lock as in UpdateC_TP; negative values are not
    ''' stored. The second index is L_ConcPos as set by the latest lookup, not derived from intRow.
    ''' </summary>
    Private Sub UpdateC_VAL(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim strTmp As String
        Dim dblTmp As Double

        If RatePos < 1 Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub

        strTmp = Conc2D(intRow, 2)
        If Not IsAppDbl(strTmp, dblTmp) Then Exit Sub
        If dblTmp < 0 Then Exit Sub
        BDT.C.InV(RatePos, L_ConcPos) = dblTmp

    End Sub

    ''' <summary>
    ''' Stores the error of column 3, with a trailing "%" encoded as a negative sign: the number is
    ''' made positive and negated when the text ends with "%". Example: "2.5" and "-2.5" both store
    ''' 2.5, while "2.5%" stores -2.5. Blank text also passes the test; text that fails it leaves
    ''' BDT unchanged.
    ''' </summary>
    Private Sub Update_ERR(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim dblTmp As Double
        Dim strTmp As String

        strTmp = Trim(Rate2D(intRow, 3))
        If strTmp = "" Or IsAppDbl(MinusChar(strTmp, "%"), dblTmp) Then
            dblTmp = Math.Abs(dblTmp)   'jeżeli "-" było wpisane, to jest usuwane
            If strTmp.EndsWith("%") Then dblTmp = -dblTmp   'jeżeli "%" na końcu, to jest przywracane
            Select Case PAR.VarTP
                Case "S"
                    BDT.Strm.MErr(RatePos) = dblTmp
                Case "T"
                    BDT.T.MErr(RatePos) = dblTmp
                Case "P"
                    BDT.P.MErr(RatePos) = dblTmp
                Case "X"
                    BDT.X.MErr(RatePos) = dblTmp
                Case "EPS"
                    BDT.Eps.MErr(RatePos) = dblTmp
                Case "V"
                    BDT.A.MErr(RatePos) = dblTmp
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Subordinate counterpart of Update_ERR, with the same sign rule and the BDT.MS lock of
    ''' UpdateC_TP.
    ''' </summary>
    Private Sub UpdateC_ERR(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim dblTmp As Double
        Dim strTmp As String

        If RatePos < 1 Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub       '(nie zmieniamy błędu, jeżeli nie jest to strumień z

        strTmp = Trim(Conc2D(intRow, 3))
        If strTmp = "" Or IsAppDbl(MinusChar(strTmp, "%"), dblTmp) Then
            dblTmp = Math.Abs(dblTmp)   'jeżeli "-" było wpisane, to jest usuwane
            If strTmp.EndsWith("%") Then dblTmp = -dblTmp   'jeżeli "%" na końcu, to jest przywracane
            BDT.C.MErr(RatePos, L_ConcPos) = dblTmp
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the packed import reference of a main row from columns 4 to 9 and stores it with
    ''' SetVarImpRef. RatePos is replaced by the position found from the row's ID when they differ.
    ''' A blank tag stores nothing. Before packing, the row is normalised in Rate2D and the grid: a
    ''' blank unit becomes the variable's own unit, a max error that does not parse is cleared, and
    ''' any non-empty min value becomes "L".
    ''' </summary>
    Private Sub Update_Ref(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim strImp As String
        Dim strSrc As String
        Dim varTag As String
        Dim varUnit As String
        Dim varMxErr As String
        Dim varMinV As String
        Dim varMRef As String         'Nazwa zmiennej <typ<zmienna>> lub <zmienna>  wzięta z Grida
        Dim dblTmp As Double

        strImp = ""
        If RatePos <> GetVarPos(PAR.VarTP, Rate2D(intRow, 0)) Then
            RatePos = GetVarPos(PAR.VarTP, Rate2D(intRow, 0))       'dla tablicy
        End If

        strSrc = Rate2D(intRow, 4)
        varTag = Rate2D(intRow, 5)
        varUnit = Rate2D(intRow, 6)
        varMxErr = Rate2D(intRow, 7)
        varMinV = Rate2D(intRow, 8)
        varMRef = Rate2D(intRow, 9)

        If varTag = "" Then Exit Sub

        ' IgnoreClick is set around the cell writes so they do not re-enter
        ' grdImp_CellValueChanged, which would call Update_Ref again.
        IgnoreClickOld = IgnoreClick : IgnoreClick = True

        If Trim(varUnit) = "" Then
            varUnit = GetVarUnit(PAR.VarTP, RatePos)
            Rate2D(intRow, 6) = varUnit

            grdImp.Rows(intRow).Cells(6).Value = varUnit
        End If
        If Not IsAppDbl(varMxErr, dblTmp) Then
            varMxErr = "" : Rate2D(intRow, 7) = varMxErr
            grdImp.Rows(intRow).Cells(7).Value = varMxErr
        End If
        If varMinV <> "" Then
            varMinV = "L" : Rate2D(intRow, 8) = varMinV
            grdImp.Rows(intRow).Cells(8).Value = varMinV
        End If

        IgnoreClick = IgnoreClickOld
        ' The unit is upper-cased when packed, while the grid keeps the text as chosen.
        strImp = IMP_Pack(strSrc, varTag, UCase(varUnit), varMxErr, varMinV, varMRef)

        SetVarImpRef(PAR.VarTP, RatePos, 0, strImp)
        SetButtons()
    End Sub

    ''' <summary>
    ''' Subordinate counterpart of Update_Ref: it runs only where RatePos equals BDT.MS(RatePos),
    ''' re-derives L_ConcPos from the row ID, defaults a blank unit to BDT.U.Conc and stores the
    ''' result under "C" with that position.
    ''' </summary>
    Private Sub UpdateC_Ref(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim strImp As String
        Dim strSrc As String
        Dim varTag As String
        Dim varUnit As String
        Dim varMxErr As String
        Dim varMinV As String
        Dim varMRef As String
        Dim dblTmp As Double

        If RatePos <> BDT.MS(RatePos) Then Exit Sub       '(nie zmieniamy błędu, jeżeli nie jest to strumień z

        strImp = ""
        L_ConcPos = GetVectorIdx(1, Conc2D(intRow, 0), BDT.C.ID)
        strSrc = Conc2D(intRow, 4)
        varTag = Conc2D(intRow, 5)
        varUnit = Conc2D(intRow, 6)
        varMxErr = Conc2D(intRow, 7)
        varMinV = Conc2D(intRow, 8)
        varMRef = Conc2D(intRow, 9)

        If varTag = "" Then Exit Sub

        IgnoreClickOld = IgnoreClick : IgnoreClick = True

        If Trim(varUnit) = "" Then
            varUnit = BDT.U.Conc
            Conc2D(intRow, 6) = varUnit

            grdImpC.Rows(intRow).Cells(6).Value = varUnit
        End If
        If Not IsAppDbl(varMxErr, dblTmp) Then
            varMxErr = "" : Conc2D(intRow, 7) = varMxErr
            grdImpC.Rows(intRow).Cells(7).Value = varMxErr
        End If
        If varMinV <> "" Then
            varMinV = "L" : Conc2D(intRow, 8) = varMinV
            grdImpC.Rows(intRow).Cells(8).Value = varMinV
        End If

        IgnoreClick = IgnoreClickOld
        strImp = IMP_Pack(strSrc, varTag, UCase(varUnit), varMxErr, varMinV, varMRef)

        SetVarImpRef("C", RatePos, L_ConcPos, strImp)

        SetButtons()
    End Sub
#End Region


    '----- funkcje tła zależne od wierszy
    Public Function IsImpCellEnabled(ByVal RowIdx As Integer, ByVal ColIdx As Integer) As Boolean
        ' Every main cell is locked below TSK.AppVersion 3 and on "IMB"; otherwise only column 0,
        ' the ID, is locked. The row index is not consulted.
        If TSK.AppVersion < 3 Then Return False
        Select Case PAR.VarTP                                'Blokada wszystkich pól dla bilansu entalpii
            Case "IMB" : Return False
        End Select

        Return (ColIdx > 0)
    End Function

    ''' <summary>
    ''' The subordinate rule depends on the current main row (L_RatePos), not on RowIdxC: on "S"
    ''' every cell is locked unless L_RatePos equals BDT.MS(L_RatePos); on "IMB" only columns 4 and
    ''' up are open; elsewhere all but the ID.
    ''' </summary>
    Public Function IsImpCCellEnabled(ByVal RowIdxC As Integer, ByVal ColIdxC As Integer) As Boolean  'dla tablicy Conc
        If TSK.AppVersion < 3 Then Return False
        Select Case PAR.VarTP
            Case "S"
                If L_RatePos <> BDT.MS(L_RatePos) Then Return False     'Blokada wszystkich pol w strumieniach o flow=0
                Return (ColIdxC > 0)
            Case "IMB" : Return (ColIdxC > 3)
            Case Else : Return (ColIdxC > 0)
        End Select
    End Function

    ''' <summary>
    ''' Finds the BDT position of a main-grid row from its ID. A row beyond Rate2D or with a blank
    ''' ID gives 0, the Integer default. "IMB" rows are looked up as "N" instead of by page name.
    ''' </summary>
    Public Function GetRatePos(ByVal RowIdx As Integer) As Integer
        Dim RatePos As Integer = Nothing

        If Not RowIdx > Rate2D.GetUpperBound(0) Then

            If Rate2D(RowIdx, 0) <> "" Then

                If PAR.VarTP = "IMB" Then
                    RatePos = GetVarPos("N", Rate2D(RowIdx, 0))
                Else
                    RatePos = GetVarPos(PAR.VarTP, Rate2D(RowIdx, 0))
                End If
            End If
        End If

        Return RatePos
    End Function

    ''' <summary>
    ''' Finds the position of a subordinate row: 0 when there is no current main row (L_RatePos not
    ''' above 0) or the ID is blank; on "S" by lookup under "C", on "RE" by lookup under the current
    ''' node's ID, and 1 on "IMB".
    ''' </summary>
    Public Function GetConcPos(ByVal RowIdx As Integer) As Integer
        Dim ConcPos As Integer = Nothing

        If L_RatePos > 0 Then
            If Conc2D(RowIdx, 0) <> "" Then
                Select Case PAR.VarTP
                    Case "S" : ConcPos = GetVarPos("C", "", Conc2D(RowIdx, 0))
                    Case "RE" : ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(RowIdx, 0))
                    Case "IMB"
                        ConcPos = 1
                End Select
            End If
        End If

        Return ConcPos
    End Function


    ''' <summary>
    ''' Caption for lblQtyC by page: "S" ends with GetConcLabelCaption, "RE" uses GetReacCaption,
    ''' "IMB" GetImbalCaption, and any other page gets an empty text.
    ''' </summary>
    Public Function GetConcText() As String
        Dim Ustr As String

        Ustr = ""
        Select Case PAR.VarTP
            Case "S"
                Ustr = GetConcCaption(L_RatePos)
                Ustr = GetConcLabelCaption(L_RatePos)
            Case "RE" : Ustr = GetReacCaption(L_RatePos)
            Case "IMB" : Ustr = GetImbalCaption(L_RatePos)
        End Select

        GetConcText = Ustr

    End Function

    '----- buttony zalezne od Focused row i col
    Public Sub SetButtons()

        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

    End Sub

    Public Sub SetButtonsC()
        If BDT.EnS(L_RatePos) = 1 Then Exit Sub
        If TSK.AppVersion < 3 Then Exit Sub
        If Not L_ConcUsed Then Exit Sub     'L_ConcUsed ustawiane w tabImp_Selected

        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

    End Sub

    ''' <summary>
    ''' Moves the selection in each grid to a neighbouring cell and back to the last recorded one:
    ''' the left neighbour when the column is above 1, otherwise the right one, so the neighbour
    ''' always differs from the cell. Callers run it before a page change, before closing and before
    ''' OK. Errors from rows or columns that do not exist are ignored through On Error Resume Next.
    ''' </summary>
    Public Sub AcceptLastChange()

        ' A negative L_RowIdx means no main cell has been recorded; neither grid is touched then.
        If L_RowIdx < 0 Then Exit Sub

        On Error Resume Next
        If L_ColIdx > 1 Then
            grdImp.Rows(L_RowIdx).Cells(L_ColIdx - 1).Selected = True
        Else
            grdImp.Rows(L_RowIdx).Cells(L_ColIdx + 1).Selected = True
        End If
        grdImp.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True

        If L_ColIdxC > 1 Then
            grdImpC.Rows(L_RowIdxC).Cells(L_ColIdxC - 1).Selected = True
        Else
            grdImpC.Rows(L_RowIdxC).Cells(L_ColIdxC + 1).Selected = True
        End If
        grdImpC.Rows(L_RowIdxC).Cells(L_ColIdxC).Selected = True

    End Sub

    ''' <summary>
    ''' Sheets are collected in five parallel arrays (heading, key, column titles, column formats,
    ''' data), one entry per sheet, then reversed and passed to SaveExcelSheets. Each page except
    ''' "RE" adds one sheet; an "S" page or an "RE" page can add a second sheet with one row per
    ''' component and owner. The tabImp and grdImp parameters shadow the form's controls of the same
    ''' names.
    ''' </summary>
    Public Sub ImportToExcel(ByVal tabImp As System.Windows.Forms.TabControl, _
                             ByVal grdImp As DataGridView, _
                             ByVal strHeadCapt As String)
        '
        '===============================================================
        ' Purpose:          this procedure export data displayed
        '                   in DBGrid to EXCEL sheet
        ' Returns:          none
        '===============================================================
        '
        Dim i As Integer            ' general use: array indexes, loop indexes
        Dim j As Integer            ' general use: array indexes, loop indexes
        Dim k As Integer            ' general use: array indexes, loop indexes
        Dim m As Integer            ' general use: array indexes, loop indexes
        Dim ColIdx As Integer
        Dim VarPos As Integer
        Dim bConc As Boolean
        Dim newCapt As String
        Dim VarTp As String
        Dim SheetCounter As Integer
        Dim MaxL1 As Integer

        Dim arr2D(-1, -1) As String, arr2DC(,) As String, arr2DE(-1, -1) As String
        Dim HeadersAr() As String, KeysAr() As String
        Dim TitlesArAr()() As String                    '                 nazw kolumn dla kzdego arkusza
        Dim DataArAr()(,) As String                     '                 danych dla kzdego arkusza
        Dim FormatsArAr()() As String                   '                 formatow kzdej kolumny dla kzdego arkusza
        Dim ConcArr(-1, -1) As String

        ' SheetCounter starts at -1 and is raised before each sheet, so the first sheet is index
        ' 0; the arrays start with one slot so ReDim Preserve can grow them.
        SheetCounter = -1
        ReDim HeadersAr(0)
        ReDim KeysAr(0)
        ReDim DataArAr(0)
        ReDim TitlesArAr(0)
        ReDim FormatsArAr(0)

        Dim Tabelga As System.Windows.Forms.TabControl.TabPageCollection
        Tabelga = tabImp.TabPages
        For j = 0 To Tabelga.Count - 1
            VarTp = tabImp.TabPages.Item(j).Name

            ' RetrieveRates fills arr2D with the page's rows and reports through bConc whether a
            ' second sheet is considered.
            RetrieveRates(True, VarTp, PAR.VarIdx, arr2D, arr2DE, bConc)

            '===== jeżeli tabela variables <VarTp> nie jest private
            '      SheetArr zawiera Tytuł arkusza, FormatsArAr zawiera nazwy kolumn
            '      (nazwy pobrane z grida), DataArAr - stringową tabelę z danymi
            '      (badanie specjalnej sytuacji pustego gridu lub źle wymiarowego
            '      jest przeprowadzone wewnątrz tej procedury)
            '
            If VarTp <> "RE" Then       ' dla reakcji (i ew. imbalans) zawsze jeden arkusz
                '===== zwiekszanie wszystkich arrayow o jeden element
                SheetCounter = SheetCounter + 1
                ReDim Preserve HeadersAr(SheetCounter)      'Row 0; np. "Variables: " & Variable PAR.VarTP (inst. "Streams:") 
                ReDim Preserve KeysAr(SheetCounter)         'tablica kluczy arkuszy
                ReDim Preserve DataArAr(SheetCounter)       'tablica 2D wstawiana do SpreadSheeta pod preambułą
                ReDim Preserve TitlesArAr(SheetCounter)     'szczegółowe nazwy każdej z kolumn  nagłówka gridu (inst. "TP", "Description", "Value", "Units", "Min.value")
                ReDim Preserve FormatsArAr(SheetCounter)    'nazwy formatów dla każdej z kolumn 


                '===== ustalenie wartości dla wskazanego nr Sheeta data>0
                newCapt = tabImp.TabPages.Item(j).Text
                CancelCode(newCapt, "&")
                HeadersAr(SheetCounter) = strHeadCapt & ": " & newCapt   'wstawianie "Variables M,F: type & unit group (type times unit)"
                KeysAr(SheetCounter) = VarTp
                With grdImp
                    ' Titles and formats have eleven entries each: an empty first one, then
                    ' Msg(781) and grdImp's headers 1 to 9; "@" marks a column formatted as text.
                    TitlesArAr(SheetCounter) = {"", Msg(781), .Columns(1).HeaderText, .Columns(2).HeaderText, .Columns(3).HeaderText, .Columns(4).HeaderText, .Columns(5).HeaderText, _
                                                 .Columns(6).HeaderText, .Columns(7).HeaderText, .Columns(8).HeaderText, .Columns(9).HeaderText} 'wstawianie tytułów kolumn gridu ("description", "Value", "Unit")
                End With
                FormatsArAr(SheetCounter) = {"", "@", "@", "", "", "@", "@", "@", "", "@", "@"}

                '===== Formatting of data in matrix
                ReDim arr2DC(UBound(arr2D, 2), UBound(arr2D, 1))
                ' The data are transposed, arr2DC(column, row) = arr2D(row, column), and column 0
                ' gets a leading apostrophe so the ID is kept as text.
                For i = 0 To UBound(arr2D, 1)    'ilość wszystkich zmiennych
                    For k = 0 To UBound(arr2D, 2)
                        arr2DC(k, i) = arr2D(i, k)
                        Select Case k
                            Case 0 : arr2DC(k, i) = "'" & arr2DC(k, i)
                            Case 2
                            Case 3
                                If arr2DC(k, i).EndsWith("%") Then
                                End If
                        End Select
                    Next k
                Next i


                DataArAr(SheetCounter) = arr2DC
            End If

            '===== Exporting concentrations (all components, streams only) 
            If bConc Then
                '===== jpo streams i reakcji (data>1)
                If VarTp = "S" Then
                    ' An "S" page gets the second sheet only when BDT.Strm.n exceeds BDT.nEnS, an
                    ' "RE" page whenever bConc is set, any other page never.
                    If BDT.Strm.n - BDT.nEnS = 0 Then Continue For
                ElseIf VarTp = "RE" Then
                Else
                    Continue For
                End If
                '===== zwiekszanie wszystkich arrayow o jeden element
                SheetCounter = SheetCounter + 1
                ReDim Preserve HeadersAr(SheetCounter)      'lista wszystkich tytułów Sheetów
                ReDim Preserve KeysAr(SheetCounter)       'tablica kluczy arkuszy
                ReDim Preserve DataArAr(SheetCounter)     'tablica 2D wstawiana do SpreadSheeta
                ReDim Preserve TitlesArAr(SheetCounter)     'szczegółowe nazwy każdej z kolumn  nagłówka gridu
                ReDim Preserve FormatsArAr(SheetCounter)    'nazwy formatów dla każdej z kolumn 


                '----- ustalenie wartości do wypełnienia tabeli w zależności od rodzaju zmiennej
                If VarTp = "S" Then
                    HeadersAr(SheetCounter) = strHeadCapt & ": " & Msg(170) & " " & GetTaskUnit("C", True)
                    KeysAr(SheetCounter) = "C<S>"
                ElseIf VarTp = "RE" Then
                    HeadersAr(SheetCounter) = strHeadCapt & ": " & Msg(54) & " " & GetTaskUnit("RE", True)
                    KeysAr(SheetCounter) = "R<N>"
                End If

                '===== The preamble is the same for both cases
                With grdImp
                    ' The first title joins Msg(781) and Msg(132) in angle brackets, matching the
                    ' "component<owner>" IDs written into the rows.
                    TitlesArAr(SheetCounter) = {"", Msg(781) & "<" & Msg(132) & ">", .Columns(1).HeaderText, .Columns(2).HeaderText, .Columns(3).HeaderText, .Columns(4).HeaderText, .Columns(5).HeaderText, _
                                                 .Columns(6).HeaderText, .Columns(7).HeaderText, .Columns(8).HeaderText, .Columns(9).HeaderText} 'wstawianie tytułów kolumn gridu
                End With

                FormatsArAr(SheetCounter) = {"", "@", "@", "", "", "@", "@", "@", "", "@", "@"}

                '===== Preparing table of data
                ReDim arr2DC(UBound(arr2D, 2), (UBound(arr2D, 1) + 1) * BDT.C.n - 1)
                ' Room for BDT.C.n rows per owner is reserved up front; k is the next free row and
                ' moves on by BDT.C.n for each loaded "S" row, or by the actual row count on "RE".
                ' Rows skipped because BDT.EnS is 1 do not move k, and the array is cut to k rows
                ' at the end.
                k = 0
                For m = 0 To UBound(arr2D, 1)    'ilość wszystkich zmiennych
                    If VarTp = "S" Then
                        VarPos = GetVarPos(VarTp, arr2D(m, 0))      'numer pozycji <strumienia>, reakcji lub węzla
                        If BDT.EnS(VarPos) = 1 Then Continue For
                        Put_Concs(True, VarPos, ConcArr)      'wypełnianie strumieniamy
                    ElseIf VarTp = "RE" Then
                        VarPos = GetVarPos("N", arr2D(m, 0))
                        Put_Reacs(True, VarPos, ConcArr)    'uzupełnianie tabeli reakcji
                    End If
                    '===== Formatting of text. 
                    For i = 0 To UBound(ConcArr, 1)    'ilość wszystkich zmiennych
                        For ColIdx = 0 To UBound(ConcArr, 2)     'ilość kolumn
                            arr2DC(ColIdx, k + i) = If(ConcArr(i, ColIdx), "")
                            Select Case ColIdx
                                ' Example: component "A" of owner "S1" becomes "'A<S1>".
                                Case 0 : arr2DC(ColIdx, k + i) = "'" & arr2DC(ColIdx, k + i) & "<" & arr2D(m, 0) & ">"
                                ' A comma is turned into a dot before Val, which reads only a dot
                                ' as the decimal separator; example: "1,5" becomes 1.5, which is
                                ' converted to Single and back to text.
                                Case 2 : arr2DC(ColIdx, k + i) = CSng(Val(arr2DC(ColIdx, k + i).Replace(","c, "."c))).ToString
                                Case 3
                                    If arr2DC(ColIdx, k + i).EndsWith("%") Then
                                    End If
                            End Select
                        Next ColIdx
                    Next i

                    '===== przesuniecie oczka dla kolejnych strumieni
                    If VarTp = "S" Then
                        If BDT.EnS(VarPos) = 0 Then k = k + BDT.C.n
                    ElseIf VarTp = "RE" Then
                        k = k + UBound(ConcArr, 1) + 1
                    End If
                Next m

                '===== trimowanie do wartości wypełnienia tabeli
                If k > 0 Then ReDim Preserve arr2DC(UBound(arr2DC, 1), k - 1)
                ' A sheet whose loop added no rows keeps the full reserved size, since the cut
                ' runs only when k is above 0.
                DataArAr(SheetCounter) = arr2DC

            End If

        Next j                                                                   'tabela VarTp

        '===== odwrócenie kolejności arkuszy (Heders,Keys,Titles,Formats,Data)
        MaxL1 = UBound(HeadersAr)
        ' Sheets are reversed by swapping entry i with MaxL1 - i up to the middle. Example: four
        ' sheets (MaxL1 = 3) swap 0 with 3 and 1 with 2; with three (MaxL1 = 2) the middle entry
        ' swaps with itself.
        If MaxL1 > 0 Then
            For i = 0 To MaxL1 \ 2
                Swap(HeadersAr(i), HeadersAr(MaxL1 - i))
                Swap(KeysAr(i), KeysAr(MaxL1 - i))
                Swap(TitlesArAr(i), TitlesArAr(MaxL1 - i))
                Swap(FormatsArAr(i), FormatsArAr(MaxL1 - i))
                Swap(DataArAr(i), DataArAr(MaxL1 - i))
            Next i
        End If

        Call PrepareExcelPath("PRINT")

        SaveExcelSheets(Nothing, HeadersAr, KeysAr, TitlesArAr, FormatsArAr, DataArAr, DATA_TP.IMPORT)

    End Sub

    '----- measuring of opt max len in cm
    Public Sub MeasureGrid(ByRef Grd As DataGridView, ByRef Array2D(,) As String, ByRef MaxLen() As Integer)
        ' Measures each column of a grid as the widest of its header text and every cell text in
        ' Array2D, by putting the text into lblMeasure and reading its Width. MaxLen is resized to
        ' the grid's column count and always gets the header widths; cell widths are added only
        ' when IsArrayOK accepts the array, which must then have at least as many columns as the
        ' grid.
        Dim ii As Integer
        Dim jj As Integer

        With Grd
            ReDim MaxLen(.Columns.Count - 1)
            For jj = 0 To .Columns.Count - 1
                lblMeasure.Text = .Columns(jj).HeaderText
                MaxLen(jj) = lblMeasure.Width
            Next jj
        End With

        If Not IsArrayOK(Array2D) Then Exit Sub
        With Grd
            For jj = 0 To .Columns.Count - 1
                For ii = 0 To Array2D.GetUpperBound(0)
                    lblMeasure.Text = Array2D(ii, jj)
                    If MaxLen(jj) < lblMeasure.Width Then MaxLen(jj) = lblMeasure.Width
                Next ii
            Next jj
        End With
    End Sub

    ''' <summary>
    ''' Escape triggers cmdCancel and F1 triggers cmdHelp; the key then still goes to the base
    ''' handler.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
