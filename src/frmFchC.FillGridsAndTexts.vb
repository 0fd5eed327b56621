' Lays out, fills and clears the controls of frmFchC: a main grid of compounds, a second grid of
' the selected compound's element rows with a sum line, and four property sections whose boxes
' take their values from row 0 of their own arrays. FillGrid and FillGrid2 follow the same order:
' read a query result into a shared array, rebuild the grid columns, then add the rows. UpdateGrid
' and UpdateGrid2 move the saved row and column indices into the grid selection and the edit
' boxes, then size the columns and align the boxes to them. The arrays L_Array to L_Array6 and the
' indices L_RowIdx, L_RowIdx2, L_ColIdx and L_ColIdx2 are the state these methods share.
Namespace Torlafen.Net
Partial Public Class frmFchC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Aligns the header labels and edit boxes above Grid with its column widths, then spreads the
    ''' right-hand property sections over six equal slots. With On Error Resume Next, a failing
    ''' assignment is skipped and the rest still run.
    ''' </summary>
    Public Sub ResizeTexts()

        On Error Resume Next

        Dim intC As Integer
        Dim intW As Integer

        'Left colomn----------------------------------------------------------------------------------
        Label1(0).Left = Grid.Left
        Label1(0).Width = Grid.Columns(0).Width

        ' Each label starts where the one before it ends. A column narrower than 7 pixels, such as
        ' a hidden column that ResizeCols left at its minimum width, adds no offset. With widths 5
        ' and 200 for columns 0 and 1, Label1(1) starts at Label1(0).Left and Label1(2) starts 200
        ' pixels further right.
        For intC = 1 To 5
            intW = Grid.Columns(intC - 1).Width
            If intW < 7 Then intW = 0
            Label1(intC).Left = Label1(intC - 1).Left + intW
            Label1(intC).Width = Grid.Columns(intC).Width
        Next intC

        For intC = 0 To 5
            Text1(intC).Left = Label1(intC).Left
            Text1(intC).Width = Label1(intC).Width
        Next intC

        ' Combo14 covers Text1(4) exactly, so the combo sits in that box's place.
        Combo14.Left = Text1(4).Left
        Combo14.Top = Text1(4).Top
        Combo14.Width = Text1(4).Width

        Title(0).Left = Label1(0).Left
        ' Text21 to Text25 and Label21 to Label25 copy the geometry of the Text1 and Label1
        ' entries with the same last digit. Index 3 has no copy.
        Text21.Location = Text1(1).Location
        Text22.Location = Text1(2).Location
        Text24.Location = Text1(4).Location
        Text25.Location = Text1(5).Location
        Text21.Size = Text1(1).Size
        Text22.Size = Text1(2).Size
        Text24.Size = Text1(4).Size
        Text25.Size = Text1(5).Size
        Label21.Location = Label1(1).Location
        Label22.Location = Label1(2).Location
        Label24.Location = Label1(4).Location
        Label25.Location = Label1(5).Location
        Label21.Size = Label1(1).Size
        Label22.Size = Label1(2).Size
        Label24.Size = Label1(4).Size
        Label25.Size = Label1(5).Size

        'Right columns-----------------------------------------------------------------------------------
        Dim intW4 As Integer
        Dim intL8 As Integer
        Dim intL16 As Integer
        Dim intL24 As Integer
        Dim intL32 As Integer
        Dim intL40 As Integer

        ' Divides the span from lblTitle3 to VScrollBar1 into six slots. Assigning to an Integer
        ' rounds the quotient. With lblTitle3.Left 100 and VScrollBar1.Left 700, intW4 is 100,
        ' giving intL8 200, intL16 311, intL24 400, intL32 500 and intL40 611.
        intW4 = (VScrollBar1.Left - lblTitle3.Left) / 6

        intL8 = lblTitle3.Left + intW4 * 1
        ' intL16 and intL40 sit 11 pixels past their slot start. The other slot lefts do not.
        intL16 = lblTitle3.Left + intW4 * 2 + 11
        intL24 = lblTitle3.Left + intW4 * 3
        intL32 = lblTitle3.Left + intW4 * 4
        intL40 = lblTitle3.Left + intW4 * 5 + 11

        'preparations
        lblTitle5.Left = intL24
        lblTitle6.Left = intL24
        optCalculateA5.Left = intL24
        optCalculateB5.Left = intL24

        lblUnits5.Left = intL40
        lblUnitsA5.Left = intL40
        lblUnitsB5.Left = intL40
        ' intL40 - 11 is the start of the sixth slot, so each button ends there. TextA51 and
        ' TextB51 start at intL32 and are narrowed by the button width, so each box and its button
        ' fill the fifth slot exactly.
        CommandA52.Left = intL40 - 11 - CommandA52.Width
        CommandB52.Left = intL40 - 11 - CommandB52.Width

        lblUnits61.Left = intL40
        lblUnits62.Left = intL40
        lblUnits63.Left = intL40
        Text51.Left = intL32
        TextA51.Left = intL32
        TextB51.Left = intL32
        Text51.Width = intW4
        TextA51.Width = intW4 - CommandA52.Width
        TextB51.Width = intW4 - CommandB52.Width
        Label50.Left = intL24
        LabelA50.Left = intL24
        LabelB50.Left = intL24
        Label50.Width = intW4
        LabelA50.Width = intW4
        LabelB50.Width = intW4

        'resize
        Dim intC2 As Integer
        ' The loop bound comes from Label6, and Text6 is addressed with the same indices.
        For intC2 = 0 To Label6.GetUpperBound(0)
            Label6(intC2).Left = intL24
            Label6(intC2).Width = intW4
            Text6(intC2).Left = intL32
            Text6(intC2).Width = intW4
        Next intC2

        ' Each B unit label is placed just right of its partner label, which starts at intL16.
        lblUnits32B.Left = intL16 + lblUnits32.Width + 0
        lblUnits33B.Left = intL16 + lblUnits33.Width + 0
        lblUnits34B.Left = intL16 + lblUnits34.Width + 0
        lblUnits30.Left = intL16
        lblUnits31.Left = intL16
        lblUnits32.Left = intL16
        lblUnits33.Left = intL16
        lblUnits34.Left = intL16
        ' Text3 boxes move to the second slot. Label3 entries are only resized, so their Left
        ' stays where the designer put it.
        For intC2 = 0 To Label3.GetUpperBound(0)
            Text3(intC2).Left = intL8
            Text3(intC2).Width = intW4
            Label3(intC2).Width = intW4
        Next intC2

        lblUnits40.Left = intL16
        lblUnits41.Left = intL16
        For intC2 = 0 To Label4.GetUpperBound(0)
            Text4(intC2).Left = intL8
            Text4(intC2).Width = intW4
            Label4(intC2).Width = intW4
        Next intC2

        ' Turns normal error handling back on before returning.
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Aligns the element section with Grid2's columns and places the sum line below Grid2.
    ''' Label1(6) and Label1(7) both start at Grid2.Left, and Label1(8) starts right after Label17.
    ''' </summary>
    Public Sub ResizeTexts2()

        On Error Resume Next

        Dim intC As Integer

        'Left colomn----------------------------------------------------------------------------------
        Label1(6).Left = Grid2.Left
        Label1(6).Width = Grid2.Columns(0).Width
        Label1(7).Left = Grid2.Left
        Label1(7).Width = Grid2.Columns(1).Width
        Label1(8).Left = Label17.Left + Label17.Width
        Label1(8).Width = Grid2.Columns(2).Width

        For intC = 6 To 8
            Text1(intC).Left = Label1(intC).Left
            Text1(intC).Width = Label1(intC).Width
        Next intC

        ' Text1(7) is narrowed by Command17's width so the box and the button together span
        ' Label17.
        Text1(7).Width = Label17.Width - Command17.Width

        lblSuma.Left = Label1(7).Left
        lblSuma.Width = Label1(7).Width
        lblSumaVal.Left = Label1(8).Left
        lblSumaVal.Width = Label1(8).Width

        ' The button is placed right of Text17, 2 pixels lower.
        Command17.Top = Text17.Top + 2
        Command17.Left = Text17.Left + Text17.Width

        Title(1).Left = Grid2.Left

        ' With no rows, the labels are hidden and the height work below is skipped, since it reads
        ' Rows(0).
        ShowLabels2(Grid2.Rows.Count > 0)

        On Error GoTo 0
        If Grid2.Rows.Count = 0 Then Exit Sub
        On Error Resume Next

        ' Sizes Grid2 for at least one row, then caps it at Grid's height less two row heights.
        ' With Grid.Height 400 and a row height of 22, Grid2 can be at most 356 pixels tall.
        Grid2.Height = GetGridHeight(Grid2, GetMaxInt(1, Grid2.Rows.Count))
        If Grid2.Height > Grid.Height - 2 * Grid2.Rows(0).Height Then Grid2.Height = Grid.Height - 2 * Grid2.Rows(0).Height
        ' The sum line sits one row height below Grid2, with lblSumaUnit directly above
        ' lblSumaVal.
        lblSuma.Top = Grid2.Top + Grid2.Height + Grid2.Rows(0).Height
        lblSumaVal.Top = lblSuma.Top
        lblSumaUnit.Top = lblSumaVal.Top - lblSumaUnit.Height
        lblSumaUnit.Left = lblSumaVal.Left
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Sets tooltips per Label1 index. Indices 0, 3 and 6 get none, and any index above 8 is also
    ''' skipped. For index 4 the tooltip goes on Combo14, which covers Text1(4).
    ''' </summary>
    Public Sub SetTooltips()

        Dim intC As Integer

        For intC = 0 To Label1.GetUpperBound(0)
            Select Case intC
                Case 0, 3, 6
                    'do nothing
                Case 1, 7 : SetTooltipText(Text1(intC), Msg(1469, -1), True)
                Case 2 : SetTooltipText(Text1(intC), Msg(1468, -1), True)
                Case 4 : SetTooltipText(Combo14, Msg(1469, -1), True)
                Case 5
                    SetTooltipText(Label1(intC), "Molecular weight", True)
                    SetTooltipText(Text1(intC), Msg(1468, -1), True)
                Case 8 : SetTooltipText(Text1(intC), Msg(1469, -1), True)
            End Select
        Next intC

        SetTooltipText(Text4(2), "Compressibility factor", True)
        SetTooltipText(Text4(3), "Acentric factor", True)
        SetTooltipText(Text51, Msg(1990, -1), True)
        SetTooltipText(CommandA52, Msg(1856, -1), True)
        SetTooltipText(CommandB52, Msg(1856, -1), True)
        SetTooltipText(optCalculateA5, Msg(1856, -1), True)
        SetTooltipText(optCalculateB5, Msg(1856, -1), True)

        SetTooltipText(Text60, "Specific gravity", True)
        SetTooltipText(Text61, "Mean average boiling point", True)
        SetTooltipText(Text62, "Kin.viscosity at 100 F", True)
        SetTooltipText(Text63, "Kin.viscosity at 210 F", True)

    End Sub

    ''' <summary>
    ''' Enables New, Save and Delete according to L_Part. In part 2 it only beeps and leaves the
    ''' buttons as they were.
    ''' </summary>
    Public Sub SetButtons()

        Select Case L_Part
            ' For parts 0 and 1, New and Save need a non-blank name box, and Delete needs at least
            ' one row in the matching grid.
            Case 0
                cmdNew.Enabled = (Trim(Text1(1).Text) <> "")
                cmdSave.Enabled = (Trim(Text1(1).Text) <> "")
                cmdDelete.Enabled = (Grid.Rows.Count > 0)
            Case 1
                cmdNew.Enabled = (Trim(Text1(7).Text) <> "")
                cmdSave.Enabled = (Trim(Text1(7).Text) <> "")
                cmdDelete.Enabled = (Grid2.Rows.Count > 0)
            Case 2 'dependent
                ErrBeep()
            ' For parts 3 to 6, New is never enabled, and Delete depends on whether row 0 of that
            ' part's array holds any data.
            Case 3
                cmdNew.Enabled = False
                cmdSave.Enabled = (Trim(Text3(0).Text) <> "")
                cmdDelete.Enabled = (Trim(L_Array3(0, 0)) <> "")
            Case 4
                cmdNew.Enabled = False
                cmdSave.Enabled = (Trim(Text4(0).Text) <> "")
                cmdDelete.Enabled = (Trim(L_Array4(0, 0)) <> "")
            Case 5
                cmdNew.Enabled = False
                ' Save stays off while either of the two calculated boxes has focus.
                cmdSave.Enabled = (Trim(Text51.Text) <> "") AndAlso (Not TextA51.Focused) AndAlso (Not TextB51.Focused)
                cmdDelete.Enabled = (Trim(L_Array5(0, 0)) <> "")
            Case 6
                cmdNew.Enabled = False
                ' Save is enabled if any one of the four boxes is not blank.
                cmdSave.Enabled = (Trim(Text6(0).Text) <> "") Or (Trim(Text6(1).Text) <> "") Or (Trim(Text6(2).Text) <> "") Or (Trim(Text6(3).Text) <> "")
                cmdDelete.Enabled = (Trim(L_Array6(0, 0)) <> "") Or (Trim(L_Array6(0, 1)) <> "") Or (Trim(L_Array6(0, 2)) <> "") Or (Trim(L_Array6(0, 3)) <> "")
        End Select

    End Sub

    ''' <summary>
    ''' CreateColumns clears the rows, so FillRows must come after it. The first selection goes to
    ''' cell 1, because column 0 is hidden.
    ''' </summary>
    Public Sub FillGrid()

        ReadGArray()
        CreateColumns()
        FillRows()
        If Grid.Rows.Count <> 0 Then Grid.Rows(0).Cells(1).Selected = True

    End Sub

    ''' <summary>
    ''' Loads the element rows of the compound strCounter and keeps L_RowIdx2 in range. With 3 rows
    ''' and L_RowIdx2 at 5 it becomes 2, and with no rows it becomes -1.
    ''' </summary>
    Public Sub FillGrid2(ByVal strCounter As String, ByVal strMixName As String)

        ReadGArray2(strCounter)
        CreateColumns2()
        FillRows2()

        If Grid2.Rows.Count = 0 Then
            L_RowIdx2 = -1
        Else
            If L_RowIdx2 < 0 Then L_RowIdx2 = 0
            If L_RowIdx2 > Grid2.Rows.Count - 1 Then L_RowIdx2 = Grid2.Rows.Count - 1
            L_ColIdx2 = 1
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True

            Title(1).Text = Msg(1837, -1)
            ' FillSum is only called, and the title only prefixed, when a compound name is given.
            If strMixName <> "" Then
                Title(1).Text = strMixName & ": " & Msg(1837, -1)
                FillSum(strCounter)
            End If

        End If

        ' The property sections are loaded whether or not Grid2 has rows, so a compound without
        ' elements shows its own (empty) properties.
        ReadArray3(strCounter)
        ' The property fills receive L_RowIdx, the main grid row. They use it only to check that
        ' the compound's row has a key, and they read row 0 of their own arrays.
        FillTexts3(L_RowIdx)
        ReadArray4(strCounter)
        FillTexts4(L_RowIdx)
        ReadArray5(strCounter)
        FillTexts5(L_RowIdx)
        ReadArray6(strCounter)
        FillTexts6(L_RowIdx)

    End Sub

    ''' <summary>
    ''' The help bar message is repainted before the reload and again after it, so it shows while
    ''' the data loads.
    ''' </summary>
    Public Sub RefillGrid2()

        lblHelpBar.Text = Msg(770, -1)
        Refresh()

        ' Both sets of boxes are cleared before the row check, so with no selection the form is
        ' left blank.
        ClearTexts()
        ClearTexts2()
        If L_RowIdx < 0 Then Exit Sub

        ' The compound's key and name come from columns 0 and 1 of the selected main row.
        L_Counter = L_Array(L_RowIdx, 0)
        L_Name = L_Array(L_RowIdx, 1)

        FillGrid2(L_Counter, L_Name)
        UpdateGrid2()
        FillTexts(L_RowIdx)

        lblHelpBar.Text = Msg(11, -1)
        Refresh()

    End Sub

    ''' <summary>
    ''' The column index is floored at 1 because column 0 is hidden, and a row with an empty name is
    ''' not selected. ResizeCols runs before ResizeTexts because ResizeTexts reads the column widths
    ''' that ResizeCols sets.
    ''' </summary>
    Public Sub UpdateGrid()

        If L_RowIdx >= 0 Then
            L_Counter = L_Array(L_RowIdx, 0)
            L_Name = L_Array(L_RowIdx, 1)
            If L_ColIdx < 1 Then L_ColIdx = 1
            If L_Name <> "" Then Grid.Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
        End If
        FillTexts(L_RowIdx)
        ResizeCols()
        ResizeTexts()

    End Sub

    ''' <summary>
    ''' Same steps as UpdateGrid, but the selection is not skipped for an empty name.
    ''' </summary>
    Public Sub UpdateGrid2()

        If L_RowIdx2 >= 0 Then
            L_Counter2 = L_Array2(L_RowIdx2, 0)
            L_Name2 = L_Array2(L_RowIdx2, 1)
            If L_ColIdx2 < 1 Then L_ColIdx2 = 1
            Grid2.Rows(L_RowIdx2).Cells(L_ColIdx2).Selected = True
        End If
        FillTexts2(L_RowIdx2)
        ResizeCols2()
        ResizeTexts2()

    End Sub

    ''' <summary>
    ''' L_Array2 is reset to one empty three-column row, so later reads of L_Array2(0, n) stay in
    ''' bounds. FillTexts2(0) then reads that empty row.
    ''' </summary>
    Public Sub ClearGrid2()

        Grid2.Rows.Clear()
        ReDim L_Array2(0, 2)
        L_RowIdx2 = -1
        FillTexts2(0)
        ClearLabels2()
        ShowLabels2(False)

    End Sub

    ''' <summary>
    ''' The main array is widened to at least six columns, so FillRows and FillTexts can read
    ''' indices 0 to 5 even when the query returns fewer. ReDim Preserve can only change the last
    ''' dimension, which is the one widened here.
    ''' </summary>
    Private Sub ReadGArray()

        Dim strSQL As String

        strSQL = GetChemCompsSQL(0, "", "", "", True, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array)

        If L_Array.GetUpperBound(1) < 5 Then ReDim Preserve L_Array(L_Array.GetUpperBound(0), 5)

    End Sub

    ''' <summary>
    ''' The element array is widened to at least three columns for FillRows2 and FillTexts2.
    ''' </summary>
    Private Sub ReadGArray2(ByVal strCCounter As String)

        Dim strSQL As String

        strSQL = GetChemCompsSQL(1, strCCounter, "", "", True, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array2)

        If L_Array2.GetUpperBound(1) < 2 Then ReDim Preserve L_Array2(L_Array2.GetUpperBound(0), 2)

    End Sub 'readarray

    ''' <summary>
    ''' The ReadArray methods pass a different first argument to GetChemCompsSQL and widen the
    ''' result to the columns their FillTexts method reads: 5 for part 3, 4 for parts 4 and 6, and 1
    ''' for part 5.
    ''' </summary>
    Private Sub ReadArray3(ByVal strCCounter As String)

        Dim strSQL As String

        strSQL = GetChemCompsSQL(3, strCCounter, "", "", True, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array3)
        If L_Array3.GetUpperBound(1) < 4 Then ReDim Preserve L_Array3(L_Array3.GetUpperBound(0), 4)

    End Sub 'readarray

    Private Sub ReadArray4(ByVal strCCounter As String)

        Dim strSQL As String

        strSQL = GetChemCompsSQL(4, strCCounter, "", "", True, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array4)
        If L_Array4.GetUpperBound(1) < 3 Then ReDim Preserve L_Array4(L_Array4.GetUpperBound(0), 3)

    End Sub 'readarray

    Private Sub ReadArray5(ByVal strCCounter As String)

        Dim strSQL As String

        strSQL = GetChemCompsSQL(5, strCCounter, "", "", True, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array5)
        If L_Array5.GetUpperBound(1) < 0 Then ReDim Preserve L_Array5(L_Array5.GetUpperBound(0), 0)

    End Sub 'readarray

    Private Sub ReadArray6(ByVal strCCounter As String)

        Dim strSQL As String

        strSQL = GetChemCompsSQL(6, strCCounter, "", "", True, "")
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, L_Array6)
        If L_Array6.GetUpperBound(1) < 3 Then ReDim Preserve L_Array6(L_Array6.GetUpperBound(0), 3)

    End Sub 'readarray

    ''' <summary>
    ''' Header texts are set on Label1 first and then reused as column headers, so the labels above
    ''' the grid match the columns. Labels 3 and 4 share one message. Clearing the columns also
    ''' drops the rows. All columns are read-only, so values are edited through the text boxes.
    ''' </summary>
    Public Sub CreateColumns()

        Label1(0).Text = "Counter"
        Label1(1).Text = Msg(1991, -1)
        Label1(2).Text = "CAS"
        Label1(3).Text = Msg(1866, -1)
        Label1(4).Text = Msg(1866, -1)
        Label1(5).Text = "MW"

        With Grid
            .Rows.Clear()
            .Columns.Clear()
            .Columns.Add(GetTextColumn("COUNT", Label1(0).Text, ""))
            .Columns.Add(GetTextColumn("NAME", Label1(1).Text, "Must be unique"))
            .Columns.Add(GetTextColumn("CAS", Label1(2).Text, "CAS number"))
            .Columns.Add(GetTextColumn("TYPE", Label1(3).Text, ""))
            .Columns.Add(GetTextColumn("TP_DESC", Label1(4).Text, ""))
            .Columns.Add(GetTextColumn("MW", Label1(5).Text, ""))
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

    ''' <summary>
    ''' Needs L_RowIdx to be a valid main row. Column 3 of that row, "0" or anything else, picks the
    ''' heading and unit text and whether the FRACT column gets a tooltip.
    ''' </summary>
    Public Sub CreateColumns2()

        Label1(6).Text = "Counter"
        Label1(7).Text = Msg(1859, -1)

        If L_Array(L_RowIdx, 3) = "0" Then
            lblSumaUnit.Text = Msg(2023, -1)
            Label1(8).Text = "n"
        Else
            lblSumaUnit.Text = Msg(1894, -1)
            Label1(8).Text = Msg(1894, -1)
        End If

        With Grid2
            .Columns.Clear()
            .Rows.Clear()

            .Columns.Add(GetTextColumn("IDX2", Label1(6).Text, ""))
            .Columns.Add(GetTextColumn("NAME", Label1(7).Text, ""))
            If L_Array(L_RowIdx, 3) = "0" Then
                .Columns.Add(GetTextColumn("FRACT", Label1(8).Text, Msg(2253, -1)))
            Else
                .Columns.Add(GetTextColumn("FRACT", Label1(8).Text, ""))
            End If

            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(2).ReadOnly = True
            .MultiSelect = False
            .BackgroundColor = BackColor
        End With

    End Sub

    ''' <summary>
    ''' 17 pixels are held back, and the four visible columns take 0.48, 0.17, 0.17 and 0.18 of the
    ''' rest, which add up to 1. With Width 617, GW2 is 600, giving NAME 288, CAS 102, TP_DESC 102
    ''' and MW 108. COUNT and TYPE are hidden at their minimum width.
    ''' </summary>
    Public Sub ResizeCols()

        With Grid
            If .Columns.Count = 0 Then Exit Sub
            Dim GW2 As Integer
            GW2 = .Width - 17
            .RowHeadersVisible = False
            .Columns("COUNT").Width = .Columns("COUNT").MinimumWidth
            .Columns("NAME").Width = 0.48 * GW2
            .Columns("CAS").Width = 0.17 * GW2
            .Columns("TYPE").Width = .Columns("TYPE").MinimumWidth
            .Columns("TP_DESC").Width = 0.17 * GW2
            .Columns("MW").Width = 0.18 * GW2
            .Columns("COUNT").Visible = False
            .Columns("TYPE").Visible = False
        End With

    End Sub

    ''' <summary>
    ''' With Width 417, GW2 is 400, giving NAME 280 and FRACT 0.299 × 400 = 119.6, rounded to 120.
    ''' </summary>
    Public Sub ResizeCols2()

        With Grid2
            If .Columns.Count = 0 Then Exit Sub
            Dim GW2 As Integer
            GW2 = .Width - 17
            .RowHeadersVisible = False
            .Columns("IDX2").Width = .Columns("IDX2").MinimumWidth
            .Columns("NAME").Width = 0.7 * GW2
            .Columns("FRACT").Width = 0.299 * GW2
            .Columns("IDX2").Visible = False
        End With

    End Sub

    ''' <summary>
    ''' If IsArrayOK fails, the method returns without clearing, so the old rows stay. A blank key
    ''' in row 0 means the array holds only its empty placeholder row. If() turns Nothing into ""
    ''' before Trim.
    ''' </summary>
    Public Sub FillRows()

        Dim intC As Integer
        Dim intR As Integer

        If Not IsArrayOK(L_Array) Then Exit Sub

        Grid.Rows.Clear()

        If If(L_Array(0, 0), "").Trim = "" Then Exit Sub

        For intC = 0 To L_Array.GetUpperBound(0)
            intR = Grid.Rows.Add()
            With Grid.Rows(intR)
                .Cells(0).Value = L_Array(intC, 0)
                .Cells(1).Value = L_Array(intC, 1)
                .Cells(2).Value = L_Array(intC, 2)
                .Cells(3).Value = L_Array(intC, 3)
                .Cells(4).Value = L_Array(intC, 4)
                .Cells(5).Value = L_Array(intC, 5)
            End With
        Next intC

        Grid.ScrollBars = ScrollBars.Vertical

    End Sub 'FillRows

    ''' <summary>
    ''' Same rules as FillRows, applied to Grid2 and its three columns.
    ''' </summary>
    Public Sub FillRows2()

        Dim intC As Integer
        Dim intR As Integer

        If Not IsArrayOK(L_Array2) Then Exit Sub

        Grid2.Rows.Clear()

        If If(L_Array2(0, 0), "").Trim = "" Then Exit Sub

        For intC = 0 To L_Array2.GetUpperBound(0)
            intR = Grid2.Rows.Add()
            With Grid2.Rows(intR)
                .Cells(0).Value = L_Array2(intC, 0)
                .Cells(1).Value = L_Array2(intC, 1)
                .Cells(2).Value = L_Array2(intC, 2)
            End With
        Next intC

        Grid2.ScrollBars = ScrollBars.Vertical

    End Sub 'FillRows

    ''' <summary>
    ''' The boxes are cleared first, so a negative index or a row with an empty key leaves them
    ''' blank.
    ''' </summary>
    Public Sub FillTexts(ByVal RowIdx As Integer)

        ClearTexts()
        If RowIdx < 0 Then Exit Sub

        If RowIdx >= 0 Then
            If L_Array(RowIdx, 0) = "" Then Exit Sub
            Text1(0).Text = L_Array(RowIdx, 0)
            Text1(1).Text = L_Array(RowIdx, 1)
            Text1(2).Text = L_Array(RowIdx, 2)
            Text1(3).Text = L_Array(RowIdx, 3)
            Text1(4).Text = L_Array(RowIdx, 4)
            Text1(5).Text = PutDot(L_Array(RowIdx, 5))

            ' If the description matches an entry in Combo14, Text1(3) is overwritten with that
            ' entry's Value. Otherwise it keeps the array value.
            Combo14.Text = Text1(4).Text
            Text13.Text = ""
            If Combo14.SelectedIndex >= 0 Then
                Text1(3).Text = (CType(Combo14.SelectedItem, clsItemMembers)).Value
            End If

            ' The copy boxes take their values from Text1, except Text22, which reads the array
            ' directly.
            Text21.Text = Text1(1).Text
            Text22.Text = L_Array(RowIdx, 2)
            Text24.Text = Text1(4).Text
            Text25.Text = Text1(5).Text
        End If

    End Sub

    ''' <summary>
    ''' There is no empty-key check here. UpdateScrollbar runs after each fill.
    ''' </summary>
    Public Sub FillTexts2(ByVal RowIdx2 As Integer)

        ClearTexts2()
        If RowIdx2 < 0 Then Exit Sub

        Text1(6).Text = L_Array2(RowIdx2, 0)
        Text1(7).Text = L_Array2(RowIdx2, 1)
        Text1(8).Text = PutDot(L_Array2(RowIdx2, 2))
        UpdateScrollbar()

    End Sub

    ''' <summary>
    ''' Always reads row 0 of L_Array3, the result of the per-compound query in ReadArray3.
    ''' </summary>
    Public Sub FillTexts3(ByVal RowIdx As Integer)

        ClearTexts3()
        If RowIdx < 0 Then Exit Sub

        If RowIdx >= 0 Then
            If L_Array(RowIdx, 0) = "" Then Exit Sub
            Text3(0).Text = L_Array3(0, 0)
            Text3(1).Text = L_Array3(0, 1)
            Text3(2).Text = L_Array3(0, 2)
            Text3(3).Text = L_Array3(0, 3)
            Text3(4).Text = L_Array3(0, 4)
        End If

    End Sub

    Public Sub FillTexts4(ByVal RowIdx As Integer)

        ClearTexts4()
        If RowIdx < 0 Then Exit Sub

        If RowIdx >= 0 Then
            If L_Array(RowIdx, 0) = "" Then Exit Sub
            Text4(0).Text = L_Array4(0, 0)
            Text4(1).Text = L_Array4(0, 1)
            Text4(2).Text = L_Array4(0, 2)
            Text4(3).Text = L_Array4(0, 3)
        End If

    End Sub

    ''' <summary>
    ''' Fills the fifth section from row 0 of L_Array5 and then decides whether the A and B
    ''' calculation rows appear.
    ''' </summary>
    Public Sub FillTexts5(ByVal RowIdx As Integer)

        Dim strCCounter As String
        Dim strCompType As String, i As Integer
        Dim dblHVDH295 As Double, dblHVDH_H2O As Double, dblHVDH373 As Double

        Dim blnCalculateEnable As Boolean
        Dim strHVDH_H2O As String, strHVDH373 As String, strDifHV As String

        ClearTexts5()
        If RowIdx < 0 Then Exit Sub
        If L_Array(RowIdx, 0) = "" Then Exit Sub

        Text51.Text = L_Array5(0, 0)
        strCCounter = L_Array(L_RowIdx, 0)
        strCompType = L_Array(L_RowIdx, 3)

        blnCalculateEnable = False

        ' The rows are shown when IsTableCHeatCalc returns True with i equal to 0 or above 3, or
        ' returns False with i equal to 5.
        If IsTableCHeatCalc(strCCounter, dblHVDH295, dblHVDH_H2O, dblHVDH373, i) Then
            blnCalculateEnable = (i = 0 Or i > 3)
        Else
            blnCalculateEnable = (i = 5)
        End If

        optCalculateA5.Checked = False
        optCalculateA5.Enabled = True
        optCalculateA5.Visible = blnCalculateEnable
        LabelA50.Visible = blnCalculateEnable
        TextA51.Visible = blnCalculateEnable
        CommandA52.Visible = blnCalculateEnable
        lblUnitsA5.Visible = blnCalculateEnable
        optCalculateB5.Checked = False
        optCalculateB5.Enabled = True
        optCalculateB5.Visible = blnCalculateEnable
        LabelB50.Visible = blnCalculateEnable
        TextB51.Visible = blnCalculateEnable
        CommandB52.Visible = blnCalculateEnable
        lblUnitsB5.Visible = blnCalculateEnable

        ' Values are divided by 1000 before rounding to one decimal, so 40650 becomes 40.65 first.
        ' Str puts a leading space before a non-negative number.
        dblHVDH295 = dblHVDH295 / 1000
        dblHVDH_H2O = dblHVDH_H2O / 1000
        dblHVDH373 = dblHVDH373 / 1000
        strDifHV = Str(RoundAdv(dblHVDH295, 1))
        strHVDH_H2O = Str(RoundAdv(dblHVDH_H2O, 1))
        strHVDH373 = Str(RoundAdv(dblHVDH373, 1))

        If blnCalculateEnable Then
            ' Only when i is 0 and the stored value is not blank are the three computed strings
            ' shown, with Text51 replaced by the first one. L_DifHV then keeps the unrounded
            ' difference: for 44000 and 40000 it is 44.0 − 40.0 = 4.0. In every other case the
            ' boxes are emptied and L_DifHV is set to 0.
            If i = 0 Then ' By Critical State (H5)
                If Text51.Text <> "" Then
                    Text51.Text = strDifHV
                    TextA51.Text = strHVDH_H2O
                    TextB51.Text = strHVDH373
                    L_DifHV = dblHVDH373 - dblHVDH_H2O
                Else
                    TextA51.Text = ""
                    TextB51.Text = ""
                    L_DifHV = 0
                End If
            Else
                TextA51.Text = ""
                TextB51.Text = ""
                L_DifHV = 0
            End If

        Else
            TextA51.Text = ""
            TextB51.Text = ""
            L_DifHV = 0
        End If

        ' The A and B boxes are set to L_PasiveColor after every fill.
        TextA51.BackColor = L_PasiveColor
        TextB51.BackColor = L_PasiveColor
        Refresh()

    End Sub

    ''' <summary>
    ''' Like FillTexts3, this reads its four boxes from row 0 of its own array.
    ''' </summary>
    Public Sub FillTexts6(ByVal RowIdx As Integer)

        ClearTexts6()
        If RowIdx < 0 Then Exit Sub
        If L_Array(RowIdx, 0) = "" Then Exit Sub

        Text6(0).Text = L_Array6(0, 0)
        Text6(1).Text = L_Array6(0, 1)
        Text6(2).Text = L_Array6(0, 2)
        Text6(3).Text = L_Array6(0, 3)

    End Sub

End Class
End Namespace
