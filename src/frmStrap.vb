' Edits calibration tables held in STRAPS.ACCDB, which come in two levels: header records shown in
' Grid, and the X/Y value pairs of the selected header shown in Grid2. PAR.TabIdx picks the table
' pair (tank, density, viscosity or auxiliary) and the captions. Data goes from the database into
' L_Array or L_Array2 through FileToArray, then into grid rows, then from the selected row into
' the Text1 edit boxes. New, Save and Delete validate those boxes, write through generated SQL,
' and reload the arrays and grids. L_Part decides which half the buttons act on; focus and click
' handlers set it, and SetEnabled paints the active half white.
Imports System.Data.OleDb


Namespace Torlafen.Net
Public Class frmStrap

    ''' <summary>
    ''' Active half of the form: 0 means the header record (Grid and Text1(0) to Text1(8)), and any
    ''' other value is treated as the value pairs (Grid2, Text1(9) and Text1(10)) by the Case Else
    ''' branches of SetButtons, cmdNew, cmdSave, cmdDelete and cmdExcel.
    ''' </summary>
    Dim L_Part As Integer
    ''' <summary>
    ''' Stays False until Form_Load has built the controls; Form_Resize and ResizeCols return at
    ''' once while it is False, so layout never runs on grids that have no columns yet.
    ''' </summary>
    Dim L_Activated As Boolean
    ''' <summary>
    ''' Text of the box as it was on KeyDown, before the new character lands; the numeric KeyPress
    ''' handlers give it to NumberWithDot so the key is judged against the text it would join.
    ''' </summary>
    Dim L_KeyDownText As String
    ''' <summary>
    ''' Current column and row of Grid (no suffix) and Grid2 (suffix 2); a row index of -1 means no
    ''' row is selected, and UpdateGrid and UpdateGrid2 lift a negative column to 0.
    ''' </summary>
    Dim L_ColIdx, L_RowIdx, L_ColIdx2, L_RowIdx2 As Integer
    ''' <summary>
    ''' L_Name is the ID (column 0) of the current header record and keys the value rows; L_Name2 is
    ''' the X key (column 0) of the current value row.
    ''' </summary>
    Dim L_Name, L_Name2 As String
    ''' <summary>
    ''' Row-major copies of the tables: L_Array(row, 0..8) holds ID, DESCR, XUNIT, YUNIT, VDEAD,
    ''' XMIN, XMAX, YMIN, YMAX, and L_Array2(row, 0..1) holds X and Y; grid row indexes equal array
    ''' row indexes because FillRows and FillRows2 add rows in array order.
    ''' </summary>
    Dim L_Array(,), L_Array2(,) As String
    ''' <summary>
    ''' Index-aligned with Text1: 0 to 8 caption the header fields in grid column order, 9 and 10
    ''' caption X and Y of the value table.
    ''' </summary>
    Dim Label1() As Label
    Dim Text1() As TextBox
    ''' <summary>
    ''' Header and value table names, set in Form_Load from PAR.TabIdx, e.g. TANK and TANK2.
    ''' </summary>
    Dim L_Table, L_Table2 As String
    ''' <summary>
    ''' Captions for the nine header columns and the two value columns; DescForm, SetTooltips,
    ''' CreateColumns and CreateColumns2 all read them, so they must be set before any of those run.
    ''' </summary>
    Dim L_Col(), L_Col2() As String

''' <summary>
''' Load order matters: the control arrays come first, then table names and captions, then the
''' header grid, then the value grid for the row the header grid leaves selected. Any exception
''' cancels the dialog and sets G_LoadErr.
''' </summary>
Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim blnOK As Boolean

    Try
        ' Shows the wait cursor for the whole load; the Finally block puts it back even when
        ' loading fails.
        CursorWait2Current()

        ' Blocks Form_Resize until the end of the load, since setting the font and filling grids
        ' can raise Resize events.
        L_Activated = False

        '---
        Label1 = {Label10, Label11, Label12, Label13, Label14, Label15, Label16, Label17, Label18, Label19, Label110}
        ' Both arrays must exist before the MaxLength loop, DescForm and every handler that
        ' indexes Text1 or Label1.
        Text1 = {Text10, Text11, Text12, Text13, Text14, Text15, Text16, Text17, Text18, Text19, Text110}
        '---

        CloseStraps()
        ' blnOK starts False and can only become True through this call; while it stays False, the
        ' loop below reads no column sizes.
        ProvideStraps(blnOK)

        '--- Gets length of the text boxes
        Dim strSTRAPS As String = PathTo.Conf & "DSOURCES.ACCDB"
        ' Column sizes come from the SOURCES table of DSOURCES.ACCDB under PathTo.Conf, not from
        ' the STRAPS.ACCDB data file the rest of the form edits.
        Dim adoSTRAPS As OleDbConnection = GetOleDbConnection("MDB", strSTRAPS, "", "", "", Nothing)

        ' Mapped by position onto Text1(0) to Text1(3): ID limits the name box, DESCR the
        ' description box, and XUNIT and YUNIT the two unit boxes.
        Dim FldName() As String = {"ID", "DESCR", "XUNIT", "YUNIT"}
        Dim idx, sz, col_uplim As Integer
        col_uplim = UBound(FldName)
        For idx = 0 To col_uplim
            ' Column sizes are read only when ProvideStraps has set blnOK.
            If Not blnOK Then Exit For

            sz = GetColSize(adoSTRAPS, "SOURCES", FldName(idx))
            ' A size of zero or less leaves the box's existing MaxLength untouched.
            If sz > 0 Then Text1(idx).MaxLength = sz
        Next idx
        ' Closed right after the loop, because the sizes are the only thing read from this file.
        adoSTRAPS.Close() : adoSTRAPS.Dispose()
        '---

        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)

        '--- Splits off column names from the table
        Select Case PAR.TabIdx
            ' Each case fills nine captions for the header columns and two for the value columns;
            ' only tanks gives the fifth (VDEAD) column a caption, and ResizeCols shows that
            ' column only when TabIdx is 0.
            Case 0 '-- Tank straps
                L_Table = "TANK"
                L_Table2 = "TANK2"
                L_Col = {Msg(1564), Msg(124),
                         "L-" & Msg(721), "V-" & Msg(721), Msg(1816),
                         "Lmin", "Lmax", "Vmin", "Vmax"}
                L_Col2 = {Msg(1814) & " L", Msg(1815) & " V"}
            Case 1 '-- Density
                L_Table = "DENS"
                L_Table2 = "DENS2"
                L_Col = {Msg(1564), Msg(124),
                         "T-" & Msg(721), "D-" & Msg(721), "",
                         "Tmin", "Tmax", "Dmin", "Dmax"}
                L_Col2 = {Msg(134) & " T", Msg(1887) & " D"}
            Case 2 '-- Viscosity
                L_Table = "VISC"
                L_Table2 = "VISC2"
                L_Col = {Msg(1564), Msg(124),
                         "T-" & Msg(721), "DV-" & Msg(721), "",
                         "Tmin", "Tmax", "DVmin", "DVmax"}
                L_Col2 = {Msg(134) & " T", Msg(1895) & " DV"}
            Case 3 '-- Auxiliary table
                L_Table = "AUX"
                L_Table2 = "AUX2"
                L_Col = {Msg(1564), Msg(124),
                         "X-" & Msg(721), "Y-" & Msg(721), "",
                         "Xmin", "Xmax", "Ymin", "Ymax"}
                L_Col2 = {"X", "Y"}
        End Select
        '---

        DescForm()

        ' FillGrid runs while L_Name is still unset; resetting L_RowIdx to 0 afterwards makes
        ' UpdateGrid pick the first row, set L_Name from it and fill the edit boxes.
        L_Part = 0
        FillGrid()
        L_RowIdx = 0 : L_ColIdx = 0
        UpdateGrid()

        ' Relies on UpdateGrid: L_Name keys the value rows, and CreateColumns2 builds the Grid2
        ' headers from the unit boxes Text1(2) and Text1(3) that UpdateGrid has just filled.
        FillGrid2(L_Name, "")
        UpdateGrid2()

        ' Runs after both grids are filled because it colours the cells that exist at call time;
        ' the header half starts active.
        SetEnabled(0)
        SetButtons()

        '---
        Object_TabIndex(Me, Text1, 0)

        '---
        L_Activated = True
        ' Resize events raised during the load were ignored while L_Activated was False, so the
        ' layout is done once here by hand.
        Form_Resize(Nothing, Nothing) '--- Does some essential arrangements after the form is loaded


        CenterToParent()

    Catch ex As Exception
        ' G_LoadErr makes Form_Resize do nothing, and setting DialogResult to Cancel ends the
        ' modal dialog.
        G_LoadErr = True
        ErrBeep()

        DialogResult = DialogResult.Cancel
    Finally
        CursorDefault2Current()

    End Try
End Sub


''' <summary>
''' Keeps the form at least 700 by 435 and gives 75% of the width left of the toolbar to Grid and
''' 25% to Grid2. Example: Width 1000 and a toolbar 100 wide give intWIDTH 900, so Grid.Width = 675
''' - 8 - 4 = 663, Grid2.Left = 8 + 663 + 8 = 679 and Grid2.Width = 225 - 12 = 213.
''' </summary>
Private Sub Form_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
    Dim intWIDTH0 As Integer = 700
    Dim intHEIGHT0 As Integer = 435

    If Not L_Activated Then Exit Sub
    If G_LoadErr Then Exit Sub

    If WindowState = FormWindowState.Minimized Then
    Else
        ' Setting Width or Height here raises Resize again, and that nested call then lays out at
        ' the minimum size.
        If Width < intWIDTH0 Then Width = intWIDTH0
        If Height < intHEIGHT0 Then Height = intHEIGHT0

        Dim intWIDTH, intHEIGHT As Integer
        Dim sngPercX2 As Double
        Dim margX, margY, rowHeight, gridRows As Integer

        intWIDTH = Width - ToolStrip1.Width
        intHEIGHT = Height * 0.99

        sngPercX2 = 0.75
        margX = 8 : margY = 17

        '--- Arranging grid components
        rowHeight = 30

        Grid.Left = margX
        Grid.Width = sngPercX2 * intWIDTH - margX - margX / 2
        ' Fits as many whole rows as the height below the grid top allows after keeping two row
        ' heights free; GetMaxInt keeps the grid at least as tall as its column header.
        gridRows = GetGridRows(Grid, intHEIGHT - Grid.Top - 2 * rowHeight)
        Grid.Height = GetMaxInt({GetGridHeight(Grid, gridRows),
                                 Grid.ColumnHeadersHeight})

        Grid2.Left = margX + Grid.Width + margX
        Grid2.Width = (1 - sngPercX2) * intWIDTH - margX - margX / 2
        Grid2.Height = Grid.Height
        '---

        '---
        ResizeCols()
        ResizeTexts()
        ResizeCols2()
        ResizeTexts2()
        '---
    End If
End Sub


Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    ' Pairs with the CloseStraps call at the start of Form_Load.
    CloseStraps()
End Sub

Private Sub Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellContentClick
    ' Sets only the active half; the row sync is handled by Grid_CellClick.
    L_Part = 0
    SetEnabled(L_Part)
End Sub


''' <summary>
''' Reloads the edit boxes and the value grid only when a different data row is clicked; a header
''' click (RowIndex -1) or a click on the current row only reactivates the header half. L_ColIdx is
''' kept in every case for later cell selection and key handling.
''' </summary>
Private Sub Grid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellClick
    L_Part = 0 : SetEnabled(L_Part)
    If e.RowIndex >= 0 AndAlso L_RowIdx <> e.RowIndex Then
        L_RowIdx = e.RowIndex

        FillTexts(L_RowIdx) '--- Fills editing textboxes according to the row of the grid
        RefillGrid2()

        SetEnabled(0)
    End If
    L_ColIdx = e.ColumnIndex
End Sub


Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
    ' The shared helper gets the column index by reference and the grid it acts on.
    Grid_KeyDownInside(Grid, 0, e, L_ColIdx)
End Sub


Private Sub Grid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid.KeyPress
    ' Swallows typed characters so typing in the grid does nothing; editing goes through the text
    ' boxes only.
    e.KeyChar = "0" : e.Handled = True
End Sub


''' <summary>
''' Syncs after arrow or paging keys have moved the current cell. Unlike the click handler, it
''' resets L_RowIdx2 to -1 so FillGrid2 lifts it to 0 and the value grid starts again at its first
''' row.
''' </summary>
Private Sub Grid_KeyUp(sender As Object, e As KeyEventArgs) Handles Grid.KeyUp
    L_Part = 0 : SetEnabled(L_Part)
    If Grid.CurrentCell IsNot Nothing AndAlso L_RowIdx <> Grid.CurrentCell.RowIndex Then
        L_RowIdx = Grid.CurrentCell.RowIndex

        L_RowIdx2 = -1
        FillTexts(L_RowIdx) '--- Fills editing textboxes according to the row of the grid
        RefillGrid2()

        SetEnabled(0)
    End If
End Sub


Private Sub Grid2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid2.CellContentClick
    L_Part = 1
    SetEnabled(L_Part)
End Sub


''' <summary>
''' A click on a data row selects that cell and loads its X and Y into boxes 9 and 10. A click on
''' the column header (RowIndex -1) moves focus to the X box instead, whose GotFocus also activates
''' the value half.
''' </summary>
Private Sub Grid2_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid2.CellClick
    L_RowIdx2 = e.RowIndex : L_ColIdx2 = e.ColumnIndex
    If L_RowIdx2 > -1 Then
        Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True

        FillTexts2(L_RowIdx2)
    Else
        Try
            Text19.Focus()
        Catch ex As Exception
            ErrBeep()
        End Try
    End If

    L_Part = 1 : SetEnabled(1)
End Sub


Private Sub Grid2_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid2.KeyDown
    Grid_KeyDownInside(Grid2, 0, e, L_ColIdx2)
End Sub


Private Sub Grid2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid2.KeyPress
    ' Blocks typing in the value grid, as in Grid_KeyPress.
    e.KeyChar = "0" : e.Handled = True
End Sub


Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
    ' Ends the modal dialog; ProcessDialogKey also routes Esc here.
    DialogResult = DialogResult.Cancel
End Sub


''' <summary>
''' Validates the active half, then stops if the typed values equal the stored ones. NewVals is
''' filled by reference inside IsRecordSame. The header half takes its key from Text1(0); the value
''' half takes the header key from the selected Grid row and the X key from Text1(9).
''' </summary>
Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click
    Dim NewVals() As String

    If Not IsRecordOK(L_Part) Then Exit Sub
    If IsRecordSame(L_Part, NewVals) Then Exit Sub

    Select Case L_Part
        Case 0
            L_Name = Text1(0).Text
            AddNewItem(L_Name, "", NewVals)

        Case Else
            L_Name = Grid.Rows(L_RowIdx).Cells(0).Value.ToString
            L_Name2 = Text1(9).Text
            AddNewItem2(L_Name, "", L_Name2, "", NewVals)
    End Select

    SetButtons()
End Sub


''' <summary>
''' Same checks and keys as cmdNew_Click, but it writes through UpdateItem or UpdateItem2, which try
''' an update before an insert and ask before a key is renamed.
''' </summary>
Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
    Dim NewVals() As String

    If Not IsRecordOK(L_Part) Then Exit Sub
    If IsRecordSame(L_Part, NewVals) Then Exit Sub

    Select Case L_Part
        Case 0
            L_Name = Text1(0).Text
            UpdateItem(L_Name, "", NewVals)

        Case Else
            L_Name = Grid.Rows(L_RowIdx).Cells(0).Value.ToString
            L_Name2 = Text1(9).Text
            UpdateItem2(L_Name, "", L_Name2, "", NewVals)
    End Select

    SetButtons()
End Sub


''' <summary>
''' For the header half, the value rows of the header are deleted first with messages suppressed and
''' their result ignored, then the header itself. A nonzero DeleteItem result stops the sequence.
''' The header selection then returns to the old index, clamped to the shortened list: deleting
''' index 4 of 5 rows leaves index 3.
''' </summary>
Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
    Dim strPROMPT, strTITLE As String
    Dim intMRow As Integer

    If Grid.Rows.Count = 0 Then Exit Sub

    L_Name = Grid.Rows(L_RowIdx).Cells(0).Value.ToString
    Select Case L_Part
        Case 0
            strPROMPT = Label1(0).Text & ":  '" & L_Name & "'"
            ErrBeep()
            strTITLE = Msg(614)
            If MsgBox(strTITLE, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, strPROMPT) <> MsgBoxResult.Ok Then
                Exit Sub
            End If

            ' Kept because FillGrid below searches for the deleted ID and may leave L_RowIdx
            ' anywhere.
            intMRow = L_RowIdx

            If Grid2.Rows.Count > 0 Then
                If DeleteItem(1, L_Name, "", False) = 0 Then
                End If
            End If

            If DeleteItem(0, L_Name, "") Then Exit Sub

            ClearTexts() : FillGrid() : L_RowIdx = intMRow
            ' An emptied header table also empties the value side and leaves no selected row.
            If Grid.Rows.Count = 0 Then
                ClearGrid2() : L_RowIdx = -1
                Grid.Rows.Clear()

                Exit Sub
            End If

            If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1

            UpdateGrid()

            ' L_Name now belongs to the row UpdateGrid selected, so this loads that header's value
            ' rows.
            FillGrid2(L_Name, "")
            UpdateGrid2()

            SetEnabled(0)

        Case Else
            If Grid2.Rows.Count = 0 Then Exit Sub
            ' The value half needs a current row in Grid2, and its X cell names the pair in the
            ' confirmation text.
            L_Name2 = Grid2.Rows(L_RowIdx2).Cells(0).Value.ToString
            strTITLE = Msg(1564) & " " & lblTitle2.Text
            strPROMPT = Msg(1179) & " " & Label1(9).Text & " = " & L_Name2 & vbNewLine
            strPROMPT = strPROMPT & Msg(1012)
            ErrBeep()
            If MsgBox(strPROMPT, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, strTITLE) <> MsgBoxResult.Ok Then
                Exit Sub
            End If

            L_RowIdx2 = Grid2.CurrentCell.RowIndex
            If DeleteItem(1, L_Name, L_Name2) Then Exit Sub

            ' Grid2 still shows the old rows at this point, so Count - 2 is the last index of the
            ' shortened list: with 3 rows, deleting index 2 moves the selection to 1. A single
            ' remaining row means the list is now empty.
            If Grid2.Rows.Count = 1 Then
                ClearGrid2()
            Else
                If L_RowIdx2 > Grid2.Rows.Count - 2 Then L_RowIdx2 = Grid2.Rows.Count - 2
            End If

            ' Checks the old count again; after ClearGrid2 it is 0, so this block is skipped.
            ' RefillGrid2 reloads the rows from the database before the clamped row is selected.
            If Grid2.Rows.Count > 1 Then
                RefillGrid2()
                Grid2.Rows(L_RowIdx2).Cells(0).Selected = True
                SetEnabled(1)
            End If
    End Select

    SetButtons()
End Sub


''' <summary>
''' Exports the active half to one Excel sheet. WRK.JustName is cleared during the export and
''' restored at the end.
''' </summary>
Private Sub cmdExcel_Click(sender As Object, e As EventArgs) Handles cmdExcel.Click
    Dim strTITLE, strSHEET As String
    Dim idx, idx_uplim As Integer
    Dim strDESCR As String

    PrepareExcelPath("PRINT")

    strDESCR = WRK.JustName : WRK.JustName = ""

    Select Case L_Part
        Case 0
            Select Case PAR.TabIdx
                Case 0
                    strTITLE = Msg(1830)

                Case 1
                    strTITLE = Msg(1824)

                Case 2
                    strTITLE = Msg(1899)

                Case 3
                    strTITLE = Msg(1867)
            End Select

            strSHEET = Msg(1811, 0)

            ' Both arrays get 10 slots; slot 0 is left empty, and slots 1 to 9 follow Label1(0) to
            ' Label1(8).
            Dim hdrArr(9), fmtArr(9) As String

            idx_uplim = UBound(fmtArr)
            For idx = 1 To idx_uplim
                hdrArr(idx) = Label1(idx - 1).Text
                ' The first four columns (ID, description and the two units) are written in text
                ' format "@"; the rest are left with an empty, numeric format.
                If idx <= 4 Then
                    fmtArr(idx) = "@" '--- TEXT
                Else
                    fmtArr(idx) = ""  '--- NUMBER
                End If
            Next idx

            ' GetItemArray swaps rows and columns, so the data passed on is indexed (column, row).
            G_Exc.Arr = GetItemArray(9, L_Array)

            SaveExcelSheets(Me, {strTITLE}, {strSHEET},
                            New String()() {hdrArr}, New String()() {fmtArr},
                            New String()(,) {G_Exc.Arr},
            7)

        Case Else
            Select Case PAR.TabIdx
                Case 0
                    strTITLE = Msg(1830) & ": "

                Case 1
                    strTITLE = Msg(1824) & ": "

                Case 2
                    strTITLE = Msg(1829) & ": "

                Case 3
                    strTITLE = Msg(1867) & ": "
            End Select
            ' Needs a valid L_RowIdx, because the title names the header record whose value pairs
            ' are exported.
            strTITLE = strTITLE & Label1(0).Text & " """ & Grid.Rows(L_RowIdx).Cells(0).Value.ToString & """ - " & Msg(1336)

            strSHEET = Msg(1336, 0)

            Dim hdrArr(2), fmtArr(2) As String

            For idx = 1 To 2
                ' Each header pairs the X or Y caption with the unit text shown in the matching
                ' Grid2 column header.
                hdrArr(idx) = Label1(8 + idx).Text & vbLf & Grid2.Columns(idx - 1).HeaderText
                fmtArr(idx) = ""  '--- NUMBER
            Next idx

            G_Exc.Arr = GetItemArray(2, L_Array2)

            SaveExcelSheets(Me, {strTITLE}, {strSHEET},
                            New String()() {hdrArr}, New String()() {fmtArr},
                            New String()(,) {G_Exc.Arr},
            7)
    End Select

    WRK.JustName = strDESCR
End Sub


Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
    ShowHelpByID(Me, Tag.ToString)
End Sub


''' <summary>
''' For tanks, density and viscosity, frmSelec opens with SEL.DstTP naming the unit kind and
''' SEL.SelID holding the current unit, and the chosen unit is copied back only on OK. The auxiliary
''' table uses GetAuxUnit instead: the first call gets the current text, and later calls get "" for
''' as long as the result matches "&lt;*&gt;". A non-empty result is written straight into the box,
''' with no dialog.
''' </summary>
Private Sub cmdUnitX_Click(sender As Object, e As EventArgs) Handles cmdUnitX.Click
    L_Part = 0 : SetEnabled(L_Part)

    Select Case PAR.TabIdx
        Case 0
            SEL.DstTP = "LU"

        Case 1
            SEL.DstTP = "TU"

        Case 2
            SEL.DstTP = "TU"

        Case 3
            Dim strUNIT, strUNIT_NEXT As String
            strUNIT_NEXT = Text1(2).Text
            Do
                strUNIT = GetAuxUnit(strUNIT_NEXT)
                strUNIT_NEXT = ""
            Loop While strUNIT Like "<*>"
            If strUNIT <> "" Then
                SEL.SelID = strUNIT
                Text1(2).Text = SEL.SelID
            End If
            Exit Sub
    End Select

    SEL.SelID = Text1(2).Text

    Dim frmE As New frmSelec, frmAR As DialogResult : frmAR = frmE.ShowDialog()
    If frmAR <> System.Windows.Forms.DialogResult.OK Then Exit Sub

    Text1(2).Text = SEL.SelID
End Sub


Private Sub cmdUnitY_Click(sender As Object, e As EventArgs) Handles cmdUnitY.Click
    L_Part = 0 : SetEnabled(L_Part)

    ' Seeded before the Select, unlike cmdUnitX, so the tank case can fall back to BaseUnit("VL")
    ' when the box is blank.
    SEL.SelID = Text1(3).Text
    Select Case PAR.TabIdx
        Case 0
            SEL.DstTP = "VLU"
            If SEL.SelID = "" Then SEL.SelID = BaseUnit("VL")

        Case 1
            SEL.DstTP = "DU"

        Case 2
            SEL.DstTP = "DVU"

        Case 3
            Dim strUNIT, strUNIT_NEXT As String
            strUNIT_NEXT = Text1(3).Text
            Do
                strUNIT = GetAuxUnit(strUNIT_NEXT)
                strUNIT_NEXT = ""
            Loop While strUNIT Like "<*>"
            If strUNIT <> "" Then
                SEL.SelID = strUNIT
                Text1(3).Text = SEL.SelID
            End If
            Exit Sub
    End Select

    Dim frmE As New frmSelec, frmAR As DialogResult : frmAR = frmE.ShowDialog()
    If frmAR <> System.Windows.Forms.DialogResult.OK Then Exit Sub

    Text1(3).Text = SEL.SelID
End Sub


Private Sub Text10_GotFocus(sender As Object, e As EventArgs) Handles Text10.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text10_TextChanged(sender As Object, e As EventArgs) Handles Text10.TextChanged
    ' New and Save depend on Text1(0) not being blank, so the buttons are refreshed on every
    ' change.
    SetButtons()
End Sub


Private Sub Text10_KeyDown(sender As Object, e As KeyEventArgs) Handles Text10.KeyDown
    L_KeyDownText = Text1(0).Text
    MoveToNeighbor(e.KeyCode, 0)
End Sub


Private Sub Text10_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text10.KeyPress
    ' The key is upper-cased, then NameWithoutDiacritics receives the character code, and the
    ' KeyChar is rebuilt from the code it returns.
    Dim intASC As Integer = Asc(e.KeyChar.ToString.ToUpper)
    NameWithoutDiacritics(intASC)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text10_KeyUp(sender As Object, e As EventArgs) Handles Text10.KeyUp
End Sub


Private Sub Text11_GotFocus(sender As Object, e As EventArgs) Handles Text11.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text11_TextChanged(sender As Object, e As EventArgs) Handles Text11.TextChanged
    SetButtons()
End Sub


Private Sub Text11_KeyDown(sender As Object, e As KeyEventArgs) Handles Text11.KeyDown
    L_KeyDownText = Text1(1).Text
    MoveToNeighbor(e.KeyCode, 1)
End Sub


Private Sub Text11_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text11.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar.ToString)
    ' AllowedKeys filters the description box by the "DESC2" rule, working on the character code.
    AllowedKeys("DESC2", intASC)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text11_KeyUp(sender As Object, e As EventArgs) Handles Text11.KeyUp
End Sub

'---
Private Sub Text12_GotFocus(sender As Object, e As EventArgs) Handles Text12.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text12_KeyDown(sender As Object, e As KeyEventArgs) Handles Text12.KeyDown
    L_KeyDownText = Text1(2).Text
    MoveToNeighbor(e.KeyCode, 2)
End Sub


Private Sub Text12_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text12.KeyPress
    ' The unit boxes take no typing; they change only through cmdUnitX and cmdUnitY.
    e.KeyChar = "0" : e.Handled = True
End Sub


Private Sub Text12_KeyUp(sender As Object, e As EventArgs) Handles Text12.KeyUp
End Sub


Private Sub Text13_GotFocus(sender As Object, e As EventArgs) Handles Text13.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text13_KeyDown(sender As Object, e As KeyEventArgs) Handles Text13.KeyDown
    L_KeyDownText = Text1(3).Text
    MoveToNeighbor(e.KeyCode, 3)
End Sub


Private Sub Text13_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text13.KeyPress
    e.KeyChar = "0" : e.Handled = True
End Sub


Private Sub Text13_KeyUp(sender As Object, e As EventArgs) Handles Text13.KeyUp
End Sub
'---

Private Sub Text14_GotFocus(sender As Object, e As EventArgs) Handles Text14.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text14_KeyDown(sender As Object, e As KeyEventArgs) Handles Text14.KeyDown
    L_KeyDownText = Text1(4).Text
    MoveToNeighbor(e.KeyCode, 4)
End Sub


Private Sub Text14_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text14.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    ' NumberWithDot judges the new character against the pre-key text from KeyDown and can change
    ' the code that is typed.
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text14_KeyUp(sender As Object, e As EventArgs) Handles Text14.KeyUp
End Sub
'---

Private Sub Text15_GotFocus(sender As Object, e As EventArgs) Handles Text15.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text15_KeyDown(sender As Object, e As KeyEventArgs) Handles Text15.KeyDown
    L_KeyDownText = Text1(5).Text
    MoveToNeighbor(e.KeyCode, 5)
End Sub


Private Sub Text15_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text15.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text15_KeyUp(sender As Object, e As KeyEventArgs) Handles Text15.KeyUp
End Sub
'---

Private Sub Text16_GotFocus(sender As Object, e As EventArgs) Handles Text16.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text16_KeyDown(sender As Object, e As KeyEventArgs) Handles Text16.KeyDown
    L_KeyDownText = Text1(6).Text
    MoveToNeighbor(e.KeyCode, 6)
End Sub


Private Sub Text16_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text16.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text16_KeyUp(sender As Object, e As KeyEventArgs) Handles Text16.KeyUp
End Sub
'---

Private Sub Text17_GotFocus(sender As Object, e As EventArgs) Handles Text17.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text17_KeyDown(sender As Object, e As KeyEventArgs) Handles Text17.KeyDown
    L_KeyDownText = Text1(7).Text
    MoveToNeighbor(e.KeyCode, 7)
End Sub


Private Sub Text17_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text17.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text17_KeyUp(sender As Object, e As KeyEventArgs) Handles Text17.KeyUp
End Sub


Private Sub Text18_GotFocus(sender As Object, e As EventArgs) Handles Text18.GotFocus
    L_Part = 0 : SetEnabled(L_Part)
End Sub


Private Sub Text18_KeyDown(sender As Object, e As KeyEventArgs) Handles Text18.KeyDown
    L_KeyDownText = Text1(8).Text
    MoveToNeighbor(e.KeyCode, 8)
End Sub


Private Sub Text18_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text18.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text18_KeyUp(sender As Object, e As KeyEventArgs) Handles Text18.KeyUp
End Sub


Private Sub Text19_GotFocus(sender As Object, e As EventArgs) Handles Text19.GotFocus
    ' Focus on the X or Y box makes the value half the active one.
    L_Part = 1 : SetEnabled(1)
End Sub


Private Sub Text19_KeyDown(sender As Object, e As KeyEventArgs) Handles Text19.KeyDown
    L_KeyDownText = Text1(9).Text
    MoveToNeighbor(e.KeyCode, 9)
End Sub


Private Sub Text19_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text19.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


Private Sub Text110_GotFocus(sender As Object, e As EventArgs) Handles Text110.GotFocus
    L_Part = 1 : SetEnabled(1)
End Sub


Private Sub Text110_KeyDown(sender As Object, e As KeyEventArgs) Handles Text110.KeyDown
    L_KeyDownText = Text1(10).Text
    MoveToNeighbor(e.KeyCode, 10)
End Sub


Private Sub Text110_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Text110.KeyPress
    Dim intASC As Integer = Asc(e.KeyChar)
    NumberWithDot(intASC, L_KeyDownText)
    e.KeyChar = Chr(intASC)
End Sub


''' <summary>
''' Needs L_Col and L_Col2 from Form_Load; it sets the caption, labels, button texts, tooltips and
''' help ID for the current PAR.TabIdx.
''' </summary>
Sub DescForm()
    '--- Description of the form
    Select Case PAR.TabIdx
        Case 0
            Text = Msg(1864) & ": " & Msg(1821)
        Case 1
            Text = Msg(1864) & ": " & Msg(1824)
        Case 2
            Text = Msg(1864) & ": " & Msg(1829)
        Case 3
            Text = Msg(1864) & ": " & Msg(1867)
    End Select
    ' The caption always ends with the data file name that the form edits.
    Text = Text & " (STRAPS.ACCDB)"

    lblTitle.Text = Msg(1811)
    lblTitle2.Text = Msg(1336)

    ' Labels 0 to 8 take the header captions in grid column order; 9 and 10 take the value
    ' captions.
    Label1(0).Text = L_Col(0)
    Label1(1).Text = L_Col(1)
    Label1(2).Text = L_Col(2)
    Label1(3).Text = L_Col(3)
    Label1(4).Text = L_Col(4)
    Label1(5).Text = L_Col(5)
    Label1(6).Text = L_Col(6)
    Label1(7).Text = L_Col(7)
    Label1(8).Text = L_Col(8)
    Label1(9).Text = L_Col2(0)
    Label1(10).Text = L_Col2(1)

    '---
    cmdClose.Text = Msg(183)
    cmdNew.Text = Msg(1382)
    cmdSave.Text = Msg(624)
    cmdDelete.Text = Msg(621)
    cmdExcel.Text = Msg(1301)
    ' The ampersand is stripped so it is not shown in the help button text.
    cmdHelp.Text = Msg(643).Replace("&", "")

    SetTooltipText(cmdUnitX, Msg(1791), True)
    SetTooltipText(cmdUnitY, Msg(1791), True)
    '---

    '---
    cmdClose.ToolTipText = Msg(577)
    cmdNew.ToolTipText = Msg(220)
    cmdSave.ToolTipText = Msg(1397)
    cmdDelete.ToolTipText = Msg(219)
    cmdExcel.ToolTipText = Msg(1464)
    cmdHelp.ToolTipText = Msg(1460)
    ' Called here because the box tooltips are built from L_Col and L_Col2.
    SetTooltips()
    '---

    Select Case PAR.TabIdx
        Case 0
            SetHelpID(Me, 99)
        Case 1
            SetHelpID(Me, 100)
        Case 2
            SetHelpID(Me, 101)
        Case 3
            SetHelpID(Me, 136)
    End Select

    '---
    lblHelpBar.Text = Msg(11)
End Sub


''' <summary>
''' Moves focus between the edit boxes in index order and wraps at the ends. With 11 boxes, Enter in
''' box 10 goes to box 0, and Left with the caret at 0 in box 0 goes to box 10. Right and Left move
''' only when the caret is already at the end or the start of the text.
''' </summary>
Sub MoveToNeighbor(ByVal Key As Keys, Idx As Integer)
    Dim intTOP, intBOT As Integer

    intTOP = Idx - 1 : intBOT = Idx + 1
    If intTOP < 0 Then intTOP = Text1.GetUpperBound(0)
    If intBOT > Text1.GetUpperBound(0) Then intBOT = 0

    Select Case Key
        Case Keys.Enter
            Text1(intBOT).Focus()
        Case Keys.Right
            If Text1(Idx).SelectionStart = Text1(Idx).Text.Length Then
                Text1(intBOT).Focus()
            End If
        Case Keys.Left
            If Text1(Idx).SelectionStart = 0 Then
                Text1(intTOP).Focus()
            End If
    End Select
End Sub


''' <summary>
''' Lays labels 0 to 8 and their boxes over the columns of Grid. Each label starts where the
''' previous one started plus the previous column's width: ID 100 and DESCR 150 wide put Label1(2)
''' at Grid.Left + 250. Errors are skipped so a missing column does not stop the layout.
''' </summary>
Sub ResizeTexts()
    On Error Resume Next

    Dim intWCOL2, intIdx1, intIdx2 As Integer

    '--- Items of the 1st row
    Label1(0).Left = Grid.Left : Label1(0).Width = Grid.Columns(0).Width
    Text1(0).Left = Label1(0).Left : Text1(0).Width = Label1(0).Width

    For intIdx1 = 1 To 8
        intIdx2 = intIdx1 - 1

        intWCOL2 = Grid.Columns(intIdx2).Width

        Label1(intIdx1).Left = Label1(intIdx2).Left + intWCOL2
        Label1(intIdx1).Width = Grid.Columns(intIdx1).Width

        Text1(intIdx1).Left = Label1(intIdx1).Left
        Text1(intIdx1).Width = Label1(intIdx1).Width
    Next intIdx1

    '---
    Text1(2).Width = Text1(2).Width - cmdUnitX.Width
    Text1(3).Width = Text1(3).Width - cmdUnitY.Width
    '---

    '---
    cmdUnitX.Top = Text1(2).Top + 2
    cmdUnitX.Left = Text1(2).Left + Text1(2).Width

    cmdUnitY.Top = Text1(3).Top + 2
    cmdUnitY.Left = Text1(3).Left + Text1(3).Width
    '---

    '--- Arranging Grid Title (Part 1)
    lblTitle.Left = Label1(0).Left
    '---
End Sub


''' <summary>
''' Places labels 9 and 10 and their boxes over the two Grid2 columns in the same way as
''' ResizeTexts.
''' </summary>
Sub ResizeTexts2()
    On Error Resume Next

    '--- Items of the 10th and 11th rows
    Label1(9).Left = Grid2.Left
    Label1(9).Width = Grid2.Columns(0).Width

    Label1(10).Left = Label1(9).Left + Label1(9).Width
    Label1(10).Width = Grid2.Columns(1).Width

    Dim idx As Integer
    For idx = 9 To 10
        Text1(idx).Left = Label1(idx).Left
        Text1(idx).Width = Label1(idx).Width
    Next idx
    '---

    '--- Arranging Grid Title (Part 2)
    lblTitle2.Left = Grid2.Left
    '---
End Sub


''' <summary>
''' The key and unit boxes (0, 2, 3) and the X and Y boxes (9, 10) get Msg(1469) under their
''' caption; every other box gets Msg(1468).
''' </summary>
Sub SetTooltips()
    Dim idx, idx_uplim As Integer

    idx_uplim = Label1.GetUpperBound(0)
    For idx = 0 To idx_uplim
        Select Case idx
            Case 0, 2, 3 '--- main item, Xunit, Yunit
                SetTooltipText(Text1(idx),
                               L_Col(idx) & vbNewLine & Msg(1469),
                               True)

            Case 9, 10 '--- auxiliary table (values)
                SetTooltipText(Text1(idx),
                               L_Col2(idx - 9) & vbNewLine & Msg(1469),
                               True)

            Case Else
                SetTooltipText(Text1(idx),
                               L_Col(idx) & vbNewLine & Msg(1468),
                               True)
        End Select
    Next idx
End Sub


''' <summary>
''' New and Save need a non-blank key in the active half (Text1(0) or Text1(9)); Delete needs rows
''' in the matching grid.
''' </summary>
Sub SetButtons()
    Select Case L_Part
        Case 0
            cmdNew.Enabled = Trim(Text1(0).Text) <> ""
            cmdSave.Enabled = Trim(Text1(0).Text) <> ""
            cmdDelete.Enabled = (Grid.Rows.Count > 0)

        Case Else
            cmdNew.Enabled = Trim(Text1(9).Text) <> ""
            cmdSave.Enabled = Trim(Text1(9).Text) <> ""
            cmdDelete.Enabled = (Grid2.Rows.Count > 0)
    End Select
End Sub


''' <summary>
''' Reloads the header rows from the database and selects the row whose ID equals L_Name. A lookup
''' result below 0 leaves no row selected and L_RowIdx negative, which callers such as
''' cmdDelete_Click then overwrite.
''' </summary>
Sub FillGrid()
    Dim intRIDX As Integer

    '--- Read data arrangement order from table
    ReadGArray()

    '--- Create grid columns
    CreateColumns()

    '--- Fill in rows
    FillRows()
    If Grid.Rows.Count = 0 Then Exit Sub

    '--- Select current row
    If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1

    ' Searches column 0 of L_Array; the index it gives is also the grid row index.
    intRIDX = GetArrayIdx(0, L_Name, L_Array, 0)
    L_RowIdx = intRIDX
    If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1

    If L_RowIdx < 0 Then Exit Sub
    Grid.Rows(L_RowIdx).Cells(0).Selected = True
End Sub


''' <summary>
''' Loads the value rows of header strCounter and selects L_RowIdx2, clamped into range. An empty
''' result sets L_RowIdx2 to -1, which UpdateGrid2 and FillTexts2 treat as no row.
''' </summary>
Sub FillGrid2(ByVal strCounter As String, ByVal strMixName As String)
    '--- Read data arrangement order from table
    ReadGArray2(strCounter)

    '--- Create grid columns
    CreateColumns2()

    '--- Fill in rows
    FillRows2()

    If Grid2.Rows.Count = 0 Then
        L_RowIdx2 = -1
    Else
        If L_RowIdx2 < 0 Then L_RowIdx2 = 0
        If L_RowIdx2 > Grid2.Rows.Count - 1 Then L_RowIdx2 = Grid2.Rows.Count - 1

        '--- Select current row
        L_ColIdx2 = 0
        Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True

        '---
        lblTitle2.Text = Msg(1336)
        ' The value grid title is prefixed with the quoted header ID from Text1(0) when that box
        ' is not empty.
        If Text1(0).Text <> "" Then lblTitle2.Text = """" & Text1(0).Text & """: " & lblTitle2.Text
    End If
End Sub


''' <summary>
''' Shows the Msg(770) text while the value rows are reloaded, and Refresh paints it before the
''' database read blocks the thread. The boxes are cleared first, so a missing header row leaves
''' them empty.
''' </summary>
Sub RefillGrid2()   '--- Part 2
    lblHelpBar.Text = Msg(770)
    Refresh()

    ClearTexts2()

    If L_RowIdx < 0 Then Exit Sub

    ' L_Name is taken from the array row, not from Text1(0), so unsaved edits in the name box do
    ' not change which values load.
    L_Name = L_Array(L_RowIdx, 0)
    FillGrid2(L_Name, "")

    UpdateGrid2()

    lblHelpBar.Text = Msg(11)
    Refresh()
End Sub


''' <summary>
''' Syncs L_Name, the cell selection and the edit boxes to L_RowIdx. With a negative row it only
''' clears the boxes and redoes the layout.
''' </summary>
Sub UpdateGrid()
    If L_RowIdx >= 0 Then
        L_Name = L_Array(L_RowIdx, 0)

        If L_ColIdx < 0 Then L_ColIdx = 0
        ' A blank ID marks the placeholder row of an empty result, so no cell is selected for it.
        If L_Name <> "" Then Grid.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
    End If

    FillTexts(L_RowIdx)

    ResizeCols() : ResizeTexts()
End Sub


''' <summary>
''' Counterpart of UpdateGrid for the value grid and boxes 9 and 10.
''' </summary>
Sub UpdateGrid2()
    If L_RowIdx2 >= 0 Then
        L_Name2 = L_Array2(L_RowIdx2, 0)

        If L_ColIdx2 < 0 Then L_ColIdx2 = 0
        Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
    End If

    FillTexts2(L_RowIdx2)

    ResizeCols2() : ResizeTexts2()
End Sub


''' <summary>
''' Leaves L_Array2 with one blank row, so later reads of row 0 stay inside the bounds;
''' FillTexts2(0) clears boxes 9 and 10 and then writes PutDot of that blank row into them.
''' </summary>
Sub ClearGrid2()
    Grid2.Rows.Clear()
    ReDim L_Array2(0, 2)

    L_RowIdx2 = -1

    FillTexts2(0)
End Sub


''' <summary>
''' Reads the nine header columns. A result with fewer columns is widened to indexes 0 to 8, keeping
''' FillRows and FillTexts in bounds; ReDim Preserve may change only this last dimension.
''' </summary>
Private Sub ReadGArray()
    Dim strSQL As String
    Dim intRow2 As Integer

    strSQL = GetStrapTables_SQL(L_Table, "ID,DESCR,XUNIT,YUNIT,VDEAD,XMIN,XMAX,YMIN,YMAX")
    FileToArray(PathTo.Data, "STRAPS.ACCDB", strSQL, L_Array)

    intRow2 = L_Array.GetUpperBound(1)
    If intRow2 < 8 Then
        ReDim Preserve L_Array(L_Array.GetUpperBound(0), 8)
    End If
End Sub


''' <summary>
''' Reads the value rows belonging to header strCCounter and widens the result to two columns for
''' the same reason as ReadGArray.
''' </summary>
Private Sub ReadGArray2(ByVal strCCounter As String)
    Dim strSQL As String
    Dim intRow2 As Integer

    strSQL = GetStrapValues_SQL(strCCounter, L_Table2, "")
    FileToArray(PathTo.Data, "STRAPS.ACCDB", strSQL, L_Array2)

    intRow2 = L_Array2.GetUpperBound(1)
    If intRow2 < 1 Then
        ReDim Preserve L_Array2(L_Array2.GetUpperBound(0), 1)
    End If
End Sub


''' <summary>
''' Clearing rows and columns means every reload starts from an empty grid. The column names are the
''' keys ResizeCols looks up, and all columns are read-only because editing goes through the boxes.
''' </summary>
Sub CreateColumns()
    With Grid
        .Rows.Clear() : .Columns.Clear()

        .Columns.Add(GetTextColumn("ID", L_Col(0), Msg(1469)))
        .Columns.Add(GetTextColumn("DESCR", L_Col(1), Msg(1468)))
        .Columns.Add(GetTextColumn("XUNIT", L_Col(2), L_Col(2) & vbNewLine & Msg(1469)))
        .Columns.Add(GetTextColumn("YUNIT", L_Col(3), L_Col(3) & vbNewLine & Msg(1469)))
        .Columns.Add(GetTextColumn("VDEAD", L_Col(4), L_Col(4) & vbNewLine & Msg(1468)))
        .Columns.Add(GetTextColumn("XMIN", L_Col(5), L_Col(5) & vbNewLine & Msg(1468)))
        .Columns.Add(GetTextColumn("XMAX", L_Col(6), L_Col(6) & vbNewLine & Msg(1468)))
        .Columns.Add(GetTextColumn("YMIN", L_Col(7), L_Col(7) & vbNewLine & Msg(1469)))
        .Columns.Add(GetTextColumn("YMAX", L_Col(8), L_Col(8) & vbNewLine & Msg(1469)))

        Dim idx, idx_uplim As Integer

        idx_uplim = .Columns.Count - 1
        For idx = 0 To idx_uplim
            .Columns(idx).ReadOnly = True
        Next idx

        .MultiSelect = False
        .BackgroundColor = BackColor
    End With
End Sub


''' <summary>
''' Column headers show the units currently in Text1(2) and Text1(3), e.g. "[ m ]", so the header
''' row's boxes must be filled before this runs.
''' </summary>
Sub CreateColumns2()
    With Grid2
        .Columns.Clear() : .Rows.Clear()

        .Columns.Add(GetTextColumn("XVAL", "[ " & Text1(2).Text & " ]", L_Col2(0) & vbNewLine & Msg(1469)))
        .Columns.Add(GetTextColumn("YVAL", "[ " & Text1(3).Text & " ]", L_Col2(1) & vbNewLine & Msg(1469)))

        Dim idx, idx_uplim As Integer

        idx_uplim = .Columns.Count - 1
        For idx = 0 To idx_uplim
            .Columns(idx).ReadOnly = True
        Next idx

        .MultiSelect = False
        .BackgroundColor = BackColor
    End With
End Sub


''' <summary>
''' The fractions add up to 1.2, so dividing by 1.2 makes the columns fill the grid width less 16
''' pixels. Example: width 663 gives intWIDTH 539 and an ID column of 0.2 * 539, about 108. For
''' tables other than tanks, YUNIT takes VDEAD's 0.1 and VDEAD is hidden.
''' </summary>
Sub ResizeCols()
    If Not L_Activated Then Exit Sub

    With Grid
        If .Columns.Count = 0 Then Exit Sub

        Dim intWIDTH As Integer
        intWIDTH = (.Width - 16) / 1.2

        .RowHeadersVisible = False

        .Columns("ID").Width = 0.2 * intWIDTH
        .Columns("DESCR").Width = 0.3 * intWIDTH
        .Columns("XUNIT").Width = 0.1 * intWIDTH

        If PAR.TabIdx = 0 Then
            .Columns("YUNIT").Width = 0.1 * intWIDTH
            .Columns("VDEAD").Width = 0.1 * intWIDTH
            .Columns("VDEAD").Visible = True
        Else
            .Columns("YUNIT").Width = 0.2 * intWIDTH
            .Columns("VDEAD").Width = .Columns("VDEAD").MinimumWidth
            .Columns("VDEAD").Visible = False
        End If

        .Columns("XMIN").Width = 0.1 * intWIDTH
        .Columns("XMAX").Width = 0.1 * intWIDTH
        .Columns("YMIN").Width = 0.1 * intWIDTH
        .Columns("YMAX").Width = 0.1 * intWIDTH

    End With
End Sub


''' <summary>
''' Splits the grid width less 16 pixels about equally between X and Y; width 213 gives 197 and two
''' columns of about 98.
''' </summary>
Sub ResizeCols2()
    With Grid2
        If .Columns.Count = 0 Then Exit Sub

        Dim intWIDTH As Integer
        intWIDTH = .Width - 16

        .RowHeadersVisible = False

        .Columns("XVAL").Width = 0.5 * intWIDTH
        .Columns("YVAL").Width = 0.499 * intWIDTH

    End With
End Sub


''' <summary>
''' Copies L_Array into Grid rows in array order. Only the first row's ID is trimmed and tested, and
''' a blank one is read as an empty table.
''' </summary>
Sub FillRows()
    Dim intRCnt, intNRow, idx As Integer
    Dim dgvRow As DataGridViewRow

    If L_Array.Length = 0 Then Exit Sub

    Grid.Rows.Clear()
    L_Array(0, 0) = If(L_Array(0, 0), "").Trim

    '--- Prevents having blank row
    If L_Array(0, 0) = "" Then Exit Sub

    intRCnt = L_Array.GetUpperBound(0)
    For idx = 0 To intRCnt
        intNRow = Grid.Rows.Add : dgvRow = Grid.Rows(intNRow)

        dgvRow.Cells(0).Value = L_Array(idx, 0)
        dgvRow.Cells(1).Value = L_Array(idx, 1)
        dgvRow.Cells(2).Value = L_Array(idx, 2)
        dgvRow.Cells(3).Value = L_Array(idx, 3)
        dgvRow.Cells(4).Value = L_Array(idx, 4)
        dgvRow.Cells(5).Value = L_Array(idx, 5)
        dgvRow.Cells(6).Value = L_Array(idx, 6)
        dgvRow.Cells(7).Value = L_Array(idx, 7)
        dgvRow.Cells(8).Value = L_Array(idx, 8)

        dgvRow = Nothing
    Next idx

    Grid.ScrollBars = ScrollBars.Vertical
End Sub


''' <summary>
''' Copies L_Array2 into Grid2 and stops early for an array that IsArrayOK rejects or whose first X
''' key is blank.
''' </summary>
Sub FillRows2()
    Dim intRCnt, intNRow, idx As Integer

    If Not IsArrayOK(L_Array2) Then Exit Sub

    Grid2.Rows.Clear()

    '--- Prevents having blank row
    If If(L_Array2(0, 0), "").Trim = "" Then Exit Sub

    intRCnt = L_Array2.GetUpperBound(0)
    For idx = 0 To intRCnt
        intNRow = Grid2.Rows.Add

        Dim tmpRow As DataGridViewRow : tmpRow = Grid2.Rows(intNRow)
        tmpRow.Cells(0).Value = L_Array2(idx, 0)
        tmpRow.Cells(1).Value = L_Array2(idx, 1)

        tmpRow = Nothing
    Next idx

    Grid2.ScrollBars = ScrollBars.Vertical
End Sub


''' <summary>
''' Clears the boxes first, so a negative row or a blank ID leaves them empty. The five numeric
''' fields go through PutDot before display.
''' </summary>
Sub FillTexts(ByVal RowIdx As Integer)
    ClearTexts()

    '--- Empty table handling
    If RowIdx < 0 Then Exit Sub

    '--- Fill Texts
    If L_Array(RowIdx, 0) = "" Then Exit Sub

    Text1(0).Text = L_Array(RowIdx, 0)
    Text1(1).Text = L_Array(RowIdx, 1)
    Text1(2).Text = L_Array(RowIdx, 2)
    Text1(3).Text = L_Array(RowIdx, 3)

    Text1(4).Text = PutDot(L_Array(RowIdx, 4))
    Text1(5).Text = PutDot(L_Array(RowIdx, 5))
    Text1(6).Text = PutDot(L_Array(RowIdx, 6))
    Text1(7).Text = PutDot(L_Array(RowIdx, 7))
    Text1(8).Text = PutDot(L_Array(RowIdx, 8))
End Sub


''' <summary>
''' Boxes 9 and 10 show X and Y of the value row after PutDot; a negative row leaves them cleared.
''' </summary>
Sub FillTexts2(ByVal RowIdx2 As Integer)
    ClearTexts2()

    '--- Empty table handling
    If RowIdx2 < 0 Then Exit Sub

    '--- Fill Texts
    Text1(9).Text = PutDot(L_Array2(RowIdx2, 0))   '--- XVAL
    Text1(10).Text = PutDot(L_Array2(RowIdx2, 1))  '--- YVAL
End Sub


''' <summary>
''' Every box and grid cell is first painted with the form colour, then the half named by intPart is
''' painted white; any other value leaves both halves inactive. Each call walks every cell of both
''' grids. SetButtons at the end reads L_Part, not intPart, so callers set L_Part first.
''' </summary>
Sub SetEnabled(ByVal intPart As Integer)
    Dim ctrlCol, ctrlRow As Integer

    '--- Fonts
    Dim colorEnableFont, colorDisableFont As Color

    colorEnableFont = Color.White
    colorDisableFont = Me.BackColor

    For ctrlRow = 0 To Label1.GetUpperBound(0)
        Text1(ctrlRow).BackColor = colorDisableFont
    Next ctrlRow

    For ctrlRow = 0 To Grid.Rows.Count - 1
        For ctrlCol = 0 To Grid.Columns.Count - 1
            Grid.Rows(ctrlRow).Cells(ctrlCol).Style.BackColor = colorDisableFont
        Next ctrlCol
    Next ctrlRow

    For ctrlRow = 0 To Grid2.Rows.Count - 1
        For ctrlCol = 0 To Grid2.Columns.Count - 1
            Grid2.Rows(ctrlRow).Cells(ctrlCol).Style.BackColor = colorDisableFont
        Next ctrlCol
    Next ctrlRow

    Select Case intPart
        Case 0
            For ctrlRow = 0 To 8
                Text1(ctrlRow).BackColor = colorEnableFont
            Next ctrlRow
            For ctrlRow = 0 To Grid.Rows.Count - 1
                For ctrlCol = 0 To Grid.Columns.Count - 1
                    Grid.Rows(ctrlRow).Cells(ctrlCol).Style.BackColor = colorEnableFont
                Next ctrlCol
            Next ctrlRow

        Case 1
            For ctrlRow = 9 To 10
                Text1(ctrlRow).BackColor = colorEnableFont
            Next ctrlRow

            For ctrlRow = 0 To Grid2.Rows.Count - 1
                For ctrlCol = 0 To Grid2.Columns.Count - 1
                    Grid2.Rows(ctrlRow).Cells(ctrlCol).Style.BackColor = colorEnableFont
                Next ctrlCol
            Next ctrlRow
    End Select

    SetButtons()
End Sub


''' <summary>
''' Only the header boxes 0 to 8; ClearTexts2 handles boxes 9 and 10.
''' </summary>
Sub ClearTexts()
    Dim idx As Integer

    For idx = 0 To 8
        Text1(idx).Text = ""
    Next idx
End Sub


Sub ClearTexts2()
    Text1(9).Text = ""
    Text1(10).Text = ""
End Sub


''' <summary>
''' First checks the required boxes (ID and both units for the header, X and Y for values) and
''' reports only the first missing one, focusing its box. Then it checks the number ranges: tanks
''' give VDEAD the lower bound "0", density bounds YMIN and YMAX by "0" and "20000", and viscosity
''' gives them the lower bound "0".
''' </summary>
Function IsRecordOK(ByVal intPart As Integer) As Boolean
    Dim ctrlIdx1, ctrlIdx2, ctrlUpLim As Integer

    Dim frmCAPT, frmTEXT As String
    Dim msgERR(), msgERR2() As String
    Dim blBAD, blBAD2 As Boolean
    Dim dblXVAL As Double '--- X-value
    Dim prevLine, nextLine As String
    Dim strKey As String '--- The key value

    frmTEXT = Msg(3)
    Select Case intPart
        Case 0
            frmCAPT = lblTitle.Text
            If Trim(Text1(0).Text) <> "" Then
                frmCAPT = Msg(1849) & ":  '" & Text1(0).Text & "'"
            End If

            msgERR = GetMissing_Txt(Text1, {0, 2, 3}, blBAD)

        Case Else
            frmCAPT = Msg(1564) & " " & lblTitle2.Text
            msgERR = GetMissing_Txt(Text1, {9, 10}, blBAD)
    End Select

    ctrlUpLim = UBound(msgERR)
    For ctrlIdx1 = 0 To ctrlUpLim
        If blBAD Then
            ' The entries of msgERR are Text1 indexes held as text, which is why Val turns them
            ' into a box index.
            ctrlIdx2 = Val(msgERR(ctrlIdx1))
            frmTEXT = frmTEXT & Label1(ctrlIdx2).Text & "' !"
            ShowError(frmTEXT, frmCAPT)

            Text1(ctrlIdx2).Focus()
            IsRecordOK = False
            Exit Function
        End If
    Next ctrlIdx1

    Select Case intPart
        Case 0
            If PAR.TabIdx = 0 Then
                '--- Tank
                msgERR2 = GetBadNum_Txt(Text1, {4, 5, 6, 7, 8}, {"0", "", "", "", ""},
                                                {"", "", "", "", ""}, blBAD2)
            ElseIf PAR.TabIdx = 1 Then
                '--- Density
                msgERR2 = GetBadNum_Txt(Text1, {5, 6, 7, 8}, {"", "", "0", "0"},
                                                {"", "", "20000", "20000"}, blBAD2)
            ElseIf PAR.TabIdx = 2 Then
                '--- Viscosity
                msgERR2 = GetBadNum_Txt(Text1, {5, 6, 7, 8}, {"", "", "0", "0"},
                                                {"", "", "", ""}, blBAD2)
            ElseIf PAR.TabIdx = 3 Then
                '--- Auxiliary
                msgERR2 = GetBadNum_Txt(Text1, {5, 6, 7, 8}, {"", "", "", ""},
                                                {"", "", "", ""}, blBAD2)
            End If

        Case Else
            With Grid.Rows(L_RowIdx)
                Dim strXMIN, strXMAX, strYMIN, strYMAX As String
                ' Cells 5 and 6 are XMIN/XMAX and cells 7 and 8 are YMIN/YMAX of the selected
                ' header row. X is checked against the first pair and Y against the second. This
                ' needs a valid L_RowIdx.
                strXMIN = PutDot(.Cells(5).Value.ToString)
                strXMAX = PutDot(.Cells(6).Value.ToString)
                strYMIN = PutDot(.Cells(7).Value.ToString)
                strYMAX = PutDot(.Cells(8).Value.ToString)

                msgERR2 = GetBadNum_Txt(Text1, {9, 10}, {strXMIN, strYMIN},
                                                {strXMAX, strYMAX}, blBAD2)

                ' For tanks only, after the plain range check passes, Y is checked again against
                ' the Y values of the stored rows just before and after this X from GetPrevVal and
                ' GetNextVal, in place of YMIN and YMAX; a failure then reports Msg(1827).
                If blBAD2 = False And PAR.TabIdx = 0 Then
                    '--- Compares with stored value
                    frmTEXT = Msg(1827) '--- Value is inconsistent with ascendant order of values:
                    strKey = .Cells(0).Value.ToString
                    dblXVAL = Val(Text1(9).Text)

                    '--- Evaluates the previous row of current X value must be less then current X value
                    prevLine = GetPrevVal(strKey, L_Table2, "YVAL", dblXVAL, False)

                    '--- Evaluates the next row of current X value must be bigger then current X value
                    nextLine = GetNextVal(strKey, L_Table2, "YVAL", dblXVAL, False)

                    msgERR2 = GetBadNum_Txt(Text1, {9, 10}, {strXMIN, prevLine},
                                    {strXMAX, nextLine}, blBAD2)
                End If
            End With
    End Select

    ctrlUpLim = UBound(msgERR2)
    For ctrlIdx1 = 0 To ctrlUpLim
        If blBAD2 Then
            ctrlIdx2 = Val(msgERR2(ctrlIdx1))
            frmTEXT = frmTEXT & Label1(ctrlIdx2).Text & "' !"
            ShowError(frmTEXT, frmCAPT)

            Text1(ctrlIdx2).Focus()
            IsRecordOK = False
            Exit Function
        End If
    Next ctrlIdx1

    ' Reached only when both checks report nothing bad.
    IsRecordOK = True
End Function


''' <summary>
''' Returns True only when the typed values equal the stored row case-insensitively, which makes New
''' and Save stop. For a key not yet stored, strOldVal stays "", so any non-blank entry counts as a
''' change. For a stored key, the nine grid cells, or two for values, are compared with the boxes:
''' changing only DESCR gives different strings and the save goes ahead.
''' </summary>
Function IsRecordSame(ByVal intPart As Integer, ByRef NewVals() As String) As Boolean
    Dim strNewVal, strOldVal As String
    Dim blNew, blUPDATE As Boolean

    strNewVal = "" : strOldVal = ""
    Select Case intPart
        Case 0
            blNew = IsRecordNew(0, blUPDATE)
            If blNew Then
                strNewVal = GetFullString_Txt(Text1, 0, 8, NewVals, False)
                If blUPDATE Then strOldVal = GetFullString_Rst(Grid, L_RowIdx, 0, 8, Nothing, False)
            End If

        Case 1
            blNew = IsRecordNew(1, blUPDATE)
            If blNew Then
                strNewVal = GetFullString_Txt(Text1, 9, 10, NewVals, False)
                If blUPDATE Then strOldVal = GetFullString_Rst(Grid2, L_RowIdx2, 0, 1, Nothing, False)
            End If
    End Select

    ' When IsRecordNew reports a key conflict, both strings stay blank and this returns False.
    If Trim(strNewVal) = "" And Trim(strOldVal) = "" Then
        IsRecordSame = False : Exit Function
    Else
        If UCase(strNewVal) = UCase(strOldVal) Then
            IsRecordSame = True
        End If
    End If
End Function


''' <summary>
''' Returns True both for a key not yet in the list and for an exact match, and sets blnUpdate in
''' the second case. It returns False, after showing an error, when the lookup finds a row whose
''' grid key is not exactly the typed one. It also sets L_Name and L_Name2 from the boxes as a side
''' effect.
''' </summary>
Function IsRecordNew(ByVal intPart As Integer, ByRef blnUpdate As Boolean) As Boolean
    Dim intIdx As Integer
    Dim strFrmC, strFrmT As String

    blnUpdate = False

    L_Name = Text1(0).Text
    L_Name2 = Text1(9).Text

    Select Case intPart
        Case 0
            If Grid.Rows.Count > 0 Then
                intIdx = GetArrayIdx(0, L_Name, L_Array, 0)
                If intIdx >= 0 Then
                    If L_Name = Grid.Rows(intIdx).Cells(0).Value.ToString Then
                        blnUpdate = True
                    Else
                        strFrmC = Text
                        strFrmT = Msg(1849) & " '" & L_Name & "' " & Msg(426) & vbNewLine & Msg(273)
                        ShowError(strFrmT, strFrmC)

                        '--- Record is not new (appended) but modified otherwise
                        IsRecordNew = False : Exit Function
                    End If
                End If
            End If

        Case Else
            If Grid2.Rows.Count > 0 Then
                intIdx = GetArrayIdx(0, L_Name2, L_Array2, 0)
                If intIdx >= 0 Then
                    If L_Name2 = Grid2.Rows(intIdx).Cells(0).Value.ToString Then
                        blnUpdate = True
                    Else
                        strFrmC = Msg(1564) & " " & lblTitle2.Text
                        strFrmT = Msg(1179) & " '" & L_Name2 & "' " & Msg(426) & vbNewLine & Msg(273)
                        ShowError(strFrmT, strFrmC)

                        '--- Record is not new (appended) but modified otherwise
                        IsRecordNew = False : Exit Function
                    End If
                End If
            End If
    End Select

    '--- Record is new (appended)
    IsRecordNew = True
End Function


''' <summary>
''' Tries an insert and falls back to an update. It returns 0 on success, 1 when both statements
''' fail, and 2 when an error jumps to err_SAVE; callers treat any nonzero result as failure.
''' </summary>
Function SaveNew(ByVal intPart As Integer, ByVal strCCounter As String, ByVal strCCounter2 As String, ByVal vntVal() As String) As Integer
    Dim strERR As String

    On Error GoTo err_SAVE

    Dim cntR As Integer : cntR = 0

    Dim strSTRAPS As String = PathTo.Data & "STRAPS.ACCDB"
    Dim adoSTRAPS As OleDbConnection = GetOleDbConnection("MDB", strSTRAPS, "", "", "", Nothing)

    Dim strP, strI, strU As String

    Select Case intPart
        Case 0
            strI = GetInsertStrap_SQL(0, strCCounter, L_Table, vntVal)
            strU = GetUpdateStrap_SQL(0, strCCounter, "", L_Table, vntVal)
            If ExecuteDML(adoSTRAPS, strI, False) = False Then
                If ExecuteDML(adoSTRAPS, strU, False) = False Then
                    cntR = 1
                End If
            End If

        Case 1
            strI = GetInsertStrap_SQL(1, strCCounter, L_Table2, vntVal)

            ' The insert above was built from the original vntVal; for the update, vntVal is
            ' rebuilt from boxes 8 to 10, and its first slot is then replaced with the header ID,
            ' giving header ID, X, Y.
            strP = GetFullString_Txt(Text1, 8, 10, vntVal, False)
            vntVal(0) = Grid.Rows(L_RowIdx).Cells(0).Value.ToString

            strU = GetUpdateStrap_SQL(1, strCCounter, strCCounter2, L_Table2, vntVal)
            If ExecuteDML(adoSTRAPS, strI, False) = False Then
                If ExecuteDML(adoSTRAPS, strU, False) = False Then
                    cntR = 1
                End If
            End If
    End Select

' Reached both by falling through and through On Error; Err.Number tells the two apart.
err_SAVE:
    If Err.Number > 0 Then
        If intPart = 0 Then
            strERR = Msg(1834) & " """ & L_Table & """"
        Else
            strERR = Msg(1834) & " """ & L_Table2 & """"
        End If

        cntR = 2
    End If

    '--- Disconnects from table
    adoSTRAPS.Close() : adoSTRAPS.Dispose() : adoSTRAPS = Nothing
    If cntR = 1 Then
        If intPart = 0 Then
            strERR = Label1(0).Text & " """ & strCCounter & """: " & vbNewLine &
                            Msg(273)
        Else
            strERR = Label1(9).Text & " """ & strCCounter2 & """: " & vbNewLine &
                            Msg(273)
        End If
    End If

    ' strERR is Nothing unless an error or a double failure set it, and in VB Nothing compares
    ' equal to "", so no message is shown on success.
    If strERR <> "" Then
        ShowError(strERR, "")
    End If
    SaveNew = cntR
End Function


''' <summary>
''' Same as SaveNew, with the same results, but it tries the update first and the insert as
''' fallback, so an existing row is changed in place.
''' </summary>
Function SaveOld(ByVal intPart As Integer, ByVal strCCounter As String, ByVal strCCounter2 As String, ByVal vntVal() As String) As Integer
    Dim strERR As String

    On Error GoTo err_SAVE

    Dim cntR As Integer : cntR = 0

    Dim strSTRAPS As String = PathTo.Data & "STRAPS.ACCDB"
    Dim adoSTRAPS As OleDbConnection = GetOleDbConnection("MDB", strSTRAPS, "", "", "", Nothing)

    Dim strP, strI, strU As String

    Select Case intPart
        Case 0
            strU = GetUpdateStrap_SQL(0, strCCounter, "", L_Table, vntVal)
            strI = GetInsertStrap_SQL(0, strCCounter, L_Table, vntVal)
            If ExecuteDML(adoSTRAPS, strU, False) = False Then
                If ExecuteDML(adoSTRAPS, strI, False) = False Then
                    cntR = 1
                End If
            End If

        Case 1
            strI = GetInsertStrap_SQL(1, strCCounter, L_Table2, vntVal)

            strP = GetFullString_Txt(Text1, 8, 10, vntVal, False)
            vntVal(0) = Grid.Rows(L_RowIdx).Cells(0).Value.ToString

            strU = GetUpdateStrap_SQL(1, strCCounter, strCCounter2, L_Table2, vntVal)
            If ExecuteDML(adoSTRAPS, strU, False) = False Then
                If ExecuteDML(adoSTRAPS, strI, False) = False Then
                    cntR = 1
                End If
            End If
    End Select

err_SAVE:
    If Err.Number > 0 Then
        If intPart = 0 Then
            strERR = Msg(1834) & " """ & L_Table & """"
        Else
            strERR = Msg(1834) & " """ & L_Table2 & """"
        End If

        cntR = 2
    End If

    '--- Disconnects from table
    adoSTRAPS.Close() : adoSTRAPS.Dispose() : adoSTRAPS = Nothing
    If cntR = 1 Then
        If intPart = 0 Then
            strERR = Label1(0).Text & " """ & strCCounter & """: " & vbNewLine &
                            Msg(273)
        Else
            strERR = Label1(9).Text & " """ & strCCounter2 & """: " & vbNewLine &
                            Msg(273)
        End If
    End If

    If strERR <> "" Then
        ShowError(strERR, "")
    End If
    SaveOld = cntR
End Function


''' <summary>
''' Returns 0 on success, 1 when the delete statement fails and 2 on an error. blnShowInfo False
''' suppresses the message, which cmdDelete_Click uses for the cascaded value rows.
''' </summary>
Function DeleteItem(ByVal intPart As Integer, ByVal strCCounter As String, ByVal strCCounter2 As String, Optional ByVal blnShowInfo As Boolean = True) As Integer
    Dim strERR, strSQL As String

    On Error GoTo err_DELETE

    Dim cntR As Integer : cntR = 0
    strERR = ""

    Dim strSTRAPS As String = PathTo.Data & "STRAPS.ACCDB"
    Dim adoSTRAPS As OleDbConnection = GetOleDbConnection("MDB", strSTRAPS, "", "", "", Nothing)

    Select Case intPart
        Case 0
            strSQL = GetDeleteStrap_SQL(0, strCCounter, "", L_Table)
            If Not ExecuteDML(adoSTRAPS, strSQL, False) Then cntR = 1

        Case 1
            strSQL = GetDeleteStrap_SQL(1, strCCounter, strCCounter2, L_Table2)
            If Not ExecuteDML(adoSTRAPS, strSQL, False) Then cntR = 1
    End Select

err_DELETE:
    If Err.Number > 0 Then
        If intPart = 0 Then
            strERR = Msg(1834) & " """ & L_Table & """"
        Else
            strERR = Msg(1834) & " """ & L_Table2 & """"
        End If

        cntR = 2
    End If

    '--- Disconnects from table
    adoSTRAPS.Close() : adoSTRAPS.Dispose() : adoSTRAPS = Nothing
    If cntR = 1 Then
        Select Case intPart
            Case 0
                strERR = Label1(0).Text & " """ & strCCounter & """: " & vbNewLine &
                             Msg(891)
            Case 1
                strERR = Label1(9).Text & " """ & strCCounter2 & """: " & vbNewLine &
                             Msg(891)
        End Select
    End If

    If strERR <> "" And blnShowInfo Then
        ShowError(strERR, "")
    End If
    DeleteItem = cntR
End Function


Sub AddNewItem(ByVal strMCounter As String, ByVal strMName As String, ByVal NewVals() As String)
    ' cmdNew set L_Name to the new ID, so FillGrid selects the new row.
    If SaveNew(0, strMCounter, "", NewVals) Then Exit Sub

    FillGrid()
    ' The grids were sized for the rows there were; the first table of an empty list needs room.
    Form_Resize(Nothing, Nothing)

    L_ColIdx = 0
    UpdateGrid()

    ' A freshly added header has no value rows, so the value side is emptied rather than reloaded.
    ClearGrid2()
End Sub


Sub AddNewItem2(ByVal strMCounter As String, ByVal strMName As String, ByVal strCCounter As String, ByVal strCName As String, ByVal NewVals() As String)
    ' Values can only be added under an existing header row.
    If Grid.Rows.Count = 0 Then Exit Sub
    If SaveNew(1, strMCounter, strCCounter, NewVals) Then Exit Sub

    FillGrid2(strMCounter, "")

    ' Selects the new pair by its X key in the reloaded array.
    L_RowIdx2 = GetArrayIdx(0, strCCounter, L_Array2, 0)
    L_ColIdx2 = 0

    UpdateGrid2()
End Sub


''' <summary>
''' With an empty header list, the record is saved as new under the key "NULL", and NewVals is
''' cleared on success so the update below is skipped. If the typed ID differs from the selected
''' row's ID, ignoring case, the user must confirm; the record is then found by its old ID while
''' NewVals carries the typed values.
''' </summary>
Sub UpdateItem(ByVal strMCounter As String, ByVal strMName As String, ByVal NewVals() As String)
    If L_Part = 1 Then Exit Sub

    If Grid.Rows.Count = 0 Then
        If SaveNew(0, "NULL", "", NewVals) = 0 Then NewVals = Nothing
    Else
        Dim strMCOLD As String = Grid.Rows(L_RowIdx).Cells(0).Value.ToString
        If strMCounter.ToUpper <> strMCOLD.ToUpper Then
            Dim strTMP As String = Msg(284) & " " & strMCOLD & vbNewLine
            strTMP = strTMP & Msg(225) & " " & strMCounter & vbNewLine & vbNewLine
            strTMP = strTMP & Msg(1851)
            ErrBeep()

            If MsgBox(strTMP, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Text) <> MsgBoxResult.Ok Then
                Exit Sub
            Else
                strMCounter = strMCOLD
            End If
        End If
    End If

    If NewVals IsNot Nothing AndAlso NewVals.Length > 0 Then
        If SaveOld(0, strMCounter, "", NewVals) Then Exit Sub
    End If

    FillGrid()

    L_RowIdx = GetArrayIdx(0, strMCounter, L_Array, 0)
    L_ColIdx = 0

    UpdateGrid()
End Sub


''' <summary>
''' Writes a value pair. An empty value list inserts through SaveNew. Otherwise a changed X key
''' needs confirmation, and the row is found by its old X (strMC) before the typed values are
''' written. The list is then reloaded and the new X selected.
''' </summary>
Sub UpdateItem2(ByVal strID As String, ByVal strMName As String, ByVal strID2 As String, ByVal strCName As String, ByVal NewVals() As String)
    If L_Part = 0 Then Exit Sub

    If Grid2.Rows.Count = 0 Then
        If SaveNew(1, strID, strID2, NewVals) Then Exit Sub
    Else
        Dim strMC As String = Grid2.Rows(L_RowIdx2).Cells(0).Value.ToString
        If strID2.ToUpper <> strMC.ToUpper Then
            Dim strTMP1, strTMP2 As String

            strTMP1 = Msg(1564) & " " & lblTitle2.Text
            strTMP2 = Msg(1823) & " " & Label1(9).Text & " = " & strMC & vbNewLine
            strTMP2 = strTMP2 & Msg(1822) & " " & Label1(9).Text & " = " & strID2 & vbNewLine & vbNewLine
            strTMP2 = strTMP2 & Msg(608)
            ErrBeep()

            If MsgBox(strTMP2, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, strTMP1) <> MsgBoxResult.Ok Then
                Exit Sub
            End If
        End If

        If SaveOld(L_Part, strID, strMC, NewVals) Then Exit Sub
    End If

    FillGrid2(strID, "")

    L_RowIdx2 = GetArrayIdx(0, strID2, L_Array2, 0)
    L_ColIdx2 = 0

    UpdateGrid2()
    SetEnabled(1)
End Sub


''' <summary>
''' Swaps rows and columns: a 3-row, 9-column L_Array gives an array indexed (0..8, 0..2). Only the
''' first intColCount columns are copied, and a count below 1 returns a single empty column sized to
''' the row count.
''' </summary>
Function GetItemArray(ByVal intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
    Dim idx1, idx2 As Integer
    Dim btmpArr(0, UBound(Arr2D, 1)) As String

    If intColCount < 1 Then Return btmpArr

    ReDim btmpArr(intColCount - 1, UBound(Arr2D, 1))
    For idx2 = 0 To UBound(Arr2D, 1)
        idx1 = idx2
        For idx3 As Integer = 0 To intColCount - 1
            btmpArr(idx3, idx2) = Arr2D(idx1, idx3)
        Next idx3
    Next idx2

    Return btmpArr
End Function


''' <summary>
''' Looks up the value next below dblXVal in the value rows of strStrpID through
''' GetStrapPrevVal_SQL. IsAccessTableCreated supplies the connection. When the table is not there,
''' the result is "" and blnSuccess is False.
''' </summary>
Public Function GetPrevVal(ByVal strStrpID As String,
               ByVal strTab2 As String, ByVal strCols As String, ByVal dblXVal As Double,
               ByRef blnSuccess As Boolean) As String
    Dim strSQL, strNextLine As String
    Dim adoSTRAPS As OleDbConnection

    If IsAccessTableCreated(PathTo.Data & "STRAPS.ACCDB", strTab2, adoSTRAPS, True) Then
        strSQL = GetStrapPrevVal_SQL(strStrpID, strTab2, strCols, dblXVal)
        strNextLine = RetrieveStrValue(adoSTRAPS, strSQL, False, blnSuccess)
    Else
        strNextLine = ""
        blnSuccess = False
    End If

    Return strNextLine
End Function


''' <summary>
''' Mirror of GetPrevVal using GetStrapNextVal_SQL; IsRecordOK uses this result as the upper Y
''' bound.
''' </summary>
Public Function GetNextVal(ByVal strStrpID As String,
               ByVal strTab2 As String, ByVal strCols As String, ByVal dblXVal As Double,
               ByRef blnSuccess As Boolean) As String
    Dim strSQL, strNextLine As String
    Dim adoSTRAPS As OleDbConnection

    If IsAccessTableCreated(PathTo.Data & "STRAPS.ACCDB", strTab2, adoSTRAPS, True) Then
        strSQL = GetStrapNextVal_SQL(strStrpID, strTab2, strCols, dblXVal)
        strNextLine = RetrieveStrValue(adoSTRAPS, strSQL, False, blnSuccess)
    Else
        strNextLine = ""
        blnSuccess = False
    End If

    Return strNextLine
End Function


''' <summary>
''' Esc triggers Close and F1 triggers Help; the key is still passed to the base class afterwards.
''' </summary>
Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
    If keyData = Keys.Escape Then
        cmdClose.PerformClick()
    ElseIf keyData = Keys.F1 Then
        cmdHelp.PerformClick()
    End If

    Return MyBase.ProcessDialogKey(keyData)
End Function


End Class
End Namespace
