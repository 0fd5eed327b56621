' Handles the import form's window, tab and grid events: it lays out the controls, loads and
' searches the list of source tags, and writes a chosen source and tag into the rate grid grdImp
' or the concentration grid grdImpC. The handlers share state through form fields.
' L_RowIdx/L_ColIdx and L_RowIdxC/L_ColIdxC hold the current cell of each grid, GridTP holds the
' grid clicked last ("IMP" or "IMPC"), and L_FileCode holds the chosen source. IgnoreClick and
' L_Checking make handlers skip work while code itself changes controls, and L_Activated keeps
' Resize and value mirroring off until the first activation. Cell edits are copied as strings into
' Rate2D or Conc2D and then passed to AcceptRows or AcceptRowsC.
Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs its body only on the first activation, which L_Activated guards. It selects the first
    ''' grid cell only when column 0 is editable, then sets L_Activated and calls Resize directly,
    ''' because Resize does nothing while L_Activated is False.
    ''' </summary>
    Private Sub frmImp1_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If L_Activated = True Then
            GoTo ExitSub
        End If
        ' Resume Next lets the selection steps fail silently, for example when grdImp has no rows
        ' and Rows(0) would throw.
        On Error Resume Next
        If grdImp.Visible Then
            If grdImp.Columns(0).ReadOnly = False Then
                grdImp.Rows(0).Cells(0).Selected = True
                grdImp.CurrentCell = grdImp.Rows(0).Cells(0) 'vybere radek
            Else 'vybere radek
            End If
            grdImp.Focus()
        End If
        On Error GoTo 0
        L_Activated = True
        frmImp1_Resize(Nothing, Nothing)
ExitSub:

    End Sub

    ''' <summary>
    ''' Lays out the form from its width. The grid area is what remains after the tool strip and the
    ''' grid's left margin, and it is split 80/20 between grdImp and the tag list.
    ''' </summary>
    Private Sub frmImp1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        Dim W_WidthMin As Integer
        Dim W_HeightMin As Integer
        Dim I As Integer
        Dim W_GridW As Integer

        ' Skips layout before the first activation, after a load error, and while the form is
        ' minimized.
        If L_Activated = False Then GoTo ExitSub
        If G_LoadErr = True Then GoTo ExitSub
        If WindowState = FormWindowState.Minimized Then
            GoTo ExitSub
        End If

        ' The form is held to at least 635 by 410. Setting Width or Height here raises Resize
        ' again, so the layout below also runs inside that nested call.
        W_WidthMin = 635
        W_HeightMin = 410
        If Me.Width < W_WidthMin Then Me.Width = W_WidthMin
        If Me.Height < W_HeightMin Then Me.Height = W_HeightMin

        ' Example: Width 1000, ToolStrip1.Width 40 and grdImp.Left 10 give W_GridW 950, so grdImp
        ' becomes CInt(760) - 16 = 744 and lvwTag0 becomes CInt(190) - 2 = 188.
        W_GridW = Me.Width - ToolStrip1.Width - grdImp.Left
        grdImp.Width = CInt(W_GridW * 0.8) - 16
        lvwTag0.Width = CInt(W_GridW * 0.2) - 2
        tabImp.Width = grdImp.Width - 16

        sbrHelp.Width = Me.Width - 2 * grdImp.Left

        ' The tag list sits just left of the tool strip and overlaps it by 2 pixels. The code
        ' label, source combo, find box and tag label take its left edge and width, so they stack
        ' as one column.
        lvwTag0.Left = ToolStrip1.Left - lvwTag0.Width + 2
        lblCode.Width = lvwTag0.Width
        lblCode.Left = lvwTag0.Left
        cboCode.Width = lvwTag0.Width
        cboCode.Left = lvwTag0.Left
        txtFind.Width = lvwTag0.Width
        txtFind.Left = lvwTag0.Left
        lblTag.Width = lvwTag0.Width
        lblTag.Left = lvwTag0.Left
        ' The tag list fills the height down to the top of the status bar.
        lvwTag0.Height = sbrHelp.Top - lvwTag0.Top

        'grid
        ResizeGrids()

        've spodni napovede
        lblVariable.Width = grdImp.Columns(0).Width
        lblInfo.Width = grdImp.Width - grdImp.Columns(0).Width
        lblValue.AutoSize = True
        ToolStrip1.Height = Me.Height - sbrHelp.Height

        'zahlavi tabulky
        lblTask.Width = grdImp.Columns(0).Width
        ' The header label lblTask spans columns 0 to 3 and lblQty spans column 4 to the last
        ' column. These widths must be computed after ResizeGrids sets the column widths, and this
        ' step expects grdImp to have at least five columns.
        For I = 1 To 3
            lblTask.Width += grdImp.Columns(I).Width
        Next
        lblQty.Left = lblTask.Left + lblTask.Width

        lblQty.Width = grdImp.Columns(4).Width
        For I = 5 To grdImp.Columns.Count - 1
            lblQty.Width += grdImp.Columns(I).Width
        Next

ExitSub:

    End Sub

    ''' <summary>
    ''' A close with DialogResult OK keeps all changes and skips this handler. Any other close first
    ''' commits the pending edit, then compares BDT with the BDT_Old snapshot. If it has changed,
    ''' the user is asked whether to close: Yes discards the changes and No keeps the form open.
    ''' </summary>
    Private Sub frmImp1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim MsgTxt As String
        Dim Reply As MsgBoxResult

        If DialogResult = Windows.Forms.DialogResult.OK Then GoTo ExitSub

        AcceptLastChange()
        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
        If TSK.TaskChanged Then
            MsgTxt = Msg(894, -1) & vbNewLine & Msg(938, -1)
            Reply = MsgBox(MsgTxt, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text)
            If Reply = MsgBoxResult.Yes Then
            Else
                ' Setting DialogResult back to None together with e.Cancel keeps the form open.
                Me.DialogResult = DialogResult.None
                e.Cancel = True
                GoTo ExitSub
            End If
        End If

        ' On the discard path, BDT is replaced by a CloneObj copy of BDT_Old, TaskChanged returns
        ' to TaskChangedOld, and FrmCanceled records the cancel.
        BDT = CType(CloneObj(BDT_Old), TypeBDT)
        TSK.TaskChanged = TaskChangedOld
        FrmCanceled = True

        ' L_DV is released and CloseSources runs only on this cancel path; an OK close reaches
        ' neither.
        L_DV = Nothing
        CloseSources()

ExitSub:

    End Sub

    ''' <summary>
    ''' A negative page index means no page, so nothing happens. AcceptLastChange runs before
    ''' SelectTabPage so the last edit is handled before the page changes.
    ''' </summary>
    Private Sub tabImp_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabImp.Selected

        If e.TabPageIndex < 0 Then GoTo ExitSub
        AcceptLastChange()
        SelectTabPage(tabImp.SelectedIndex)
ExitSub:

    End Sub

    ''' <summary>
    ''' Draws each tab header by hand. The selected tab gets a light blue fill with dark blue text,
    ''' and the others get the control colour with black text, centred both ways. The Using blocks
    ''' dispose each brush after the fill.
    ''' </summary>
    Private Sub tabImp_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabImp.DrawItem

        Dim GR As Graphics = e.Graphics
        Dim TabP As TabPage = tabImp.TabPages(e.Index)
        Dim HeaderRect As Rectangle = tabImp.GetTabRect(e.Index)

        If e.Index = tabImp.SelectedIndex Then
            Using backBrush As New SolidBrush(Color.LightBlue)
                GR.FillRectangle(backBrush, HeaderRect)
            End Using
            TextRenderer.DrawText(GR, TabP.Text, e.Font, HeaderRect, Color.DarkBlue, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        Else
            Using backBrush As New SolidBrush(SystemColors.Control)
                GR.FillRectangle(backBrush, HeaderRect)
            End Using
            TextRenderer.DrawText(GR, TabP.Text, e.Font, HeaderRect, Color.Black, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If

    End Sub

    Private Sub cboCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCode.Click

    End Sub

    ''' <summary>
    ''' Switches the tag list to another source. L_FileCode is the zero-based combo index, while
    ''' ImpTag is indexed one higher, so combo item 0 reads ImpTag(1). Nothing happens while
    ''' IgnoreClick is set, when nothing is selected, or when TSK.AppVersion is below 3.
    ''' </summary>
    Private Sub cboCode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCode.SelectedIndexChanged
        '    Select Imp Source or Image of recor set

        Dim Tag0 As String = ""
        Dim TagRow As String
        Dim IdxX As Integer

        If IgnoreClick = True Then GoTo ExitSub
        'cbo=combobox
        If cboCode.SelectedIndex = -1 Then GoTo ExitSub
        If TSK.AppVersion < 3 Then GoTo ExitSub

        ' Clearing the find box raises TextChanged, which stops at once on empty text and resets
        ' L_KeyDownTxt.
        txtFind.Text = ""
        L_FileCode = cboCode.SelectedIndex

        With ImpTag(L_FileCode + 1)

            'nejdriv se podiva, jestli uz nema nataheny tagy ze souboru
            '             a zobrazi tagy ze souboru nebo nacte souboru a pak tagy
            If IsNothing(.XTAG) = False AndAlso .XTAG.Length <> 0 Then
                ' Cached tags are reused when XTAG exists, is not empty and has a nonblank first
                ' entry. In that case the jump to SetBtn skips loading from the file. Appending ""
                ' turns a Nothing entry into "" for the test.
                If .XTAG(0, 0) & "" <> "" Then
                    TagsInList(lvwTag0, .XTAG)
                    GoTo SetBtn
                End If
            End If

            'vytahne seznam tagu ze souboru
            CursorWait2Current()
            ' Otherwise LoadTagList fills XTAG for this source, with the wait cursor shown around
            ' the load.
            LoadTagList(L_FileCode + 1)
            Tag0 = ""
            If ImpTag(L_FileCode + 1).XTAG IsNot Nothing Then
                ' If the loaded list starts with a blank tag, the list is cleared, the message bar
                ' and buttons are reset, the cursor is restored, and the handler ends without
                ' picking a tag.
                If String.IsNullOrEmpty(ImpTag(L_FileCode + 1).XTAG(0, 0)) Then
                    lvwTag0.Items.Clear()
                    ImpMessBar("", 3)
                    SetButtons()
                    CursorDefault2Current()
                    GoTo ExitSub
                End If
            End If
            TagsInList(lvwTag0, ImpTag(L_FileCode + 1).XTAG)

            If lvwTag0.Items.Count = 0 Then
                lvwTag0.Items.Clear()
            End If

            CursorDefault2Current()

        End With

' Picks the tag to highlight from the current row: the column 0 value goes to TagRow and the
' column 5 value goes to Tag0. For any GridTP other than "IMP" or "IMPC" both stay empty.
SetBtn:
        'vytipuje zdrojovy tag
        TagRow = ""
        ' The row is read from grdImp at L_RowIdx, or from grdImpC at L_RowIdxC for concentrations.
        With grdImp.Rows(L_RowIdx)

            Select Case GridTP
                Case "IMP"
                    If IsNothing(.Cells(0).Value) = False Then
                        TagRow = .Cells(0).Value.ToString
                    End If
                    If IsNothing(.Cells(5).Value) = False Then
                        Tag0 = .Cells(5).Value.ToString
                    End If

                Case "IMPC"
                    ' A negative L_RowIdxC means no concentration row is current, so both values
                    ' stay empty.
                    If L_RowIdxC < 0 Then Exit Select
                    With grdImpC.Rows(L_RowIdxC)
                        If IsNothing(.Cells(0).Value) = False Then
                            TagRow = .Cells(0).Value.ToString
                        End If
                        If IsNothing(.Cells(5).Value) = False Then
                            Tag0 = .Cells(5).Value.ToString
                        End If
                    End With
                Case Else

            End Select

        End With

        'vyhleda shodu tagu v radku
        If Tag0 = "" Then
            ' Only when column 5 is empty is the column 0 value searched for as an exact match and
            ' then selected and scrolled to the top. Example: column 5 blank and column 0 "ABC"
            ' selects list item "ABC". If column 5 holds a value, only the message bar shows it
            ' and the selection is left as it is.
            Tag0 = TagRow
            IdxX = lvwTag0.FindStringExact(Tag0)
            If IdxX <> -1 Then
                lvwTag0.SelectedIndex = IdxX
                lvwTag0.TopIndex = IdxX
            End If
        End If

        ' Both the cache path and the load path reach the message bar update and SetButtons.
        TagToMessBar(Me, Tag0, L_FileCode + 1)
        SetButtons()

ExitSub:

    End Sub


    ''' <summary>
    ''' Saves the text as it was before the key takes effect, so TextChanged can roll back a
    ''' keystroke that matches no tag.
    ''' </summary>
    Private Sub txtFind_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFind.KeyDown
        '    dlouhy znak
        L_KeyDownTxt = txtFind.Text

    End Sub

    ''' <summary>
    ''' Incremental search: the typed text is matched as a prefix with FindString, and the first
    ''' match is selected and shown in the message bar.
    ''' </summary>
    Private Sub txtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        '    kratky znak
        Dim IdxX As Integer
        Dim Find As String

        If IgnoreClick = True Then GoTo ExitSub
        Find = UCase(txtFind.Text)

        'preskoc
        If Find = "" OrElse lvwTag0.Items.Count = 0 Then
            L_KeyDownTxt = ""
            GoTo ExitSub
        End If

        'find and select tag
        IdxX = lvwTag0.FindString(Find)
        ' IgnoreClick stays True while the selection and the find text are changed from code, so
        ' handlers that check it skip their work. This includes the nested TextChanged raised by
        ' the rollback below. The previous value is restored afterwards.
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        If IdxX <> -1 Then
            Find = lvwTag0.Items(IdxX).ToString
            lvwTag0.SelectedIndex = IdxX
            TagToMessBar(Me, Find, L_FileCode + 1)

        Else
            ' No match: beep and restore the text from before the keystroke, with the caret at the
            ' end. Example: with only "ABC1" in the list, typing X after "AB" gives "ABX", which
            ' finds nothing, so the box returns to "AB" with the caret at 2.
            ErrBeep()
            txtFind.Text = L_KeyDownTxt
            If L_KeyDownTxt <> "" Then
                txtFind.SelectionStart = L_KeyDownTxt.Length - 1 + 1
                txtFind.SelectionLength = 0
            End If
        End If

        IgnoreClick = IgnoreClickOld

ExitSub:

    End Sub

    Private Sub lvwTag0_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwTag0.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' A click always shows the clicked tag in the message bar, but SetButtons runs only when
    ''' IgnoreClick is False.
    ''' </summary>
    Private Sub lvwTag0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwTag0.Click

        Dim Tag As String

        If lvwTag0.Items.Count = 0 Then GoTo ExitSub
        If lvwTag0.SelectedItem Is Nothing Then GoTo ExitSub

        Tag = lvwTag0.SelectedItem.ToString

        TagToMessBar(Me, Tag, L_FileCode + 1)
        If IgnoreClick = True Then GoTo ExitSub
        SetButtons()

ExitSub:

    End Sub

    ''' <summary>
    ''' Assigns the selected source and tag to the current row of the grid clicked last.
    ''' Grid_RowIsSet must accept that row, and an unknown GridTP only beeps.
    ''' </summary>
    Private Sub lvwTag0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTag0.DoubleClick

        Dim TSel As String
        Dim LSel As String

        Select Case GridTP

            Case "IMP"
                If Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) = False Then GoTo ExitSub
            Case "IMPC"
                If Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) = False Then GoTo ExitSub
            Case Else
                ErrBeep()
                GoTo ExitSub
        End Select

        ' GetSelSrc and GetSelTag supply the values written to column 4 and column 5 of both the
        ' 2D array and the grid.
        TSel = GetSelSrc()
        LSel = GetSelTag()

        ' L_RatePos is taken from the rate row even for "IMPC", because FillConcs fills the
        ' concentration grid for the current grdImp row, and UpdateC_Ref receives this position.
        L_RatePos = GetRatePos(L_RowIdx)

        'dostane ho pres poradi
        Select Case GridTP
            Case "IMP"

                ' Setting the cell values raises CellValueChanged, which also copies them into
                ' Rate2D and calls AcceptRows unless IgnoreClick or L_Checking is set.
                Rate2D(L_RowIdx, 4) = TSel
                Rate2D(L_RowIdx, 5) = LSel
                With grdImp.Rows(L_RowIdx)
                    .Cells(4).Value = TSel
                    .Cells(5).Value = LSel

                End With

                'pridej do datove oblasti
                Update_Ref(L_RatePos, L_RowIdx)

            Case "IMPC"
                Conc2D(L_RowIdxC, 4) = TSel
                Conc2D(L_RowIdxC, 5) = LSel

                With grdImpC.Rows(L_RowIdxC)
                    .Cells(4).Value = TSel
                    .Cells(5).Value = LSel
                End With

                'pridej do datove oblasti
                UpdateC_Ref(L_RatePos, L_RowIdxC)
            Case Else
                ErrBeep()
                GoTo ExitSub
        End Select

        'naplni combobox

        comboBox.Items.Clear()
        ' comboBox is reloaded with the chosen tag and a blank entry; CellBeginEdit places this
        ' same comboBox over column 5.
        comboBox.Items.AddRange(New String() {LSel, ""})
        TagToMessBar(Me, LSel, L_FileCode + 1)

ExitSub:

    End Sub

    Private Sub grdImp_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellContentClick

    End Sub

    ''' <summary>
    ''' Records the clicked cell and sets GridTP so that later tag assignments go to grdImp.
    ''' FillConcs runs only when the row changes. The first visible row is saved here and put back
    ''' at the end, so the view does not move.
    ''' </summary>
    Private Sub grdImp_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellClick

        GridTP = "IMP"
        Dim SRow As Integer
        SRow = grdImp.FirstDisplayedScrollingRowIndex
        'aktivni radek
        L_ColIdx = e.ColumnIndex
        ' The R copies keep the clicked cell so it can be put back into L_RowIdx and L_ColIdx
        ' after FillConcs.
        L_ColIdxR = e.ColumnIndex
        L_RowIdxR = e.RowIndex

        ' A header click (RowIndex -1) records only the column.
        If e.RowIndex < 0 Then GoTo ExitSub
        If L_RowIdx <> e.RowIndex Then
            L_RowIdx = e.RowIndex
            FillConcs(e.RowIndex)
        End If

        L_ColIdx = L_ColIdxR
        L_RowIdx = L_RowIdxR
        If L_RowIdx < 0 Then GoTo ExitSub
        RowColChange("")
        grdImp.FirstDisplayedScrollingRowIndex = SRow

ExitSub:

    End Sub

    ''' <summary>
    ''' Copies the edited cell into Rate2D as a string. Nothing becomes "", Boolean True becomes
    ''' "L", False becomes "", and anything else uses ToString; a ticked check box therefore stores
    ''' "L". AcceptRows then receives the value with the position from GetRatePos.
    ''' </summary>
    Private Sub grdImp_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellValueChanged
        Dim Cell As DataGridViewCell
        Dim S0 As String


        ' The copy is skipped before activation, while L_Checking or IgnoreClick is set, and for
        ' header cells.
        If L_Activated = False Then GoTo ExitSub 'check negative set
        If L_Checking = True Then GoTo ExitSub
        If IgnoreClick = True Then GoTo ExitSub
        If e.RowIndex < 0 Then GoTo ExitSub
        If e.ColumnIndex < 0 Then GoTo ExitSub

        S0 = ""
        Cell = grdImp.Rows(e.RowIndex).Cells(e.ColumnIndex)
        If IsNothing(Cell.Value) = True Then
        ElseIf Cell.Value.GetType Is System.Type.GetType("System.Boolean") Then
            If CBool(Cell.Value) = True Then
                S0 = "L"
            Else
                S0 = ""
            End If
        Else
            S0 = Cell.Value.ToString
        End If
        Rate2D(e.RowIndex, e.ColumnIndex) = S0

        'pridej do datove oblasti
        L_RatePos = GetRatePos(e.RowIndex)
        AcceptRows(L_RatePos, e.RowIndex, e.ColumnIndex, S0)

ExitSub:

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when subscribed with AddHandler. It detaches the
    ''' three key handlers that EditingControlShowing adds to editBox, so each add must be matched
    ''' by this removal or the handlers stack up.
    ''' </summary>
    Private Sub grdImp_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        If editBox Is Nothing Then GoTo ExitMe

        RemoveHandler editBox.KeyDown, AddressOf EditBox_KeyDown
        RemoveHandler editBox.KeyPress, AddressOf EditBox_KeyPress
        RemoveHandler editBox.KeyUp, AddressOf EditBox_KeyUp

ExitMe:

    End Sub

    ''' <summary>
    ''' When grdImpC is hidden, keys move only inside grdImp. Otherwise Grid_KeyDownAcross reports
    ''' whether the move leaves the grid (GoOutRow) or enters it (GoInRow), and focus jumps to
    ''' grdImpC. A row change also refills the concentrations.
    ''' </summary>
    Private Sub grdImp_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdImp.KeyDown
        Dim GoOutRow As Boolean
        Dim GoInRow As Boolean

        If grdImpC.Visible = False Then
            Grid_KeyDownInside(grdImp, 1, e, L_ColIdx)
            GoTo ExitSub
        End If

        Grid_KeyDownAcross(grdImp, 0, e, L_ColIdx, GoOutRow, GoInRow)
        L_ColIdxR = L_ColIdx
        If L_RowIdx <> grdImp.CurrentCell.RowIndex Then
            'vybere radek
            L_RowIdx = grdImp.CurrentCell.RowIndex
            FillConcs(L_RowIdx)
            L_ColIdx = L_ColIdxR
        End If

        If GoOutRow = True Then
            With grdImp
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With

            With grdImpC
                ' Selects grdImpC's last row and column, so this path expects grdImpC to hold at
                ' least one row.
                .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1) 'vybere prvek
                .Focus()
            End With

        ElseIf GoInRow = True Then
            With grdImp
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With

            With grdImpC
                .Rows(0).Cells(1).Selected = True
                .CurrentCell = .Rows(0).Cells(1) 'vybere prvek
                .Focus()
            End With
        Else
        End If

ExitSub:

    End Sub

    ''' <summary>
    ''' Filters typing by column. A key on a row Grid_RowIsSet rejects is ignored, and one on a
    ''' disabled cell is swallowed with a beep. Keys in columns 0, 2, 3 and 7 pass unchanged.
    ''' </summary>
    Private Sub grdImp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grdImp.KeyPress

        Dim Asci As Integer

        If Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) = False Then
            GoTo ExitSub
        End If

        If IsImpCellEnabled(L_RowIdx, L_ColIdx) = False Then
            ErrBeep()
            e.KeyChar = Nothing
            GoTo ExitSub
        End If

        Asci = Asc(e.KeyChar)
        Select Case L_ColIdx
            Case 0  ' tag0

            Case 1 ' tp
                ' AllowedKeys may change Asci. A nonzero result replaces the key and is written
                ' straight into the cell.
                AllowedKeys("TP", Asci)
                If Asci = 0 Then GoTo ExitSub
                e.KeyChar = Chr(Asci)

                'prepise vstup
                grdImp.CurrentCell.Value = e.KeyChar

            Case 2, 3 'LIM1, LIM2

            Case 4 'Rate
                ' In columns 4, 5, 6, 8 and 9, a letter, digit or slash hands the row and column
                ' to ImpButtonClick. The key is replaced by Chr(0) so the character itself is not
                ' typed.
                If IsLetter(Asci) _
                        Or IsNumeric(e.KeyChar) _
                        Or e.KeyChar = "/" Then

                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 4)
                    e.KeyChar = Chr(0)

                End If


            Case 5 'tag
                If IsLetter(Asci) _
                        Or IsNumeric(e.KeyChar) _
                        Or e.KeyChar = "/" Then

                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 5)
                    e.KeyChar = Chr(0)

                End If

            Case 6 'tag
                If IsLetter(Asci) _
                        Or IsNumeric(e.KeyChar) _
                        Or e.KeyChar = "/" Then

                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 6)
                    e.KeyChar = Chr(0)

                End If

            Case 7 'Rate

            Case 8 'tag
                If IsLetter(Asci) _
                        Or IsNumeric(e.KeyChar) _
                        Or e.KeyChar = "/" Then

                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 8)
                    e.KeyChar = Chr(0)

                End If

            Case 9

                If IsLetter(Asci) _
                   Or IsNumeric(e.KeyChar) _
                   Or e.KeyChar = "/" Then

                    ImpButtonClick(grdImp.CurrentCell.RowIndex, 9)
                    e.KeyChar = Chr(0)

                End If

            Case Else        'radek bez funkce (mohlo by byt napr. o hodnotu menši o 1)


        End Select

ExitSub:

    End Sub

    ''' <summary>
    ''' Syncs the current cell fields after a key. On a row change, the concentrations are refilled
    ''' and the previous column is selected in the new row; in the same row, the new column is
    ''' taken. L_RatePos is then looked up from the row's column 0 value in Rate2D.
    ''' </summary>
    Private Sub grdImp_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdImp.KeyUp

        'aktivni radek
        L_ColIdxR = L_ColIdx
        L_RowIdxR = L_RowIdx
        If L_RowIdx <> grdImp.CurrentCell.RowIndex Then
            'vybere radek
            L_RowIdx = grdImp.CurrentCell.RowIndex
            FillConcs(L_RowIdx)
            L_ColIdx = L_ColIdxR
            grdImp.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
        Else
            L_ColIdx = grdImp.CurrentCell.ColumnIndex
        End If

        CursorDefault2Current()

        If L_RowIdx <= -1 Then
        Else
            L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")
        End If

    End Sub

    ''' <summary>
    ''' Hooks key handlers onto the text editor only for columns 0, 2, 3 and 7; the other listed
    ''' columns exit early. Column 5 hooks TextChanged instead, removing it first so repeated edits
    ''' do not add it twice.
    ''' </summary>
    Private Sub grdImp_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdImp.EditingControlShowing

        Select Case L_ColIdx
            Case 0 'Variable
            Case 1 'Type

                GoTo ExitSub
            Case 2 'LIM1
            Case 3  'LIM2
            Case 4 'Rate
                GoTo ExitSub
            Case 5 'tag
                If grdImp.CurrentCell.ColumnIndex = grdImp.Columns(5).Index Then   'index of column with combo box
                    RemoveHandler e.Control.TextChanged, AddressOf EditingControl_TextChanged
                    AddHandler e.Control.TextChanged, AddressOf EditingControl_TextChanged
                End If
                GoTo ExitSub
            Case 6 'tag
                GoTo ExitSub
            Case 7  'Rate
            Case 8 'tag
                'zadny znak
                GoTo ExitSub
            Case 9
                GoTo ExitSub            've sloupci neni textbox

        End Select

        Try
            ' CType throws when the editing control is not a TextBox. The catch then leaves
            ' editBox as Nothing, so no handlers are added.
            editBox = CType(e.Control, TextBox)          'Odpovida vstupu z 1. sloupce
        Catch ex As Exception
            Dim S As String = ex.Message
            ErrBeep()
            editBox = Nothing
        End Try

        If editBox Is Nothing Then GoTo ExitSub

        AddHandler editBox.KeyDown, AddressOf EditBox_KeyDown
        AddHandler editBox.KeyPress, AddressOf EditBox_KeyPress
        AddHandler editBox.KeyUp, AddressOf EditBox_KeyUp

ExitSub:

    End Sub

    ''' <summary>
    ''' Acts only for a data row, when the grid has rows, cboCode has items and lblVariable is
    ''' blank. It then passes the row's column 4 and column 5 values from Rate2D to SetImportTag1.
    ''' </summary>
    Private Sub grdImp_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.RowEnter
        If e.RowIndex < 0 Then GoTo ExitSub
        If grdImp.Rows.Count = 0 Then GoTo ExitSub
        If cboCode.Items.Count = 0 Then GoTo ExitSub
        If lblVariable.Text.Trim <> "" Then GoTo ExitSub

        L_RowIdx = e.RowIndex
        L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")

        SetImportTag1(Rate2D(L_RowIdx, 4), Rate2D(L_RowIdx, 5), PAR.VarTP, L_RatePos, 0)

ExitSub:

    End Sub

    ''' <summary>
    ''' For column 5, places comboBox over the cell. The display rectangle is relative to the grid,
    ''' so the grid's Left and Top are added. Tag records the cell as Point(column, row). The local
    ''' L_RowIdx and L_ColIdx hide the form fields of the same name, so those fields keep their
    ''' values here.
    ''' </summary>
    Private Sub grdImp_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdImp.CellBeginEdit

        If e.ColumnIndex = grdImp.Columns(5).Index Then
            Dim r As Rectangle = Me.grdImp.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            Dim x As Integer = Me.grdImp.Left + r.X
            Dim y As Integer = Me.grdImp.Top + r.Y
            Me.comboBox.SetBounds(x, y, r.Width, r.Height)
            Dim L_RowIdx As Integer = e.RowIndex
            Dim L_ColIdx As Integer = e.ColumnIndex
            Me.comboBox.Text = grdImp.Rows(L_RowIdx).Cells(L_ColIdx).Value?.ToString()
            Me.comboBox.Tag = New Point(L_ColIdx, L_RowIdx)
        End If

    End Sub

    ''' <summary>
    ''' Sets the current cell fields. In column 5 it opens the comboBox drop-down when Rate2D has a
    ''' value and beeps when it is empty; other columns do nothing.
    ''' </summary>
    Private Sub grdImp_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellDoubleClick

        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then GoTo ExitSub
        L_RowIdx = e.RowIndex
        L_ColIdx = e.ColumnIndex
        Dim S0 As String
        S0 = Rate2D(L_RowIdx, L_ColIdx)
        Select Case L_ColIdx
            Case 5 'tag
                If S0 = "" Then
                    ErrBeep()
                    GoTo ExitSub
                End If
                comboBox.DroppedDown = True
                comboBox.Visible = True
                comboBox.BringToFront()
                comboBox.Focus()
            Case Else        'radek bez funkce (mohlo by byt napr. o hodnotu menši o 1)

        End Select

ExitSub:

    End Sub

    Private Sub grdImpC_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellContentClick

    End Sub

    ''' <summary>
    ''' Sets GridTP so that tag-list double-clicks target grdImpC. RowColChangeC runs only for data
    ''' rows.
    ''' </summary>
    Private Sub grdImpC_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellClick

        GridTP = "IMPC"
        'aktivni radek
        L_RowIdxC = e.RowIndex
        L_ColIdxC = e.ColumnIndex

        If L_RowIdxC < 0 Then GoTo ExitSub    'osetreni chyby

        RowColChangeC("")

ExitSub:

    End Sub

    ''' <summary>
    ''' Uses the same string conversion as the rate grid, writing into Conc2D. AcceptRowsC gets
    ''' L_RatePos from the last rate-row lookup together with L_ConcPos for this row.
    ''' </summary>
    Private Sub grdImpC_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellValueChanged

        Dim Cell As DataGridViewCell
        Dim S0 As String

        If L_Activated = False Then GoTo ExitSub 'check negative set
        If L_Checking = True Then GoTo ExitSub
        If IgnoreClick = True Then GoTo ExitSub
        If e.RowIndex < 0 Then GoTo ExitSub
        If e.ColumnIndex < 0 Then GoTo ExitSub

        S0 = ""
        Cell = grdImpC.Rows(e.RowIndex).Cells(e.ColumnIndex)
        If IsNothing(Cell.Value) = True Then

        ElseIf Cell.Value.GetType Is System.Type.GetType("System.Boolean") Then
            If CBool(Cell.Value) = True Then
                S0 = "L"
            Else
                S0 = ""
            End If
        Else
            S0 = Cell.Value.ToString
        End If
        Conc2D(e.RowIndex, e.ColumnIndex) = S0

        'pridej do datove oblasti
        L_ConcPos = GetConcPos(e.RowIndex)
        AcceptRowsC(L_RatePos, L_ConcPos, e.RowIndex, e.ColumnIndex, S0)

ExitSub:

    End Sub

    ''' <summary>
    ''' Has no Handles clause; it detaches the key handlers from editBoxC in the same way
    ''' grdImp_CellLeave does for editBox.
    ''' </summary>
    Private Sub grdImpC_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        If editBoxC Is Nothing Then GoTo ExitMe
        RemoveHandler editBoxC.KeyDown, AddressOf EditBoxC_KeyDown
        RemoveHandler editBoxC.KeyPress, AddressOf EditBoxC_KeyPress
        RemoveHandler editBoxC.KeyUp, AddressOf EditBoxC_KeyUp

ExitMe:

    End Sub

    ''' <summary>
    ''' Mirrors grdImp_KeyDown: leaving moves focus to grdImp's last cell, and entering moves it to
    ''' grdImp's first row, column 1.
    ''' </summary>
    Private Sub grdImpC_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdImpC.KeyDown


        Dim GoOutRow As Boolean
        Dim GoInRow As Boolean
        Dim RoI As Integer

        RoI = L_RowIdxC

        Grid_KeyDownAcross(grdImpC, 1, e, L_ColIdxC, GoOutRow, GoInRow)


        If GoOutRow = True Then
            'prejde na prvek papa
            With grdImpC
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImp
                .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1).Selected = True
                .CurrentCell = .Rows(.Rows.Count - 1).Cells(.Columns.Count - 1) 'vybere prvek
                .Focus()
            End With

        ElseIf GoInRow = True Then
            'prejde na grid
            'prejde na prvek papa
            With grdImpC
                .Rows(.CurrentCell.RowIndex).Cells(.CurrentCell.ColumnIndex).Selected = False
            End With
            With grdImp
                .Rows(0).Cells(1).Selected = True
                .CurrentCell = .Rows(0).Cells(1) 'vybere prvek
                .Focus()
            End With
        Else
        End If

ExitSub:

    End Sub


End Class
End Namespace
