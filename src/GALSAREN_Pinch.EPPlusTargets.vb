' Builds report worksheets with EPPlus from string tables. TargetsToEPPlus adds one sheet per
' named entry, puts a caption block in rows 1 to 6 and a table from row 7, and reloads the data as
' numbers when every column format is numeric. GridToEPPlus and ChartsToEPPlus work on sheets that
' must already exist in ExcPack. GridToEPPlus builds an Address table through GridToExcel2,
' rebuilding it after each stream reorder, then hands it to FormatNetGridNumbers and DrawNetGrid.
' ChartsToEPPlus plots column pairs as scatter series, and GetChartRanges finds the filled rows of
' each pair.
Imports OfficeOpenXml
Imports OfficeOpenXml.Drawing.Chart
Imports OfficeOpenXml.Style
Imports System.Drawing
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic


Namespace Torlafen.Net
Partial Module GALSAREN_Pinch


#Region "Targets, grids, charts EPPlus"

    ''' <summary>
    ''' Cast to EPPlus eChartType in ChartsToEPPlus. Enum casts go by number, so this must equal the
    ''' scatter-with-lines member there.
    ''' </summary>
    Public Const xlXYScatterLines As Integer = 74

    ''' <summary>
    ''' vTitle, vSheet, vvCol, vvFrm and vaArr2D are parallel and indexed by sheet. It returns
    ''' early, adding nothing, when vSheet is Nothing, vaArr2D fails IsArrayOK, or IsReportKilled
    ''' returns False.
    ''' </summary>
    Public Sub TargetsToEPPlus(Frm As System.Windows.Forms.Form, _
                               ByVal vTitle() As String, _
                               ByVal vSheet() As String, _
                               ByVal vvCol()() As String, _
                               ByVal vvFrm()() As String, _
                               ByVal vaArr2D()(,) As String, _
                               ByRef ExcPack As OfficeOpenXml.ExcelPackage)
        Dim i, j, m, Cell, ctF, ctC As Integer
        Dim leftPos As Single
        Dim HeadRow, LastSheet, LastCol, LastRow As Integer
        Dim Range, s, strM, Cmt, sFrm As String
        Dim cr1, cr2 As Object
        Dim aCol, aFrm As String()
        Dim aArr, aBook As String(,)
        Dim wsT As ExcelWorksheet
        ' rSplit is the table header row: rows 1 to 6 hold captions, data starts at rSplit + 1,
        ' and the panes freeze there.
        Dim rSplit As Integer = 7

        ' Exit Sub inside the Try still runs Finally, so the cursor is restored on every early
        ' return too.
        CursorWait2Current()
        Try
            LastSheet = -1
            If vSheet Is Nothing Then Exit Sub
            If Not IsArrayOK(vaArr2D) Then Exit Sub

            '============================== RESUME REPORT
            MessBar(Frm, Msg(1519, -1), 4)
            If Not IsReportKilled(Frm, ".XLS") Then Exit Sub
            '============================== RESUME REPORT

            LastSheet = vSheet.GetUpperBound(0)
            ' ReDim Preserve on these ByVal parameters resizes local arrays only. vvCol and vvFrm
            ' are not resized, so they must cover every index up to LastSheet.
            ReDim Preserve vTitle(LastSheet)
            ReDim Preserve vaArr2D(LastSheet)
            ReDim aCol(LastSheet)
            ReDim aFrm(LastSheet)

            For i = 0 To LastSheet
                ' A name equal to AKZ0 skips the index, so no sheet is created and its arrays are
                ' ignored.
                If vSheet(i) = AKZ0 Then Continue For

                ' EPPlus throws on a duplicate sheet name. The Catch then ends the run, leaving
                ' the sheets already added in ExcPack.
                wsT = ExcPack.Workbook.Worksheets.Add(vSheet(i))
                aArr = vaArr2D(i)
                ' If there is no array, the new sheet is kept but stays blank.
                If Not IsArray(aArr) Then Continue For

                '---------------------------------------------------------------------------------
                LastCol = UBound(aArr, 1) + 1
                ' LastCol counts aArr's first dimension, which maps to sheet columns. It is kept
                ' at no less than 3.
                If LastCol <= 2 Then LastCol = 3
                ' Example: aArr(3, 9) gives LastCol 4 and LastRow 10, so HeadRow is 17 when passed
                ' to GetExcelWholeArr.
                LastRow = UBound(aArr, 2) + 1
                HeadRow = LastRow + rSplit
                aCol = vvCol(i)
                aFrm = vvFrm(i)
                aBook = GetExcelWholeArr(rSplit, HeadRow, LastCol, aCol, aFrm, aArr)
                ' From here on, HeadRow is aBook's row upper bound and sets how many rows are
                ' written from A1.
                HeadRow = UBound(aBook, 1)
                '---------------------------------------------------------------------------------
                ctF = GetMin(New Integer() {LastCol, UBound(aFrm)})
                For m = 1 To ctF
                    cr1 = wsT.Cells(rSplit + 1, m)
                    cr2 = wsT.Cells(rSplit + 1, m).Offset(aArr.GetUpperBound(0), 0)

                    '---------------------------------------------------------------------------------
                    Dim Cell1 As String = ConvertColNumberToLetter(m) + (rSplit + 1).ToString
                    ' Rows run from rSplit + 1 to rSplit + 2 + the row bound. With a row bound of
                    ' 9, that is rows 8 to 18 of column m.
                    Dim Cell2 As String = ConvertColNumberToLetter(m) + (rSplit + 1 + aArr.GetUpperBound(1) + 1).ToString
                    With wsT.Cells(String.Format("{0}:{1}", Cell1, Cell2))
                        .Style.Numberformat.Format = aFrm(m)
                    End With
                Next
                '==============================================================================
                Dim bNumb As Boolean = True
                ' bNumb stays True only if every format from index 1 up is non-empty and not the
                ' text format "@". One text column keeps the whole sheet as strings.
                For m = 1 To aFrm.GetUpperBound(0)
                    If String.IsNullOrEmpty(aFrm(m)) OrElse _
                        (aFrm(m) = "@") Then
                        bNumb = False
                        Exit For
                    End If
                Next
                ' Unlike the loop above, this one starts at header row rSplit and runs to aFrm's
                ' own upper bound. The header cell of each column therefore takes aFrm(m) too.
                For m = 1 To aFrm.GetUpperBound(0)
                    cr1 = wsT.Cells(rSplit, m)
                    cr2 = wsT.Cells(rSplit, m).Offset(aArr.GetUpperBound(1) + 1, 0)
                    ' String.Format turns each ExcelRange into its address text, which builds the
                    ' "A1:B2" style ranges used throughout.
                    With wsT.Cells(String.Format("{0}:{1}", cr1, cr2))
                        .Style.Numberformat.Format = aFrm(m)
                    End With
                Next
                cr1 = wsT.Cells(1, 1)
                cr2 = wsT.Cells(1, 1).Offset(HeadRow - 1, LastCol - 1)
                With wsT.Cells(String.Format("{0}:{1}", cr1, cr2))
                    ' A 2-D array assigned to a multi-cell range fills it row by row from A1.
                    .Value = aBook
                End With
                If bNumb Then
                    Dim U As Integer = aArr.GetUpperBound(0)
                    Dim V As Integer = aArr.GetUpperBound(1)
                    Dim Ctr As Integer = -1
                    Dim Idx(1, 0) As Integer
                    ' dlb swaps aArr's order: aArr(c, r) is column-major, dlb(r, c) is row-major,
                    ' as LoadFromArrays needs.
                    Dim dlb(V, U) As Double
                    Dim dVal As Double
                    For c As Integer = 0 To U
                        For r As Integer = 0 To V
                            ' A cell that does not parse stays 0 in dlb, and its column and row
                            ' are logged in Idx so the cell can be blanked after loading.
                            If IsAppDbl(aArr(c, r), dVal) Then
                                dlb(r, c) = dVal
                            Else
                                Ctr += 1
                                ' ReDim Preserve can only grow the last dimension, so Idx keeps
                                ' the coordinate pair in dimension 0 and the entry count in
                                ' dimension 1.
                                ReDim Preserve Idx(1, Ctr)
                                Idx(0, Ctr) = c
                                Idx(1, Ctr) = r
                            End If
                        Next
                    Next
                    cr1 = wsT.Cells(rSplit + 1, 1)
                    cr2 = wsT.Cells(rSplit + 1, 1).Offset(V, U)
                    Dim aa As List(Of Object()) = GetDataColection(dlb)
                    Range = String.Format("{0}:{1}", cr1, cr2)
                    With wsT.Cells(Range)
                        ' LoadFromArrays writes one list entry per row from A8 and overwrites the
                        ' strings placed there by aBook.
                        .LoadFromArrays(aa)
                    End With
                    If Ctr > -1 Then
                        For k As Integer = 0 To Ctr
                            ' Example: a bad aArr(2, 5) is offset 5 rows and 2 columns from A8, so
                            ' cell C13 gets AKZ0.
                            cr2 = wsT.Cells(rSplit + 1, 1).Offset(Idx(1, k), Idx(0, k))
                            Range = String.Format("{0}", cr2)
                            With wsT.Cells(Range)
                                .Value = AKZ0
                            End With
                        Next
                    End If
                End If
                '==============================================================================

                cr1 = wsT.Cells(rSplit, 1)
                cr2 = wsT.Cells(rSplit, 1).Offset(0, LastCol - 1)
                Range = String.Format("{0}:{1}", cr1, cr2)
                With wsT.Cells(Range)
                    .Style.Font.Bold = True
                End With

                cr1 = wsT.Cells(rSplit, 1)
                ' ctC is the data row count plus one. With 10 data rows, the fit and wrap range is
                ' rows 7 to 18.
                ctC = UBound(aArr, 2) + 2
                j = LastCol - 1
                cr2 = wsT.Cells(rSplit, 1).Offset(ctC, j)
                Range = String.Format("{0}:{1}", cr1, cr2)
                With wsT.Cells(Range)
                    .AutoFitColumns()
                    .Style.WrapText = True
                End With

                '============================ TARGETS TABLE HEADER
                cr2 = wsT.Cells(rSplit, 1).Offset(ctC, 1)
                Range = String.Format("{0}:{1}", cr1, cr2)
                ' BalTime2 is set to AKZ0 only while GetTaskCapt builds the caption, then put
                ' back, so other code sees it unchanged.
                strM = BDT.BalTime2
                BDT.BalTime2 = AKZ0
                s = GetTaskCapt(True, True)
                If WRK.JustName = AKZ0 Then s = AKZ0 'v etapě volby, když není žádný task vybraný
                BDT.BalTime2 = strM

                ' The loop tries columns 10 down to 4 and stops at the first whose GetCellHoriz
                ' value in row 1 is under 300. If none is, Cell ends at 4, so Cell always lies
                ' between 4 and 10.
                m = 10
                Do
                    Cell = m
                    leftPos = GetCellHoriz(wsT, 1, Cell)
                    If leftPos < 300 Then Exit Do
                    m -= 1
                    If m < 4 Then Exit Do
                Loop

                ' Caption layout: application caption in A1:F1, timestamp in A2:C2, task caption
                ' in A4:F4, sheet title in A5:F5. Rows 3 and 6 stay empty above the header row.
                With wsT.Cells("A1:F1")
                    .Merge = True
                End With
                With wsT.Cells("A1")
                    .Value = GetAppCapt(True)
                    .Style.Font.Size = 12
                    .Style.Font.Bold = True
                End With
                strM = Msg(1333, -1) & ":  " & GetAppDate(Now.Date) & " " & GetAppTime(Now)
                With wsT.Cells("A2:C2")
                    .Merge = True
                End With
                With wsT.Cells("A2")
                    .Value = strM
                End With
                With wsT.Cells("A4:F4")
                    .Merge = True
                End With
                With wsT.Cells("A4")
                    .Value = s
                    .Style.Font.Size = 11
                    .Style.Font.Bold = True
                End With

                With wsT.Cells("A5:F5")
                    .Merge = True
                End With
                With wsT.Cells("A5")
                    .Value = vTitle(i)
                    .Style.Font.Size = 11
                    .Style.Font.Bold = True
                    .Style.Font.UnderLine = False
                End With

                Cmt = AKZ0
                If USR.ID <> AKZ0 Then Cmt = Msg(1334, -1) & ": " & USR.ID
                sFrm = AKZ0

                ' Offset(1, Cell) from A1 is row 2, column Cell + 1. With Cell 5, the user note is
                ' merged across F2:H2.
                cr1 = wsT.Cells(1, 1).Offset(1, Cell)
                cr2 = wsT.Cells(1, 1).Offset(1, Cell + 2)
                With wsT.Cells(String.Format("{0}:{1}", cr1, cr2))
                    .Merge = True
                End With
                With wsT.Cells(1, 1).Offset(1, Cell)
                    .Value = Cmt
                End With
                With wsT.Cells(1, 1).Offset(2, Cell)
                    .Value = sFrm
                End With
                With wsT.Cells(1, 1).Offset(1, Cell)
                    .Style.Font.Bold = False
                End With
                With wsT.Cells(1, 1).Offset(1, 0)
                    .Style.Font.Bold = False
                End With
                With wsT.Cells(1, 1).Offset(2, Cell)
                    .Style.Font.Bold = False
                End With
                '===============================================================

                wsT.View.FreezePanes(rSplit + 1, 1)

                With wsT.Cells("A1")
                    .Value = .Value ' nutný fičurák v EPPlusu, aby vnitřní obsah formátoval - ve finále je to nesmysl !!!
                End With
                '===============================================================
                '-----------------------------------------------------------------------------------------------------------
            Next i

            ' The Catch only reports the error and does not rethrow. Callers get no exception, and
            ' ExcPack keeps any sheets made before the failure.
            MessBar(Frm, AKZ0, 4)
            CursorDefault2Current()

        Catch ex As Exception
            MessBar(Frm, AKZ0, 4)
            ShowErrorNET("TargetsToEPPlus", ex, "")
        Finally
            CursorDefault2Current()
        End Try
    End Sub
    ''' <summary>
    ''' Needs strSheet to exist already in ExcPack. ForGrid2D and NetGrid are reordered and
    ''' formatted in place through the helpers.
    ''' </summary>
    Public Sub GridToEPPlus(ByRef ExcPack As OfficeOpenXml.ExcelPackage, _
                                  strTitle As String, _
                                  strSheet As String, _
                                  ByVal tpHot As Double, _
                                  ByVal tpCold As Double, _
                                  ByVal ForGrid2D(,) As String, _
                                  ByVal NetGrid(,) As String)
        Dim ReorderRq As Boolean
        Dim iiHS, iiCS, FirstRowHS As Integer
        Dim HeadRow, ColCnt, LastRowCS As Integer
        Dim Address(,) As String = {}
        CursorWait2Current()
        Dim wsB As ExcelWorksheet = ExcPack.Workbook.Worksheets(strSheet)
        ' HeadRow is passed to FormatNetGridNumbers as its header row, and the same 7 appears in
        ' the pinch row sum below, so change both together.
        HeadRow = 7
        ' Each reorder changes the grid, so GridToExcel2 is run again to refresh iiHS, iiCS,
        ' FirstRowHS, LastRowCS and Address before they are used.
        GridToExcel2(HeadRow, tpHot, tpCold, iiHS, iiCS, ForGrid2D, NetGrid, _
                     FirstRowHS, LastRowCS, Address)
        ' Hot streams are reordered first, then cold ones. Each reorder triggers its own rebuild,
        ' so the cold pass works on the refreshed layout.
        ReorderExchHS(ForGrid2D, NetGrid, ReorderRq)
        If ReorderRq Then
            GridToExcel2(HeadRow, tpHot, tpCold, iiHS, iiCS, ForGrid2D, NetGrid, _
                         FirstRowHS, LastRowCS, Address)
        End If
        ReorderExchCS(ForGrid2D, NetGrid, ReorderRq)
        If ReorderRq Then
            GridToExcel2(HeadRow, tpHot, tpCold, iiHS, iiCS, ForGrid2D, NetGrid, _
                         FirstRowHS, LastRowCS, Address)
        End If
        ' SumNetGridDuty uses the counts and Address from the last rebuild.
        SumNetGridDuty(iiHS, iiCS, Address, NetGrid)
        ExchNodesNames(ForGrid2D, NetGrid)
        FormatNetGridNumbers(wsB, HeadRow, NetGrid)
        ColCnt = UBound(NetGrid, 2) + 1
        '=========================================================================== PINCH
        Dim i As Integer
        Dim ih As Integer = -1
        Dim ip As Integer = -1
        ' ih ends as the last row whose column 0 is "HS".
        For i = 0 To NetGrid.GetUpperBound(0)
            If NetGrid(i, 0) = "HS" Then ih = i
        Next
        ' Walking down to 9, ip keeps the last match: the smallest row index of 9 or more marked
        ' "CS". If there is none, ip stays -1.
        For i = NetGrid.GetUpperBound(0) To 9 Step -1
            If NetGrid(i, 0) = "CS" Then ip = i
        Next
        ' Example: ih = 12 and ip = 13 give 12.5. CInt rounds halves to even, giving 12, so
        ' RowPinch1 is 7 + 12 + 1 = 20.
        Dim RowPinch1 As Integer = 7 + CInt((ip + ih) / 2) + 1
        '=========================================================================== PINCH
        DrawNetGrid(wsB, FirstRowHS, LastRowCS, ColCnt - 1, RowPinch1, Address)
        FinishNetGrid(wsB, HeadRow, tpHot, tpCold, NetGrid)
        SheetPageSetup(wsB)
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' vntData only supplies bounds: its rows set LastRow, and its columns set the chart's column
    ''' pairs and the width of the formatted range.
    ''' </summary>
    Public Sub ChartsToEPPlus(ByRef ExcPack As OfficeOpenXml.ExcelPackage, _
                              strTitle As String, _
                              strSheet As String, _
                              ByVal vntData(,) As String)
        Dim InfoLine As Integer = 7
        ' The last data row: rows 8 to LastRow hold UBound + 1 rows.
        Dim LastRow As Integer = InfoLine + vntData.GetUpperBound(0) + 1
        Dim RefLine As Integer = 1

        Dim wsB As ExcelWorksheet = ExcPack.Workbook.Worksheets(strSheet)

        Dim colCount As Integer = vntData.GetUpperBound(1) + 1
        Dim ColLetterNumber As String = ConvertColNumberToLetter(colCount)
        wsB.View.ShowGridLines = False
        With wsB.Cells(String.Format("{0}:{1}", "A" & InfoLine.ToString, ColLetterNumber & InfoLine.ToString))
            .AutoFilter = False
        End With
        ' A GUID name keeps each chart's drawing name unique when several charts land on one
        ' sheet.
        Dim chart As OfficeOpenXml.Drawing.Chart.ExcelChart = wsB.Drawings.AddChart(Guid.NewGuid.ToString, CType(xlXYScatterLines, eChartType))
        InfoLine += 1
        ' Columns are taken in X/Y pairs (1,2), (3,4), (5,6) while i is below colCount. Example: 4
        ' columns give two series, and i = 5 exits.
        For i = 1 To 5 Step 2
            If Not (i < colCount) Then Exit For
            Dim rngFull As ExcelRange = wsB.Cells(String.Format("{0}:{1}", "A" & InfoLine.ToString, ColLetterNumber & (LastRow).ToString))
            rngFull.Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Right
            rngFull.Style.Numberformat.Format = "#,##0.000"
            ' Converting text to numbers before GetChartRanges reads the cells lets the series
            ' point at numeric cells.
            Call TextToDouble(rngFull)
            Dim R1, R2 As ExcelRange
            ' Scanning starts at InfoLine, which is now 8, the first row under the header.
            Call GetChartRanges(wsB, InfoLine, i, R1, R2)
            Dim S = chart.Series.Add(R1, R2)
            With S
                .Border.Width = 2
                Select Case i
                    Case 1, 5
                        .Border.Fill.Color = Color.Red
                    Case 3, 7
                        .Border.Fill.Color = Color.Blue
                End Select
            End With
        Next
        chart.YAxis.MajorGridlines.Fill.Color = Color.LightGray
        chart.XAxis.MajorGridlines.Fill.Color = Color.LightGray
        chart.YAxis.Format = "0.000"
        chart.XAxis.Format = "0.000"
        chart.Title.Text = strTitle
        chart.Title.Font.Size = 12
        chart.XAxis.Title.Text = "Enthalpy " + GetTaskUnit("Q", True)
        chart.YAxis.Title.Text = "Temperature " + GetTaskUnit("T", True)
        chart.XAxis.Title.Font.Size = 10
        chart.YAxis.Title.Font.Size = 10
        ' EPPlus positions are zero-based, so column index colCount places the chart just past the
        ' last data column.
        chart.SetPosition(InfoLine, 0, colCount, 3)
        chart.SetSize(600, 600)
        chart.Legend.Remove()
        chart.ShowHiddenData = False
    End Sub

    ''' <summary>
    ''' Returns in Range1 and Range2 the matching X and Y column ranges, from the first to the last
    ''' row where both cells hold values.
    ''' </summary>
    Public Sub GetChartRanges(ws As ExcelWorksheet, _
               R1 As Integer, C1 As Integer, _
               ByRef Range1 As ExcelRange, _
               ByRef Range2 As ExcelRange)
        Dim FirstRow, LatstRow, row As Integer
        Dim value0, value1 As Object
        row = R1
        FirstRow = -1
        LatstRow = -1
        ' Rows where either cell is empty are passed over. The scan ends at a row where both are
        ' empty after at least one full pair, or at the sheet's last row. The range spans first
        ' to last full pair, so half-filled rows in between stay inside it.
        Do
            value0 = ws.Cells(row, C1 + 0).Value
            value1 = ws.Cells(row, C1 + 1).Value
            ' A cell counts as empty when it is Nothing, a boxed NaN double, or text equal to
            ' AKZ0.
            Dim isEmpty0 As Boolean = value0 Is Nothing OrElse _
                                      value0.Equals(Double.NaN) OrElse _
                                      value0.ToString = AKZ0
            Dim isEmpty1 As Boolean = value1 Is Nothing OrElse _
                                      value1.Equals(Double.NaN) OrElse _
                                      value1.ToString = AKZ0
            If isEmpty0 Then
            ElseIf isEmpty1 Then
            Else
                If FirstRow < 0 Then FirstRow = row
                LatstRow = row
            End If
            ' Example: full pairs in rows 8 to 20 and both cells empty in row 21 end the scan with
            ' the ranges spanning rows 8 to 20.
            If (isEmpty0 AndAlso isEmpty1 AndAlso FirstRow > 0) OrElse row >= ws.Dimension.End.Row Then
                Exit Do
            Else
                row += 1
            End If
        Loop
        Dim col0 As String = ConvertColNumberToLetter(C1 + 0)
        Dim col1 As String = ConvertColNumberToLetter(C1 + 1)
        Range1 = ws.Cells(String.Format("{0}:{1}", col0 & FirstRow, col0 & LatstRow))
        Range2 = ws.Cells(String.Format("{0}:{1}", col1 & FirstRow, col1 & LatstRow))
    End Sub

    ''' <summary>
    ''' Writes NetGrid one row under HeadRow, sets number formats and alignment, adds the
    ''' pinch-column cell comments, and autofits columns C up to the reference column.
    ''' </summary>
    Public Sub FormatNetGridNumbers(ws As ExcelWorksheet, _
                                    ByVal HeadRow As Integer, _
                                    ByVal NetGrid(,) As String)
        Dim SrcRng As Excel.Range = Nothing
        Dim r, i, j, PinchCol, UC1, LastCol, RefCol As Integer
        Dim ClmL As String
        Dim Num As Double
        Dim S98, c0, a0, z0 As String
        Dim Rng As ExcelRange
        Dim NetGridDbl(,) As String = {}
        ' Edits go to the copy, so the caller's NetGrid stays as passed.
        CopyMatr(NetGrid, NetGridDbl)

        PinchCol = GetColIdx(5, G_PINCH, NetGrid, 0)
        UC1 = UBound(NetGrid, 1)  ' Poslední řádek generovaný pro export do Excelu
        LastCol = UBound(NetGrid, 2)
        RefCol = LastCol + 1
        a0 = ConvertColNumberToLetter(RefCol)
        c0 = ConvertColNumberToLetter(LastCol)
        '=============================================================== current -------------------------------
        For r = 5 To UC1 - 4
            For c = 5 To LastCol - 1
                NetGridDbl(r, c) = ""
            Next
        Next


        For r = 2 To UC1 - 1
            For c = 2 To LastCol
                ' Numeric text is rewritten by CStr in the current culture so that TextToDouble
                ' can convert it below.
                If IsAppDbl(NetGridDbl(r, c), Num) Then
                    NetGridDbl(r, c) = CStr(Num)
                End If
            Next
        Next
        '=============================================================== current -------------------------------
        S98 = "A" & (HeadRow + 1 + 0).ToString + ":" + a0 & (HeadRow + 1 + UC1).ToString
        ' Example: HeadRow 7, UC1 20 and LastCol 12 fill A8:M28. Column M is RefCol, the last of
        ' the LastCol + 1 array columns.
        ws.Cells(S98).Value = NetGridDbl
        ' Columns C and D get one decimal, and E through the reference column get whole numbers.
        ' Both skip the first and last grid rows.
        S98 = "C" + (HeadRow + 1 + 1).ToString + ":" + "D" + (HeadRow + 1 + UC1 - 1).ToString
        Rng = ws.Cells(S98)
        With Rng
            .Style.HorizontalAlignment = ExcelHorizontalAlignment.Right
            .Style.Numberformat.Format = "#,##0.0"
        End With
        TextToDouble(Rng)
        S98 = "E" + (HeadRow + 1 + 1).ToString + ":" + a0 & (HeadRow + 1 + UC1 - 1).ToString
        Rng = ws.Cells(S98)
        With Rng
            .Style.Numberformat.Format = "#,##0"
        End With
        TextToDouble(Rng)

        S98 = "E" + (HeadRow + 1 + 0).ToString + ":" + c0 & (HeadRow + 1 + UC1 - 0).ToString
        With ws.Cells(S98)
            .Style.HorizontalAlignment = ExcelHorizontalAlignment.Center

        End With

        S98 = a0 & (HeadRow + 1 + 0).ToString + ":" + a0 & (HeadRow + 1 + UC1 - 1).ToString
        With ws.Cells(S98)
            .Style.HorizontalAlignment = ExcelHorizontalAlignment.Right
        End With

        S98 = c0 & (HeadRow - 1).ToString
        With ws.Cells(S98)
            .Style.HorizontalAlignment = ExcelHorizontalAlignment.Left
        End With

        S98 = c0 & (HeadRow + 1 + (UC1 + 1)).ToString
        With ws.Cells(S98)
            .Style.HorizontalAlignment = ExcelHorizontalAlignment.Left
        End With

        '-------------------------------------------------------------------
        i = PinchCol + 1
        ClmL = ConvertColNumberToLetter(i)
        For r = 5 To UC1 - 4
            If Not NetGrid(r, PinchCol) = AKZ0 Then
                S98 = ClmL + (HeadRow + 1 + r).ToString
                ws.Cells(S98).AddComment(NetGrid(r, PinchCol), USR.ID)
                ws.Cells(S98).Comment.AutoFit = True
            End If
        Next

        '---------------------------------------------------------------------------------------------------------------------------

        c0 = "D"
        ' The first non-empty cell in D2:G2 is set aside, with D as the fallback, so its text does
        ' not widen the autofit. It is put back afterwards as its displayed text.
        S98 = "D2:G2"
        Rng = ws.Cells(S98)
        Dim arr(,) As Object = Rng.Value
        For j = 0 To arr.GetUpperBound(1)
            If Not arr(0, j) Is Nothing AndAlso Not arr(0, j).ToString = AKZ0 Then
                c0 = ConvertColNumberToLetter(4 + j)
                Exit For
            End If
        Next
        z0 = ws.Cells(String.Format("{0}2", c0)).Text
        ws.Cells(String.Format("{0}2", c0)).Value = AKZ0
        S98 = "C:" + a0
        ws.Cells(S98).AutoFitColumns()
        ws.Cells(String.Format("{0}2", c0)).Value = z0

    End Sub
    ''' <summary>
    ''' Clears the drawing area, then acts on each Address row by its type in column 0. Columns 1
    ''' and 2 hold cell addresses, 3 and 4 hold integers, 12 holds comment text and 13 holds a duty
    ''' value.
    ''' </summary>
    Public Sub DrawNetGrid(ws As ExcelWorksheet, _
                           ByVal FirstRowHS As Integer, ByVal LastRowCS As Integer, _
                           ByVal LastCol As Integer, ByVal busRow As Integer, _
                           ByRef Address(,) As String)
        Dim r1, r2, i As Integer
        Dim ClmL, R98, S98 As String
        Dim Duty As Double
        Dim jHtAux, jCoAux As Integer
        Dim FirstCol As Integer = 6
        '----------------------------------------------------------------
        ClmL = ConvertColNumberToLetter(FirstCol)
        S98 = ConvertColNumberToLetter(LastCol)
        R98 = ClmL + FirstRowHS.ToString + ":" + S98 + LastRowCS.ToString
        With ws.Cells(R98)
            .Value = Nothing
        End With
        R98 = FirstRowHS.ToString + ":" + LastRowCS.ToString
        '----------------------------------------------------------------
        For i = 0 To UBound(Address, 1)
            '----------------------------------------------------- Dimensions of the stream at given operating mode
            jHtAux = Val(Address(i, 3))
            jCoAux = Val(Address(i, 4))

            ' Types not listed here, including an empty one, are passed over with nothing drawn.
            Select Case Address(i, 0)
                Case "HS", "CS"
                    DrawGridStream(ws, Address(i, 1), Address(i, 2), busRow, jHtAux, "")

                Case G_PINCH
                    DrawPinchLine(ws, Address(i, 1), Address(i, 2), jHtAux)

                Case "E"
                    Duty = Val(Address(i, 13))
                    DrawHeatDuty(ws, Address(i, 1), Address(i, 2), Duty, jCoAux, busRow, jHtAux, "")
                    '------------------------------------------------------------------------
                    FillMissingNames(ws, FirstRowHS, LastRowCS, i, Address)
                    '------------------------------------------------------------------------
                    DrawGridExchanger(ws, Address(i, 0), Address(i, 1), Address(i, 2), _
                                      jCoAux) ' smyčka regen. UP až DOWN
                    CellPosition(ws, Address(i, 1), 0, r1)
                    CellPosition(ws, Address(i, 2), 0, r2)
                    ' Both ends get the comment from column 12 only when CellPosition reports
                    ' different rows for the two addresses.
                    If r1 <> r2 Then
                        Call FillComment(ws, Address(i, 1), Address(i, 12))
                        Call FillComment(ws, Address(i, 2), Address(i, 12))
                    End If

                ' Types "C" and "H" get only the exchanger mark, with no duty, names or comments.
                Case "C"
                    '------------------------------------------------------------------------
                    DrawGridExchanger(ws, Address(i, 0), Address(i, 1), Address(i, 2), jCoAux) ' smyčka chladiče
                Case "H"
                    '------------------------------------------------------------------------
                    DrawGridExchanger(ws, Address(i, 0), Address(i, 1), Address(i, 2), jCoAux)
            End Select
        Next

    End Sub

#End Region '"Targets, grids, charts EPPlus"
End Module

End Namespace
