' Maintains a list of mixtures in the left grid (Grid) and the components of the selected mixture
' in the right grid (Grid2). Rows are read from the mixture database into L_Array and L_Array2,
' and the selected row of each is mirrored into the Text1 edit boxes. L_Part records which side is
' active: 0 for mixtures, 1 for components. Focus and click handlers set it and call SetEnabled,
' which highlights that side and refreshes the buttons, and the New, Save, Delete and export
' commands branch on it. A save runs IsRecordOK, then IsRecordSame/IsRecordNew, then
' AddNewItem/UpdateMix or AddNewItem2/UpdateComp, then SaveMixNew/SaveMixOld, after which the
' grids are reloaded from the database. Component changes also rewrite the mixture's molecular
' weight through UpdateMW. L_RowIdx and L_RowIdx2 must stay inside the loaded arrays, and -1 means
' no row is selected.
Namespace Torlafen.Net
''' <summary>
''' Dialog form whose state lives in the module-level fields below and is kept consistent by the
''' Fill/Update/Refill routines.
''' </summary>
Public Class frmFchM
    ' Mixture administration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Active side: 0 means the mixture grid and boxes 0–5, any other value means the component
    ''' grid and boxes 6–8. SetButtons and the command handlers branch on it.
    ''' </summary>
    Dim L_Part As Integer
    ''' <summary>
    ''' Stays False until Form_Load has built the grids, so resize events raised while controls are
    ''' still being created do nothing.
    ''' </summary>
    Dim L_Activated As Boolean
    ''' <summary>
    ''' Text captured on KeyDown. Text15 and Text17 restore it on KeyUp to undo typed edits, and
    ''' Text18 hands it to NumberWithDot as the previous value.
    ''' </summary>
    Dim L_KeyDownText As String

    ''' <summary>
    ''' Selected row and column of Grid. A row of -1 means no mixture is selected; the column is
    ''' forced to at least 1 because column 0 is hidden.
    ''' </summary>
    Dim L_ColIdx As Integer
    Dim L_RowIdx As Integer
    ''' <summary>
    ''' Selected row and column of Grid2, with the same -1 convention for an empty component list.
    ''' </summary>
    Dim L_ColIdx2 As Integer
    Dim L_RowIdx2 As Integer

    ''' <summary>
    ''' Counter (key) and name of the current mixture. They are set from the array or the text boxes
    ''' before each database call and passed on as keys.
    ''' </summary>
    Dim L_Counter As String
    Dim L_Name As String
    ''' <summary>
    ''' Counter and name of the current component within the current mixture.
    ''' </summary>
    Dim L_Counter2 As String
    Dim L_Name2 As String

    ''' <summary>
    ''' Mixture rows read by ReadGArray, indexed (row, column) with at least 6 columns: counter,
    ''' name, CAS, type, type description and MW.
    ''' </summary>
    Dim L_Array(,) As String
    ''' <summary>
    ''' Component rows of the current mixture read by ReadGArray2, with at least 3 columns: counter,
    ''' name and fraction.
    ''' </summary>
    Dim L_Array2(,) As String

    ''' <summary>
    ''' Built in Form_Load from designer controls. Positions 0–5 belong to the mixture side and 6–8
    ''' to the component side, and all other code addresses them by these positions.
    ''' </summary>
    Dim Label1() As Label
    Dim Text1() As TextBox

    '*******************************************************************************
    '
    ' Administration of Mixtures. Sets the primary and secondary grid contents.
    '
    ' Basic Public Variables:     CFG.Charset, CFG.FName, G_LoadErr
    '
    '*******************************************************************************
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any runtime error jumps to the handler at the end, which flags G_LoadErr and cancels the
        ' dialog.
        On Error GoTo Error_Handler
        CursorWait2Current()
        ' Kept False during loading so Form_Resize ignores the size changes that loading causes.
        L_Activated = False
        '
        Label1 = New Label() {Label10, Label11, Label12, Label13, Label14, _
                              Label15, Label16, Label17, Label18}

        ' Order matters: Text1(1) is the mixture name, Text1(3) the type code, Text1(4) the type
        ' description, Text1(5) the MW, Text1(7) the component name and Text1(8) the fraction.
        Text1 = New TextBox() {Text10, Text11, Text12, Text13, Text14, Text15, _
                                Text16, Text17, Text18}
        '
        CloseFCH()
        '
        Dim blnOpen As Boolean
        ' Files are closed first and then provided again, so the form works on freshly opened
        ' files.
        ProvideFchs(blnOpen)
        '
        If IsChemMissing("CHEMCOMP", True) Then
            ' Without the CHEMCOMP table the form returns Cancel before any grid or array is
            ' built.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If
        ' Applies the configured character set and font name to the whole form before captions are
        ' written.
        Font = GetFontObj(Font, CFG.Charset, CFG.FName)
        '
        Call AddArrayItems2(Combo14, New String(,) {{Msg(1843, 0), "-1"}}, 0, 1)
        '
        DescForm()
        '
        L_Part = 0
        ' FillGrid loads the mixtures and selects row 0. UpdateGrid then copies that row into
        ' L_Counter/L_Name and the boxes, and the next call depends on those values.
        FillGrid()
        L_RowIdx = 0
        L_ColIdx = 1
        ' Column 1 is used because column 0 (the counter) is hidden.
        UpdateGrid()
        '
        FillGrid2(L_Counter, L_Name)
        ' Components are loaded for the mixture that UpdateGrid just made current. UpdateGrid2
        ' then selects the first component and fills boxes 6–8.
        UpdateGrid2()
        ' The form starts with the mixture side active.
        SetEnabled(0)
        SetButtons()
        '
        Object_TabIndex(Me, Text1, 0)
        ' Set only now, so the explicit resize call below performs the first full layout.
        L_Activated = True
        '
        Call Form_Resize(Nothing, Nothing)
        '
        CenterToParent()
' Reached on error and also by normal fall-through. On the normal path Err.Number is 0, so
' G_LoadErr ends up False and the dialog stays open.
Error_Handler:
        CursorDefault2Current()
        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    '*******************************************************************************
    '
    ' Resizes the form. Informations are showed in the primary and secondary grid.
    '
    ' Parameters:                Sender, EventArgs
    '
    ' Module Level Variables:    L_Activated
    ' Basic Global Variables:    G_LoadErr
    '
    '*******************************************************************************
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        '
        If Not L_Activated Then Exit Sub
        ' A failed load leaves the arrays incomplete, and a minimized window has no usable size,
        ' so no layout is done in either case.
        If G_LoadErr Then Exit Sub
        If WindowState = FormWindowState.Minimized Then Exit Sub
        '
        Const minwidth1 As Integer = 635
        ' The form is clamped to 635 × 435, so the width and height formulas below never go
        ' negative.
        Const minheight1 As Integer = 435
        Const SpaceX As Integer = 8
        Const SpaceY As Integer = 17
        Dim iTextHeight As Integer = 30
        Dim iFrmWidth, iFrmHeight, liLeft, actRows, Idx As Integer
        Dim dblTabWidth As Double
        '
        If Width < minwidth1 Then
            Width = minwidth1
        End If
        If Height < minheight1 Then
            Height = minheight1
        End If
        '
        iFrmWidth = Width - ToolStrip1.Width
        ' The left grid gets 60% of the width left of the tool strip. Example: Width 1000 and a
        ' tool strip of 100 give iFrmWidth 900, Grid.Width 540−8−4 = 528, Grid2.Left 544 and
        ' Grid2.Width 360−12 = 348.
        iFrmHeight = Height
        dblTabWidth = 0.6
        ' The product is assigned to an Integer, so it is rounded, e.g. 500 becomes 495.
        iFrmHeight = iFrmHeight * 0.99
        '
        Grid.Left = SpaceX
        Grid.Width = iFrmWidth * dblTabWidth - SpaceX - SpaceX / 2
        ' As many whole rows as fit after leaving 2.5 text heights for the edit boxes. The height
        ' is at least the header height, so an empty grid still shows its headers.
        actRows = GetGridRows(Grid, iFrmHeight - Grid.Top - 2.5 * iTextHeight)
        Grid.Height = GetMaxInt( _
                               GetGridHeight(Grid, actRows), _
                               Grid.ColumnHeadersHeight)
        '

        Grid2.Left = SpaceX + Grid.Width + SpaceX
        Grid2.Width = (1 - dblTabWidth) * iFrmWidth - SpaceX - SpaceX / 2
        ' Grid2 reserves 125 pixels below it for the mixture property labels laid out by
        ' ResizeTexts2.
        actRows = GetGridRows(Grid2, iFrmHeight - Grid2.Top - 125)
        Grid2.Height = GetMaxInt( _
                                GetGridHeight(Grid2, actRows), _
                                Grid2.ColumnHeadersHeight)
        '
        ResizeCols()
        ResizeTexts()
        '
        ResizeCols2()
        ResizeTexts2()
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Mirrors the CloseFCH call at the start of Form_Load so files are closed when the form
        ' goes away.
        CloseFCH()
    End Sub

    Private Sub Grid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellContentClick
        ' A click on mixture cell content only makes the mixture side active.
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    Private Sub Grid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellClick
        L_Part = 0
        SetEnabled(L_Part)
        ' A row change reloads the component grid for the new mixture. A header click gives
        ' RowIndex -1, and RefillGrid2 then just clears the boxes.
        If Not L_RowIdx = e.RowIndex Then
            L_RowIdx = e.RowIndex
            RefillGrid2()
            SetEnabled(0)
        End If
        L_ColIdx = e.ColumnIndex
    End Sub

    Private Sub Grid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Grid.KeyDown
        ' Key navigation is delegated to Grid_KeyDownInside together with the column field of this
        ' grid.
        Grid_KeyDownInside(Grid, 0, e, L_ColIdx)
    End Sub

    Private Sub Grid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Grid.KeyPress
        ' Every typed character is replaced and marked handled, so typing neither edits nor
        ' searches the read-only grid.
        e.KeyChar = "0" : e.Handled = True
    End Sub

    Private Sub Grid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Grid.KeyUp
        L_Part = 0
        SetEnabled(L_Part)
        ' After arrow-key navigation the current row may have changed. Setting L_RowIdx2 to -1
        ' makes FillGrid2 start the new component list at its first row.
        If Not L_RowIdx = Grid.CurrentCell.RowIndex Then
            L_RowIdx = Grid.CurrentCell.RowIndex
            L_RowIdx2 = -1
            RefillGrid2()
            SetEnabled(0)
        End If
    End Sub

    Private Sub Grid2_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid2.CellContentClick
        L_Part = 1
        SetEnabled(L_Part)
    End Sub

    Private Sub Grid2_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid2.CellClick
        ' Header clicks report row -1 and are ignored, so the indexing below always has a valid
        ' row.
        If e.RowIndex < 0 Then Exit Sub
        L_RowIdx2 = e.RowIndex
        L_ColIdx2 = e.ColumnIndex
        Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
        ' Copies the clicked component into boxes 6–8 before the component side is activated.
        FillTexts2(L_RowIdx2)
        '
        L_Part = 1
        SetEnabled(L_Part)
    End Sub

    Private Sub Grid2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Grid2.KeyDown
        ' Uses the same key helper as Grid, with the component column field.
        Grid_KeyDownInside(Grid2, 0, e, L_ColIdx2)
    End Sub

    Private Sub Grid2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Grid2.KeyPress
        ' Swallows typed characters just as the mixture grid does.
        e.KeyChar = "0"
        e.Handled = True
    End Sub

    '
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Cancel closes the modal dialog; ProcessDialogKey maps Escape to this button.
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        ' Validation shows its own message and focuses the offending box.
        If Not IsRecordOK(L_Part) Then Exit Sub
        Dim NewVals() As String : Dim intPart As Integer
        ' IsRecordSame fills NewVals with the box values, and it stops here when nothing differs
        ' from the stored row.
        If IsRecordSame(L_Part, NewVals) Then Exit Sub
        L_Counter = Text1(0).Text : L_Name = Text1(1).Text
        intPart = L_Part
        ' Part 0 adds a mixture. Otherwise a component is added under the mixture whose counter
        ' was just read from Text1(0).
        Select Case intPart
            Case 0
                AddNewItem(L_Counter, L_Name, NewVals)
            Case Else
                L_Counter2 = Text1(6).Text : L_Name2 = Text1(7).Text
                AddNewItem2(L_Counter, L_Name, L_Counter2, L_Name2, NewVals)
        End Select
        SetButtons()
    End Sub
    '
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Follows the same validation and no-change checks as cmdNew_Click, but the result is an
        ' update instead of an insert.
        If Not IsRecordOK(L_Part) Then Exit Sub
        Dim NewVals() As String : Dim intPart As Integer
        If IsRecordSame(L_Part, NewVals) Then Exit Sub
        L_Counter = Text1(0).Text : L_Name = Text1(1).Text
        intPart = L_Part
        Select Case intPart
            Case 0
                ' UpdateMix and UpdateComp each check L_Part themselves and return at once if the
                ' other side is active.
                UpdateMix(L_Counter, L_Name, NewVals)
            Case Else
                L_Counter2 = Text1(6).Text : L_Name2 = Text1(7).Text
                UpdateComp(L_Counter, L_Name, L_Counter2, L_Name2, NewVals)
        End Select
        SetButtons()
    End Sub
    '
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim keyString, titleString As String : Dim intPart As Integer
        ' With no mixtures, or no mixture selected, there is nothing to delete.
        If Grid.Rows.Count = 0 OrElse L_RowIdx < 0 Then Exit Sub
        ' The key and name come from the grid row rather than from the boxes, so unsaved edits in
        ' the boxes cannot redirect the delete.
        L_Counter = Grid.Rows(L_RowIdx).Cells(0).Value.ToString
        L_Name = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
        intPart = L_Part
        Select Case intPart
            Case 0
                titleString = Msg(1849) & ":  '" & L_Name & "'"
                ErrBeep()
                keyString = Msg(614)
                ' The mixture is removed only after the user confirms with OK.
                If Not MsgBox(keyString, vbOKCancel + vbCritical, titleString) = MsgBoxResult.Ok Then Exit Sub
                If Grid2.Rows.Count > 0 Then
                    ' Components of the mixture are removed first, with messages suppressed (blank
                    ' component counter, blnShowInfo False). Their result does not stop the
                    ' mixture delete that follows.
                    If DeleteMix(1, L_Counter, "", False) = 0 Then
                    End If
                End If
                ' A nonzero code (1 for a failed statement, 2 for an exception) leaves the grids
                ' as they were.
                If DeleteMix(0, L_Counter, "") <> 0 Then Exit Sub
                ClearTexts()
                FillGrid()
                ' Once the last mixture is gone the component side is emptied and -1 marks that no
                ' mixture is selected.
                If Grid.Rows.Count = 0 Then
                    ClearGrid2()
                    L_RowIdx = -1
                    Grid.Rows.Clear()
                    Exit Sub
                End If
                ' Keeps the selection on the same position, or on the new last row. Example: 5
                ' rows with index 4 deleted leave 4 rows, so L_RowIdx becomes 3.
                If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1
                '
                UpdateGrid()
                ' L_Counter and L_Name were updated by UpdateGrid to the newly selected mixture,
                ' so its components are loaded here.
                FillGrid2(L_Counter, L_Name)
                UpdateGrid2()
                SetEnabled(0)
            Case Else
                If Grid2.Rows.Count = 0 Then Exit Sub
                ' The component to delete is the selected Grid2 row.
                L_Counter2 = Grid2.Rows(L_RowIdx2).Cells(0).Value.ToString
                L_Name2 = Grid2.Rows(L_RowIdx2).Cells(1).Value.ToString
                titleString = lblTitle2.Text
                keyString = Msg(1179) & " '" & L_Name2 & "'" & vbCrLf
                keyString = keyString & Msg(1850)
                ErrBeep()
                If Not MsgBox(keyString, vbOKCancel + vbQuestion, titleString) = MsgBoxResult.Ok Then Exit Sub
                ' The current cell row is read again because DeleteMix takes the name for its
                ' message from Grid2 at L_RowIdx2.
                L_RowIdx2 = Grid2.CurrentCell.RowIndex
                If DeleteMix(1, L_Counter, L_Counter2) <> 0 Then Exit Sub
                ' Grid2 has not been reloaded yet, so its count still includes the deleted row: 1
                ' means the list is now empty. Otherwise the index is clamped to the new last
                ' index. Example: 4 rows with index 3 deleted give L_RowIdx2 = 2.
                If Grid2.Rows.Count = 1 Then
                    ClearGrid2()
                Else
                    If L_RowIdx2 > Grid2.Rows.Count - 2 Then L_RowIdx2 = Grid2.Rows.Count - 2
                End If
                If Grid2.Rows.Count > 1 Then
                    ' Reloads the components from the database, then selects the name cell of the
                    ' row kept above.
                    RefillGrid2()
                    Grid2.Rows(L_RowIdx2).Cells(1).Selected = True
                    SetEnabled(1)
                End If
                ' The mixture's MW depends on its components, so it is recalculated and stored
                ' after every component delete.
                UpdateMW(L_Counter)
        End Select
        SetButtons()
    End Sub
    '
    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        Dim j As Integer : Dim KeyString, TitleString As String
        Dim ColHeads() As String : Dim TypeStr() As String
        Dim intPart As Integer
        PrepareExcelPath("PRINT")
        ' WRK.JustName is blanked for the export and restored at the end.
        Dim tmpSave As String = WRK.JustName
        WRK.JustName = ""
        intPart = L_Part
        Select Case intPart
            Case 0
                TitleString = lblTitle.Text
                KeyString = Msg(1862, 0)
                ' Header and type arrays are used from index 1. Columns 1–3 get "@" and column 4
                ' (MW) keeps no type string.
                ReDim ColHeads(4)
                ReDim TypeStr(4)
                For j = 1 To UBound(TypeStr) - 1
                    TypeStr(j) = "@"
                Next
                ColHeads(1) = Label1(1).Text
                ColHeads(2) = Label1(2).Text
                ColHeads(3) = Label1(4).Text
                ColHeads(4) = Label1(5).Text
                ' GetItemArray turns the mixture rows into a columns-by-rows array holding name,
                ' CAS, type description and MW.
                G_Exc.Arr = GetItemArray(4, L_Array)
                SaveExcelSheets(Me, New String() {TitleString}, New String() {KeyString}, _
                              New String()() {ColHeads}, New String()() {TypeStr}, _
                              New String()(,) {G_Exc.Arr}, 7)
            Case Else
                TitleString = Msg(1862) & " - " & Msg(1863)
                KeyString = Msg(1863, 0)
                ' Six columns: the mixture's name, CAS, type description and MW, then the
                ' component name and fraction. Columns 4 and 6 get an empty type string, the
                ' others "@".
                ReDim ColHeads(6)
                ReDim TypeStr(6)
                For j = 1 To UBound(TypeStr)
                    Select Case j
                        Case 1
                            ColHeads(j) = Msg(1849) : TypeStr(j) = "@"
                        Case 2
                            ColHeads(j) = Label1(2).Text : TypeStr(j) = "@"
                        Case 3
                            ColHeads(j) = Label1(4).Text : TypeStr(j) = "@"
                        Case 4
                            ColHeads(j) = Label1(5).Text : TypeStr(j) = ""
                        Case 5
                            ColHeads(j) = Msg(126) : TypeStr(j) = "@"
                        Case 6
                            ColHeads(j) = Msg(1871) : TypeStr(j) = ""
                    End Select
                Next
                ' One row per mixture component, with repeated mixture fields blanked by
                ' GetItemItem2Array.
                G_Exc.Arr = GetItemItem2Array(1)
                SaveExcelSheets(Me, New String() {TitleString}, New String() {KeyString}, _
                              New String()() {ColHeads}, New String()() {TypeStr}, _
                              New String()(,) {G_Exc.Arr}, 7)
        End Select
        WRK.JustName = tmpSave
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The help topic is looked up from the form's Tag.
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub Command17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command17.Click
        L_Part = 1
        SetEnabled(L_Part)
        ' Component selection requires the FHEAT property to be available.
        If IsPropertyMissing("FHEAT", "") Then Exit Sub
        '
        SEL.DstTP = "CA"
        ' The selection dialog is told the destination type and preselects the current component
        ' name. It returns its choice through SEL.SelID.
        SEL.SelID = Text1(7).Text
        Dim select1 As New frmSelec
        Dim Retval As Windows.Forms.DialogResult = select1.ShowDialog
        If Not Retval = Windows.Forms.DialogResult.OK Then Exit Sub
        '
        Text1(7).Text = SEL.SelID
        '
        Text1(6).Text = Trim(Str(GetCompCounter(SEL.SelID)))
        Text1(8).Focus()
    End Sub
    '
    Private Sub Command1C8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1C8.Click
        L_Part = 1
        SetEnabled(L_Part)
        ' Shows the combustion heats calculated from the current component list.
        ShowMixCHeats()
    End Sub

    Private Sub Text11_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text11.GotFocus
        ' Focus in any mixture box makes the mixture side active.
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    Private Sub Text11_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text11.TextChanged
        ' The New and Save buttons depend on the name being non-blank.
        SetButtons()
    End Sub

    Private Sub Text11_KeyDown(ByVal sender As System.Object, _
                               ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text11.KeyDown
        ' Right arrow with the caret at the end of the name moves to the CAS box.
        L_KeyDownText = Text11.Text
        If Text11.SelectionStart = Text11.Text.Length Then
            If e.KeyCode = Keys.Right Then
                Text12.Focus()
            End If
        End If
    End Sub

    Private Sub Text11_KeyPress(ByVal sender As System.Object, _
                                ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text11.KeyPress
        Dim j As Integer
        ' The character code is passed to NameWithoutDiacritics, and whatever j holds afterwards
        ' replaces the typed character.
        j = Asc(e.KeyChar)
        NameWithoutDiacritics(j)
        e.KeyChar = Chr(j)
    End Sub

    Private Sub Text12_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text12.GotFocus
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    Private Sub Text12_KeyDown(ByVal sender As System.Object, _
                               ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text12.KeyDown
        ' Left arrow at the start of the CAS box goes back to the name; right arrow at the end
        ' goes to the type combo.
        L_KeyDownText = Text1(2).Text
        If Text12.SelectionStart = 0 Then
            If e.KeyCode = Keys.Left Then
                Text11.Focus()
            End If
        End If
        If Text12.SelectionStart = Text12.Text.Length Then
            If e.KeyCode = Keys.Right Then
                Combo14.Focus()
            End If
        End If
    End Sub

    Private Sub Text12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text12.TextChanged
    End Sub

    Private Sub Combo14_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo14.SelectedIndexChanged
    End Sub

    Private Sub Combo14_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo14.GotFocus
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    Private Sub Combo14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo14.Click
        ' IgnoreClick suppresses this handler while the combo is being changed by code.
        If IgnoreClick Then Exit Sub
        L_Part = 0
        SetEnabled(0)
        ' Text14 is Text1(4), the type description, and Text13 is Text1(3), the type code, taken
        ' from the selected item's Value. With no selection the code is left blank, which
        ' IsRecordOK reports as missing.
        Text14.Text = Combo14.Text
        Text13.Text = ""
        If Combo14.SelectedIndex >= 0 Then
            Text13.Text = CType(Combo14.SelectedItem, clsItemMembers).Value
        End If
        SetButtons()
    End Sub

    Private Sub Text15_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text15.GotFocus
        L_Part = 0
        SetEnabled(L_Part)
    End Sub

    Private Sub Text15_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text15.KeyDown
        ' In the MW box the arrows only move focus. Any other key records the text so KeyUp can
        ' restore it.
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Left : Combo14.Focus()
            Case Windows.Forms.Keys.Right : Text1(7).Focus()
            Case Else : L_KeyDownText = Text15.Text
        End Select
    End Sub

    Private Sub Text15_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text15.KeyUp
        ' Undoes keyboard edits, because the MW is computed from the components by UpdateMW rather
        ' than typed.
        Text15.Text = L_KeyDownText
    End Sub

    Private Sub Text17_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text17.GotFocus
        ' Focus in the component name or fraction box makes the component side active.
        L_Part = 1
        SetEnabled(L_Part)
    End Sub

    Private Sub Text17_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text17.KeyDown
        ' Same pattern as Text15: arrows move focus, and other keys record the text to restore.
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Left : Text1(5).Focus()
            Case Windows.Forms.Keys.Right : Text1(8).Focus()
            Case Else : L_KeyDownText = Text1(7).Text
        End Select
    End Sub

    Private Sub Text17_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text17.KeyPress
        ' The component name cannot be typed; it changes only through the Command17 selection
        ' dialog.
        e.KeyChar = "0"
        e.Handled = True
    End Sub

    Private Sub Text17_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text17.KeyUp
        ' Restores the name, so pasted or deleted text is undone as well.
        Text1(7).Text = L_KeyDownText
    End Sub

    Private Sub Text17_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text17.TextChanged
    End Sub

    Private Sub Text18_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text18.GotFocus
        L_Part = 1
        SetEnabled(L_Part)
    End Sub

    Private Sub Text18_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text18.KeyDown
        ' The previous text is kept for NumberWithDot, and left arrow at position 0 goes to the
        ' component name.
        L_KeyDownText = Text18.Text
        If Text1(8).SelectionStart = 0 Then
            If e.KeyCode = Keys.Left Then
                Text1(7).Focus()
            End If
        End If
    End Sub

    Private Sub Text18_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text18.KeyPress
        Dim j As Integer
        j = Asc(e.KeyChar)
        ' NumberWithDot receives the typed code and the text before the key, and j as it stands
        ' afterwards replaces the typed character.
        NumberWithDot(j, L_KeyDownText)
        e.KeyChar = Chr(j)
    End Sub


    '*******************************************************************************
    '
    ' Writes all captions on the form and sets the tooltip texts.
    '
    '*******************************************************************************
    Public Sub DescForm()
        '
        Text = Msg(1852) & ": " & Msg(1862) & " (RFCH.ACCDB)"
        '
        lblTitle.Text = Msg(1862)
        lblTitle2.Text = Msg(1863)
        '
        lblClose.Text = ReplaceCode(Msg(183), "&")
        lblNew.Text = ReplaceCode(Msg(1382), "&")
        lblSave.Text = ReplaceCode(Msg(624), "&")
        lblDelete.Text = ReplaceCode(Msg(621), "&")
        lblExcel.Text = ReplaceCode(Msg(1301), "&")
        lblHelp.Text = ReplaceCode(Msg(643), "&")
        '
        cmdClose.ToolTipText = Msg(577)
        cmdNew.ToolTipText = Msg(220)
        cmdSave.ToolTipText = Msg(1397)
        cmdDelete.ToolTipText = Msg(219)
        cmdExcel.ToolTipText = Msg(1464)
        cmdHelp.ToolTipText = Msg(1460)
        '
        Label1(0).Text = "Counter"
        ' Label1(3) and Label1(4) get the same caption. Label1(3) belongs to the type-code box and
        ' is laid out next to the description.
        Label1(1).Text = Msg(1870)
        Label1(2).Text = "CAS"
        Label1(3).Text = Msg(1866)
        Label1(4).Text = Msg(1866)
        Label1(5).Text = "MW"
        Label1(6).Text = "Counter"
        Label1(7).Text = Msg(1870)
        Label1(8).Text = Msg(1871) & " (" & Msg(2112) & ")"
        '
        Label1B7.Text = Label15.Text
        Label1C7.Text = Msg(1990)
        '
        Label1D8.Text = Msg(1988)
        '
        Text1(1).MaxLength = GetDefColSize("CHEMCOMP", "NAME")
        Text1(2).MaxLength = GetDefColSize("CHEMCOMP", "CAS")
        '
        SetTooltips()
        SetHelpID(Me, 98)
        lblHelpBar.Text = Msg(11)
        '
    End Sub

    '*******************************************************************************
    '
    ' Sets the positions and sizes of the labels and selection-texts to primary grid.
    '
    '*******************************************************************************
    Public Sub ResizeTexts()
        ' Errors in the layout steps below are skipped, e.g. when columns have not been created
        ' yet.
        On Error Resume Next
        '
        Dim i, j, k, wid As Integer
        '
        Label1(0).Left = Grid.Left
        Label1(0).Width = Grid.Columns(0).Width
        ' Labels are chained left to right under the grid columns. A column narrower than 7 pixels
        ' (the hidden counter and type columns) counts as 0, so the next label starts at the same
        ' place.
        For i = 1 To 5
            j = i - 1
            wid = Grid.Columns(j).Width
            If wid < 7 Then wid = 0
            Label1(i).Left = Label1(j).Left + wid
            Label1(i).Width = Grid.Columns(i).Width
        Next
        ' Each box takes the position and width of its label.
        For i = 0 To 5
            Text1(i).Left = Label1(i).Left
            Text1(i).Width = Label1(i).Width
        Next
        '
        Combo14.Left = Text1(4).Left
        Combo14.Top = Text1(4).Top
        Combo14.Width = Text1(4).Width
        lblTitle.Left = Label1(0).Left
        On Error GoTo 0
    End Sub

    '*******************************************************************************
    '
    ' Sets the positions and sizes of the labels and selection-texts to secondary-grid.
    '
    '*******************************************************************************
    Public Sub ResizeTexts2()
        On Error Resume Next
        '
        Dim i As Integer
        '
        Label1(6).Left = Grid2.Left
        Label1(6).Width = Grid2.Columns(0).Width
        ' Component name and counter labels both start at the grid edge because the counter column
        ' is hidden.
        Label1(7).Left = Grid2.Left
        Label1(7).Width = Grid2.Columns(1).Width
        ' The fraction label follows the name label.
        Label1(8).Left = Label17.Left + Label17.Width
        Label1(8).Width = Grid2.Columns(2).Width
        '
        For i = 6 To 8
            Text1(i).Left = Label1(i).Left
            Text1(i).Width = Label1(i).Width
        Next
        '
        Label1A7.Left = Label1(7).Left
        Label1A7.Width = Label1(7).Width
        Label1B7.Left = Label1(7).Left
        Label1B7.Width = Label1(7).Width
        Label1A8.Left = Label1(8).Left
        Label1A8.Width = Label1(8).Width
        Label1B8.Left = Label1(8).Left
        Label1B8.Width = Label1(8).Width
        '
        Label1C7.Left = Label1(7).Left
        Label1C7.Width = Label1(7).Width
        Label1C8.Left = Label1(8).Left
        Label1C8.Width = Label1(8).Width
        '
        Label1D8.Left = Label1(8).Left
        Label1D8.Width = Label1(8).Width
        '
        Text1(7).Width = Label17.Width - Command17.Width
        '
        Command17.Top = Text17.Top + 2
        Command17.Left = Text17.Left + Text17.Width
        '
        Label1A7.Top = Grid2.Top + Grid2.Height + 0.25 * Label1A7.Height
        Label1A8.Top = Label1A7.Top
        Label1B7.Top = Label1A7.Top + Label1A7.Height
        Label1B8.Top = Label1B7.Top
        '
        Label1D8.Top = Label1B7.Top + Label1B7.Height
        '
        Label1C7.Top = Label1D8.Top + Label1D8.Height
        Label1C8.Top = Label1C7.Top
        Command1C8.Top = Label1C7.Top
        Command1C8.Left = Label1C8.Left + Label1C8.Width
        '
        lblTitle2.Left = Grid2.Left
        ' The property labels appear only when the mixture has components.
        ShowLabels2(Grid2.Rows.Count > 0)
        If Grid2.Rows.Count = 0 Then Exit Sub
        ' Grid2 is sized to show the larger of its own row count and four rows fewer than Grid,
        ' but never more than Grid's height minus four row heights. Example: Grid with 20 rows and
        ' Grid2 with 6 rows gives 16 rows, then the cap applies.
        Grid2.Height = GetGridHeight(Grid2, _
        GetMaxInt(Grid.Rows.Count - 4, Grid2.Rows.Count))
        If Grid2.Height > Grid.Height - 4 * Grid2.Rows(0).Height Then
            Grid2.Height = Grid.Height - 4 * Grid2.Rows(0).Height
        End If
        '
        Label1A7.Top = Grid2.Top + Grid2.Height + Grid2.Rows(0).Height
        Label1B7.Top = Label1A7.Top + Grid2.Rows(0).Height
        Label1D8.Top = Label1B7.Top + Grid2.Rows(0).Height
        Label1C7.Top = Label1D8.Top + Grid2.Rows(0).Height
        Label1A8.Top = Label1A7.Top
        Label1B8.Top = Label1B7.Top
        Label1C8.Top = Label1C7.Top
        Command1C8.Top = Label1C7.Top
        ' The final order below the grid is the A row, the B row, the C row, and the D label under
        ' the C row.
        Label1D8.Top = Label1C8.Top + Label1D8.Height
        On Error GoTo 0
    End Sub

    Public Sub SetTooltips()
        Dim i As Integer
        ' Indexes 0, 3 and 6 get no tooltip. The tooltip for index 4 goes to Combo14, which covers
        ' Text1(4).
        For i = 0 To Label1.GetUpperBound(0)
            Select Case i
                Case 0, 3, 6
                Case 1, 7
                    SetTooltipText(Text1(i), Msg(1469), True)
                Case 2
                    SetTooltipText(Text1(i), Msg(1468), True)
                Case 4
                    SetTooltipText(Combo14, Msg(1469), True)
                Case 5
                    SetTooltipText(Label1(i), "Molecular weight", True)
                    SetTooltipText(Text1(i), Msg(1468), True)
                Case 8
                    SetTooltipText(Text1(i), Msg(1469), True)
                    SetTooltipText(Label1(i), Msg(1874), True)
            End Select
        Next
        '
        SetTooltipText(Command17, Msg(1789), True)
        SetTooltipText(Command1C8, Msg(1872), True)
    End Sub

    Public Sub SetButtons()
        '
        Select Case L_Part
            Case 0
                cmdNew.Enabled = Trim(Text1(1).Text) <> ""
                cmdSave.Enabled = Trim(Text1(1).Text) <> ""
                cmdDelete.Enabled = Grid.Rows.Count > 0
            Case Else
                cmdNew.Enabled = Trim(Text1(7).Text) <> ""
                cmdSave.Enabled = Trim(Text1(7).Text) <> ""
                cmdDelete.Enabled = Grid2.Rows.Count > 0
        End Select
    End Sub

    Public Sub FillGrid()
        ' Reads the array, rebuilds the columns (which also clears the rows) and fills the rows.
        ' The name cell of row 0 is selected when there is data.
        ReadGArray()
        CreateColumns()
        FillRows()
        If Grid.Rows.Count = 0 Then Exit Sub
        Grid.Rows(0).Cells(1).Selected = True
    End Sub

    Public Sub FillGrid2(ByVal strCounter As String, _
                         ByVal strMixName As String)
        ' The status text is painted before the query runs, and reset to Msg(11) after the
        ' properties are computed.
        lblHelpBar.Text = Msg(770)
        Refresh()
        ReadGArray2(strCounter)
        CreateColumns2()
        FillRows2()
        If Grid2.Rows.Count = 0 Then
            ' An empty component list is marked with -1. Otherwise the old index is clamped into
            ' range. Example: index 5 with 3 rows loaded becomes 2.
            L_RowIdx2 = -1
        Else
            '
            If L_RowIdx2 < 0 Then L_RowIdx2 = 0
            If L_RowIdx2 > Grid2.Rows.Count - 1 Then L_RowIdx2 = Grid2.Rows.Count - 1
            '
            L_ColIdx2 = 1
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
            lblTitle2.Text = Msg(1837)
            ' Without a mixture name the title stays generic and the property labels are not
            ' recomputed.
            If strMixName = "" Then Exit Sub
            lblTitle2.Text = strMixName & ": " & Msg(1837)
            FillMixProperties(strCounter)
            lblHelpBar.Text = Msg(11)
            Refresh()
        End If
    End Sub

    Public Sub RefillGrid2()
        ' Both sets of boxes are cleared first, so a header click (row -1) leaves them empty.
        ClearTexts()
        ClearTexts2()
        If L_RowIdx < 0 Then Exit Sub
        L_Counter = L_Array(L_RowIdx, 0)
        L_Name = L_Array(L_RowIdx, 1)
        FillGrid2(L_Counter, L_Name)
        UpdateGrid2()
        ' The mixture boxes were cleared above, so they are refilled from the same row.
        FillTexts(L_RowIdx)
    End Sub

    Public Sub UpdateGrid()
        ' Syncs L_Counter/L_Name with the array row. A cell is selected only for a named row,
        ' which skips the blank placeholder row.
        If L_RowIdx >= 0 Then
            L_Counter = L_Array(L_RowIdx, 0)
            L_Name = L_Array(L_RowIdx, 1)
            If L_ColIdx < 1 Then L_ColIdx = 1
            If L_Name <> "" Then Grid.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
        End If
        '
        FillTexts(L_RowIdx)
        ResizeCols()
        ResizeTexts()
    End Sub

    Public Sub UpdateGrid2()
        If L_RowIdx2 >= 0 Then
            ' Syncs L_Counter2/L_Name2 with the selected component and selects at least column 1,
            ' because the counter column is hidden.
            L_Counter2 = L_Array2(L_RowIdx2, 0)
            L_Name2 = L_Array2(L_RowIdx2, 1)
            If L_ColIdx2 < 1 Then L_ColIdx2 = 1
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
        End If
        '
        FillTexts2(L_RowIdx2)
        ResizeCols2()
        ResizeTexts2()
    End Sub

    Public Sub ClearGrid2()
        Grid2.Rows.Clear()
        ' The array is reset to one blank row with three columns, so FillTexts2(0) below reads a
        ' valid, empty row.
        ReDim L_Array2(0, 2)
        L_RowIdx2 = -1
        FillTexts2(0)
        ClearLabels2()
        ShowLabels2(False)
    End Sub

    Private Sub ReadGArray()
        ' Reads all mixtures and puts them to the array
        Dim SQLstring As String
        ' GetMixsSQL builds the query and FileToArray fills L_Array as (row, column).
        SQLstring = GetMixsSQL("")
        FileToArray(PathTo.Data, "RFCH.ACCDB", SQLstring, L_Array)
        Dim upp As Integer = L_Array.GetUpperBound(1)
        ' Pads to 6 columns so FillRows and FillTexts can index columns 0–5. ReDim Preserve can
        ' only grow the last dimension, which is the column one here.
        If upp < 5 Then ReDim Preserve L_Array(L_Array.GetUpperBound(0), 5)
        '
    End Sub

    Private Sub ReadGArray2(ByVal strCCounter As String)
        ' Reads all mixture components and puts them to the array
        Dim SQLstring As String
        ' Only components of the given mixture counter are queried.
        SQLstring = GetMixCompsSQL(strCCounter, "", "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", SQLstring, L_Array2)
        Dim upp As Integer = L_Array2.GetUpperBound(1)
        ' Pads to 3 columns for FillRows2 and FillTexts2.
        If upp < 2 Then ReDim Preserve L_Array2(L_Array2.GetUpperBound(0), 2)
    End Sub

    Public Sub CreateColumns()
        With Grid
            .Rows.Clear()
            .Columns.Clear()
            '
            .Columns.Add(GetTextColumn("COUNT", Label1(0).Text, ""))
            .Columns.Add(GetTextColumn("NAME", Msg(1849), "Must be unique"))
            .Columns.Add(GetTextColumn("CAS", Label1(2).Text, "CAS number"))
            .Columns.Add(GetTextColumn("TYPE", Label1(3).Text, ""))
            .Columns.Add(GetTextColumn("TP_DESC", Label1(4).Text, ""))
            .Columns.Add(GetTextColumn("MW", Label1(5).Text, ""))
            '
            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(2).ReadOnly = True
            .Columns(3).ReadOnly = True
            .Columns(4).ReadOnly = True
            .Columns(5).ReadOnly = True
            '
            '
            .MultiSelect = False
            .BackgroundColor = BackColor
        End With
    End Sub

    Public Sub CreateColumns2()
        With Grid2
            .Columns.Clear()
            .Rows.Clear()
            '
            .Columns.Add(GetTextColumn("IDX2", Label1(6).Text, ""))
            .Columns.Add(GetTextColumn("NAME", Msg(445), ""))
            .Columns.Add(GetTextColumn("FRACT", Label1(8).Text, Msg(1874)))
            '
            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(2).ReadOnly = True
            '
            '
            .MultiSelect = False
            .BackgroundColor = BackColor
        End With
    End Sub

    Public Sub ResizeCols()
        With Grid
            If .Columns.Count = 0 Then Exit Sub
            ' Widths are fractions of the grid width minus 16. Example: width 528 gives 512, so
            ' NAME ≈ 251, CAS ≈ 87, TP_DESC ≈ 87 and MW ≈ 92.
            Dim lWidth As Integer = .Width - 16
            .RowHeadersVisible = False
            .Columns("COUNT").Width = .Columns("COUNT").MinimumWidth
            .Columns("NAME").Width = 0.49 * lWidth
            .Columns("CAS").Width = 0.17 * lWidth
            .Columns("TYPE").Width = .Columns("TYPE").MinimumWidth
            .Columns("TP_DESC").Width = 0.17 * lWidth
            .Columns("MW").Width = 0.18 * lWidth
            '
            .Columns("COUNT").Visible = False
            .Columns("TYPE").Visible = False
        End With
    End Sub

    Public Sub ResizeCols2()
        With Grid2
            If .Columns.Count = 0 Then Exit Sub
            Dim lWidth As Integer = .Width - 16
            .RowHeadersVisible = False
            .Columns("IDX2").Width = .Columns("IDX2").MinimumWidth
            ' NAME takes 67.9% and FRACT 32% of the width minus 16, and the counter column is
            ' hidden.
            .Columns("NAME").Width = 0.679 * lWidth
            .Columns("FRACT").Width = 0.32 * lWidth
            '
            .Columns("IDX2").Visible = False
        End With
    End Sub

    Public Sub FillRows()
        Dim i, NextI As Integer
        ' Nothing is shown for a missing array.
        If Not IsArrayOK(L_Array) Then Exit Sub
        '
        Grid.Rows.Clear()
        ' A blank first counter means the query returned no mixtures, so the grid stays empty.
        If Trim(L_Array(0, 0) & "") = "" Then Exit Sub
        '
        For i = 0 To L_Array.GetUpperBound(0)
            NextI = Grid.Rows.Add
            With Grid.Rows.Item(NextI)
                .Cells(0).Value = L_Array(i, 0)
                .Cells(1).Value = L_Array(i, 1)
                .Cells(2).Value = L_Array(i, 2)
                .Cells(3).Value = L_Array(i, 3)
                .Cells(4).Value = L_Array(i, 4)
                .Cells(5).Value = L_Array(i, 5)
            End With
        Next
        '
        Grid.ScrollBars = ScrollBars.Vertical
    End Sub

    Public Sub FillRows2()
        Dim i, NextI As Integer
        If Not IsArrayOK(L_Array2) Then Exit Sub
        '
        Grid2.Rows.Clear()
        ' The same blank-first-cell test stands for an empty component list.
        If Trim(L_Array2(0, 0) & "") = "" Then Exit Sub
        '
        For i = 0 To L_Array2.GetUpperBound(0)
            NextI = Grid2.Rows.Add
            With Grid2.Rows.Item(NextI)
                .Cells(0).Value = L_Array2(i, 0)
                .Cells(1).Value = L_Array2(i, 1)
                .Cells(2).Value = L_Array2(i, 2)
            End With
        Next
        '
        Grid2.ScrollBars = ScrollBars.Vertical
    End Sub

    Public Sub FillTexts(ByVal RowIdx As Integer)
        '
        ClearTexts()
        '
        If RowIdx < 0 Then Exit Sub
        If L_Array(RowIdx, 0) = "" Then Exit Sub
        '
        '
        Text1(0).Text = L_Array(RowIdx, 0)
        Text1(1).Text = L_Array(RowIdx, 1)
        Text1(2).Text = L_Array(RowIdx, 2)
        Text1(3).Text = L_Array(RowIdx, 3)
        Text1(4).Text = L_Array(RowIdx, 4)
        ' The MW value is passed through PutDot before it is displayed.
        Text1(5).Text = PutDot(L_Array(RowIdx, 5))
        '
        Combo14.Text = Text1(4).Text
        Text13.Text = ""
        If Combo14.SelectedIndex >= 0 Then
            Text1(3).Text = CType(Combo14.SelectedItem, clsItemMembers).Value
        End If
    End Sub

    Public Sub FillTexts2(ByVal RowIdx2 As Integer)
        ClearTexts2()
        '
        If RowIdx2 < 0 Then Exit Sub
        Text1(6).Text = L_Array2(RowIdx2, 0)
        Text1(7).Text = L_Array2(RowIdx2, 1)
        Text1(8).Text = PutDot(L_Array2(RowIdx2, 2))
    End Sub

    Public Sub SetEnabled(ByVal intPart As Integer)
        Dim i As Integer
        Dim white As Color = Color.White
        Dim oldColor As Color = BackColor
        Dim sColor As Color = white
        Dim tColor As Color = oldColor
        ' Everything is first reset to the form colour; then only the active side (boxes and
        ' visible editable grid columns) is painted white.
        For i = 0 To Label1.GetUpperBound(0)
            Text1(i).BackColor = tColor
        Next
        For i = 0 To Grid.Rows.Count - 1
            With Grid.Rows(i)
                .Cells(1).Style.BackColor = oldColor
                .Cells(2).Style.BackColor = oldColor
                .Cells(4).Style.BackColor = oldColor
                .Cells(5).Style.BackColor = oldColor
            End With
        Next
        For i = 0 To Grid2.Rows.Count - 1
            With Grid2.Rows(i)
                .Cells(1).Style.BackColor = oldColor
                .Cells(2).Style.BackColor = oldColor
            End With
        Next
        Select Case intPart
            Case 0
                For i = 0 To 5
                    Text1(i).BackColor = sColor
                Next
                For i = 0 To Grid.Rows.Count - 1
                    With Grid.Rows(i)
                        .Cells(1).Style.BackColor = white
                        .Cells(2).Style.BackColor = white
                        .Cells(4).Style.BackColor = white
                        .Cells(5).Style.BackColor = white
                    End With
                Next
            Case 1
                For i = 6 To 8
                    Text1(i).BackColor = sColor
                Next
                For i = 0 To Grid2.Rows.Count - 1
                    With Grid2.Rows(i)
                        .Cells(1).Style.BackColor = white
                        .Cells(2).Style.BackColor = white
                    End With
                Next
        End Select
        ' The combo follows the colour of the box it covers, and buttons are refreshed because
        ' they depend on L_Part.
        Combo14.BackColor = Text1(4).BackColor
        SetButtons()
    End Sub

    Public Sub ClearTexts()
        Text1(0).Text = ""
        Text1(1).Text = ""
        Text1(2).Text = ""
        ' The defaults are type code "-1" and the description of the placeholder item added to
        ' Combo14 in Form_Load. MW defaults to "0".
        Text1(3).Text = "-1"
        Text1(4).Text = Msg(1843, 0)
        Text1(5).Text = "0"
    End Sub

    Public Sub ClearTexts2()
        Text1(6).Text = ""
        Text1(7).Text = ""
        ' The fraction defaults to "0".
        Text1(8).Text = "0"
    End Sub
    '
    Public Sub ClearLabels2()
        Label1A8.Text = ""
        Label1B8.Text = ""
        Label1C8.Text = ""
    End Sub

    Public Sub ShowLabels2(ByVal blnShow As Boolean)
        Label1A7.Visible = blnShow
        Label1A8.Visible = blnShow
        Label1B7.Visible = blnShow
        Label1B8.Visible = blnShow
        Label1D8.Visible = blnShow
        Label1C7.Visible = blnShow
        Label1C8.Visible = blnShow
        Command1C8.Visible = blnShow
    End Sub

    Public Function IsRecordOK(ByVal intPart As Integer) As Boolean
        Dim i As Integer
        Dim aInt As Integer
        Dim aBadTexts() As String
        Dim aMissTexts() As String
        Dim blnBadTexts As Boolean
        Dim blnMissTexts As Boolean
        Dim strRecMissStr As String = Msg(3)
        Dim strTitle As String
        Select Case intPart
            Case 0
                strTitle = lblTitle.Text
                If Trim(Text1(1).Text) <> "" Then strTitle = Msg(1849) & ":  '" & Text1(1).Text & "'"
                ' The required boxes are the name and type code for a mixture, or the component
                ' name and fraction. GetMissing_Txt returns the missing indexes as strings.
                aMissTexts = GetMissing_Txt(Text1, New Integer() {1, 3}, blnMissTexts)
            Case Else
                strTitle = lblTitle2.Text
                aMissTexts = GetMissing_Txt(Text1, New Integer() {7, 8}, blnMissTexts)
        End Select
        '
        For i = 0 To UBound(aMissTexts)
            If blnMissTexts Then
                aInt = Val(aMissTexts(i))
                strRecMissStr = strRecMissStr & Label1(aInt).Text & "' !"
                ShowError(strRecMissStr, strTitle)
                Text1(aInt).Focus()
                Return False
            End If
        Next
        '
        Select Case intPart
            Case 0
                aBadTexts = New String() {""}
                blnBadTexts = False
            Case Else
                ' The fraction is checked by GetBadNum_Txt with 0 and 1 as its bounds. The mixture
                ' side has no numeric check.
                aBadTexts = GetBadNum_Txt(Text1, New Integer() {8}, New Object() {0}, _
                                          New Object() {1}, blnBadTexts)
        End Select
        '
        For i = 0 To UBound(aBadTexts)
            If blnBadTexts Then
                aInt = Val(aBadTexts(i))
                strRecMissStr = strRecMissStr & Label1(aInt).Text & "' !"
                ShowError(strRecMissStr, strTitle)
                Text1(aInt).Focus()
                Return False
            End If
        Next
        Return True
    End Function

    Public Function IsRecordSame(ByVal intPart As Integer, ByRef NewVals() As String) As Boolean
        Dim strNew As String = ""
        Dim strOld As String = ""
        Dim blnUpdate As Boolean
        '
        Select Case intPart
            Case 0
                ' NewVals receives box values 1–5 (or 6–8). When IsRecordNew finds the name
                ' already stored, the selected grid row (columns 1–5, or 0–2) is built for
                ' comparison.
                If IsRecordNew(0, blnUpdate) Then
                    strNew = GetFullString_Txt(Text1, 1, 5, NewVals, False)
                    If blnUpdate Then
                        strOld = GetFullString_Rst(Grid, L_RowIdx, 1, 5, Nothing, False)
                    End If
                End If
            Case 1
                If IsRecordNew(1, blnUpdate) Then
                    strNew = GetFullString_Txt(Text1, 6, 8, NewVals, False)
                    If blnUpdate Then
                        strOld = GetFullString_Rst(Grid2, L_RowIdx2, 0, 2, Nothing, False)
                    End If
                End If
        End Select
        '
        If Trim(strNew) = "" And Trim(strOld) = "" Then Return False
        ' The comparison ignores case, so a change only in letter case counts as unchanged. A new
        ' name has an empty old string and does not match.
        If UCase(strNew) = UCase(strOld) Then Return True
    End Function

    Public Function IsRecordNew(ByVal intPart As Integer, ByRef blnUpdate As Boolean) As Boolean
        Dim RecIdx As Integer : Dim strTitle, strRecHasStr As String
        blnUpdate = False
        '
        L_Counter = Text1(0).Text : L_Name = Text1(1).Text
        L_Counter2 = Text1(6).Text : L_Name2 = Text1(7).Text
        Select Case intPart
            Case 0
                If Grid.Rows.Count > 0 Then
                    ' The typed name is looked up in column 1 of the array. Not found means a new
                    ' record with blnUpdate False.
                    RecIdx = GetArrayIdx(0, L_Name, L_Array, 1)
                    If RecIdx >= 0 Then
                        ' Found, and the grid cell text equals the typed name exactly, means an
                        ' update of the existing record.
                        If L_Name = Grid.Rows(RecIdx).Cells(1).Value.ToString Then
                            blnUpdate = True
                        Else
                            ' Found, but the texts differ: a message is shown and False returned.
                            strTitle = Text
                            strRecHasStr = Msg(1849) & " '" & L_Name & _
                                           "' " & Msg(426) & vbCrLf & Msg(273)
                            ShowError(strRecHasStr, strTitle)
                            Return False
                        End If
                    End If
                End If
            Case Else
                ' The same rules apply to components, using Grid2 and L_Array2.
                If Grid2.Rows.Count > 0 Then
                    RecIdx = GetArrayIdx(0, L_Name2, L_Array2, 1)
                    If RecIdx >= 0 Then
                        If L_Name2 = Grid2.Rows(RecIdx).Cells(1).Value.ToString Then
                            blnUpdate = True
                        Else
                            strTitle = lblTitle2.Text
                            strRecHasStr = Msg(1179) & " '" & L_Name2 & _
                                           "' " & Msg(426) & vbCrLf & Msg(273)
                            ShowError(strRecHasStr, strTitle)
                            Return False
                        End If
                    End If
                End If
        End Select
        '
        Return True
    End Function

    Public Function SaveMixNew(ByVal intPart As Integer, ByVal strCCounter As String, _
                               ByVal strCCounter2 As String, ByVal vntVal() As String) As Integer
        ' Returns 0 on success, 1 when both statements failed and 2 on an exception. Any error
        ' message is shown before returning.
        On Error GoTo ErrHand
        Dim strMixName As String : Dim ErrMsg As String
        SaveMixNew = 0
        Const strCategory As String = "MDB"
        Dim strDBPath As String = PathTo.Data & "RFCH.ACCDB"
        Dim strDBPathReal As String = ""
        Dim strDBUser As String = ""
        Dim strDBPassword As String = ""
        Dim strInsSQL, strUpdSQL As String
        Dim blnExec As Boolean
        Dim myConnect As System.Data.OleDb.OleDbConnection
        ' The connection is opened through GetOleDbConnection for the "MDB" category on the
        ' mixture database file.
        myConnect = GetOleDbConnection(strCategory, _
                                       strDBPath, strDBPathReal, strDBUser, strDBPassword)
        Select Case intPart
            Case 0
                strMixName = Text1(1).Text
                strInsSQL = GetInsertMixSQL(intPart, strCCounter, vntVal)
                strUpdSQL = GetUpdateMixSQL(intPart, strCCounter, "", vntVal)
            Case 1
                strMixName = Text1(7).Text
                strInsSQL = GetInsertMixSQL(intPart, strCCounter, vntVal)
                strUpdSQL = GetUpdateMixSQL(intPart, strCCounter, strCCounter2, vntVal)
        End Select
        '
        blnExec = ExecuteDML(myConnect, strInsSQL)
        If blnExec Then GoTo CloseDB
        '
        blnExec = ExecuteDML(myConnect, strUpdSQL)
        If Not blnExec Then SaveMixNew = 1
        '
        GoTo CloseDB
ErrHand:
        ErrMsg = Msg(2016)
        SaveMixNew = 2
        '
CloseDB: myConnect.Close()
        If SaveMixNew = 1 Then ErrMsg = Msg(1179) & " '" & strMixName & "':" & vbCrLf & Msg(273)
        If ErrMsg <> "" Then ShowError(ErrMsg)
    End Function


    Public Function SaveMixOld(ByVal intPart As Integer, ByVal strCCounter As String, _
                               ByVal strCCounter2 As String, ByVal vntVal() As String) As Integer
        ' Uses the same result codes as SaveMixNew, but the update is tried first and the insert
        ' only if the update fails.
        On Error GoTo ErrHand
        Dim strMixName As String : Dim ErrMsg As String
        SaveMixOld = 0
        Const strCategory As String = "MDB"
        Dim strDBPath As String = PathTo.Data & "RFCH.ACCDB"
        Dim strDBPathReal As String = ""
        Dim strDBUser As String = ""
        Dim strDBPassword As String = ""
        Dim strInsSQL, strUpdSQL As String
        Dim blnExec As Boolean
        Dim myConnect As System.Data.OleDb.OleDbConnection
        myConnect = GetOleDbConnection(strCategory, _
                                       strDBPath, strDBPathReal, strDBUser, strDBPassword)
        Select Case intPart
            Case 0
                strMixName = Text1(1).Text
                strUpdSQL = GetUpdateMixSQL(intPart, strCCounter, "", vntVal)
                strInsSQL = GetInsertMixSQL(intPart, strCCounter, vntVal)
            Case 1
                strMixName = Text1(7).Text
                strUpdSQL = GetUpdateMixSQL(intPart, strCCounter, strCCounter2, vntVal)
                strInsSQL = GetInsertMixSQL(intPart, strCCounter, vntVal)
        End Select
        '
        blnExec = ExecuteDML(myConnect, strUpdSQL)
        If blnExec Then GoTo CloseDB
        '
        blnExec = ExecuteDML(myConnect, strInsSQL)
        If Not blnExec Then SaveMixOld = 1
        '
        GoTo CloseDB
ErrHand:
        ErrMsg = Msg(2016)
        SaveMixOld = 2
        '
CloseDB: myConnect.Close() : myConnect.Dispose() : myConnect = Nothing
        If SaveMixOld = 1 Then ErrMsg = Msg(1179) & " '" & strMixName & "':" & vbCrLf & Msg(273)
        If ErrMsg <> "" Then ShowError(ErrMsg)
    End Function


    Public Function DeleteMix(ByVal intPart As Integer, ByVal strCCounter As String, _
                              ByVal strCCounter2 As String, _
                     Optional ByVal blnShowInfo As Boolean = True) As Integer
        ' Returns 0 on success, 1 when the delete statement failed and 2 on an exception. With
        ' blnShowInfo False no message is shown.
        On Error GoTo ErrHand
        Dim strMixName, ErrMsg As String
        DeleteMix = 0
        Const strCategory As String = "MDB"
        Dim strDBPath As String = PathTo.Data & "RFCH.ACCDB"
        Dim strDBPathReal As String = ""
        Dim strDBUser As String = ""
        Dim strDBPassword As String = ""
        Dim strDelSQL As String
        Dim myConnect As System.Data.OleDb.OleDbConnection
        myConnect = GetOleDbConnection(strCategory, _
                                       strDBPath, strDBPathReal, strDBUser, strDBPassword)
        Select Case intPart
            Case 0
                ' The name for the message is read from the selected grid row, so L_RowIdx or
                ' L_RowIdx2 must be valid when this is called.
                strMixName = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
                strDelSQL = GetDeleteMixSQL(intPart, strCCounter, "")
                '
                If Not ExecuteDML(myConnect, strDelSQL) Then DeleteMix = 1
            Case 1
                strMixName = Grid2.Rows(L_RowIdx2).Cells(1).Value.ToString
                strDelSQL = GetDeleteMixSQL(intPart, strCCounter, strCCounter2)
                '
                If Not ExecuteDML(myConnect, strDelSQL) Then DeleteMix = 1
        End Select
        '
        GoTo CloseDB
ErrHand:
        ErrMsg = Msg(2016)
        DeleteMix = 2
        '
CloseDB: myConnect.Close() : myConnect.Dispose() : myConnect = Nothing
        ' A failed delete builds a message naming the record.
        If DeleteMix = 1 Then
            Select Case intPart
                Case 0 : ErrMsg = lblTitle.Text & ":" & vbCrLf & Msg(891)
                Case 1 : ErrMsg = lblTitle2.Text & ":" & vbCrLf & Msg(891)
            End Select
            ErrMsg = Msg(1179) & " '" & strMixName & "':" & vbCrLf & Msg(891)
        End If
        If ErrMsg <> "" And blnShowInfo Then ShowError(ErrMsg)
    End Function

    Public Sub AddNewItem(ByVal strMCounter As String, _
                          ByVal strMName As String, _
                          ByVal NewVals() As String)
        Dim upper As Integer
        ' One extra value "-1" is appended after the box values, and element 4 is forced to "0".
        upper = UBound(NewVals) + 1
        ReDim Preserve NewVals(upper)
        NewVals(upper) = "-1"
        NewVals(4) = "0"
        ' With no mixtures yet, "NULL" is passed instead of a counter.
        If Grid.Rows.Count = 0 Then strMCounter = "NULL"
        If SaveMixNew(0, strMCounter, "NULL", NewVals) = 0 Then
            ' After a successful insert the list is reloaded and the new name selected. The
            ' component side is cleared because a new mixture has no components.
            FillGrid()
            L_RowIdx = GetArrayIdx(0, strMName, L_Array, 1)
            L_ColIdx = 1
            UpdateGrid()
            ClearGrid2()
        End If
    End Sub

    Public Sub AddNewItem2(ByVal strMCounter As String, ByVal strMName As String, _
                           ByVal strCCounter As String, ByVal strCName As String, _
                           ByVal NewVals() As String)
        ' A component needs an existing mixture.
        If Grid.Rows.Count = 0 Then Exit Sub
        If SaveMixNew(1, strMCounter, strCCounter, NewVals) = 0 Then
            ' Reloads the components, selects the new one by name, and rewrites the mixture MW.
            FillGrid2(strMCounter, strMName)
            L_RowIdx2 = GetArrayIdx(0, strCName, L_Array2, 1)
            L_ColIdx2 = 1
            UpdateGrid2()
            UpdateMW(strMCounter)
        End If
    End Sub

    Public Sub UpdateMix(ByVal strMCounter As String, _
                         ByVal strMName As String, _
                         ByVal NewVals() As String)
        If L_Part = 1 Then Exit Sub
        '
        Dim upper As Integer
        ' As in AddNewItem, "-1" is appended to the values.
        upper = UBound(NewVals) + 1
        ReDim Preserve NewVals(upper)
        NewVals(upper) = "-1"
        ' With an empty list the record is inserted. NewVals is then set to Nothing so the update
        ' below is skipped.
        If Grid.Rows.Count = 0 Then
            If SaveMixNew(0, "NULL", "", NewVals) = 0 Then
                NewVals = Nothing
            End If
        Else
            Dim strMOldName As String = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
            ' A changed name is treated as a rename and needs confirmation.
            Dim blnUpdateSure As Boolean = (strMName <> strMOldName)
            '
            If blnUpdateSure Then
                Dim msgStr As String
                msgStr = Msg(284) & " " & strMOldName & vbCrLf
                msgStr = msgStr & Msg(225) & " " & strMName & vbCrLf & vbCrLf
                msgStr = msgStr & Msg(1851)
                ErrBeep()
                If MsgBox(msgStr, vbOKCancel + vbQuestion, Text) <> MsgBoxResult.Ok Then Exit Sub
            End If
        End If
        '
        If IsArrayOK(NewVals) Then
            If SaveMixOld(0, strMCounter, "", NewVals) <> 0 Then Exit Sub
        End If
        ' After saving, the list is reloaded and reselected by the possibly new name.
        FillGrid()
        L_RowIdx = GetArrayIdx(0, strMName, L_Array, 1)
        L_ColIdx = 1
        UpdateGrid()
    End Sub

    Public Sub UpdateComp(ByVal strMCounter As String, _
                          ByVal strMName As String, _
                          ByVal strCCounter As String, _
                          ByVal strCName As String, _
                          ByVal NewVals() As String)
        If L_Part = 0 Then Exit Sub
        Dim strCOldCounter As String
        If Grid2.Rows.Count = 0 Then
            ' With no components the record is inserted, and NewVals = Nothing skips the update
            ' below.
            If SaveMixNew(1, strMCounter, strCCounter, NewVals) <> 0 Then Exit Sub
            NewVals = Nothing
        Else
            Dim strCOldName As String
            ' The old component counter comes from the selected Grid2 row. It is passed to
            ' SaveMixOld so that row is updated even when a different component was chosen.
            strCOldCounter = Grid2.Rows(L_RowIdx2).Cells(0).Value.ToString
            strCOldName = Grid2.Rows(L_RowIdx2).Cells(1).Value.ToString
            Dim blnUpdateSure As Boolean = (strCName <> strCOldName)
            '
            If blnUpdateSure Then
                Dim TitleStr, msgStr As String
                TitleStr = lblTitle2.Text
                msgStr = Msg(284) & " " & strCOldName & vbCrLf
                msgStr = msgStr & Msg(225) & " " & strCName & vbCrLf & vbCrLf
                msgStr = msgStr & Msg(1851)
                ErrBeep()
                If MsgBox(msgStr, vbOKCancel + vbQuestion, TitleStr) <> MsgBoxResult.Ok Then Exit Sub
            End If
        End If
        '
        If IsArrayOK(NewVals) Then
            If SaveMixOld(L_Part, strMCounter, strCOldCounter, NewVals) <> 0 Then Exit Sub
        End If
        FillGrid2(strMCounter, strMName)
        L_RowIdx2 = GetArrayIdx(0, strCName, L_Array2, 1)
        L_ColIdx2 = 1
        UpdateGrid2()
        ' The MW is recalculated after the component list is reloaded, and the component side
        ' stays active.
        UpdateMW(strMCounter)
        SetEnabled(1)
    End Sub

    Public Sub UpdateMW(ByVal strCCounter As String)
        ' Update mix MW
        Dim NewVals() As String, upper As Integer
        Dim blnSame As Boolean
        ' The MW shown in the property label (computed by FillMixProperties during FillGrid2) is
        ' copied into the MW box, with "0" when it is blank.
        Text1(5).Text = Label1B8.Text
        If Text1(5).Text = "" Then Text1(5).Text = "0"
        ' Only a changed MW is saved: "-1" is appended and the mixture is updated, then the list
        ' is reloaded.
        blnSame = IsRecordSame(0, NewVals)
        If Not blnSame Then
            upper = UBound(NewVals) + 1
            ReDim Preserve NewVals(upper)
            NewVals(upper) = Trim(Str(-1))
            If SaveMixOld(0, strCCounter, "", NewVals) = 0 Then
                FillGrid()
                UpdateGrid()
                SetEnabled(L_Part)
            End If
        End If
    End Sub
    '
    Public Function GetItemArray(ByVal intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
        Dim arr(,) As String : Dim OrigRowIdx, i As Integer
        ' The result is transposed to (column, row). A count below 1 gives one empty column.
        ReDim arr(0, UBound(Arr2D))
        If intColCount < 1 Then
            GetItemArray = arr
            Exit Function
        End If
        '
        ReDim arr(intColCount - 1, UBound(Arr2D))
        ' Four fixed fields are copied, so callers pass 4.
        For i = 0 To UBound(Arr2D)
            OrigRowIdx = i
            arr(0, i) = Arr2D(OrigRowIdx, 1) ' Mix Name
            arr(1, i) = Arr2D(OrigRowIdx, 2) ' CAS
            arr(2, i) = Arr2D(OrigRowIdx, 4) ' Phase
            arr(3, i) = Arr2D(OrigRowIdx, 5) ' Mole weight
        Next
        GetItemArray = arr
    End Function

    Public Function GetItemItem2Array(ByVal intPart As Integer) As String(,)
        Dim arr(,), arr2(,) As String : Dim i, j, cnt As Integer : Dim strTemp As String
        arr2 = GetItemItem2Array2(1)
        ' arr and arr2 refer to the same array, so blanking arr changes arr2 too.
        arr = arr2
        Select Case intPart
            Case 1
                If IsArrayOK(arr2) Then
                    cnt = UBound(arr2)
                    ' cnt is the last field index (5 for six fields). For each row j whose mixture
                    ' name repeats the previous row's, fields 0 to cnt−2 (the mixture's name, CAS,
                    ' description and MW) are blanked. Example: rows (A,…,c1) and (A,…,c2) become
                    ' (A,…,c1) and (blank,…,c2). This relies on the query returning rows grouped
                    ' by mixture.
                    If cnt > 2 Then
                        strTemp = ""
                        For j = 0 To UBound(arr2, 2)
                            If Not strTemp = arr2(0, j) Then
                                strTemp = arr2(0, j)
                            Else
                                For i = 0 To cnt - 2
                                    arr(i, j) = ""
                                Next
                            End If
                        Next
                    End If
                End If
        End Select
        GetItemItem2Array = arr
    End Function

    Public Function GetItemItem2Array2(ByVal intPart As Integer) As String(,)
        Dim SQLstring As String
        Dim TempArr(,) As String : Dim arr(,) As String
        Dim i, j As Integer
        ' Six fields: the mixture's name, CAS, type description and MW, then the component name
        ' and fraction. A blank mixture filter returns every mixture.
        Const vbFields3 As String = "CC.NAME,CC.CAS,CC.TP_DESC,CC.MW,CC2.NAME,M.FRACT"
        SQLstring = GetMixCompsSQL("", vbFields3, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", SQLstring, TempArr)
        ReDim arr(0, 0)
        If Trim(TempArr(0, 0) & "") = "" Then
        Else
            ' Transposes TempArr(row, field) into arr(field, row) for the export routine.
            ReDim arr(UBound(TempArr, 2), UBound(TempArr))
            For i = 0 To UBound(TempArr)
                For j = 0 To UBound(TempArr, 2)
                    arr(j, i) = TempArr(i, j)
                Next
            Next
            GetItemItem2Array2 = arr
        End If
    End Function

    Public Sub FillMixProperties(ByVal strID As String)
        Dim SumX, MW, CHeat As Double
        ' The labels are cleared first, so a blank id or a missing heat leaves them empty.
        ClearLabels2()
        If Trim(strID) = "" Then Exit Sub
        ' SumX is the total of the component fractions, shown with 3 decimals.
        SumX = GetCompSumX(strID)
        Label1A8.Text = Str(RoundAdv(SumX, 3))
        '
        MW = GetCompTabMW(strID)
        ' The MW is divided by the fraction total when that total is positive. Example: 45 with
        ' SumX 0.9 gives 50.0.
        If IsGTZero(SumX) Then MW = MW / SumX
        Label1B8.Text = Str(RoundAdv(MW, 3))
        '
        CHeat = GetTableFHeat(strID) / 1000
        If IsValMissing(CHeat) Then Exit Sub
        Label1C8.Text = Str(RoundAdv(CHeat, 1))
    End Sub

    Public Sub ShowMixCHeats()
        Dim ok As Boolean
        Dim strHCombCoal As String = Trim(Label1C8.Text)
        Dim dblHCombCoal As Double
        ' Calculation needs a numeric heat in Label1C8; a blank label only beeps.
        If Not IsAppDbl(strHCombCoal, dblHCombCoal) Then
            ErrBeep()
            Exit Sub
        End If
        '
        Dim dblCHeatLower, dblCHeatHigher As Double : Dim strMsg, strTitle As String
        Dim ErrNum As Integer
        ' Lower and higher heats are calculated from the current component rows.
        ok = AreMixCHeatsCalc(L_Array2, dblCHeatLower, dblCHeatHigher, ErrNum)
        If Not ok Then
            strMsg = "Combustion heat can't be calculated !"
            ErrBeep()
            MsgBox(strMsg, vbCritical)
            Exit Sub
        End If
        ' Both are divided by 1000 and their difference is shown. Example: 50000 and 45000 give
        ' 50.0, 45.0 and 5.0. Nothing is shown when the lower heat is zero.
        dblCHeatLower = dblCHeatLower / 1000
        dblCHeatHigher = dblCHeatHigher / 1000
        Dim dblDHCombCoal As Double = dblCHeatHigher - dblCHeatLower
        Dim strVsoCoal As String = Str(RoundAdv(dblCHeatLower, 1))
        Dim strHsoCoal As String = Str(RoundAdv(dblCHeatHigher, 1))
        Dim strQsoCoal As String = Str(RoundAdv(dblDHCombCoal, 1))
        If IsNonZero(dblCHeatLower) Then
            strTitle = Msg(1849) & ":  '" & Text1(1).Text & "'"
            strMsg = Msg(1869) & ": " & strHsoCoal & " " & Msg(1855) & vbCrLf
            strMsg = strMsg & Msg(1989) & ": " & strVsoCoal & " " & Msg(1855) & vbCrLf & vbCrLf
            strMsg = strMsg & Msg(447) & ": " & strQsoCoal & " " & Msg(1855)
            MsgBox(strMsg, vbInformation, strTitle)
        End If
    End Sub
    '
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 act like the Close and Help buttons; the key is still passed on to the
        ' base class.
        If keyData = Keys.Escape Then
            cmdClose.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
End Namespace
