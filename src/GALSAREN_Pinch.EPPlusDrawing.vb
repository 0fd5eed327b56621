' Draws a heat-exchanger network grid onto an EPPlus worksheet as line shapes, arrowheads and
' ellipses anchored to cells, and applies the grid's final labels and page settings. The public
' entry points DrawGridStream, DrawPinchLine and DrawHeatDuty turn cell addresses and OLE colors
' into row and column numbers and hand them to DrawGridLine. DrawGridLine then picks either a
' three-segment Z route through DrawZLine or a straight line through DrawLineBetweenCells. Both
' routes place segment ends with SetLineEnds and finish with DrawArrowHead, working in pixel
' positions from GetCellCenter converted to EMU offsets within zero-based anchor cells. Z routes
' share module state: DrawGridLine advances L_nZet and loads L_yShift from L_yShifts for DrawZLine
' to read, then resets L_yShift to 0.
Option Explicit On
Imports OfficeOpenXml
Imports OfficeOpenXml.Drawing
Imports OfficeOpenXml.Style
Imports System.Data.Common
Imports OfficeOpenXml.ConditionalFormatting
Imports OfficeOpenXml.DataValidation.Contracts

Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

    ''' <summary>
    ''' LineType chooses the look: empty gives a plain line with an arrowhead, "DOUBLE" in any
    ''' letter case gives a doubled line with no arrowhead, and any other text gives a plain line
    ''' with no arrowhead. With RGBcolor left at 0 the OLE conversion yields black.
    ''' </summary>
    Public Sub DrawGridStream(ws As ExcelWorksheet, Pocatek As String, konec As String, busRow As Integer, Optional RGBcolor As Integer = 0, Optional LineType As String = "")
        Dim objcolor As Color = ColorTranslator.FromOle(RGBcolor)
        Dim row1, col1 As Integer
        CellPosition(ws, Pocatek, row1, col1)
        Dim row2, col2 As Integer
        CellPosition(ws, konec, row2, col2)
        Dim drawArrow As Boolean = (LineType = "")
        Dim isDouble As Boolean = (LineType.ToUpper = "DOUBLE")
        DrawGridLine(ws, row1, col1, row2, col2, objcolor, 1, eLineStyle.Solid, drawArrow, busRow, isDouble)
    End Sub

    ''' <summary>
    ''' Pinch lines have no arrowheads and are always doubled at width 2, so DrawGridLine lays a
    ''' 6-wide colored line under a 3-wide white one. busRow is left at 0 because only a Z route
    ''' uses it.
    ''' </summary>
    Public Sub DrawPinchLine(ws As ExcelWorksheet, Pocatek As String, konec As String, RGBcolor As Integer)
        Dim objcolor As Color = ColorTranslator.FromOle(RGBcolor)
        Dim row1, col1 As Integer
        CellPosition(ws, Pocatek, row1, col1)
        Dim row2, col2 As Integer
        CellPosition(ws, konec, row2, col2)

        Dim arrow = False
        Dim doubled As Boolean = True
        DrawGridLine(ws, row1, col1, row2, col2, objcolor, 2, eLineStyle.Solid, arrow,, doubled)
    End Sub


    Public Sub DrawHeatDuty(ws As ExcelWorksheet, Pocatek As String, konec As String, HeatDuty As Double, DStyle As Integer, busRow As Integer, RGBcolor As Integer, Optional LineType As String = "")
        Dim objcolor As Color = ColorTranslator.FromOle(RGBcolor)
        Dim xRng As ExcelRange = ws.Cells(Pocatek)
        Dim row1 As Integer = xRng.Start.Row '       jinak je to normálně 0
        Dim col1 As Integer = xRng.Start.Column '    jinak je to normálně 0
        Dim xRng2 As ExcelRange = ws.Cells(konec)
        Dim row2 As Integer = xRng2.Start.Row   '    jinak je to normálně 0
        Dim col2 As Integer = xRng2.Start.Column '   jinak je to normálně 0
        Dim HD As Single = HeatDuty
        ' HeatDuty is narrowed to Single before these tests. A zero duty whose start lies below
        ' its end draws nothing, and a negative duty swaps the ends so the arrowhead lands on the
        ' other cell.
        If (row1 > row2) AndAlso (HD = 0) Then
            Exit Sub
        End If
        If (HD < 0) Then
            Swap(row1, row2)
            Swap(col1, col2)
        End If
        Dim drawArrow As Boolean = False
        ' The False value goes to DrawGridLine's centered argument, with arrow True. The line
        ' therefore runs between facing cell edges when the rows are more than one apart.
        DrawGridLine(ws, row1, col1, row2, col2, objcolor, 1, eLineStyle.Solid, True, busRow,, drawArrow)
    End Sub

    ''' <summary>
    ''' For stream row i, columns 6 and 8 of Address hold the start and end column offsets as text,
    ''' read with Val. When they match, the label five rows above FirstRow and the label four rows
    ''' below LastRow, both in column 1 plus that offset, are made equal by copying whichever is
    ''' filled into the empty one. Two filled or two empty labels are left alone.
    ''' </summary>
    Public Sub FillMissingNames(ws As ExcelWorksheet, FirstRow As Integer, LastRow As Integer, i As Integer, ByRef Address As String(,))
        Dim StartCol As Integer = Val(Address(i, 6))
        Dim EndCol As Integer = Val(Address(i, 8))
        If StartCol = EndCol Then
            ' A blank cell yields a Nothing string, which VB compares equal to "", so empty cells
            ' count as missing.
            Dim Val1 As String = ws.Cells(FirstRow, 1).Offset(-5, StartCol).Value       'Note for myself that .Text is often none ("")
            Dim Val2 As String = ws.Cells(LastRow, 1).Offset(+4, EndCol).Value
            If Val1 = "" AndAlso Val2 = "" Then
                Exit Sub
            End If
            If Val1 = "" Then
                ws.Cells(FirstRow, 1).Offset(-5, StartCol).Value = Val2
            ElseIf Val2 = "" Then
                ws.Cells(LastRow, 1).Offset(+4, EndCol).Value = Val1
            Else
            End If
            Val1 = Address(i, 12)
        End If
    End Sub

    ''' <summary>
    ''' A stream with an end address gets a marker at each end, otherwise it gets one marker.
    ''' CreateExchShape adds an ellipse in every case, sized to the cell height, with the title
    ''' inside.
    ''' </summary>
    Public Sub DrawGridExchanger(ws As ExcelWorksheet, Title As String, Pocatek As String, konec As String, DStyle As Integer)

        If konec <> "" Then
            CreateExchShape(ws, 9, Pocatek, Title)
            CreateExchShape(ws, 9, konec, Title)
        Else
            CreateExchShape(ws, msoShapeFlowchartProcess, Pocatek, Title)
        End If
    End Sub

    ''' <summary>
    ''' An empty address does nothing. An existing comment is kept untouched; only a cell without
    ''' one gets a new comment, authored as USR.ID and auto-fitted.
    ''' </summary>
    Public Sub FillComment(ws As ExcelWorksheet, strCell As String, strComment As String)
        If strCell = "" Then Exit Sub
        Dim xCom As ExcelComment = ws.Cells(strCell).Comment

        Try
            If xCom Is Nothing Then
                ws.Cells(strCell).AddComment(strComment, USR.ID)
                DirectCast(ws.Cells(strCell).Comment, OfficeOpenXml.Drawing.Vml.ExcelVmlDrawingComment).AutoFit = True
            End If

        Catch ex As Exception
            Dim e As String = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' NetGrid's upper bounds give the stream count and the last grid column. GetColIdx finds the
    ''' column holding G_PINCH; the worksheet column one to its right receives the hot and cold
    ''' pinch temperatures, with their units in the column after. Rows are laid out from HeadRow:
    ''' label at HeadRow-1, hot value at HeadRow, NumOfStreams+1 rows between, cold value next and
    ''' its label one row lower. Example: HeadRow 8 and NumOfStreams 4 put the cold value in row 14
    ''' and its label in row 15.
    ''' </summary>
    Public Sub FinishNetGrid(ws As ExcelWorksheet, HeadRow As Integer, tpHot As Double, tpCold As Double, NetGrid As String(,))
        Dim xRng As ExcelRange = Nothing
        Dim Address As String(,) = New String(-1, -1) {}
        Dim NumOfStreams As Integer = Nothing
        Dim i As Integer, LastCol As Integer, col0 As Integer
        Dim xLet1, xLetName, xLetName2 As String, Address1 As String, strPINCH As String
        Dim xLetTemp, xLetNumb, xLetTemp2 As String
        Dim xLetPinchEnds As String
        Dim xNumFormat As String

        NumOfStreams = UBound(NetGrid, 1)
        LastCol = UBound(NetGrid, 2)
        col0 = GetColIdx(5, G_PINCH, NetGrid, 0)
        xLetName = ConvertColNumberToLetter(col0 + 1)      '       Vytažení str. a názvu proudu na začátek
        xLetNumb = ConvertColNumberToLetter(col0 + 2)
        xLet1 = ConvertColNumberToLetter(5)
        xLetTemp = ConvertColNumberToLetter(LastCol + 1)
        xLetTemp2 = ConvertColNumberToLetter(LastCol)

        Address1 = "E" & HeadRow & ":" & xLetTemp & HeadRow

        ' The header row is cleared from column E through one column past the last grid column
        ' before the new labels are written.
        ws.Cells(Address1).Clear()
        xNumFormat = "#,##0.0"

        Address1 = xLetName & (HeadRow + 0)     ' první řádek tepel. rozvrhu  - teplota Hot
        xRng = ws.Cells(Address1)
        xRng.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        xRng.Style.Numberformat.Format = xNumFormat
        xRng.Value = tpHot
        xRng.Style.Font.Color.SetColor(Color.Red)
        xRng.Style.Font.Bold = True

        xRng = ws.Cells(xLetName & (HeadRow - 1))
        xRng.Value = G_PINCH
        xRng.Style.Font.Color.SetColor(Color.ForestGreen)
        xRng.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        xRng.Style.Font.Bold = True

        Address1 = xLetNumb & (HeadRow + 0)
        xRng = ws.Cells(Address1)
        xRng.Style.Font.Color.SetColor(Color.Red)
        xRng.Value = GetTaskUnit("T")
        xRng.Style.HorizontalAlignment = ExcelHorizontalAlignment.Left

        Dim xStr As String = ws.Cells(xLetName & (HeadRow + 1)).Text

        ' When the first cell under the hot temperature holds only the G_PINCH label, it is
        ' replaced by the text of the first comment found scanning down that column from HeadRow
        ' to the last used row. With no comment found, the label stays.
        If xStr = G_PINCH Then
            For i = HeadRow To ws.Dimension.End.Row
                Address1 = xLetName & (i)
                Dim com1 As ExcelComment = ws.Cells(Address1).Comment
                If Not (com1 Is Nothing) Then
                    ws.Cells(xLetName & (HeadRow + 1)).Value = com1.Text
                    Exit For
                End If
            Next
        End If

        xStr = ws.Cells(xLetName & (HeadRow + NumOfStreams + 1)).Text
        ' The same replacement is made in the last row above the cold temperature, but this scan
        ' runs upward from the last used row, so the lowest comment in the column wins.
        If xStr = G_PINCH Then
            For i = ws.Dimension.End.Row To HeadRow Step -1
                Address1 = xLetName & (i)
                Dim com1 As ExcelComment = ws.Cells(Address1).Comment
                If Not (com1 Is Nothing) Then
                    ws.Cells(xLetName & (HeadRow + NumOfStreams + 1)).Value = com1.Text
                    Exit For
                End If
            Next
        End If

        Address1 = xLetName & (HeadRow + 1 + (NumOfStreams + 1))     ' poslední řádek tepel. rozvrhu  - teplota Cold
        xRng = ws.Cells(Address1)
        xRng.Style.Numberformat.Format = xNumFormat
        xRng.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        xRng.Value = tpCold
        xRng.Style.Font.Color.SetColor(Color.Blue)
        xRng.Style.Font.Bold = True

        xRng = ws.Cells(xLetName & (HeadRow + 1 + (NumOfStreams + 2)))
        xRng.Value = G_PINCH
        xRng.Style.Font.Color.SetColor(Color.ForestGreen)
        xRng.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        xRng.Style.Font.Bold = True

        Address1 = xLetNumb & (HeadRow + 1 + (NumOfStreams + 1))     ' poslední řádek tepel. rozvrhu  - teplota Cold
        xRng = ws.Cells(Address1)
        xRng.Style.Font.Color.SetColor(Color.Blue)
        xRng.Value = GetTaskUnit("T")
        xRng.Style.HorizontalAlignment = ExcelHorizontalAlignment.Left

        ' The Q header spans two columns: LastCol+1 and LastCol+2.
        Address1 = xLetTemp & HeadRow & ":" & ConvertColNumberToLetter(LastCol + 2) & HeadRow
        ws.Cells(Address1).Merge = True

        Address1 = xLetTemp & HeadRow
        ws.Cells(Address1).Value = "Q " & GetTaskUnit("Q", True)
        ws.Cells(Address1).Style.Font.Bold = True
        ' Gridlines and headers are switched back on here, undoing SheetPageSetup, so whichever of
        ' the two runs last decides what is shown.
        ws.View.ShowGridLines = True
        ws.View.ShowHeaders = True
        ws.View.FreezePanes(1, 1)
        ' The later call sets the frozen area: rows 1 to 7 and columns A and B stay in view.
        ws.View.FreezePanes(8, 3)
        ws.PrinterSettings.FitToPage = True
        ws.PrinterSettings.FitToWidth = 1
        ws.PrinterSettings.FitToHeight = 1
        ws.PrinterSettings.Orientation = eOrientation.Landscape 'aby se tabulky dali vytisknout na jeden list
        ws.View.PageLayoutView = True
        ws.View.ZoomScale = xlXYScatterLinesNoMarkers

        xRng = ws.Cells("A1")

    End Sub

    ''' <summary>
    ''' Sets A4 landscape printing and hides gridlines and row/column headers; FinishNetGrid turns
    ''' the gridlines and headers back on.
    ''' </summary>
    Public Sub SheetPageSetup(ws As ExcelWorksheet)
        ws.PrinterSettings.PaperSize = ePaperSize.A4
        ws.View.ShowGridLines = False
        ws.View.ShowHeaders = False
        ws.PrinterSettings.Orientation = eOrientation.Landscape 'aby se tabulky dali vytisknout na jeden list
    End Sub


    ''' <summary>
    ''' True only when the two differences have opposite signs; a zero in either makes it false.
    ''' DrawGridLine passes the row difference, then the column difference. So row 5, column 7 to
    ''' row 9, column 3 (4 and -4) is true, while row 5, column 3 to row 9, column 7 (4 and 4) is
    ''' false and draws straight.
    ''' </summary>
    Public Function IsDiagonalProblem(dx As Double, dy As Double) As Boolean
        Return ((dx > 0 AndAlso dy < 0) Or (dx < 0 AndAlso dy > 0))
    End Function

    ''' <summary>
    ''' From DrawGridLine this is reached only with Row1 &lt; Row2 and Col2 &lt; Col1. It draws
    ''' three segments: in column Col1 from Row1 to busRow, across busRow, then from busRow to Row2
    ''' in column Col2, with an arrowhead at the end cell.
    ''' </summary>
    Public Sub DrawZLine(ws As ExcelWorksheet, Row1 As Integer, Col1 As Integer, Row2 As Integer, Col2 As Integer, busRow As Integer, color As Color, width As Double, LIneStyle As eLineStyle)
        ' Step 1: Add shape A' (Vertical line starting from Row1, Col1)
        Dim shape1 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Line)
        shape1.Border.Width = CInt(width)
        shape1.Border.Fill.Color = color
        shape1.Border.LineStyle = LIneStyle

        ' Set vertical line between Row1 -> Row2 at Col1
        SetLineEnds(ws, shape1, Row1, Col1, busRow, Col1, True)
        ' The first segment's end offset is scaled by 1 + L_yShift, and that height is reused for
        ' the horizontal segment and the top of the last one, so Z lines with different shifts
        ' cross a bus row at different heights. Example: 95250 EMU with L_yShift 0.2 becomes
        ' 114300.
        Dim shx As Integer = shape1.To.RowOff
        shx += CInt(shx * L_yShift)
        shape1.To.RowOff = shx
        ' Step 2: Add shape B' (Horizontal line at Row2, from Col1 to Col2)
        Dim shape2 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Line)
        shape2.Border.Width = CInt(width)
        shape2.Border.Fill.Color = color
        shape2.Border.LineStyle = LIneStyle

        ' Set horizontal line between Row2, Col1 -> Row2, Col2
        SetLineEnds(ws, shape2, busRow, Col1, busRow, Col2, True)
        shape2.From.RowOff = shx
        shape2.To.RowOff = shx
        ' Since Col2 < Col1, SetLineEnds swaps this segment so its From lies in column Col2. That
        ' offset is cut to 80% and copied to the last segment, keeping the two segments joined.
        Dim xOff As Integer = shape2.From.ColumnOff
        shape2.From.ColumnOff = CInt(xOff * 0.8)

        ' Step 3: Add shape C' (Vertical line from Row2, Col2)
        Dim shape3 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Line)
        shape3.Border.Width = CInt(width)
        shape3.Border.Fill.Color = color
        shape3.Border.LineStyle = LIneStyle

        ' Set vertical line between Row2 -> Row2+1 at Col2
        SetLineEnds(ws, shape3, busRow, Col2, Row2, Col2, True)
        shape3.From.RowOff = shx
        shape3.From.ColumnOff = shape2.From.ColumnOff

        Dim P As (Double, Double) = GetCellCenterAbs(ws, busRow, Col2)
        Dim P1 As (Double, Double) = GetCellCenterAbs(ws, Row2, Col2)
        Dim P11 As (Double, Double) = GetCellCenter(ws, busRow, Col1)
        Dim P2 As (Double, Double) = GetCellCenter(ws, Row2, Col2)

        If (busRow <> Row2) AndAlso Math.Abs(busRow - Row2) > 1 Then
            If busRow < Row2 Then
                P.Item2 += P11.Item2
                P1.Item2 -= P2.Item2
            Else
                P.Item2 -= P11.Item2
                P1.Item2 += P2.Item2
            End If
        End If
        Dim dx As Double = P1.Item1 - P.Item1 ' Horizontal difference
        Dim dy As Double = P1.Item2 - P.Item2 ' Vertical difference
        ' Uses 9525 EMU per pixel, then halves the result; this replaces the horizontal
        ' difference, so the arrow angle depends on dy and this offset.
        dx = CInt(shape3.From.ColumnOff / 9525.0 / 2)        ' Conversion to pixels

        ' Calculate angle in radians for the arrow
        Dim angle As Double = Math.Atan2(dy, dx)
        ' With centered False, DrawArrowHead moves the tip to the top or bottom edge of the end
        ' cell, according to the sign of dy.
        DrawArrowHead(ws, Col2, Row2, angle, color, width, False)
    End Sub

    ''' <summary>
    ''' Adds one straight line shape. When an arrow is wanted, its direction comes from the absolute
    ''' cell centres, shifted the way SetLineEnds shifts the ends when not centered, and the head is
    ''' drawn in the Row2, Col2 cell.
    ''' </summary>
    Public Sub DrawLineBetweenCells(ws As ExcelWorksheet, Row1 As Integer, Col1 As Integer, Row2 As Integer, Col2 As Integer, color As Color, width As Double, LIneStyle As eLineStyle, arrow As Boolean, Optional centered As Boolean = True)
        Dim shp As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Line)
        shp.Border.Width = CInt(width)
        shp.Border.Fill.Color = color
        shp.Border.LineStyle = LIneStyle

        SetLineEnds(ws, shp, Row1, Col1, Row2, Col2, centered)
        If Not arrow Then
            Exit Sub
        End If

        Dim P As (Double, Double) = GetCellCenterAbs(ws, Row1, Col1)
        Dim P1 As (Double, Double) = GetCellCenterAbs(ws, Row2, Col2)

        ' GetCellCenter's Y is the centre's distance from the cell top, so adding it moves a point
        ' half a cell down and subtracting it moves it half a cell up, matching the edges
        ' SetLineEnds picks.
        If (Not centered) AndAlso (Row1 <> Row2) AndAlso Math.Abs(Row1 - Row2) > 1 Then
            If Row1 < Row2 Then
                P.Item2 += GetCellCenter(ws, Row1, Col1).Item2
                P1.Item2 -= GetCellCenter(ws, Row2, Col2).Item2
            Else
                P.Item2 -= GetCellCenter(ws, Row1, Col1).Item2
                P1.Item2 += GetCellCenter(ws, Row2, Col2).Item2
            End If
        End If
        Dim dx As Double = P1.Item1 - P.Item1 ' Horizontal difference
        Dim dy As Double = P1.Item2 - P.Item2 ' Vertical difference

        ' Calculate angle in radians for the arrow
        Dim angle As Double = Math.Atan2(dy, dx)
        DrawArrowHead(ws, Col2, Row2, angle, color, width, centered)
    End Sub


    ''' <summary>
    ''' Draws two 10-pixel strokes at 25 degrees either side of the reversed line direction, both
    ''' anchored in the target cell at its centre, or at an edge when not centered. Example: angle
    ''' 0, pointing right, gives stroke ends about 9.06 pixels left of the tip and 4.23 pixels below
    ''' and above it.
    ''' </summary>
    Public Sub DrawArrowHead(ws As ExcelWorksheet, Col As Integer, Row As Integer, angle As Double, color As Color, width As Double, centered As Boolean)
        ' Arrow head length and angle offset in radians
        Dim arrowLength As Double = 10 ' Length of the arrow head in pixels
        Dim arrowAngle As Double = Math.PI / 7.2 ' Angle of the arrow sides (25 degrees)

        ' Compute the angle of the two arrow lines left and right
        Dim leftAngle As Double = angle + Math.PI - arrowAngle  ' The left line of the arrowhead
        Dim rightAngle As Double = angle + Math.PI + arrowAngle ' The right line of the arrowhead

        ' Calculate the endpoints for the two lines that form the arrowhead
        Dim shiftX As Double = arrowLength * Math.Cos(leftAngle)
        Dim shiftY As Double = arrowLength * Math.Sin(leftAngle)
        Dim shiftX2 As Double = arrowLength * Math.Cos(rightAngle)
        Dim shiftY2 As Double = arrowLength * Math.Sin(rightAngle)
        Dim orthAngle As Double = (Math.Acos(Math.Cos(leftAngle)) * 180 / Math.PI)
        Dim orthAngle2 As Double = (Math.Acos(Math.Cos(rightAngle)) * 180 / Math.PI)

        Dim CNT As (Double, Double) = GetCellCenter(ws, Row, Col)

        ' With centered False, the tip moves to the cell's top edge when the line points down
        ' (positive sine, since row offsets grow downward), to its bottom edge when it points up,
        ' and stays at the centre for a horizontal line.
        If Not centered Then
            Dim orth3 = (Math.Asin(Math.Sin(angle)) * 180 / Math.PI)
            If orth3 > 0 Then
                CNT.Item2 -= CNT.Item2
            ElseIf orth3 < 0 Then
                CNT.Item2 += CNT.Item2
            End If
        End If

        Dim y1 As Integer = PixelToEmu(CNT.Item2)
        Dim x1 As Integer = PixelToEmu(CNT.Item1)

        Dim y2 = PixelToEmu(CNT.Item2 + shiftY)
        Dim x2 = PixelToEmu(CNT.Item1 + shiftX)

        Dim y3 = PixelToEmu(CNT.Item2 + shiftY2)
        Dim x3 = PixelToEmu(CNT.Item1 + shiftX2)

        ' Create the first line of the arrowhead (part a)
        If IsGEZero(shiftY / shiftX) Then
            If (y2 >= y1) OrElse (x2 >= x1) Then
                Swap(y2, y1)
                Swap(x2, x1)
            End If
            Dim line1 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Line)
            line1.Border.Width = CInt(width)
            line1.Border.Fill.Color = color
            line1.From.Column = Col - 1
            line1.From.Row = Row - 1
            line1.From.RowOff = y2
            line1.From.ColumnOff = x2
            line1.To.Column = Col - 1
            line1.To.Row = Row - 1
            line1.To.RowOff = y1
            line1.To.ColumnOff = x1
        End If
        ' Create the second line of the arrowhead (part b)
        If IsGEZero(shiftY2 / shiftX2) Then
            ' The tip is recomputed here because the first stroke may have swapped y1 and x1.
            y1 = PixelToEmu(CNT.Item2)
            x1 = PixelToEmu(CNT.Item1)

            If (y3 >= y1) OrElse (x3 >= x1) Then
                Swap(y3, y1)
                Swap(x3, x1)
            End If
            Dim line2 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Line)
            line2.Border.Width = CInt(width)
            line2.Border.Fill.Color = color
            line2.From.Column = Col - 1
            line2.From.Row = Row - 1
            line2.From.RowOff = y3
            line2.From.ColumnOff = x3
            line2.To.Column = Col - 1
            line2.To.Row = Row - 1
            line2.To.RowOff = y1
            line2.To.ColumnOff = x1
        End If
    End Sub


    ''' <summary>
    ''' Anchors a line between two cells using in-cell offsets from GetCellCenter converted to EMU,
    ''' turning one-based rows and columns into zero-based anchor indexes. The ends are first
    ''' ordered so From is the upper end, or the left end when both share a row.
    ''' </summary>
    Public Sub SetLineEnds(ws As ExcelWorksheet, LineShape As ExcelShape, Row1 As Integer, Col1 As Integer, Row2 As Integer, Col2 As Integer, centered As Boolean)
        Dim P As (Double, Double) = GetCellCenter(ws, Row1, Col1)
        Dim P1 As (Double, Double) = GetCellCenter(ws, Row2, Col2)
        If (Row2 < Row1) Or (Row2 = Row1 AndAlso Col2 < Col1) Then
            Swap(Row1, Row2)
            Swap(Col1, Col2)
            Dim tmp As (Double, Double) = P
            P = P1
            P1 = tmp
        End If
        ' When not centered and the rows are more than one apart, the upper end doubles its centre
        ' offset to sit on its cell's bottom edge, and the lower end's offset becomes 0, the top
        ' edge, so the line spans only the gap. Example: 20-pixel rows give 20 and 0 pixels
        ' instead of 10 and 10.
        If (Not centered) AndAlso (Row1 <> Row2) AndAlso Math.Abs(Row1 - Row2) > 1 Then
            If Row1 < Row2 Then
                P.Item2 += P.Item2
                P1.Item2 -= P1.Item2
            Else
                P.Item2 -= P.Item2
                P1.Item2 += P1.Item2
            End If
        End If
        Dim y As Integer = PixelToEmu(P.Item2)
        Dim x As Integer = PixelToEmu(P.Item1)
        LineShape.From.Column = Col1 - 1
        LineShape.From.Row = Row1 - 1
        LineShape.From.RowOff = y
        LineShape.From.ColumnOff = x

        Dim y1 As Integer = PixelToEmu(P1.Item2)
        Dim x1 As Integer = PixelToEmu(P1.Item1)
        LineShape.To.Column = Col2 - 1
        LineShape.To.Row = Row2 - 1
        LineShape.To.RowOff = y1
        LineShape.To.ColumnOff = x1
    End Sub

    ''' <summary>
    ''' Diagonal routes whose start lies below their end are dropped. The rest take the next entry
    ''' of L_yShifts, and L_nZet advances on each Z line, so L_yShifts needs an entry for every
    ''' index it reaches. Doubled straight lines are a colored line at three times the width,
    ''' overlaid by a white one at one and a half times, leaving colored edges.
    ''' </summary>
    Public Sub DrawGridLine(ws As ExcelWorksheet, Row1 As Integer, Col1 As Integer, Row2 As Integer, Col2 As Integer, color As Color, width As Double, LIneStyle As eLineStyle, arrow As Boolean,
    Optional busRow As Integer = 0, Optional doubled As Boolean = False, Optional centered As Boolean = True)
        If IsDiagonalProblem(Row2 - Row1, Col2 - Col1) Then
            If Row1 > Row2 Then
                Exit Sub
            End If
            L_nZet = L_nZet + 1
            L_yShift = L_yShifts(L_nZet)
            DrawZLine(ws, Row1, Col1, Row2, Col2, busRow, color, width, LIneStyle)
            ' DrawZLine has read the shift by now, and it is cleared so it does not linger.
            L_yShift = 0
        Else
            If Not doubled Then
                DrawLineBetweenCells(ws, Row1, Col1, Row2, Col2, color, width, LIneStyle, arrow, centered)
            Else
                DrawLineBetweenCells(ws, Row1, Col1, Row2, Col2, color, width * 3, LIneStyle, arrow, centered)
                DrawLineBetweenCells(ws, Row1, Col1, Row2, Col2, Color.White, width * 1.5, eLineStyle.Solid, arrow, centered)
            End If
        End If
    End Sub

    ''' <summary>
    ''' An ellipse is added whatever ShapeType is. Its diameter equals the cell height (twice the
    ''' centre's Y), its top sits on the cell top, and its left offset is the centre's X minus the
    ''' radius, centring it across the cell. Example: a 64 by 20 pixel cell gives centre (32, 10),
    ''' diameter 20 and left offset 22.
    ''' </summary>
    Public Sub CreateExchShape(ws As ExcelWorksheet, ShapeType As Integer, sAddress As String, sTitle As String)
        Dim xRng As ExcelRange = ws.Cells(sAddress)
        Dim row As Integer = xRng.Start.Row
        Dim col As Integer = xRng.Start.Column
        Dim CNT As (Double, Double) = GetCellCenter(ws, row, col)
        Dim cx As Double = CNT.Item1 * 2
        Dim cy As Double = CNT.Item2 * 2
        Dim shape1 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid().ToString, eShapeStyle.Ellipse)
        shape1.Text = sTitle
        shape1.Font.Color = Color.DarkBlue
        shape1.Font.Size = 12
        shape1.TextAnchoring = eTextAnchoringType.Center
        shape1.TextAnchoringControl = True
        Dim cyt = CNT.Item1 - cy / 2
        shape1.SetPosition(row - 1, 0,
        col - 1, CInt(cyt))
        shape1.SetSize(CInt(cy), CInt(cy))
        shape1.Fill.Style = eFillStyle.SolidFill
        shape1.Fill.Color = Color.White
        shape1.Fill.Transparancy = 99
        shape1.Border.Fill.Style = eFillStyle.SolidFill
        shape1.Border.Fill.Color = Color.DarkBlue
        shape1.Border.Width = 1
        shape1.Fill.Transparancy = 0
    End Sub

End Module
End Namespace
