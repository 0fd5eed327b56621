' Builds, reads and fills Excel workbooks through the EPPlus library. Small routines write sample
' sheets, charts, shapes, tables, borders and conditional formats. Geometry helpers turn column
' widths and row heights into pixels and EMU so drawings can be placed. The report writers take
' string arrays, fill a sheet with a header block and formatted data, save the package and hand
' the file to StartExcelViewer. The template engine runs in a fixed order: InitReportRun resets
' the shared reference and source state and the period, then ProcessTempEPPlus or
' AutoReportsEPPlus opens a template copy and runs GenerateReport on each sheet. GenerateReport
' turns every cell whose text starts with "#" into a value, either at once or, for R and E
' references, after collecting them in the shared RFR array, which GetDataEPPlus and
' ProcessEPPlusValues later resolve from dated source workbooks.
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Drawing
Imports OfficeOpenXml.Drawing.Chart
Imports System.Drawing
Imports System.IO
Imports OfficeOpenXml.ConditionalFormatting.Contracts
Imports OfficeOpenXml.ConditionalFormatting

Namespace Torlafen.Net
Module M53_EPPlus
    ''' <summary>
    ''' Creating and disposing an empty package serves as the test: any exception on the way counts
    ''' as EPPlus not being available. With blnShowError the failure is rethrown as a new exception
    ''' that carries the logged text, without the original exception attached. Otherwise the
    ''' function only logs and returns False.
    ''' </summary>
    Public Function CheckEPPlus(Optional blnShowError As Boolean = False) As Boolean
        Try
            ' Test creating a simple package
            Using package As New ExcelPackage()
            End Using
            SaveDebug("EPPlus available")
            CheckEPPlus = True

        Catch ex As Exception
            Dim ErMess As String = "EPPlus not available: " & ex.Message
            SaveDebug(ErMess)
            If blnShowError Then
                Throw New Exception(ErMess)
            End If
            CheckEPPlus = False
        End Try

    End Function

    ''' <summary>
    ''' Prints column A of the first worksheet to the console, one line per row, down to the last
    ''' row of the used range. Worksheets(1) is the first sheet here, so this code relies on
    ''' one-based sheet indexing. An empty sheet has no Dimension, so reading its row count fails.
    ''' </summary>
    Public Sub ReadWithEPPlus(filePath As String)
        ' Reading data from EXCEL
        Dim fi As New FileInfo(filePath)

        Using package As New ExcelPackage(fi)
            Dim worksheet As ExcelWorksheet

            ' Access first sheet
            worksheet = package.Workbook.Worksheets(1)

            ' Going through rows and columns
            Dim rowCount As Integer = worksheet.Dimension.Rows
            Dim i As Integer = 1

            Do While i <= rowCount
                ' The null-conditional ?. prints an empty line for a blank cell instead of calling
                ' ToString on Nothing.
                Console.WriteLine(worksheet.Cells(i, 1).Value?.ToString())
                i = i + 1
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Creates or extends the workbook at filePath with a sheet named Vysledky that holds a
    ''' two-column header and one data row. The package is opened on the existing file, so that file
    ''' must not already contain a sheet of this name, because Add needs a name not yet in use.
    ''' Styles are set before AutoFitColumns, so the widths are measured with the 32-point bold
    ''' header font.
    ''' </summary>
    Public Sub WriteWithEPPlus(filePath As String)
        ' Creates EXCEL file
        Dim fi As New FileInfo(filePath)

        Using package As New ExcelPackage(fi)
            Dim worksheet As ExcelWorksheet = package.Workbook.Worksheets.Add("Vysledky")

            ' Headers
            worksheet.Cells("A1").Value = "Název produktu"
            worksheet.Cells("B1").Value = "Cena"

            ' Data
            worksheet.Cells(2, 1).Value = "Notebook"
            ' The price is written as an Integer, so Excel stores it as a number that aligns and
            ' sums as one.
            worksheet.Cells(2, 2).Value = 25000

            ' Formatting headers
            worksheet.Cells("A1:B1").Style.Font.Size = 32
            worksheet.Cells("A1:B1").Style.Font.Bold = True

            ' Formatting cells
            worksheet.Cells("B2").Style.ShrinkToFit = True
            worksheet.Cells("A2:B2").Style.Font.Italic = True
            ' Alignment is set per cell: the product name is centred and the price is right
            ' aligned.
            worksheet.Cells("A2").Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
            worksheet.Cells("B2").Style.HorizontalAlignment = ExcelHorizontalAlignment.Right

            ' Cell width adjustment
            worksheet.Cells.AutoFitColumns()

            ' Save writes back to the FileInfo given to the constructor. Without it the sheet
            ' would be lost when the Using block disposes the package.
            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Adds a sheet Formatovani with one styled heading in A1: bold 14-point blue text on a light
    ''' grey fill with a thick bottom border. The background colour only shows because PatternType
    ''' is set to Solid first. With no pattern, Excel shows no fill.
    ''' </summary>
    Public Sub FormatWithEPPlus(filePath As String)
        ' Formatting EXCEL
        Dim fi As New FileInfo(filePath)
        Dim ws As ExcelWorksheet

        Using package As New ExcelPackage(fi)
            ws = package.Workbook.Worksheets.Add("Formatovani")

            Dim cell As ExcelRange = ws.Cells("A1")
            cell.Value = "Tučný nadpis"
            cell.Style.Font.Bold = True
            cell.Style.Font.Size = 14
            cell.Style.Font.Color.SetColor(System.Drawing.Color.Blue)
            ' Fill
            cell.Style.Fill.PatternType = ExcelFillStyle.Solid
            cell.Style.Fill.BackgroundColor.SetColor(Color.LightGray)
            ' Border
            cell.Style.Border.Bottom.Style = ExcelBorderStyle.Thick

            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Writes 10 and 20 into A1 and A2 and the formula SUM(A1:A2) into A3. Calculate evaluates the
    ''' formula inside EPPlus, so A3 is saved with the cached result 30 as well as the formula.
    ''' Readers that do not recalculate therefore still see the total.
    ''' </summary>
    Public Sub FormulaWithEPPlus(filePath As String)
        ' Formulas
        Dim fi As New FileInfo(filePath)
        Dim ws As ExcelWorksheet

        Using package As New ExcelPackage(fi)
            ws = package.Workbook.Worksheets.Add("Vzorce")

            ws.Cells("A1").Value = 10
            ws.Cells("A2").Value = 20
            ws.Cells("A3").Formula = "SUM(A1:A2)" ' Formula SUM
            ws.Calculate() ' Recalculate

            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Writes a three-row sample table (items A, B and C with values 10, 20 and 30) into sheet
    ''' Grafy, puts an AutoFilter on its header and adds a clustered column chart. The single series
    ''' takes its values from B2:B4 and its category labels from A2:A4, so each bar stands for one
    ''' item.
    ''' </summary>
    Public Sub CreateExcelChart(filePath As String)
        Dim fi As New FileInfo(filePath)
        Dim ws As ExcelWorksheet

        Using package As New ExcelPackage(fi)
            ws = package.Workbook.Worksheets.Add("Grafy")

            ' Data
            ws.Cells("A1").Value = "Položka"
            ws.Cells("B1").Value = "Hodnota"
            ws.Cells("A2").Value = "A"
            ws.Cells("B2").Value = 10
            ws.Cells("A3").Value = "B"
            ws.Cells("B3").Value = 20
            ws.Cells("A4").Value = "C"
            ws.Cells("B4").Value = 30

            ' Filter
            ws.Cells("A1:B1").AutoFilter = True
            ' Grid lines are hidden in the sheet view only; cell content and the chart are not
            ' affected.
            ws.View.ShowGridLines = False

            ' Adding graph
            Dim chart As ExcelChart = ws.Drawings.AddChart("můjGraf", eChartType.ColumnClustered)
            Dim series As ExcelChartSerie = chart.Series.Add(ws.Cells("B2:B4"), ws.Cells("A2:A4"))
            series.Header = "Prodeje 2026"
            chart.Title.Text = "Statistika prodejů"

            ' Adjust position
            chart.SetPosition(0, 0, 3, 0)
            ' SetPosition above takes a zero-based row and column plus pixel offsets, so 0, 0, 3,
            ' 0 puts the chart's top-left corner at the top of column D. SetSize gives its width
            ' and height in pixels.
            chart.SetSize(600, 300)
            chart.Legend.Position = eLegendPosition.Bottom

            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Builds a new workbook in memory from a DataTable and saves it to filePath together with a
    ''' clustered column chart beside the data. The table's TableName becomes the sheet name, so it
    ''' must be a valid, non-empty sheet name. LoadFromDataTable with True writes the column names
    ''' into row 1 and the data from row 2 on. The chart takes its values from column B and its
    ''' categories from column A. The chart title is fixed text and does not come from the table.
    ''' </summary>
    Public Sub CreateExcelChart(filePath As String, myDataTable As DataTable, myGraphName As String)
        Dim NameSheet As String = myDataTable.TableName

        ' Adding data to EPPlus
        Using package As New ExcelPackage()
            Dim sheet As ExcelWorksheet = package.Workbook.Worksheets.Add(NameSheet)
            Dim RangeData As ExcelRangeBase = sheet.Cells("A1").LoadFromDataTable(myDataTable, True)
            ' Adding graph
            Dim graf As ExcelChart = sheet.Drawings.AddChart(myGraphName, eChartType.ColumnClustered)
            ' These arguments are zero-based, so the chart's top-left corner lands in cell E2.
            graf.SetPosition(1, 0, 4, 0)    ' Position Row 1, Column 4
            graf.SetSize(600, 400)          ' Graph size
            ' The rows 2 to Rows.Count + 1 cover exactly the data rows below the header. For a
            ' table of 5 rows the series is B2:B6 with labels A2:A6.
            Dim serie1 As ExcelChartSerie = graf.Series.Add(sheet.Cells(2, 2, myDataTable.Rows.Count + 1, 2),
                                         sheet.Cells(2, 1, myDataTable.Rows.Count + 1, 1))

            graf.Title.Text = "Prodeje podle roku"

            ' Graph to EXCEL file
            package.SaveAs(New FileInfo(filePath))
        End Using
    End Sub

    ''' <summary>
    ''' Adds sheet Obrazky and, only when imagePath names an existing file, a picture named logo
    ''' placed 5 pixels into cell B2. SetPosition takes a zero-based row and column, so 1, 1 means
    ''' B2. When the image is missing, the empty sheet is still added and saved.
    ''' </summary>
    Public Sub InsertImageToEPPlus(filePath As String, imagePath As String)
        ' Image adding
        Dim fi As New FileInfo(filePath)
        Dim ws As ExcelWorksheet

        Using package As New ExcelPackage(fi)
            ws = package.Workbook.Worksheets.Add("Obrazky")

            Dim imagePath1 As String = imagePath
            If System.IO.File.Exists(imagePath1) Then
                Dim pic As ExcelPicture = ws.Drawings.AddPicture("logo", New FileInfo(imagePath1))
                pic.SetPosition(1, 5, 1, 5)
            End If

            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Recreates the workbook from scratch. An existing file is deleted first, after KillProcess is
    ''' called for it, so the package starts empty instead of loading the old content. Two line
    ''' shapes are then anchored between the cell pairs B2–F10 and D2–H10. CellPosition supplies
    ''' each cell's row, column and size for the anchors.
    ''' </summary>
    Public Sub DrawLineWithEPPlus(ByVal filePath As String)
        ' Drawing lines and objects
        Dim fi As FileInfo = New FileInfo(filePath)
        If fi.Exists Then
            KillProcess(filePath)
            fi.Delete()
        End If

        Using package As ExcelPackage = New ExcelPackage(fi)
            ' Writes the full name of the loaded EPPlus assembly, which includes its version, to
            ' the debug output.
            System.Diagnostics.Debug.WriteLine(GetType(ExcelPackage).Assembly.FullName)   ' Shows actually used version of EPPlus

            Dim ws As ExcelWorksheet = package.Workbook.Worksheets.Add("Cary")
            Dim ar As Integer = 2
            Dim ak As Integer = 2
            Dim rr As ExcelRow = ws.Row(ar)
            Dim ck As ExcelColumn = ws.Column(ak) ' Column 2
            Dim ch As Double = ck.Width ' Width of column
            Dim rh As Double = rr.Height ' Height of row
            Dim sngL1 As Single = 0
            Dim sngT1 As Single = 0
            Dim sngW1 As Single = 0
            Dim sngH1 As Single = 0
            Dim sngL2 As Single = 0
            Dim sngT2 As Single = 0
            Dim sngW2 As Single = 0
            Dim sngH2 As Single = 0
            Dim r1 As Integer = 0
            Dim c1 As Integer = 0
            Dim r4 As Integer = 0
            Dim c4 As Integer = 0
            ' CellPosition returns, by reference, the cell's left and top in pixels, its width as
            ' the column width times 7, its height as the row height, and its one-based row and
            ' column.
            CellPosition(ws, "B2", sngL1, sngT1, sngW1, sngH1, r1, c1)
            CellPosition(ws, "F10", sngL2, sngT2, sngW2, sngH2, r4, c4)
            '--------------------------------------------------------------------------------------------------------
            Dim LStyle_1 As eShapeStyle = eShapeStyle.Line
            Dim shape As ExcelShape = ws.Drawings.AddShape("Cara1", LStyle_1)
            ' Drawing anchors count rows and columns from zero, while CellPosition returns
            ' one-based numbers, hence the - 1 on each.
            shape.From.Column = c1 - 1
            shape.From.Row = r1 - 1
            ' Anchor offsets are in EMU, and 9525 EMU make one pixel at 96 DPI. Half the cell
            ' height therefore moves the end point to the cell's middle. For a 15-point row, 15 /
            ' 2 * 9525 = 71437.5, which is 7.5 pixels down.
            shape.From.RowOff = (sngH1 / 2) * 9525
            shape.From.ColumnOff = (sngW2 / 2) * 9525
            shape.To.Column = c4 - 1
            shape.To.Row = r4 - 1
            shape.To.RowOff = (sngH2 / 2) * 9525
            shape.To.ColumnOff = (sngW2 / 2) * 9525
            ' The line is drawn with its border settings, here red with width 3.
            shape.Fill.Color = System.Drawing.Color.Blue
            shape.Border.Width = 3
            shape.Border.Fill.Color = System.Drawing.Color.Red
            Dim shape2 As ExcelShape = ws.Drawings.AddShape("Cara2", LStyle_1)
            shape2.Border.Fill.Color = System.Drawing.Color.Blue
            ' The same output variables are reused for the second pair of cells, D2 and H10, and
            ' their earlier values are overwritten.
            CellPosition(ws, "D2", sngL1, sngT1, sngW1, sngH1, r1, c1)
            CellPosition(ws, "H10", sngL2, sngT2, sngW2, sngH2, r4, c4)
            shape2.From.Column = c1 - 1
            shape2.From.Row = r1 - 1
            ' PixelToEmu applies the same 9525 factor as the literals above, but rounds the result
            ' to a whole Integer.
            shape2.From.RowOff = PixelToEmu(sngH1 / 2)
            shape2.From.ColumnOff = PixelToEmu(sngW2 / 2)
            shape2.To.Column = c4 - 1
            shape2.To.Row = r4 - 1
            shape2.To.RowOff = PixelToEmu(sngH2 / 2)
            shape2.To.ColumnOff = PixelToEmu(sngW2 / 2)
            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Adds a line shape anchored from the middle height of Cell1 to the middle height of Cell2.
    ''' When blnAddArrow is set, it also adds two short strokes as an arrowhead. The head's
    ''' direction comes from angleDeg, not from the cells. The cells only give the length, which is
    ''' the straight-line distance between their top-left corners in pixels. That length is split
    ''' into cosine and sine parts to get the pixel offsets wp and hp where the head is placed.
    ''' RGBColor is an OLE colour value, and the default 0 gives black.
    ''' </summary>
    Public Sub DrawLineWithArrow(ws As ExcelWorksheet, Cell1 As String, Cell2 As String, LStyle As eLineStyle, angleDeg As Double, blnAddArrow As Boolean, Optional RGBColor As Integer = 0)
        ' Cell1 is the key (starting) cell
        Dim r1 As Integer
        Dim c1 As Integer
        Dim r4 As Integer
        Dim c4 As Integer
        Dim sngL1 As Single
        Dim sngT1 As Single
        Dim sngW1 As Single
        Dim sngH1 As Single
        CellPosition(ws, Cell1, sngL1, sngT1, sngW1, sngH1, r1, c1)
        Dim sngL4 As Single
        Dim sngT4 As Single
        Dim sngW4 As Single
        Dim sngH4 As Single
        CellPosition(ws, Cell2, sngL4, sngT4, sngW4, sngH4, r4, c4)

        ' Convert degrees to radians
        Dim angleRad As Double = angleDeg * Math.PI / 180.0
        ' Example: corners 100 pixels apart across and 0 pixels apart down give a length of 100.
        ' With angleDeg 30 the offsets become wp = 87 and hp = 50.
        Dim sngLenght As Double = Math.Sqrt((sngT4 - sngT1) ^ 2 + (sngL4 - sngL1) ^ 2)
        Dim wp As Integer = CInt(sngLenght * Math.Cos(angleRad))
        Dim hp As Integer = CInt(sngLenght * Math.Sin(angleRad))

        ' Create the shape from cell address
        Dim shape As ExcelShape
        ' A new GUID serves as the drawing name, so repeated calls do not reuse a name already on
        ' the sheet.
        shape = ws.Drawings.AddShape(System.Guid.NewGuid.ToString, eShapeStyle.Line)

        shape.Fill.Color = System.Drawing.ColorTranslator.FromOle(RGBColor)
        shape.From.Column = c1 - 1
        shape.From.Row = r1 - 1
        shape.From.RowOff = PixelToEmu(sngH1 / 2)
        shape.From.ColumnOff = PixelToEmu(sngW4 / 2)
        shape.To.Column = c4 - 1
        shape.To.Row = r4 - 1
        shape.To.RowOff = PixelToEmu(sngH4 / 2)
        shape.To.ColumnOff = PixelToEmu(sngW4 / 2)

        ' Exit sub if no signs are necessary
        If blnAddArrow = False Then Exit Sub
        ' Adding arrows
        Dim arrLeng As Double = 10.0
        ' Each arrowhead stroke is 10 pixels long and opens 25 degrees to either side of the
        ' reversed line direction. For angleDeg 0, angleRad + π - alfa is 155 degrees and gives x1
        ' = -9 and y1 = 4. The second stroke at 205 degrees gives x2 = -9 and y2 = -4.
        Dim alfa As Double = 25 * Math.PI / 180
        '  Source point, or results
        Dim x1 As Integer = CInt(arrLeng * Math.Cos(angleRad + Math.PI - alfa))
        Dim y1 As Integer = CInt(arrLeng * Math.Sin(angleRad + Math.PI - alfa))
        Dim shape2 As ExcelShape
        shape2 = ws.Drawings.AddShape(System.Guid.NewGuid.ToString, eShapeStyle.Line)
        ' Both strokes start at the same point, row r4 and column c4 shifted by hp and wp pixels.
        ' SetSize then gives each stroke its x and y extent.
        shape2.SetPosition(r4, hp, c4, wp)
        shape2.SetSize(x1, y1)
        shape2.Border.Width = 2
        shape2.Fill.Color = System.Drawing.ColorTranslator.FromOle(RGBColor)
        Dim x2 As Integer = CInt(arrLeng * Math.Cos(angleRad + Math.PI + alfa))
        Dim y2 As Integer = CInt(arrLeng * Math.Sin(angleRad + Math.PI + alfa))
        Dim shape3 As ExcelShape
        shape3 = ws.Drawings.AddShape(System.Guid.NewGuid.ToString, eShapeStyle.Line)
        shape3.SetPosition(r4, hp, c4, wp)
        shape3.SetSize(x2, y2)
        shape3.Border.Width = 2
        shape3.Fill.Color = System.Drawing.ColorTranslator.FromOle(RGBColor)
    End Sub

    ''' <summary>
    ''' Draws three line shapes at the given zero-based row and column. The first is a red main line
    ''' that is length pixels wide and zero high. The second is a blue stroke offset 6 pixels up and
    ''' 10 pixels right, sized 20 by 6. The third is a green stroke at the origin, sized 10 by 6.
    ''' Each shape gets a GUID name, so the routine can run many times on one sheet.
    ''' </summary>
    Public Sub AddArrowToEPPlus(ws As ExcelWorksheet, row As Integer, col As Integer, length As Integer)
        ' Arrow construction
        ' Main line
        Dim myShape As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid.ToString, eShapeStyle.Line)
        myShape.SetPosition(row, 0, col, 0)
        myShape.SetSize(length, 0)
        ' Style of the line
        myShape.Border.Fill.Color = Color.Red  ' color of the line
        myShape.Border.Width = 2               ' width of the line
        'left part of arrow 
        Dim shape1 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid.ToString, eShapeStyle.Line)
        shape1.SetPosition(row, -6, col, 10)
        shape1.SetSize(20, 6)
        shape1.Border.Width = 2
        shape1.Border.Fill.Color = Color.Blue
        'right part of arrow 
        Dim shape2 As ExcelShape = ws.Drawings.AddShape(Guid.NewGuid.ToString, eShapeStyle.Line)
        shape2.SetPosition(row, 0, col, 0)
        shape2.SetSize(10, 6)
        shape2.Border.Width = 2
        shape2.Border.Fill.Color = Color.Green
    End Sub

    ''' <summary>
    ''' Adds a black line shape named line1 with width 2. SetPosition with two arguments takes top
    ''' and left in pixels, and SetSize takes width and height. All four are computed from the local
    ''' corner variables, which keep their default value 0 here.
    ''' </summary>
    Public Sub AddLineToEPPlus(ws As ExcelWorksheet)
        '-------------------------------------------------------------------------------------------------------
        ' Drawing
        Dim LStyle_1 As eShapeStyle = eShapeStyle.Line
        Dim shape As ExcelShape = ws.Drawings.AddShape("line1", LStyle_1)
        Dim r1 As Integer
        Dim c1 As Integer
        Dim r4 As Integer
        Dim c4 As Integer
        shape.SetPosition(r1, c1)
        shape.SetSize(c4 - c1, r4 - r1)
        shape.Border.Width = 2
        shape.Border.Fill.Color = Color.Black
    End Sub

    ''' <summary>
    ''' Adds an ellipse named ellipse, 100 by 100 pixels so that it shows as a circle, placed 10
    ''' pixels into cell B2. It has black text, a light green fill at 20 percent transparency and a
    ''' dark blue outline of width 2.
    ''' </summary>
    Public Sub AddCircleShape(ws As ExcelWorksheet)
        ' Shape with text inside
        ' Circle
        Dim shape As ExcelShape = ws.Drawings.AddShape("ellipse", eShapeStyle.Ellipse)
        shape.SetPosition(1, 10, 1, 10) ' Position in worksheet
        shape.SetSize(100, 100)         ' Size in pixels
        shape.Text = "Toto je kruh"     ' Text inside
        shape.Font.Color = Color.Black
        ' Fill color
        shape.Fill.Style = eFillStyle.SolidFill
        shape.Fill.Color = Color.LightGreen
        shape.Fill.Transparancy = 20
        ' Outline
        shape.Border.Fill.Style = eFillStyle.SolidFill
        shape.Border.Fill.Color = Color.DarkBlue
        shape.Border.Width = 2
    End Sub

    ''' <summary>
    ''' Adds a 300 by 100 pixel rectangle named rect1, placed 10 pixels into cell D8 (row 7 and
    ''' column 3 counted from zero). It uses the same fill, transparency and outline pattern as the
    ''' circle.
    ''' </summary>
    Public Sub AddRectangleShape(ws As ExcelWorksheet)
        ' Shape - rectangle
        Dim shape As ExcelShape = ws.Drawings.AddShape("rect1", eShapeStyle.Rect)
        shape.SetPosition(7, 10, 3, 10) ' Position in worksheet
        shape.SetSize(300, 100)         ' Size in pixels
        shape.Text = "Toto je obdelnik" ' Text inside
        ' Fill color
        shape.Fill.Style = eFillStyle.SolidFill
        shape.Fill.Color = Color.LightBlue
        shape.Fill.Transparancy = 20
        ' Outline
        shape.Border.Fill.Style = eFillStyle.SolidFill
        shape.Border.Fill.Color = Color.DarkBlue
        shape.Border.Width = 2
    End Sub

    ''' <summary>
    ''' Adds a rectangle named text1 at the top of cell F2 with no fill and no border. It serves
    ''' only as a 300 by 25 pixel text label in 12-point black.
    ''' </summary>
    Public Sub AddTextBoxShape(ws As ExcelWorksheet)
        ' Shape - notice
        Dim shape As ExcelShape = ws.Drawings.AddShape("text1", eShapeStyle.Rect)
        shape.SetPosition(1, 0, 5, 0)   ' Position in worksheet
        shape.SetSize(300, 25)          ' Size in pixels
        shape.Fill.Style = eFillStyle.NoFill       ' No fill
        shape.Border.Fill.Style = eFillStyle.NoFill ' No border
        shape.Text = "Poznámka: Důležitá data"
        shape.Font.Color = Color.Black
        shape.Font.Size = 12
    End Sub

    ''' <summary>
    ''' Saves a DataTable as a styled Excel table in a new workbook at filePath. LoadFromDataTable
    ''' returns the range covering the header and the data, and the table is created over exactly
    ''' that range. TableName is used as both the sheet name and the table name, so it must be
    ''' acceptable as both.
    ''' </summary>
    Public Sub AddDataTable(filePath As String, myDataTable As DataTable)
        Dim NameSheet As String = myDataTable.TableName
        ' Adding data to EPPlus
        Using package As New ExcelPackage()
            Dim sheet As ExcelWorksheet = package.Workbook.Worksheets.Add(NameSheet)
            Dim RangeData As ExcelRangeBase = sheet.Cells("A1").LoadFromDataTable(myDataTable, True)

            ' Formating table
            Dim tabDat As ExcelTable = sheet.Tables.Add(RangeData, NameSheet)
            ' Medium2 is one of Excel's built-in table styles.
            tabDat.TableStyle = TableStyles.Medium2
            sheet.Cells.AutoFitColumns()

            ' Data to new EXCEL file 
            package.SaveAs(New FileInfo(filePath))
        End Using
    End Sub

    ''' <summary>
    ''' Writes three DataTables into one new workbook, each on its own sheet and as its own styled
    ''' table, named Prodeje, Zakaznici and Produkty in that order. dt must hold at least three
    ''' tables, and only the first three are used. A contents sheet Obsah is added before them, so
    ''' it becomes the first tab. It holds one hyperlink per data sheet, pointing to that sheet's
    ''' A1.
    ''' </summary>
    Public Sub AddMoreDataTables(filePath As String, dt As DataTable())
        ' More data tables in one EXCEL file
        Using package As New ExcelPackage()
            Dim soubory As New Dictionary(Of String, DataTable)
            ' Adding tables
            Dim tab1 As DataTable = dt(0)
            Dim tab2 As DataTable = dt(1)
            Dim tab3 As DataTable = dt(2)
            soubory.Add("Prodeje", tab1)
            soubory.Add("Zakaznici", tab2)
            soubory.Add("Produkty", tab3)
            If dt.Count > 2 Then
                Dim listName As String = "Obsah"
                Dim wsList As ExcelWorksheet = package.Workbook.Worksheets.Add(listName)
                Dim i As Integer = 1
                For Each kvp In soubory
                    wsList.Cells(i, 1).Value = kvp.Key
                    ' The sheet name is wrapped in apostrophes so the internal link also works for
                    ' names with spaces. The second argument is the text shown in the cell.
                    wsList.Cells(i, 1).Hyperlink = New ExcelHyperLink("'" & kvp.Key & "'!A1", kvp.Key)
                    i = i + 1
                Next
            End If
            '------------------------------------------------------------
            For Each kvp In soubory
                ' Create new sheet with a data table
                Dim wsNovy As ExcelWorksheet = package.Workbook.Worksheets.Add(kvp.Key)
                Dim rangeData As ExcelRangeBase = wsNovy.Cells("A1").LoadFromDataTable(kvp.Value, True)
                ' Formatting table
                Dim tabulka As ExcelTable = wsNovy.Tables.Add(rangeData, kvp.Key)
                tabulka.TableStyle = TableStyles.Medium2
                wsNovy.Cells.AutoFitColumns()
            Next
            '-------------------------------------------------------------
            ' Data to new EXCEL file 
            package.SaveAs(New FileInfo(filePath))
        End Using
    End Sub

    ''' <summary>
    ''' Opens an existing workbook, looks up a sheet by name and saves the package again. A missing
    ''' sheet raises an exception with the name in its message, and in that case nothing is saved.
    ''' </summary>
    Public Sub OpenExistingSheet(filePath As String, SheetName As String)
        ' Opens existing EXCEL file
        Using package As New ExcelPackage(New FileInfo(filePath))
            ' Selecting required Sheet for working with it
            Dim ws As ExcelWorksheet = package.Workbook.Worksheets(SheetName)
            If ws Is Nothing Then Throw New Exception($"Worksheet {SheetName} neexistuje")
            '---------------------------------------------------------------
            ' Do something here with selected EXCEL Sheet

            package.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Prints to the console every row, from 2 to the last used row, whose column A value is empty
    ''' or is not a Double, Integer or Decimal. Each printed line includes the value's runtime type.
    ''' Row 1 is taken as a header. The sheet must hold at least one cell, because Dimension is
    ''' Nothing on an empty sheet.
    ''' </summary>
    Public Sub TestujCislo(ws As ExcelWorksheet)
        ' Testing if a cell contents a number
        Dim posledniRadek As Integer = ws.Dimension.End.Row

        For radek As Integer = 2 To posledniRadek   ' zacatek od 2, pokud 1 je hlavicka 
            Dim bunka = ws.Cells(radek, 1).Value   ' Value nemusi byt cislo

            If bunka Is Nothing Then
                Console.WriteLine($"Řádek {radek}: NULL")
                Continue For
            End If
            ' A numeric-looking string such as "12" still counts as not a number, since the test
            ' checks the stored type, not the text.
            If Not (TypeOf bunka Is Double OrElse TypeOf bunka Is Integer OrElse TypeOf bunka Is [Decimal]) Then
                Console.WriteLine($"Řádek {radek}: NENÍ číslo -> {bunka} ({bunka.GetType().Name})")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the values of a rectangular range as a zero-based 2D array, rows first, and also
    ''' prints them to the console separated by tabs. The range must span more than one cell,
    ''' because the Value of a single cell is a scalar, not an Object(,).
    ''' </summary>
    Public Function ReadRangeValues(ByVal Range As ExcelRange) As Object(,)
        ' Read values from a rectangle array into array object
        Dim ArrayObj As Object(,) = Range.Value ' reading Excel range to 2D array 
        Dim rowCount As Integer = ArrayObj.GetLength(0)
        Dim colCount As Integer = ArrayObj.GetLength(1)
        For r As Integer = 0 To rowCount - 1        ' Control output
            For c As Integer = 0 To colCount - 1
                Console.Write(ArrayObj(r, c).ToString() + vbTab)
            Next
            Console.WriteLine()
        Next
        Return ArrayObj
    End Function

    ''' <summary>
    ''' Deletes numberOfRows rows starting at fromRow; the rows below move up by that count.
    ''' </summary>
    Public Sub SmazatRadky(ws As ExcelWorksheet, fromRow As Integer, numberOfRows As Integer)
        ws.DeleteRow(fromRow, numberOfRows)
    End Sub

    ''' <summary>
    ''' Deletes the sample rows 2, 5 and 10 one at a time.
    ''' </summary>
    Public Sub SmazatRadky(ws As ExcelWorksheet)
        ' Delete more rows at once
        Dim radky As New List(Of Integer) From {2, 5, 10} ' Priklad
        ' Descending order is necessary, deleting starts from the lowest row
        radky.Sort(Function(x, y) y.CompareTo(x))
        ' After the descending sort, the rows are deleted as 10, then 5, then 2. Each deletion
        ' shifts only the rows below it, so the numbers still waiting in the list stay valid. In
        ' ascending order, deleting row 2 first would move the old row 5 up to row 4.
        For Each radek In radky
            ws.DeleteRow(radek)
        Next
    End Sub

    ''' <summary>
    ''' Deletes every row, from the last used row up to row 1, whose column A is empty or
    ''' whitespace; other columns are not examined. Walking upward means a deletion only shifts rows
    ''' that were already checked, so no row is skipped. The sheet must not be empty, since
    ''' Dimension is Nothing otherwise.
    ''' </summary>
    Public Sub SmazatPrazdneRadky(ws As ExcelWorksheet)
        ' Delete empty rows - starts from the bottom
        Dim last As Integer = ws.Dimension.End.Row

        For r As Integer = last To 1 Step -1
            Dim bunka = ws.Cells(r, 1).Value?.ToString() ' první sloupec jako kontrola

            If String.IsNullOrWhiteSpace(bunka) Then
                ws.DeleteRow(r)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Centres the range horizontally, aligns it to the bottom and rotates its text by intAngle
    ''' degrees. It then autofits every column of the sheet, not only those in strRange. Excel
    ''' stores 0 to 90 as upward rotation, 91 to 180 as downward rotation and 255 as stacked
    ''' vertical text.
    ''' </summary>
    Public Sub CellTextOrientation(ws As ExcelWorksheet, strRange As String, intAngle As Integer)
        '-------- Formating cells
        Dim cell As ExcelRange = ws.Cells(strRange)
        cell.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        cell.Style.VerticalAlignment = ExcelVerticalAlignment.Bottom
        cell.Style.TextRotation = intAngle

        ws.Cells.AutoFitColumns() ' Adjust width of columns
    End Sub

    Public Sub PodmineneFormatovani()
        ' Conditinal formatting background color depending on a value
    End Sub

    Public Sub SirkaSloupcu()

    End Sub

    ''' <summary>
    ''' The full assembly name includes the version, culture and public key token of the loaded
    ''' EPPlus.
    ''' </summary>
    Public Function GetEPPlusVersion() As String
        Return GetType(ExcelPackage).Assembly.FullName
    End Function

    ''' <summary>
    ''' Returns the one-based row and column of the top-left cell of cellAdr. For a range address
    ''' such as "C4:E9" that is row 4 and column 3.
    ''' </summary>
    Public Sub CellPosition(ws As ExcelWorksheet, cellAdr As String, ByRef Row As Integer, ByRef Col As Integer)
        ' Get row and column of the cell on the sheet
        Dim cell As ExcelRange = ws.Cells(cellAdr)
        Row = cell.Start.Row
        Col = cell.Start.Column
    End Sub

    ''' <summary>
    ''' Returns the geometry of the first cell of CellAddress: its one-based row and column, its
    ''' height as the row height in points, its width as the column width times 7, and its top-left
    ''' corner in pixels from GetCellTopLeft. Both branches below produce the same r, c, sngH and
    ''' sngW. The loop takes them from the range start on its first pass, and the fallback covers a
    ''' range whose enumeration yields no cell. Example: a column of width 10 gives sngW = 70.
    ''' </summary>
    Public Sub CellPosition(ws As ExcelWorksheet, CellAddress As String, ByRef sngL As Single, ByRef sngT As Single, ByRef sngW As Single, ByRef sngH As Single, ByRef r As Integer, ByRef c As Integer)
        Dim blnFound As Boolean
        Dim ER As ExcelRange = ws.Cells(CellAddress)

        For Each cell As ExcelRangeBase In ER
            r = ER.Start.Row
            c = ER.Start.Column
            sngH = ws.Row(r).Height
            ' Multiplying the width by 7 approximates pixels from Excel's character-based width.
            ' GetCellTopLeft uses the same factor, but ColumnWidthToPixels also adds 5.
            sngW = ws.Column(c).Width * 7
            blnFound = True
            Exit For
        Next

        If blnFound = False Then
            ' Pokud není bunka ve slučovaném rozsahu, pak buňka
            Call CellPosition(ws, CellAddress, r, c)
            Dim rngCell As ExcelRange = ws.Cells(CellAddress)
            Dim dblH As Double = ws.Row(r).Height
            Dim dblW As Double = ws.Column(c).Width
            sngH = dblH
            sngW = dblW * 7
        End If

        ' Top left corner of the range
        Dim topLeft As System.Drawing.Point = GetCellTopLeft(ws, r, c)
        sngT = topLeft.Y
        sngL = topLeft.X
    End Sub

    ''' <summary>
    ''' Computes the pixel position of a cell's top-left corner by summing the heights of all rows
    ''' above it and the widths of all columns to its left. Heights are in points and are divided by
    ''' 0.75 to get pixels at 96 DPI. Widths are in character units and are multiplied by 7.
    ''' Example: row 3 with two 15-point rows above gives 30 / 0.75 = 40. Column C after two columns
    ''' of width 10 gives 140.
    ''' </summary>
    Public Function GetCellTopLeft(worksheet As ExcelWorksheet, row As Integer, col As Integer) As System.Drawing.Point
        ' Top-left corner in pixels
        Dim y As Double = 0 ' Výška v bodech
        Dim x As Double = 0 ' Šířka v bodech

        ' Sum rows heights
        For r As Integer = 1 To row - 1
            y += worksheet.Row(r).Height
        Next

        ' Sum columns widths
        For c As Integer = 1 To col - 1
            x += worksheet.Column(c).Width
        Next
        Dim intT As Integer = CInt(y / 0.75)

        Dim intL As Integer = CInt(x * 7)
        GetCellTopLeft = New System.Drawing.Point(intL, intT)
    End Function

    ''' <summary>
    ''' A point is 1/72 inch and a pixel 1/96 inch at standard DPI, so 15 points give 15 * 96 / 72 =
    ''' 20 pixels.
    ''' </summary>
    Public Function RowHeightToPixels(height As Double) As Integer
        Return CInt(height * 96 / 72) ' Convert pt to px
    End Function

    ''' <summary>
    ''' The factor 9525 comes from 914400 EMU per inch divided by 96 pixels per inch, so 10 pixels
    ''' give 95250. The Integer result overflows above about 225,000 pixels.
    ''' </summary>
    Public Function PixelToEmu(pixels As Double) As Integer
        Return CInt(pixels * 9525)
    End Function

    ''' <summary>
    ''' Returns a cell's centre relative to its own top-left corner, not to the sheet: half its
    ''' pixel width and half its pixel height. Example: width 8.43 gives 64 pixels and height 15
    ''' gives 20 pixels, so the result is (32, 10).
    ''' </summary>
    Public Function GetCellCenter(ws As ExcelWorksheet, row As Integer, col As Integer) As (Double, Double)
        ' Coordinates in pixels
        Dim xPix As Double = 0
        Dim yPix As Double = 0

        ' Width and height
        Dim colWidth As Double = ws.Column(col).Width
        Dim rowHeight As Double = ws.Row(row).Height

        ' Center in pixels - in px
        xPix = ColumnWidthToPixels(colWidth) / 2
        yPix = RowHeightToPixels(rowHeight) / 2

        Return (xPix, yPix)
    End Function

    ''' <summary>
    ''' Returns a cell's centre measured from the sheet's top-left corner: the summed sizes of the
    ''' columns and rows before it plus half the cell's own size. Widths use the factor 7 and
    ''' heights use points * 96 / 72. Example: for column B after a column of width 10, with B
    ''' itself of width 10, x is 70 + 35 = 105. Unlike GetCellCenter, no 5-pixel padding is added
    ''' and nothing is rounded.
    ''' </summary>
    Public Function GetCellCenterAbs(ws As ExcelWorksheet, row As Integer, col As Integer) As (Double, Double)
        ' Center of the cell absolutely in worksheet in px
        Dim xPix As Double = 0
        Dim yPix As Double = 0

        ' Width and height sum 
        For c As Integer = 1 To col - 1
            xPix += ws.Column(c).Width * 7
        Next
        For r As Integer = 1 To row - 1
            yPix += ws.Row(r).Height * 96 / 72
        Next

        ' Center 
        xPix += ws.Column(col).Width * 7 / 2
        yPix += ws.Row(row).Height * 96 / 72 / 2

        Return (xPix, yPix)
    End Function

    ''' <summary>
    ''' Walks the cells of a range. Empty cells and cells whose text is empty become Double.NaN.
    ''' Cells whose text IsAppDbl accepts become that Double. Any other text is left unchanged.
    ''' </summary>
    Public Sub TextToDouble(ByRef Range As ExcelRange)
        ' Cell format TEXT vs Double
        Dim cell As ExcelRangeBase
        For Each cell In Range
            If cell.Value Is Nothing Then
                cell.Value = Double.NaN
            ElseIf String.IsNullOrEmpty(cell.Value.ToString) Then
                cell.Value = Double.NaN
            Else
                Dim DblVal As Double
                If IsAppDbl(cell.Value.ToString(), DblVal) Then cell.Value = DblVal
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the pixel width from intCol1 through intCol2, both included, signed by the direction
    ''' of travel. Equal columns give the positive width of that one column. Example: columns 1 to 3
    ''' at 64 pixels each give 192.
    ''' </summary>
    Public Function GetCellHoriz(ByRef WorkSheet As ExcelWorksheet, intCol1 As Integer, intCol2 As Integer) As Single
        ' Horizontal position
        Dim intSign As Integer = Math.Sign(intCol2 - intCol1)
        If intSign = 0 Then intSign = 1
        Dim sngLenght As Single = GetRangeWidthPx(WorkSheet, intCol1, intCol2)
        Return intSign * sngLenght
    End Function

    ''' <summary>
    ''' Sums ColumnWidthToPixels over each column from colFrom to colTo inclusive. When colFrom is
    ''' greater than colTo the loop does not run and the result is 0.
    ''' </summary>
    Public Function GetRangeWidthPx(ws As ExcelWorksheet, colFrom As Integer, colTo As Integer) As Integer
        Dim totalWidth As Integer = 0

        For c As Integer = colFrom To colTo
            totalWidth += ColumnWidthToPixels(ws.Column(c).Width)
        Next
        Return totalWidth
    End Function

    ''' <summary>
    ''' Converts an Excel column width, measured in characters of the default font, to pixels as
    ''' width * 7 + 5, cut to a whole number. For example, 8.43 gives Fix(64.01) = 64. Zero or
    ''' negative widths give 0 instead of 5.
    ''' </summary>
    Public Function ColumnWidthToPixels(width As Double) As Integer
        If width <= 0 Then Return 0

        ' Approximated formula for conversion from EPPlus column width to width in pixels
        Return CInt(Fix(width * 7 + 5))
    End Function

    ''' <summary>
    ''' Copies a 2D Double array into one Object() per row, the shape LoadFromArrays expects; the
    ''' first dimension is the row. A 2 by 3 array becomes a list of two arrays with three values
    ''' each.
    ''' </summary>
    Public Function GetDataColection(myArray As Double(,)) As List(Of Object())
        Dim data As New List(Of Object())
        For r As Integer = 0 To myArray.GetLength(0) - 1
            Dim rowValues(myArray.GetLength(1) - 1) As Object
            For c As Integer = 0 To myArray.GetLength(1) - 1
                rowValues(c) = myArray(r, c)
            Next
            data.Add(rowValues)
        Next
        Return data
    End Function

    ''' <summary>
    ''' Performs the same conversion for String arrays. The strings stay strings, so LoadFromArrays
    ''' writes them as text.
    ''' </summary>
    Public Function GetDataColection(myArray As String(,)) As List(Of Object())
        ' Conversion of 2D array into List(Of Object())
        Dim data As New List(Of Object())

        For r As Integer = 0 To myArray.GetLength(0) - 1
            Dim rowValues(myArray.GetLength(1) - 1) As Object
            For c As Integer = 0 To myArray.GetLength(1) - 1
                rowValues(c) = myArray(r, c)
            Next
            data.Add(rowValues)
        Next

        Return data
    End Function

    ''' <summary>
    ''' Builds a yield workbook with one sheet per name in PolePredloh, starting at index 1; index 0
    ''' is not used. The workbook at FullNameXLSX is opened and emptied first, so the new sheets do
    ''' not clash with old names. For each name, a node list and stream lists are built.
    ''' ZpracujProudy fills the input and output tables, RozdilProudu gives their difference, and
    ''' VytezkyDoEPPlus writes them. The file is then saved and handed to StartExcelViewer.
    ''' </summary>
    Public Sub ZalozVytezkyDoEPPlus(FullNameXLSX As String, PolePredloh() As String)
        Dim intUB As Integer = UBound(PolePredloh)
        Dim FiOutP As New FileInfo(FullNameXLSX)
        Using package As New ExcelPackage(FiOutP)
            ClearExcelPackage(package)  ' Empty sheets
            '
            Dim I As Integer = intUB - 1

            Dim s As Integer
            Dim ObsahMakrouzlu As String
            Dim Sheet As ExcelWorksheet

            Dim vSheet(I) As String
            Dim vTitle(I) As String
            Dim vaTit(I)() As String
            Dim vaIdx(I)() As Integer
            Dim vaCol(I)() As String
            Dim vaFrm(I)() As String
            Dim aaInp(I)(,) As String
            Dim aaOut2(I)(,) As String
            Dim aaDif2(I)(,) As String
            Dim Cls As String
            Dim strMsg As String

            For s = 1 To intUB
                ObsahMakrouzlu = PolePredloh(s)
                Sheet = package.Workbook.Worksheets.Add(ObsahMakrouzlu)
                ' Column A becomes a narrow margin, a quarter of column B's width rounded to a
                ' whole number. The tables start in column B.
                Sheet.Column(1).Width = CInt(Sheet.Column(2).Width / 4)
                '
                strMsg = "Calculating yields for " & ObsahMakrouzlu
                Call MessBar(G_CurForm, strMsg, MessBarType.Regular)
                Dim arrNod() As String = New String() {}
                ' When VytvorSeznamUzlu finds no node list for a name, that name's sheet stays
                ' added but empty.
                If (VytvorSeznamUzlu(ObsahMakrouzlu, arrNod)) Then
                    Dim intUB1 As Integer = UBound(arrNod)
                    '
                    Dim arrStm() As String
                    Dim arrDetails() As String
                    Dim aInp2(,) As String
                    Dim aOut2(,) As String
                    Dim aDif2(,) As String
                    If (VytvorSeznamProudu(arrNod, arrStm, arrDetails)) Then
                        ZpracujProudy(arrStm, aInp2)
                        ' Row 0 of each table is written by VytezkyDoEPPlus as the bold line after
                        ' the data rows. Its first cell receives a localized caption here.
                        aInp2(0, 0) = Msg(2212, -1)
                        Dim intUB2 As Integer = UBound(arrDetails)
                        ' aOut2 is sized before ZpracujProudy fills it: one row per entry of
                        ' arrDetails and nine columns, 0 to 8. aInp2 is passed without sizing.
                        ReDim aOut2(intUB2, 8)
                        ZpracujProudy(arrDetails, aOut2)
                        aOut2(0, 0) = Msg(2213, -1)
                        RozdilProudu(aInp2, aOut2, aDif2)
                        aDif2(0, 0) = Msg(447, -1)
                    End If
                    '---------------------------------------------------------
                    Cls = GetYieldMacroNode(arrNod)   ' Class of a macro node
                    Call VytezkyDoEPPlus(Sheet, Cls, aInp2, aOut2, aDif2, s - 1, vSheet, vTitle, vaIdx, vaTit, vaCol, vaFrm, aaInp, aaOut2, aaDif2)
                End If
            Next
            '
            package.Save()
            package.Dispose()

            ' The three calls in this order collect garbage, run pending finalizers, then collect
            ' whatever those finalizers released.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()

            ' The viewer starts only after saving, so it opens the finished file.
            StartExcelViewer(FullNameXLSX, ".XLSX")
        End Using
    End Sub

    ''' <summary>
    ''' Lays out one yield sheet. Rows 1 to 8 hold a header block in column B. From row 9 comes a
    ''' table with titles and units, then the input rows, the output rows and a difference line.
    ''' Each block ends with its bold row 0 summary and a thin bottom border. Columns are chosen and
    ''' ordered by intCol from YieldTabColumns, so output column i shows source column intCol(i).
    ''' </summary>
    Public Sub VytezkyDoEPPlus(ws As ExcelWorksheet, ObsahMakrouzlu As String, aInp(,) As String, aOut(,) As String, aDif(,) As String, SheetIdx As Integer,
                    ByRef vSheet() As String, ByRef vTitle() As String, ByRef aaIdx()() As Integer, ByRef aaTit()() As String, ByRef aaCol()() As String, ByRef aaFrm()() As String,
                    ByRef aaInp()(,) As String, ByRef aaOut()(,) As String, ByRef aaDif()(,) As String)
        Dim r As Integer
        Dim i As Integer
        Dim Radky As String = ""

        Dim strTit() As String = New String() {}
        Dim intCol() As Integer = New Integer() {}
        Dim strFrm() As String = New String() {}
        Dim strUnits() As String = New String() {}
        YieldTabColumns(strTit, strFrm, intCol, strUnits, Radky)
        '
        Dim Konec As String = GetAppDate(G_PeriodEnd)
        Dim TypInfo As String = "1"
        Dim Vymezeni As String = GetAppDate(G_PeriodStart) & " - " & GetAppDate(G_PeriodEnd)
        Dim DelkaVypoctu As String = Trim(Str(G_PeriodLen))
        ' For a one-day period, the range text is just the end date, with no dash.
        If G_PeriodLen = 1 Then Vymezeni = Konec
        Dim strActiveTo As String = Msg(992, -1)
        Dim strLenght As String = Msg(788, -1)
        '
        Dim strSheetName As String = ws.Name

        Dim Nacteno As String = Msg(1333, -1) & ":  " & GetAppDate(Now.Date) & " " & GetAppTime(Now)
        Dim GUIuser As String = Msg(1334, -1) & ": " & USR.ID
        Dim Project As String = GetTaskCapt(True, False)
        Dim Forma As String = PrunedText(Msg(2232, -1), "&") & ": " & Msg(51, -1) & " " & strSheetName & " " & ObsahMakrouzlu
        ' Popis zdroje dat v záhlaví
        Dim Tisk As Boolean = True
        ' iAS is the first table row. Every table row below it is iAS + nr2 plus an offset, and
        ' nr2 grows as each block is written.
        Dim iAS As Integer = 9  ' Řádek, začátek popisu
        Dim sngXX As Integer = 4
        Dim nr2 As Integer = 0
        Dim i1 As Integer
        For i = 0 To UBound(intCol)
            ' Row iAS + 1 gets the column titles and row iAS + 2 the units, both formatted with
            ' the first format, strFrm(0), and in bold.
            i1 = intCol(i)
            ' intCol selects and orders the columns of the source arrays. strTit and strUnits are
            ' indexed by the same source column.
            ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(1, i), strTit(i1), strFrm(0), True)
            ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(2, i), strUnits(i1), strFrm(0), True)
            ws.Cells(iAS + nr2, 2).Offset(2, i).Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        Next
        '  Kóty dolní čáry
        Dim r1 As Object = ws.Cells(iAS + nr2, 2).Offset(0, 0)
        Dim r2 As Object = ws.Cells(iAS + nr2, 2).Offset(0, UBound(intCol))
        Call DolniCara(ws, r1, r2, True)
        r1 = ws.Cells(iAS + nr2, 2).Offset(2, 0)
        r2 = ws.Cells(iAS + nr2, 2).Offset(2, UBound(intCol))
        Call DolniCara(ws, r1, r2, True)
        '------------- network input
        nr2 = nr2 + 3
        ' Input data start one row below the units. With iAS 9 and nr2 3, data row r lands on
        ' sheet row 12 + r, so the first is row 13.
        For i = 0 To UBound(intCol)
            i1 = intCol(i)
            For r = 1 To UBound(aInp)
                ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(r, i), aInp(r, i1), strFrm(i1), False)
            Next
        Next
        ' nr2 skips the data rows and one blank row. With UBound(aInp) = 4 the data fill rows 13
        ' to 16 and the summary row 0 goes to row 18.
        nr2 = nr2 + UBound(aInp) + 1 + 1
        For i = 0 To UBound(intCol)
            i1 = intCol(i)
            ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(0, i), aInp(0, i1), strFrm(i1), True)
        Next
        Call DolniCara(ws, ws.Cells(iAS + nr2, 2).Offset(0, 0), ws.Cells(iAS + nr2, 2).Offset(0, UBound(intCol)), False)
        ' ------------- network output
        nr2 = nr2 + 1
        ' The output block starts right below the input summary, and its data again sit at offset
        ' r from this base row.
        For i = 0 To UBound(intCol)
            i1 = intCol(i)
            For r = 1 To UBound(aOut)
                ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(r, i), aOut(r, i1), strFrm(i1), False)
            Next
        Next
        nr2 = nr2 + UBound(aOut) + 1 + 1
        For i = 0 To UBound(intCol)
            i1 = intCol(i)
            ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(0, i), aOut(0, i1), strFrm(i1), True)
        Next
        Call DolniCara(ws, ws.Cells(iAS + nr2, 2).Offset(0, 0), ws.Cells(iAS + nr2, 2).Offset(0, UBound(intCol)), False)
        ' ------------- differences
        nr2 = nr2 + 2
        ' Two rows below the output summary, only row 0 of the differences is written, as one bold
        ' line.
        For i = 0 To UBound(intCol)
            i1 = intCol(i)
            ZapisHodnotu(ws, ws.Cells(iAS + nr2, 2).Offset(0, i), aDif(0, i1), strFrm(i1), True)
        Next
        Call DolniCara(ws, ws.Cells(iAS + nr2, 2).Offset(0, 0), ws.Cells(iAS + nr2, 2).Offset(0, UBound(intCol)), False)
        ' -------------------------------------------------------------------------------------
        Call LevaCara(ws, ws.Cells(iAS + 0, 2).Offset(1, 0), ws.Cells(iAS + nr2, 2).Offset(0, 0), False)
        ' Besides the border left of the first column, vertical borders run from the title row
        ' down to the difference line left of columns at offsets 1, 3, 5 and so on, stopping
        ' before the last column.
        For i = 1 To UBound(intCol) - 1
            Call LevaCara(ws, ws.Cells(iAS + 0, 2).Offset(1, 2 * i - 1), ws.Cells(iAS + nr2, 2).Offset(0, 2 * i - 1), False)
        Next
        ' Radky is an address string returned by YieldTabColumns, and only those cells are
        ' measured for the autofit.
        ws.Cells(Radky).AutoFitColumns()
        ' The header block hangs off B1. The caption goes to B1, the load time to row 2 with the
        ' user four columns further right in column F, the project to row 4 and the form caption
        ' to row 5.
        With ws.Cells(1, 2)
            .Value = GetAppCapt(True)
            .Style.Font.Size = 12
            .Style.Font.Bold = True
            '
            .Offset(1, 0).Value = Nacteno
            .Offset(1, 0).Style.Font.Bold = False
            .Offset(1, sngXX).Value = GUIuser
            .Offset(1, sngXX).Style.Font.Bold = False
            .Offset(2, sngXX).Value = ""
            .Offset(2, sngXX).Style.Font.Bold = False
            '
            .Offset(3, 0).Value = Project
            .Offset(3, 0).Style.Font.Size = 11
            .Offset(3, 0).Style.Font.Bold = True
            .Offset(4, 0).Value = Forma
            .Offset(4, 0).Style.Font.Size = 11
            .Offset(4, 0).Style.Font.Bold = True
            .Offset(4, 0).Style.Font.UnderLine = False
            ' The labels go to B7 and B8. Their values depend on which of the two global options
            ' are set.
            ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 0), strActiveTo & ":", strFrm(0), True)
            ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 0), strLenght & ":", strFrm(0), True)
            ' With both options, the end date and the fixed type text "1" go to column C, and the
            ' period and its length go to column G. With only the closing-day option, the period
            ' goes to column E. Otherwise the period and its length go to column C.
            If G_PlusClosingDay And G_PlusMeasuredData Then
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 1), Konec, strFrm(0), False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 1), TypInfo, "0", False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 5), Vymezeni, strFrm(0), False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 5), DelkaVypoctu, "0", False)
            ElseIf G_PlusClosingDay Then
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 1), Konec, strFrm(0), False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 1), TypInfo, "0", False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 3), Vymezeni, strFrm(0), False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 3), DelkaVypoctu, "0", False)
            ElseIf G_PlusMeasuredData Then
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 1), Vymezeni, strFrm(0), False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 1), DelkaVypoctu, "0", False)
            Else
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(6, 1), Vymezeni, strFrm(0), False)
                ZapisHodnotu(ws, ws.Cells(1, 2).Offset(7, 1), DelkaVypoctu, "0", False)
            End If
        End With
        ws.Cells("A1").Value = ws.Cells("A1").Value   ' Finish formatting

    End Sub

    ''' <summary>
    ''' Writes one value into the cell whose address is Bunka.ToString(), so Bunka must be a cell or
    ''' range whose text is an address. With text format "@" or non-numeric input, the value is
    ''' written as it is, with that format. Numeric input is converted to Double and compared with
    ''' two marker values: G_MissValMark becomes a blank text cell and G_NonmeasMark the text "N",
    ''' both right aligned. Any other number is written as a number with vntFormat, so "12.5" with
    ''' "0.0" is stored as the number 12.5.
    ''' </summary>
    Public Sub ZapisHodnotu(ws As ExcelWorksheet, Bunka As Object, vntVstup As Object, vntFormat As String, Optional blnBold As Boolean = False)
        ' Zapis hodnoty 
        Dim dblCount As Double
        With ws.Cells(Bunka.ToString)
            ' Write to Cell(s)
            If vntFormat = "@" Or Not IsNumeric(vntVstup) Then
                .Value = vntVstup
                .Style.Font.Bold = blnBold
                .Style.Numberformat.Format = vntFormat.ToString
                Exit Sub
            End If
            '  jinak se jedná o hodnotu
            dblCount = CDbl(vntVstup)
            Select Case dblCount
                Case G_MissValMark
                    .Style.Numberformat.Format = "@"
                    .Value = " "
                    .Style.Font.Bold = blnBold
                    .Style.HorizontalAlignment = ExcelHorizontalAlignment.Right
                Case G_NonmeasMark
                    .Style.Numberformat.Format = "@"
                    .Value = "N"
                    .Style.Font.Bold = blnBold
                    .Style.HorizontalAlignment = ExcelHorizontalAlignment.Right
                Case Else
                    .Value = dblCount
                    .Style.Font.Bold = blnBold
                    .Style.Numberformat.Format = vntFormat.ToString
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Puts a thin bottom border under the cells from Range1's column to Range2's column on one
    ''' row. Both CellPosition calls write r_start, so the row is taken from Range2; callers pass
    ''' two cells on the same row.
    ''' </summary>
    Public Sub DolniCara(ws As ExcelWorksheet, Range1 As Object, Range2 As Object, parBold As Boolean)
        ' Bottom line - range string Start:End
        Dim r_start As Integer, c_start As Integer
        Dim c_end As Integer
        '
        Call CellPosition(ws, Range1.ToString, r_start, c_start)
        Call CellPosition(ws, Range2.ToString, r_start, c_end)
        With ws.Cells(r_start, c_start, r_start, c_end)
            .Style.Border.Bottom.Style = ExcelBorderStyle.Thin
        End With
    End Sub

    ''' <summary>
    ''' Puts a thin left border on Range1's column, from Range1's row down to Range2's row. The
    ''' column comes from Range1 alone.
    ''' </summary>
    Public Sub LevaCara(ws As ExcelWorksheet, Range1 As Object, Range2 As Object, parBold As Boolean)
        ' Vertical line on the left, from range1 to range2
        Dim r_start As Integer, r_end As Integer, c_start As Integer
        Dim c_end As Integer
        '
        Call CellPosition(ws, Range1.ToString, r_start, c_start)
        Call CellPosition(ws, Range2.ToString, r_end, c_end)
        With ws.Cells(r_start, c_start, r_end, c_start)
            .Style.Border.Left.Style = ExcelBorderStyle.Thin
        End With
    End Sub

    ''' <summary>
    ''' Draws a thin diagonal line across one cell in LColor. When blnDown is True the line runs
    ''' from top-left to bottom-right.
    ''' </summary>
    Public Sub DiagonalniCara(ws As ExcelWorksheet, cellAdr As String, LColor As Color, blnDown As Boolean)
        Dim cell As ExcelRange
        cell = ws.Cells(cellAdr)
        cell.Style.Border.Diagonal.Style = ExcelBorderStyle.Thin
        cell.Style.Border.DiagonalDown = blnDown     ' or False for up
        cell.Style.Border.Diagonal.Color.SetColor(LColor)
    End Sub

    ''' <summary>
    ''' Adds a data bar rule whose length is scaled linearly between the fixed numbers Perc0Val and
    ''' Perc100Val, not between the range's own minimum and maximum. Example: with 0 and 1.8, a cell
    ''' holding 0.9 shows a half-length bar.
    ''' </summary>
    Public Sub AddEPPlusDatabar(ws As ExcelWorksheet, cellAddr As String, BColor As Color, Perc100Val As Double, Optional Perc0Val As Double = 0.0)
        ' Adding DataBar into range
        Dim rng As New ExcelAddress(cellAddr)
        Dim db As IExcelConditionalFormattingDataBarGroup = ws.ConditionalFormatting.AddDatabar(rng, BColor)
        db.HighValue.Type = eExcelConditionalFormattingValueObjectType.Num
        db.HighValue.Value = Perc100Val
        db.LowValue.Type = eExcelConditionalFormattingValueObjectType.Num
        db.LowValue.Value = Perc0Val
    End Sub

    ''' <summary>
    ''' Adds a three-light icon set to the range with fixed numeric thresholds of 5, 70 and 90 for
    ''' the three icons. The icon shows together with the cell value.
    ''' </summary>
    Public Sub AddEPPlusTrafficLights(ws As ExcelWorksheet, cellAddr As String, Perc100Val As Double, Optional MinVal As Double = 0.0)
        ' Adding traffic lights icon set into range
        Dim rng As ExcelRange = ws.Cells(cellAddr)
        Dim db As IExcelConditionalFormattingThreeIconSet(Of eExcelconditionalFormatting3IconsSetType) = rng.ConditionalFormatting.AddThreeIconSet(eExcelconditionalFormatting3IconsSetType.TrafficLights1)
        db.Icon1.Type = eExcelConditionalFormattingValueObjectType.Num
        db.Icon1.Value = 5.0
        db.Icon2.Type = eExcelConditionalFormattingValueObjectType.Num
        db.Icon2.Value = 70.0
        db.Icon3.Type = eExcelConditionalFormattingValueObjectType.Num
        db.Icon3.Value = 90.0
        db.Reverse = False
        db.ShowValue = True
    End Sub

    ''' <summary>
    ''' Tests whether another process holds the file by opening it for read and write with no
    ''' sharing. Success means it is free and gives False. An IOException means it is in use and
    ''' gives True, with an optional beep and a message box naming the file. A missing file counts
    ''' as not open. Exceptions other than IOException are not caught.
    ''' </summary>
    Public Function IsEPPlusOpen(filePath As String, Optional ShowInfo As Boolean = False) As Boolean
        Dim fi As FileInfo = New FileInfo(filePath)
        If Not fi.Exists Then
            Return False    ' The file does not exist
        Else
            Try
                Using stream As FileStream = fi.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    ' If we came this far, then file is not open
                End Using
                Return False
            Catch ex As IOException
                If ShowInfo Then
                    ErrBeep()
                    Dim ErMsg As String = Msg(404, -1) & " '" & filePath & "' " & Msg(407, -1)
                    MsgBox(ErMsg, vbExclamation)
                End If
                Return True ' Could not open file - it is open
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns True when the file is missing or EPPlus can load it. An IOException while loading
    ''' gives False and, with ShowInfo, a beep and a message. The package is opened and disposed
    ''' without saving, so the file is not changed.
    ''' </summary>
    Public Function IsEPPlusClosed(filePath As String, Optional ShowInfo As Boolean = False) As Boolean
        ' EPPlus based check - whether the file can be opened
        Dim fi As New FileInfo(filePath)
        If Not fi.Exists Then
            Return True    ' True = nothing hinders, file doesn't exist
        End If
        Try
            Using package As New ExcelPackage(fi)
                ' Don't do anything - just open and close the file
            End Using
            Return True     ' True = nothing hinders, file is closed

        Catch ex As IOException
            If ShowInfo Then
                ErrBeep()
                MsgBox(Msg(1946, -1), vbExclamation)
            End If
            Return False    ' False = file is open, cannot write
        End Try
    End Function

    ''' <summary>
    ''' Checks whether a workbook contains a sheet named Sheet. With JustCheckIt False, a missing
    ''' sheet is added to the loaded package and the result is True. The package is not saved, so
    ''' that added sheet exists only in memory. A missing file or an IOException gives False.
    ''' </summary>
    Public Function IsEPPlusSheet(filePath As String, Sheet As String, JustCheckIt As Boolean, Optional ShowInfo As Boolean = False) As Boolean
        ' EPPlus based check if a worksheet exists
        Dim fi As New FileInfo(filePath)
        If Not fi.Exists Then Return False
        Try
            Dim ws As ExcelWorksheet = Nothing
            Using package As New ExcelPackage(fi)
                ws = package.Workbook.Worksheets(String.Format("{0}", Sheet))
                If Not JustCheckIt Then
                    If ws Is Nothing Then
                        ' If worksheet does not exist, then create it 
                        ws = package.Workbook.Worksheets.Add(String.Format("{0}", Sheet))
                    End If
                End If
            End Using
            Return ws IsNot Nothing ' True if WorkSheet exists

        Catch ex As IOException
            If ShowInfo Then
                ErrBeep()
                MsgBox(Msg(1946, -1), vbExclamation)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every worksheet of the package, always the last one, so no index shifts for the
    ''' sheets still to be deleted; the loop ends when Count reaches 0. The package itself stays
    ''' open.
    ''' </summary>
    Public Sub ClearExcelPackage(ByRef ExcPack As ExcelPackage)
        ' Delete all sheets from an ExcelPackage
        Dim ws As ExcelWorksheets = ExcPack.Workbook.Worksheets
        Do While ws.Count > 0
            ws.Delete(ws.Count)
        Loop
        ws = Nothing
    End Sub

    ''' <summary>
    ''' Exports a set of 2D string arrays, one per sheet name in vSheet, into the workbook
    ''' G_Exc.FullNameXLSX. The workbook is emptied first, then filled, saved and opened with
    ''' StartExcelViewer. Each sheet gets a title block in rows 1 to 5, a bold autofiltered header
    ''' on row HeadLines, the data below it, column formats from vvFrm, and panes frozen below the
    ''' header. Errors are reported through ShowErrorNET. Once the package is open, the Finally
    ''' block always resets the cursor and forces garbage collection.
    ''' </summary>
    Public Sub SaveSheetsEPPlus(Frm As Form, vTitle() As String, vSheet() As String, vvCol()() As String, vvFrm()() As String, vaArr2D()(,) As String, HeadLines As Integer)
        Dim dblVal As Double
        G_Exc.FullNameXLSX = IO.Path.Combine(G_Exc.PathXLS, (G_Exc.JustNameXLS & ".XLSX"))
        ' IsEPPlusClosed shows its own message when the file is in use, so this exit needs none.
        If Not IsEPPlusClosed(G_Exc.FullNameXLSX, True) Then Exit Sub ' Dont open running

        CursorWait2Current()
        Dim c As Integer
        Dim inCols As Integer
        Dim UpCols As Integer
        Dim UpRows As Integer
        Dim LastRow As Integer
        Dim ColWidth As Single

        Dim HlCap As String
        Dim UserName As String
        Dim GUIinfo As String
        '
        Dim ORG_BalTime2 As String
        Dim vntFrm As Object
        Dim vntCol As Object
        ' -----------------------------------------
        Dim FiOutP As New FileInfo(G_Exc.FullNameXLSX)
        Using package As New ExcelPackage(FiOutP)
            ' Emptying the opened workbook lets sheets be added again under names the file already
            ' used.
            ClearExcelPackage(package)  ' Empty all sheets
            '
            Try
                Dim LastSheet As Integer = -1
                ' Exit Try leaves the Try block without writing any sheet. The Finally part still
                ' runs, and the package is not saved.
                If vSheet Is Nothing OrElse Not IsArrayOK(vaArr2D) Then Exit Try
                Call MessBar(Frm, Msg(1519, -1), MessBarType.Regular)
                LastSheet = vSheet.GetUpperBound(0)
                ' vTitle and vaArr2D are resized to match vSheet. ReDim Preserve keeps the
                ' existing entries and adds empty ones.
                ReDim Preserve vTitle(LastSheet)
                ReDim Preserve vaArr2D(LastSheet)
                Dim vsCol(LastSheet) As String
                Dim vsFrm(LastSheet) As String
                Dim strRange As String

                ' Sheets are added from the last index to the first, so the first entry of vSheet
                ' ends up as the last tab. Entries with an empty name are skipped.
                For i = LastSheet To 0 Step -1
                    If vSheet(i) = "" Then Continue For
                    Dim Sheet As ExcelWorksheet = package.Workbook.Worksheets.Add(vSheet(i))
                    Dim arr2D(,) As String = vaArr2D(i)
                    If IsArray(arr2D) Then
                        ' UpCols counts the data columns (the first dimension) and is never below
                        ' 3.
                        UpCols = UBound(arr2D) + 1
                        If UpCols <= 2 Then
                            UpCols = 3
                        End If
                        ' arr2D is column-major: its first dimension counts columns and its second
                        ' counts rows. An array sized (2, 9) gives UpCols 3 and UpRows 10, and
                        ' with HeadLines 7 the last data row is 17.
                        UpRows = UBound(arr2D, 2) + 1
                        LastRow = UpRows + HeadLines
                        '-------------------------
                        vsCol = vvCol(i)
                        vsFrm = vvFrm(i)
                        ' GetExcelWholeArr builds the complete sheet image including the header
                        ' lines. LastRow is then reset to that array's upper bound, which the fill
                        ' range below uses as its row count.
                        Dim ArrExc(,) As String = GetExcelWholeArr(HeadLines, LastRow, UpCols, vsCol, vsFrm, arr2D)
                        LastRow = UBound(ArrExc)
                        ' A leading apostrophe marks a text entry for Excel, which drops it; the
                        ' cells written here take the text without it.
                        For Each r In Enumerable.Range(0, ArrExc.GetLength(0))
                            For Each c2 In Enumerable.Range(0, ArrExc.GetLength(1))
                                If Left(ArrExc(r, c2), 1) = "'" Then ArrExc(r, c2) = Mid(ArrExc(r, c2), 2)
                            Next
                        Next
                        ' Set cells number format
                        For c = 1 To GetMin(New Integer() {UpCols, UBound(vsFrm)})
                            ' Each column from 1 to the smaller of UpCols and the last format
                            ' index gets its number format over a range that starts on the first
                            ' data row below HeadLines.
                            vntCol = Sheet.Cells(HeadLines + 1, c)
                            vntFrm = Sheet.Cells(HeadLines + 1, c).Offset(arr2D.GetUpperBound(0), 0)
                            strRange = ConvertColNumberToLetter(c) & CStr(HeadLines + 1) & ":" &
                                       ConvertColNumberToLetter(c) & CStr(HeadLines + 1 + arr2D.GetUpperBound(0) + 1)
                            Sheet.Cells(strRange).Style.Numberformat.Format = vsFrm(c)   ' column text format
                        Next
                        '
                        Dim blnFmt As Boolean = True
                        ' blnFmt stays True only when every column from 1 on has a non-empty
                        ' format other than "@", meaning the whole data block is numeric. Only
                        ' then is the block reloaded as numbers below.
                        For c = 1 To vsFrm.GetUpperBound(0)
                            If String.IsNullOrEmpty(vsFrm(c)) OrElse vsFrm(c) = "@" Then
                                blnFmt = False : Exit For
                            End If
                        Next
                        ' Set format
                        For c = 1 To vsFrm.GetUpperBound(0)
                            vntCol = Sheet.Cells(HeadLines, c)
                            vntFrm = Sheet.Cells(HeadLines, c).Offset(Math.Max(arr2D.GetUpperBound(0), 0), 1)
                            strRange = String.Format("{0}:{1}", vntCol, vntFrm)
                            Sheet.Cells(strRange).Style.Numberformat.Format = vsFrm(c)   ' column text format
                        Next
                        '
                        vntCol = Sheet.Cells(1, 1)                                      ' first cell in the range
                        vntFrm = Sheet.Cells(1, 1).Offset(LastRow - 1, UpCols - 1)      ' final cell in the range
                        strRange = String.Format("{0}:{1}", vntCol, vntFrm)
                        ' All texts, headers included, are written first, numbers as numbers in the
                        ' columns not formatted as text ("@"). The numeric pass below then overwrites
                        ' the data block.
                        Sheet.Cells(strRange).Value = GetObjectArray(ArrExc, vsFrm)
                        If blnFmt Then
                            ' Set all cells a Num format
                            Dim c0 As Integer = arr2D.GetUpperBound(0)
                            Dim r0 As Integer = arr2D.GetUpperBound(1)
                            ' pr records, as (column, row) pairs, the data positions whose text
                            ' IsAppDbl cannot read. k is the last used pair index and stays -1
                            ' when every value is numeric.
                            Dim pr(,) As Integer = New Integer(1, 0) {}
                            ' dblArr is row-major, the transpose of arr2D, because LoadFromArrays
                            ' expects one array per row. A position that is not a number stays 0
                            ' until it is blanked below.
                            Dim dblArr(r0, c0) As Double
                            Dim k As Integer = -1
                            For y = 0 To c0
                                For x = 0 To r0
                                    If IsAppDbl(arr2D(y, x), dblVal) Then
                                        dblArr(x, y) = dblVal
                                    Else
                                        ' Remember the position
                                        k += 1
                                        ' ReDim Preserve can only change the last dimension, which
                                        ' is why the pairs grow along the second index.
                                        ReDim Preserve pr(1, k)
                                        pr(0, k) = y
                                        pr(1, k) = x
                                    End If
                                Next
                            Next
                            ' Copy data to Range
                            vntCol = Sheet.Cells(HeadLines + 1, 1)                               ' first cell in the Range
                            vntFrm = Sheet.Cells(HeadLines + 1, 1).Offset(r0, c0)   ' final cell in the Range
                            ' The numeric block is loaded from column A of the first data row,
                            ' across c0 + 1 columns and down r0 + 1 rows, and replaces the text
                            ' written just before.
                            Dim D As List(Of Object()) = GetDataColection(dblArr)
                            Sheet.Cells(String.Format("{0}:{1}", vntCol, vntFrm)).LoadFromArrays(D)
                            '
                            ' Then virtual blank cells
                            If k > -1 Then
                                For f = 0 To k
                                    vntFrm = Sheet.Cells(HeadLines + 1, 1).Offset(pr(1, f), pr(0, f))
                                    strRange = String.Format("{0}:{1}", vntFrm, vntFrm)
                                    Sheet.Cells(strRange).Value = ""
                                Next
                            End If
                        End If
                        ' Headlines - Sheet(1)
                        vntCol = Sheet.Cells(HeadLines, 1)                           ' first cell in the range
                        ' The header row is bold and carries the AutoFilter across UpCols columns.
                        vntFrm = Sheet.Cells(HeadLines, 1).Offset(0, UpCols - 1)    ' final cell in the range
                        strRange = String.Format("{0}:{1}", vntCol, vntFrm)
                        Sheet.Cells(strRange).Style.Font.Bold = True        ' Set for a font bold
                        Sheet.Cells(strRange).AutoFilter = True             ' Set AutoFilter (TrueFalse)
                        ' Set automatic width for LabelNames
                        vntCol = Sheet.Cells(HeadLines + 1, 1)                          ' first cell in the range
                        vntFrm = Sheet.Cells(HeadLines, 1).Offset(arr2D.GetUpperBound(1) + 2, UpCols - 1)      ' final cell in the range
                        strRange = String.Format("{0}:{1}", vntCol, vntFrm)
                        Sheet.Cells(strRange).AutoFitColumns()
                        Sheet.Cells(strRange).Style.WrapText = False
                        Sheet.Cells(strRange).Style.HorizontalAlignment = ExcelHorizontalAlignment.Right
                        ' Column A is left aligned text
                        vntFrm = Sheet.Cells(HeadLines, 1).Offset(arr2D.GetUpperBound(1) + 2, 1)
                        strRange = String.Format("{0}:{1}", vntCol, vntFrm)
                        Sheet.Cells(strRange).Style.HorizontalAlignment = ExcelHorizontalAlignment.Left
                        ' Task caption without the balance time
                        ORG_BalTime2 = BDT.BalTime2
                        ' BalTime2 is blanked only while GetTaskCapt builds the caption and is
                        ' then restored, so the global keeps its value after this block. Without a
                        ' task name the caption stays empty.
                        BDT.BalTime2 = ""
                        HlCap = GetTaskCapt(True, True)
                        If WRK.JustName = "" Then HlCap = ""
                        BDT.BalTime2 = ORG_BalTime2
                        ' Finds the largest column count, from 10 down to 4, whose columns 1 to
                        ' inCols measure less than 300 pixels together. If none does, inCols keeps
                        ' 4, the last value tried. Example: with 64-pixel columns, 5 columns give
                        ' 320 and 4 give 256, so inCols is 4.
                        For c = 10 To 4 Step -1
                            inCols = c
                            ColWidth = GetCellHoriz(Sheet, 1, inCols)
                            If ColWidth < 300 Then Exit For
                        Next
                        ' The title rows are merged across A to F, and the load time across A2:C2.
                        ' A merged range shows the value of its first cell, so each value is
                        ' written to column A.
                        Sheet.Cells("A1:F1").Merge = True
                        Sheet.Cells("A1").Value = GetAppCapt(True)
                        Sheet.Cells("A1").Style.Font.Size = 12
                        Sheet.Cells("A1").Style.Font.Bold = True
                        '
                        ORG_BalTime2 = Msg(1333, -1) & ":  " & GetAppDate(Now.Date) & " " & GetAppTime(Now)
                        Sheet.Cells("A2:C2").Merge = True
                        Sheet.Cells("A2").Value = ORG_BalTime2
                        Sheet.Cells("A4:F4").Merge = True
                        Sheet.Cells("A4").Value = HlCap
                        Sheet.Cells("A4").Style.Font.Size = 11
                        Sheet.Cells("A4").Style.Font.Bold = True
                        Sheet.Cells("A5:F5").Merge = True
                        Sheet.Cells("A5").Value = vTitle(i)
                        Sheet.Cells("A5").Style.Font.Size = 11
                        Sheet.Cells("A5").Style.Font.Bold = True
                        Sheet.Cells("A5").Style.Font.UnderLine = False
                        '
                        UserName = ""
                        If USR.ID <> "" Then UserName = Msg(1334, -1) & ": " & USR.ID
                        GUIinfo = ""
                        ' The user line sits on row 2, inCols columns right of A, merged over
                        ' three columns. Row 3 in that column receives the empty GUIinfo text.
                        vntCol = Sheet.Cells(1, 1).Offset(1, inCols)                   ' first cell in the range
                        vntFrm = Sheet.Cells(1, 1).Offset(1, inCols + 2)               ' final cell in the range
                        Sheet.Cells(String.Format("{0}:{1}", vntCol, vntFrm)).Merge = True
                        Sheet.Cells(1, 1).Offset(1, inCols).Value = UserName
                        Sheet.Cells(1, 1).Offset(2, inCols).Value = GUIinfo
                        Sheet.Cells(1, 1).Offset(1, inCols).Style.Font.Bold = False
                        Sheet.Cells(1, 1).Offset(1, 0).Style.Font.Bold = False
                        Sheet.Cells(1, 1).Offset(2, inCols).Style.Font.Bold = False
                        ' Freezing at row HeadLines + 1 and column 1 keeps the title block and the
                        ' header row visible while scrolling, with no frozen columns.
                        Sheet.View.FreezePanes(HeadLines + 1, 1)
                        Sheet.Cells("A1").Value = Sheet.Cells("A1").Value   ' Finish formatting
                    End If
                Next
                '
                Call MessBar(Frm, "", MessBarType.Regular)
                CursorDefault2Current()
                package.Save()
                package.Dispose()

                Call StartExcelViewer(G_Exc.FullNameXLSX, ".XLSX")
            Catch ex As Exception
                Call MessBar(Frm, "", MessBarType.Regular)
                ShowErrorNET("SaveSheetsEPPlus", ex, "")
                package.Dispose()
            Finally
                CursorDefault2Current()
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Opens the file with its associated program when an Excel viewer is present. Otherwise the
    ''' file is converted to HTML and the HTML is opened. Nothing opens when no HTML file was
    ''' produced, nor when no program here opens the document (as with no viewer found: the file
    ''' stays written and no error is shown).
    ''' </summary>
    Public Sub StartExcelViewer(FullNameXLSX As String, Optional Ext As String = ".XLSX")
        Dim blnOK As Boolean = HasExcelViewer(Ext)
        If blnOK Then
            OpenDocument(FullNameXLSX)
        Else        ' If no Excel, try to find Libre viewers
            Dim HtmlPath As String = ""
            ConvertXlsxToHtml(FullNameXLSX, HtmlPath)
            If HtmlPath = "" Then Exit Sub  ' Not found any viewer
            OpenDocument(HtmlPath)
        End If
    End Sub

    ''' <summary>
    ''' Opens a document with the program the system associates with it. Mono without a desktop
    ''' handler refuses a document that is not a program ("Access denied").
    ''' </summary>
    Private Sub OpenDocument(ByVal FullName As String)
        ' Only Win32Exception is caught; any other exception from Process.Start passes to the
        ' caller.
        Try
            Process.Start(FullName)
        Catch ex As System.ComponentModel.Win32Exception
            ' As with no viewer found: the file stays where it was written.
        End Try
    End Sub

    ''' <summary>
    ''' Writes a correlation matrix from vntArr2D to a single sheet of G_Exc.FullNameXLSX; row 0
    ''' holds headers, column 1 holds labels and the value columns start at 2. The values go into a
    ''' block starting in column C, and the header labels are rotated 90 degrees. The diagonal is
    ''' blanked and struck through in red, and each other value gets a data bar coloured and scaled
    ''' by its absolute size. A legend of the four bands follows below. The workbook is emptied
    ''' first and is saved and opened in the Finally block, so it is written and shown even after an
    ''' error.
    ''' </summary>
    Public Sub CorrelationsToEPPlus(ByRef Frm As Form, strTitle As String, strSheet As String, strCol() As String, strFrm() As String, ByRef vntArr2D(,) As String, Optional HeadLines As Integer = 7)
        ' Layout settings
        Dim r As Integer
        Dim c As Integer
        Dim dblVal As Double
        Dim inCols As Integer
        Dim ColWidth As Integer
        '
        Dim HlCap As String
        Dim UserName As String
        Dim GUIinfo As String
        Dim ORG_BalTime2 As String
        Dim CapR2 As String = "R²"
        ' CapR2bold is the legend label with vertical bars around R².
        Dim CapR2bold As String = "|" & CapR2 & "|"
        ' Exit sub if missing array
        If IsNothing(vntArr2D) Then Exit Sub
        G_Exc.FullNameXLSX = IO.Path.Combine(G_Exc.PathXLS, (G_Exc.JustNameXLS & ".XLSX"))
        If Not IsEPPlusClosed(G_Exc.FullNameXLSX, True) Then
            Exit Sub ' Don't open running
        End If
        ' IsReportKilled must succeed before any sheet is touched; otherwise the routine leaves
        ' without writing.
        If Not IsReportKilled(Frm, ".XLSX") Then Exit Sub
        CursorWait2Current()

        Dim FiOutP As New FileInfo(G_Exc.FullNameXLSX)
        Using package As New ExcelPackage(FiOutP)
            ClearExcelPackage(package)  ' Empty all sheets
            Dim Sheet As ExcelWorksheet = package.Workbook.Worksheets.Add(strSheet)
            Try
                Call MessBar(Frm, Msg(1519, -1), MessBarType.Regular)
                Dim R2w As Integer = 15     ' Row height
                Dim arr2Dt(,) As String = vntArr2D
                ' inColC is the number of rows plus 2 and serves as the column offset of the last
                ' header cell. For three variables with upper bounds (3, 5), inColC is 5, UpRows
                ' is 3 and UpCols is 5.
                Dim inColC As Integer = UBound(arr2Dt) + 2
                Dim UpRows As Integer = arr2Dt.GetUpperBound(0)
                Dim UpCols As Integer = arr2Dt.GetUpperBound(1)
                '---------------------------------------------------------------------------------------
                arr2Dt(0, UpCols) = strCol(strCol.GetUpperBound(0))
                ' Last column is different than one in CSV file
                '----------------------------------------------------------------------------------------------
                ' Find out whether the values are numeric
                Dim dblArr(UpRows - 1, UpCols - 2) As Double
                Dim pr(1, 0) As Integer
                Dim k As Integer = -1
                ' Here we specify a two-dimensional array
                For y = 1 To UpRows
                    For x = 2 To UpCols
                        If IsAppDbl(arr2Dt(y, x), dblVal) Then
                            dblArr(y - 1, x - 2) = dblVal
                        Else
                            ' Remember the position
                            k = k + 1
                            ' Only the last dimension of pr can grow with ReDim Preserve, so each
                            ' position is stored as a column of two values: the row, then the
                            ' column.
                            ReDim Preserve pr(1, k)
                            pr(0, k) = y
                            pr(1, k) = x
                        End If
                    Next
                Next
                ' Copy data to Range
                Dim vntCol As Object = Sheet.Cells(HeadLines + 1, 1).Offset(0, 2)           ' first cell in the Range
                Dim vntFrm As Object = Sheet.Cells(HeadLines + 1, 1).Offset(UpRows - 1, UpCols)     ' Final cell in the Range
                Dim D As List(Of Object()) = GetDataColection(dblArr)
                Sheet.Cells(String.Format("{0}:{1}", vntCol, vntFrm)).LoadFromArrays(D)
                Sheet.Cells(String.Format("{0}:{1}", vntCol, vntFrm)).Style.Numberformat.Format = "0.00"
                '
                ' If not numeric, then virtually empty cells
                Dim RangeName As String
                If k > -1 Then
                    For f = 0 To k
                        ' Array row y and column x map back to the sheet as offset (y - 1, x) from
                        ' column A of the first data row, the same layout as the numeric load.
                        vntFrm = Sheet.Cells(HeadLines + 1, 1).Offset(pr(0, f) - 1, pr(1, f))
                        RangeName = String.Format("{0}:{1}", vntFrm, vntFrm)
                        Sheet.Cells(RangeName).Value = ""
                    Next
                End If
                ' Headlines - Sheet(1)
                vntCol = Sheet.Cells(HeadLines, 1)                           ' first cell in the range
                ' The header row spans from A to inColC columns right of it, and all its cells are
                ' bold, centred, bottom aligned and rotated 90 degrees.
                vntFrm = Sheet.Cells(HeadLines, 1).Offset(0, inColC)    ' final cell in the range
                RangeName = String.Format("{0}:{1}", vntCol, vntFrm)
                Sheet.Cells(RangeName).Style.Font.Bold = True        ' Set for a font bold
                With Sheet.Cells(RangeName)
                    .Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
                    .Style.VerticalAlignment = ExcelVerticalAlignment.Bottom
                    .Style.TextRotation = 90
                    .Style.ShrinkToFit = False
                    .Merge = False

                    .Style.WrapText = False
                End With
                '
                For c = 1 To UBound(arr2Dt)
                    ' Header labels come from column 1 of each data row. Column C carries the
                    ' label of row 1, D the label of row 2 and so on, mirroring the row labels in
                    ' column B.
                    Sheet.Cells(HeadLines, 1).Offset(0, 1 + c).Value = arr2Dt(c, 1)
                Next
                ' The last header cell holds the caption placed into row 0 of the last array
                ' column, and it is not rotated.
                Sheet.Cells(HeadLines, 1).Offset(0, inColC).Value = arr2Dt(0, inColC)
                Sheet.Cells(HeadLines, 1).Offset(0, inColC).Style.TextRotation = 0
                Sheet.Cells(HeadLines, 1).Offset(1, 1).Style.Font.Bold = True
                ' Column A
                For r = 1 To arr2Dt.GetUpperBound(0)
                    ' Each data row gets its running number centred in column A, its bold label in
                    ' column B and the fixed height R2w of 15 points.
                    Sheet.Cells(HeadLines, 1).Offset(r, 0).Value = r
                    Sheet.Cells(HeadLines, 1).Offset(r, 0).Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
                    Sheet.Cells(HeadLines, 1).Offset(r, 1).Style.Font.Bold = True
                    Sheet.Cells(HeadLines, 1).Offset(r, 1).Value = arr2Dt(r, 1)
                    '
                    Sheet.Row(HeadLines + r).Height = R2w
                Next
                ' Set cells for conditional formating
                Dim row As Integer
                Dim col As Integer
                Dim strCell As String
                ' Walks the square of rows 1 to inColC - 2 and value columns 0 to inColC - 3,
                ' which for three variables is C8:E10. Only cells holding a Double are styled, so
                ' the cells blanked above are skipped.
                For r = 1 To inColC - 2
                    For i = 0 To inColC - 3
                        RangeName = String.Format("{0}", Sheet.Cells(HeadLines, 1).Offset(r, 2 + i))

                        ' Get the row and column corresponding to the range name
                        CellPosition(Sheet, RangeName, row, col)

                        If Not Sheet.Cells(row, col).Value Is Nothing Then
                            strCell = Sheet.Cells(row, col).Value.ToString
                            If Sheet.Cells(row, col).Value.GetType().ToString() = "System.Double" Then
                                If Trim(strCell) <> "" Then
                                    dblVal = CDbl(strCell)
                                    ' The case r = i + 1 is the diagonal, a variable against
                                    ' itself. Its value is cleared and a red diagonal line is
                                    ' drawn instead of a bar.
                                    If r <> i + 1 Then
                                        ' Off the diagonal, the bar colour and its 100 percent
                                        ' value both come from the absolute correlation. Example:
                                        ' 0.95 is yellow with its full bar at 1.9, so the bar is
                                        ' half long.
                                        Dim BColor As Color = ColorForCorrBar(dblVal)
                                        Dim Perc100Val As Double = ValueForCorrBar(dblVal)
                                        Dim Perc0Val As Double = 0.0
                                        AddEPPlusDatabar(Sheet, RangeName, BColor, Perc100Val, Perc0Val)
                                    Else
                                        Sheet.Cells(row, col).Value = ""
                                        DiagonalniCara(Sheet, RangeName, Color.Red, True)
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
                ' Legend at the bottom
                Dim RowNote As Integer = HeadLines + inColC
                ' The legend starts one row below RowNote = HeadLines + inColC, with one row for
                ' each threshold: 0.99, 0.9, 0.8 and 0.6.
                Dim sngMeze() As Double = {0.99, 0.9, 0.8, 0.6}
                For m = 0 To UBound(sngMeze)
                    Sheet.Row(RowNote + m + 1).Height = R2w
                    Sheet.Cells(RowNote, 1).Offset(m + 1, 0).Value = CapR2bold
                    With Sheet.Cells(RowNote, 1).Offset(m + 1, 1)
                        .Value = " >= " & String.Format("{0:N2}", sngMeze(m))
                        .Style.HorizontalAlignment = ExcelHorizontalAlignment.Left
                    End With
                    With Sheet.Cells(RowNote, 1).Offset(m + 1, 2)
                        ' The sample value is nudged just above its threshold so it falls into
                        ' that band. For example, 0.99000001 is red with a bar scale of 0.99, so
                        ' its bar is full.
                        .Value = sngMeze(m) + 0.00000001
                        .Style.HorizontalAlignment = ExcelHorizontalAlignment.Left
                        .Style.Numberformat.Format = "0.00"
                        Dim CellName As String = String.Format("{0}", Sheet.Cells(RowNote, 1).Offset(m + 1, 2))
                        Dim BColor As Color = ColorForCorrBar(sngMeze(m))
                        Dim Perc100Val As Double = ValueForCorrBar(sngMeze(m))
                        Call AddEPPlusDatabar(Sheet, CellName, BColor, Perc100Val, 0.0)
                        ' The text colour matches the bar colour, and the ";;;" format hides the
                        ' number, so only the coloured bar shows.
                        .Style.Font.Color.SetColor(BColor)
                        ' Set format so that the value is not visible
                        .Style.Numberformat.Format = ";;;"
                    End With
                Next
                Sheet.Column(1).AutoFit() : Sheet.Column(2).AutoFit()
                ' Here automatic width of cells A: and B:
                ' Note
                c = arr2Dt.GetUpperBound(0) + 2
                ' The note row lies UpRows + 2 rows below the header row and is merged across A
                ' and B. For three variables it is row 12, just above the legend.
                Sheet.Cells(String.Format("A{0}:B{1}", HeadLines + c, HeadLines + c)).Merge = True
                Sheet.Row(HeadLines + c).Height = R2w
                Sheet.Cells(HeadLines, 1).Offset(c, 0).Value = Msg(1038, -1)
                Sheet.Cells(HeadLines, 1).Offset(c, 0).Style.Font.Bold = True
                Sheet.Cells(HeadLines, 1).Offset(c, 0).Style.HorizontalAlignment = ExcelHorizontalAlignment.Left

                ' Task caption without the balance time
                ORG_BalTime2 = BDT.BalTime2
                '---------------------------------
                BDT.BalTime2 = ""
                HlCap = GetTaskCapt(True, True)
                If WRK.JustName = "" Then HlCap = ""
                '---------------------------------
                BDT.BalTime2 = ORG_BalTime2
                Const Jump_1 As Integer = 10
                ' This is the same search as in SaveSheetsEPPlus: the largest column count from 10
                ' down to 4 whose total width stays under 300 pixels, otherwise 4.
                For r = Jump_1 To 4 Step -1
                    inCols = r
                    ColWidth = CInt(GetCellHoriz(Sheet, 1, inCols))
                    If ColWidth < 300 Then Exit For
                Next
                Sheet.Cells("A1:F1").Merge = True
                Sheet.Cells("A1").Value = GetAppCapt(True)
                Sheet.Cells("A1").Style.Font.Size = 12
                Sheet.Cells("A1").Style.Font.Bold = True
                '
                ORG_BalTime2 = Msg(1333, -1) & ":  " & GetAppDate(Now.Date) & " " & GetAppTime(Now)
                Sheet.Cells("A2:C2").Merge = True
                Sheet.Cells("A2").Value = ORG_BalTime2
                Sheet.Cells("A4:F4").Merge = True
                Sheet.Cells("A4").Value = HlCap
                Sheet.Cells("A4").Style.Font.Size = 11
                Sheet.Cells("A4").Style.Font.Bold = True
                Sheet.Cells("A5:F5").Merge = True

                ' ReplaceCode swaps the R2 code in the title for the R² caption before the title
                ' is written.
                strTitle = ReplaceCode(strTitle, "R2", CapR2)
                Sheet.Cells("A5").Value = strTitle
                Sheet.Cells("A5").Style.Font.Size = 11
                Sheet.Cells("A5").Style.Font.Bold = True
                Sheet.Cells("A5").Style.Font.UnderLine = False
                '
                UserName = ""
                If USR.ID <> "" Then UserName = Msg(1334, -1) & ": " & USR.ID
                GUIinfo = ""
                vntCol = Sheet.Cells(1, 1).Offset(1, inCols)                   ' first cell in the range
                vntFrm = Sheet.Cells(1, 1).Offset(1, inCols + 2)               ' final cell in the range
                Sheet.Cells(String.Format("{0}:{1}", vntCol, vntFrm)).Merge = True
                Sheet.Cells(1, 1).Offset(1, inCols).Value = UserName
                Sheet.Cells(1, 1).Offset(2, inCols).Value = GUIinfo
                Sheet.Cells(1, 1).Offset(1, inCols).Style.Font.Bold = False
                Sheet.Cells(1, 1).Offset(1, 0).Style.Font.Bold = False
                Sheet.Cells(1, 1).Offset(2, inCols).Style.Font.Bold = False
                Sheet.View.ShowGridLines = True
                Sheet.View.ShowHeaders = True
                ' The later FreezePanes call replaces this one, so rows above HeadLines + 1 and
                ' columns A and B stay fixed. Grid lines and row and column headers end up hidden.
                Sheet.View.FreezePanes(1, 1)
                Sheet.View.FreezePanes(HeadLines + 1, 3)
                Sheet.View.ShowGridLines = False
                Sheet.View.ShowHeaders = False
                Sheet.Cells("A1").Value = Sheet.Cells("A1").Value   ' Finish formatting
            Catch ex As Exception
                ShowErrorNET("CorrelationsToEPPlus", ex, "")
            Finally
                Call MessBar(Frm, "", MessBarType.Regular)
                CursorDefault2Current()
                If Not IsEPPlusClosed(G_Exc.FullNameXLSX, True) Then
                End If
                package.Save()
                package.Dispose()

                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()

                Call StartExcelViewer(G_Exc.FullNameXLSX, ".XLSX")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Maps the absolute correlation to a band colour: red from 0.99, yellow from 0.9, green from
    ''' 0.8 and blue from 0.6. Below 0.6 the result stays white and a beep sounds. The sign does not
    ''' matter, so -0.85 is green.
    ''' </summary>
    Public Function ColorForCorrBar(dblVal As Double) As Color
        Dim aColor As Color = Color.White
        dblVal = Math.Abs(dblVal)
        Select Case dblVal
            Case Is >= 0.99
                aColor = Color.Red
            Case Is >= 0.9
                aColor = Color.Yellow
            Case Is >= 0.8
                aColor = Color.Green
            Case Is >= 0.6
                aColor = Color.Blue
            Case Else
                ErrBeep()
                'No Color for lower values.
        End Select
        ColorForCorrBar = aColor
    End Function

    ''' <summary>
    ''' Returns the data bar's 100 percent value for a correlation, so the bar length marks the
    ''' band: the absolute value times 1, 2, 3 or 4. For 0.85 that is 2.55, a one-third bar; for 0.7
    ''' it is 2.8, a quarter bar. Below 0.6 the result is 0 after a beep.
    ''' </summary>
    Public Function ValueForCorrBar(dblVal As Double) As Double
        Dim aVal As Double
        Dim dblPerc As Double = Math.Abs(dblVal)
        Select Case dblPerc
            Case Is >= 0.99
                'Need full value for 100% lengths.
                aVal = dblPerc
            Case Is >= 0.9
                'Need bars to be a length of 50% (90/180).  
                aVal = dblPerc * 2
            Case Is >= 0.8
                'Need bars to be a length of 33% (90/270).
                aVal = dblPerc * 3
            Case Is >= 0.6
                'Need bars to be a length of 25% (90/360).
                aVal = dblPerc * 4
            Case Else
                ' No Color for lower values.
                ErrBeep()
        End Select
        ValueForCorrBar = aVal
    End Function

    ''' <summary>
    ''' Locks every cell, unlocks B2:B20 as the editable area and protects the sheet with psw. Cell
    ''' locking only takes effect while the sheet is protected, which the last line turns on.
    ''' </summary>
    Public Sub LockEPPlusSheet(ws As ExcelWorksheet, psw As String)
        ' Locks the EXCEL sheet to prevent its change by user
        ' Protect all cells
        ws.Cells.Style.Locked = True
        ' Open data area
        ws.Cells("B2:B20").Style.Locked = False
        ' Set page protection
        ws.Protection.SetPassword(psw)
        ws.Protection.IsProtected = True
    End Sub

    ''' <summary>
    ''' Turns sheet protection off. The Locked flags of the cells stay as they were.
    ''' </summary>
    Public Sub UnlockEPPlusSheet(ws As ExcelWorksheet, psw As String)
        ' Opens the EXCEL sheet
        ws.Protection.SetPassword(psw)
        ws.Protection.IsProtected = False
    End Sub

    ''' <summary>
    ''' Makes sure a template workbook exists at pathXLTX. An existing file is accepted as it is;
    ''' otherwise a new package is written with one sheet named SheetName. With blnHeadLines, A1 and
    ''' A2 get the application and task captions. When a balance time is set, A3 also gets a label
    ''' and B3 the marker "#D:BTS", which starts with "#" and is therefore picked up by the
    ''' reference scan. The result is whether the file exists afterwards.
    ''' </summary>
    Public Function IsEPPlusTemplate(ByVal pathXLTX As String, SheetName As String, blnHeadLines As Boolean) As Boolean
        ' Testing for missing template XLTX and create a new one
        If FilePresent(pathXLTX) Then Return True
        CursorWait2Current()
        '
        Dim templateFile As FileInfo = New FileInfo(pathXLTX)
        Dim blnOK As Boolean
        Using ep As New ExcelPackage(templateFile)
            Dim rsw As ExcelPackage = ep
            ClearExcelPackage(rsw)
            Dim ws As ExcelWorksheet = ep.Workbook.Worksheets.Add(SheetName)
            If blnHeadLines Then
                Dim i As Integer = 2
                ws.Cells("A1").Value = GetAppCapt(True)
                ws.Cells("A2").Value = GetTaskCapt(True, False)
                If Trim(BDT.BalTime2) <> "" Then
                    ws.Cells("A3").Value = Msg(482, -1) & ": "
                    ws.Cells("B3").Value = "#D:BTS"
                    i = 3
                End If
                ' i is the last headline row, 2 or 3, so the frozen area ends just above row 3 or
                ' row 4.
                ws.View.FreezePanes(i + 1, 1)
            End If
            '
            ep.Save()   ' Save xlsx and create template
            ep.Dispose()

            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Using
        blnOK = FilePresent(pathXLTX)
        CursorDefault2Current()
        Return blnOK
    End Function

    ''' <summary>
    ''' Makes sure the working task has an XLSX template in WRK.Path, named after the task with
    ''' "~TMPT" before the extension. With no counted entries it reports success at once. Without
    ''' EPPlus on a non-32-bit build it beeps and returns False. An old XLT is converted first and
    ''' an existing template is accepted. Otherwise a template is made with IsEPPlusTemplate, or
    ''' through Excel automation when EPPlus is not in use.
    ''' </summary>
    Public Function IsTaskTemplate() As Boolean
        '
        Dim TheCount As Integer = CountUdes(3, Nothing)
        If TheCount = 0 Then Return True
        If G_Bits <> 32 AndAlso Not G_EPPlus Then
            ErrBeep()
            ' Exit Function returns the default value False.
            Exit Function
        End If
        '
        SheetNameAct = "REPORT"                 ' Report sheet name
        Dim BookFullPath As String = WRK.Path & WRK.JustName & ".XLT"   ' XLT old Excel 2003 format
        Dim SavedReport As String = ""          ' New output file form
        UpdateXltToXltx(BookFullPath, SavedReport)         ' Check if it is not an old Excel
        BookFullNameAct = WRK.Path & WRK.JustName & "~TMPT.XLSX"   ' XLSX Excel 2007 and newer
        If FilePresent(BookFullNameAct) Then Return True
        CursorWait2Current()
        Dim blnCreated As Boolean
        If G_EPPlus Then
            Try
                blnCreated = IsEPPlusTemplate(BookFullNameAct, SheetNameAct, True)
                CursorDefault2Current()
                IsTaskTemplate = blnCreated
            Catch ex As Exception
                SaveDebug("IsTaskTemplate 64/bit", ex.Message)
                CursorDefault2Current()
                IsTaskTemplate = False
            Finally

            End Try
            ' The EPPlus branch always ends here, whatever IsEPPlusTemplate returned. The Excel
            ' automation below runs only without EPPlus.
            Exit Function   ' Do not create template excel file
        End If
        '
        Dim app As Microsoft.Office.Interop.Excel.Application = Nothing
        ' When IsExcelCreated fails, Excel is quit and released, and BookFullNameAct is cleared so
        ' later code can tell there is no template.
        If Not IsExcelCreated(app, BookFullNameAct, SheetNameAct) Then
            ' If not open, try setting to create
            app.Quit()
            CloseObject(app)
            BookFullNameAct = ""                ' Set to empty to recognize not working
            CursorDefault2Current()
            IsTaskTemplate = False
        Else        ' Create IsTaskTemplate (preparing XLSX)
            Dim blnOK As Boolean = IsExcelTemplate(app, BookFullNameAct, SheetNameAct)
            CursorDefault2Current()
            IsTaskTemplate = blnOK
        End If
    End Function

    ''' <summary>
    ''' Scans a sheet of the template at filePath for reference cells, meaning text that starts with
    ''' "#" and is longer than one character. Each one is passed to CheckReference with its
    ''' surrounding "#" marks removed, and CheckReference counts problems in ErrNum. Calculation is
    ''' set to manual while reading, Calculate runs at the end, and nothing is saved. The named
    ''' sheet must exist and hold data, since both it and its Dimension are used directly.
    ''' </summary>
    Public Sub CheckTemplateRefs(filePath As String, sheet As String, ByRef ErrNum As Integer)
        ' Checks formulas and # references in the EXCEL template
        Dim fi As New FileInfo(filePath)
        If Not fi.Exists Then Exit Sub

        Using package As New ExcelPackage(fi)
            ' Set the calculation mode to manual
            package.Workbook.CalcMode = ExcelCalcMode.Manual
            Dim sheetCount As Integer = package.Workbook.Worksheets.Count
            If sheetCount > 0 Then
                Dim worksheet As ExcelWorksheet = package.Workbook.Worksheets(String.Format("{0}", sheet))
                ' Overwrite the definition of the range 
                Dim rowStart As Integer = worksheet.Dimension.Start.Row
                ' The scan reaches at least row 200 and column 50 from the used range's start, so
                ' a sheet used only up to C5 is still scanned to AX200.
                Dim rowEnd As Integer = Math.Max(200, worksheet.Dimension.End.Row)
                Dim colStart As Integer = worksheet.Dimension.Start.Column
                Dim colEnd As Integer = Math.Max(50, worksheet.Dimension.End.Column)
                ' Iterating through cells #REF
                For row As Integer = rowStart To rowEnd
                    For col As Integer = colStart To colEnd
                        Dim cell As ExcelRange = worksheet.Cells(row, col)
                        If cell.Value Is Nothing Then Continue For

                        ' The text is taken from the stored value's string first. When that is
                        ' empty, the displayed Text is tried, then the formula, so a reference may
                        ' come from any of the three.
                        Dim cellText As String = Nothing
                        If cell.Value IsNot Nothing Then
                            cellText = cell.Value.ToString()
                        End If
                        If String.IsNullOrEmpty(cellText) Then
                            cellText = cell.Text
                        End If
                        If String.IsNullOrEmpty(cellText) AndAlso Not String.IsNullOrEmpty(cell.Formula) Then
                            cellText = cell.Formula
                        End If
                        ' Skip cell if no cellText
                        If String.IsNullOrEmpty(cellText) Then Continue For
                        '
                        If cellText.Length > 1 AndAlso cellText(0) = "#"c Then
                            ' Check the reference
                            Dim ReferTxt As String = cellText
                            ' Leading and trailing "#" are removed and the rest is trimmed, so "#
                            ' R:abc #" becomes "R:abc".
                            If Left(ReferTxt, 1) = "#" Then ReferTxt = Trim(Mid(ReferTxt, 2))
                            If Right(ReferTxt, 1) = "#" Then ReferTxt = Trim(Left(ReferTxt, Len(ReferTxt) - 1))
                            CheckReference(ReferTxt, "", ErrNum)
                        End If
                    Next col
                Next row
            End If
            ' Calculate cells here
            package.Workbook.Calculate()
        End Using
    End Sub

    ''' <summary>
    ''' Fills one report sheet from the references written in its cells, using the same scan as
    ''' CheckTemplateRefs. Each reference is checked and its cell cleared. R and E references are
    ''' then stored for later, while every other type gets its value at once from GetCellValue.
    ''' After the scan, ProcessRecValues and then ProcessEPPlusValues resolve the stored references,
    ''' and any stored cell still showing a "#" reference becomes "*". RFR and Count_R are reset at
    ''' the start, so each sheet begins with an empty list.
    ''' </summary>
    Private Sub GenerateReport(ws As ExcelWorksheet, ByRef ErrNum As Integer)
        ' EPPlus based on data references
        ' The function takes values from References (internal, external or general)
        '
        ReDim RFR(0)
        Count_R = 0
        Dim rowStart As Integer = ws.Dimension.Start.Row
        Dim rowEnd As Integer = Math.Max(200, ws.Dimension.End.Row)
        Dim colStart As Integer = ws.Dimension.Start.Column
        Dim colEnd As Integer = Math.Max(50, ws.Dimension.End.Column)
        '
        For row As Integer = rowStart To rowEnd
            For col As Integer = colStart To colEnd
                Dim cell As ExcelRange = ws.Cells(row, col)
                If cell.Value Is Nothing Then Continue For

                Dim cellText As String = Nothing
                If cell.Value IsNot Nothing Then
                    cellText = cell.Value.ToString()
                End If
                If String.IsNullOrEmpty(cellText) Then
                    cellText = cell.Text
                End If
                If String.IsNullOrEmpty(cellText) AndAlso Not String.IsNullOrEmpty(cell.Formula) Then
                    cellText = cell.Formula
                End If
                ' Skip cell if no cellText
                If String.IsNullOrEmpty(cellText) Then Continue For
                '
                If cellText.Length > 1 AndAlso cellText(0) = "#"c Then
                    Dim ReferTxt As String = cellText
                    If Left(ReferTxt, 1) = "#" Then ReferTxt = Trim(Mid(ReferTxt, 2))
                    If Right(ReferTxt, 1) = "#" Then ReferTxt = Trim(Left(ReferTxt, Len(ReferTxt) - 1))

                    Dim Tp As String = ""
                    CheckReference(ReferTxt, Tp, ErrNum)
                    ' The reference text is removed before any value is written, so a cell the
                    ' later steps do not fill stays empty instead of showing the raw reference.
                    cell.Clear()  ' Clearing the content 
                    ' Tp is set by CheckReference. Only R and E are deferred; they are collected
                    ' in RFR together with their cell address.
                    If Tp = "R" OrElse Tp = "E" Then
                        ' Store reference data types for later processing
                        StoreReferences(ws, ReferTxt, Tp, row, col, ErrNum)
                        Continue For
                    End If
                    ' Process Data Type Values - Insert values
                    cell.Value = GetCellValue(ReferTxt, ws, row, col)
                    ' DenoteInvalidRef marks the cell with "*" when the written value still starts
                    ' with "#".
                    DenoteInvalidRef(ws, row, col)
                End If
            Next
        Next

        ' Processing references
        If RFR.GetUpperBound(0) = 0 Then Exit Sub ' If there are no references, then we are done
        ' RFR(0) is never filled, so reaching this line means at least one reference was stored at
        ' index 1 or above.
        ProcessRecValues()
        ProcessEPPlusValues()

        ' Orphaned values in #REF
        For i = 1 To RFR.GetUpperBound(0)
            ' Each stored reference cell is checked again after resolution, and one still showing
            ' "#" text is marked with "*".
            DenoteInvalidRef(ws, RFR(i))
        Next
    End Sub

    ''' <summary>
    ''' Marks the cell at the stored address with "*" when its displayed text, trimmed, is at least
    ''' two characters long and starts with "#". Any other content is left alone.
    ''' </summary>
    Public Sub DenoteInvalidRef(ws As ExcelWorksheet, cellRFR As TypeRFR)
        Dim cell As ExcelRange = ws.Cells(cellRFR.Addr.ToString)
        If cell IsNot Nothing Then
            Dim cellText As String = cell.Text.Trim()
            If cellText.Length < 2 Then Exit Sub
            If cellText(0) <> "#"c Then Exit Sub
            cell.Value = "*"
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rule to a cell given by row and column, but tests its stored value rather
    ''' than its displayed text. An empty cell is left alone.
    ''' </summary>
    Public Sub DenoteInvalidRef(ws As ExcelWorksheet, Row As Integer, col As Integer)
        ' Note if it is not found
        Dim cell As ExcelRange = ws.Cells(Row, col)
        If cell.Value Is Nothing Then Exit Sub

        Dim cellText As String = cell.Value.ToString().Trim()
        If cellText.Length < 2 Then Exit Sub

        If cellText(0) <> "#"c Then Exit Sub
        cell.Value = "*"
    End Sub

    ''' <summary>
    ''' Resolves one reference that is not deferred and returns what the caller should store in the
    ''' cell. DemountReferText splits the reference text: the first letter of part 1 gives the type,
    ''' and part 2, through GetAlias, gives the function name. Types D and S write into the sheet
    ''' themselves and return the cell's resulting value. Type U computes a result through
    ''' CalculateUDE and returns it as a number, as "*" when it is not numeric, or as "N" when no
    ''' book is named. Type E is processed at once, and E, R and unknown types return Nothing.
    ''' </summary>
    Private Function GetCellValue(ReferTxt As String, ByRef ws As ExcelWorksheet, row As Integer, col As Integer) As Object
        ' EPPlus based
        Dim CalcResult As Double
        Dim cellRFR As New TypeRFR
        Dim strArr() As String = New String() {} ' Field for extracting and iterating
        Dim strItem As String = ""
        '
        Call DemountReferText(ReferTxt, strArr)
        ' The split text is padded to eight parts, 0 to 7, so missing trailing parts read as
        ' Nothing instead of raising an index error.
        ReDim Preserve strArr(7) ' 0-7 field arrays for cross-article references
        strItem = Left(strArr(1), 1)

        cellRFR.Type = strItem.ToUpper
        cellRFR.No = 1
        Dim blnAlias As Boolean = False
        Dim strAlias As String = ""
        cellRFR.FN = GetAlias(strArr(2), blnAlias, strAlias)

        ' Addr is the cell itself, so writes made through cellRFR land in this cell.
        cellRFR.Addr = ws.Cells(row, col)
        cellRFR.Template = G_Template

        Select Case cellRFR.Type
            Case "D"
                Call ProcessDatesEPPlus(cellRFR)
                ws.Cells(row, col).Style.HorizontalAlignment = ExcelHorizontalAlignment.Right
                ' ProcessDatesEPPlus has already written the cell, and returning its value makes
                ' the caller's assignment keep that value.
                Return ws.Cells(row, col).Value
            Case "E"        ' Implicit excel file, which retains the filled cell
                ' An empty end address defaults to the start address, which makes the reference a
                ' single cell. A book name without a backslash is looked up in the report folder
                ' G_PathToXlsAct.
                If strArr(6) = "" Then strArr(6) = strArr(5)
                If InStr(strArr(3), "\") = 0 Then
                    cellRFR.tag = G_PathToXlsAct
                    cellRFR.Mater = strArr(3)
                Else
                    cellRFR.tag = SlashAddition(BasePath(strArr(3)))
                    cellRFR.Mater = BaseName(strArr(3))
                End If
                cellRFR.Txt = strArr(4)
                cellRFR.From = strArr(5)
                cellRFR.Into = strArr(6)
                cellRFR.Dbl = 0
                cellRFR.str = ""
                cellRFR.Count = 0
                cellRFR.Times = GetTimes(strArr(7))
                cellRFR.Attr = "E"
                Src_E(1).Used = True   ' There is a link to CSV
                Count_E = Count_E + 1
                Call ProcessEPPlusValues() '  Calculate the value immediately
            Case "S"
                ' The sources are read on first use, only when none are loaded yet.
                If src.n = 0 Then ReadSources("", "") ' Ak nie je načítaný
                cellRFR.No = GetVectorIdx(1, strArr(3), src.ID)
                cellRFR.Mater = ""
                cellRFR.From = ""
                cellRFR.Into = ""
                cellRFR.tag = strArr(4)
                cellRFR.Dbl = 0
                cellRFR.str = ""
                cellRFR.Count = 0
                cellRFR.Times = GetTimes(strArr(5))
                cellRFR.Txt = ""
                cellRFR.Attr = "E"
                If cellRFR.No > 0 Then Src_S(1).Used = True

                ' Only a reference with a non-empty tag is processed. When GetSrcValues returns
                ' nothing, a one-slot empty array is passed on.
                Dim strDir As String = UCase(Trim(cellRFR.tag))
                If strDir <> "" Then    ' Processing S-source
                    Dim arrSrc() As String = GetSrcValues(cellRFR)
                    If arrSrc Is Nothing OrElse arrSrc.Length = 0 Then
                        ReDim arrSrc(0)
                    End If
                    strAlias = Nothing
                    ProcessRecValues2(cellRFR, arrSrc, "S", strAlias)
                End If
                Return ws.Cells(row, col).Value
            Case "R"    ' Must not be here, because first empty processing
                ErrBeep() : Exit Function
            Case "U"
                ReDim Preserve strArr(3)
                Dim strRepo As String
                With ws
                    ' When B3 still holds the template marker, the headline cells are refreshed:
                    ' captions in A1 and A2, the label in A3, and in B3 the balance interval or
                    ' "N".
                    If CStr(.Cells("B3").Value) = "#D:BTS" Then
                        .Cells("A1").Value = GetAppCapt(True)
                        .Cells("A2").Value = GetTaskCapt(True, False)
                        If Trim(BDT.BalTime2) <> "" Then .Cells("A3").Value = Msg(482, -1) & ": "
                        If BDT.BalTime2 <> "" Then
                            .Cells("B3").Value = GetBalInterval2(BDT.BalTime2)
                        Else
                            .Cells("B3").Value = "N"
                        End If
                    End If
                End With

                Dim strBook As String = strArr(2)
                If strBook Is Nothing Then strBook = ""
                If strBook Is Nothing Then strBook = ""
                cellRFR.FN = strBook
                cellRFR.tag = WRK.Path
                cellRFR.Mater = WRK.JustName
                cellRFR.Times = GetTimes(strArr(3))
                cellRFR.Txt = ""
                cellRFR.From = ""
                cellRFR.Into = ""
                cellRFR.Dbl = 0
                cellRFR.str = ""
                cellRFR.Count = 0
                cellRFR.Attr = "E"
                strRepo = UCase(Trim(cellRFR.FN))
                If strRepo <> "" Then
                    ' A Times value of 1 turns input calculation off for CalculateUDE; any other
                    ' value turns it on.
                    Dim blnCalculate As Boolean = Not cellRFR.Times = 1
                    Dim Result As String = ""
                    Dim CallerString As String = ""
                    Dim CallerBook As String = ""
                    Dim CalledFile As String = strRepo
                    Dim ByResult As Boolean = False
                    Dim blnInput As Boolean = blnCalculate
                    Dim blnboth As Boolean = False
                    Dim ErrNum0 As Integer = 0
                    CalculateUDE(CallerString, CallerBook, CalledFile, ByResult, blnInput, Result, blnboth, ErrNum0)

                    ' A non-numeric result becomes "*", the same mark DenoteInvalidRef uses for
                    ' unresolved references.
                    If Not IsAppDbl(Result, CalcResult) Then
                        Return "*"
                    End If
                    Return CalcResult
                End If
                ' An empty book name gives "N".
                Return "N"
            Case Else
                ErrBeep() : Exit Function   ' Should not be here
        End Select
    End Function

    ''' <summary>
    ''' Runs the automatic report without user interaction. It switches the template and report
    ''' folders to their automatic settings, resets the shared state for the automatic period, and
    ''' fills every non-empty sheet of the template named by BookFullNameAct. The result is written
    ''' with SaveAs to the same path without "~TMPT", after any file of that name is deleted, so the
    ''' template itself is not changed. No errors are shown.
    ''' </summary>
    Public Sub AutoReportsEPPlus()
        If Not G_EPPlus Then Exit Sub
        ReDim MessLine(0)
        G_SeriousErr = False
        G_PathToXltAct = G_AutoPathToXltAct
        G_PathToXlsAct = G_AutoPathToXlsAct
        ' The period ends at G_AutoPeriodEnd and covers G_AutoRepDays days, or the month so far.
        Dim EndAN As Date = G_AutoPeriodEnd
        ' With G_AutoRepDays 0 the period starts at GetMonth1st of the end date. Otherwise it
        ' covers that many days ending at EndAN, so 7 days start 6 days before the end.
        InitReportRun(If(G_AutoRepDays = 0, GetMonth1st(EndAN, 0), DateAdd(DateInterval.Day, -G_AutoRepDays + 1, EndAN)), EndAN)
        ' XLSX files
        Dim orgReportName As String = BookFullNameAct
        Dim OrigBk As String = IO.Path.ChangeExtension(BookFullNameAct, ".XLS")
        Dim TempFN As String = BookFullNameAct
        ' "~tmpt" is removed whatever its case; the path keeps its own case for case-sensitive file systems.
        Dim TmptName As String = System.Text.RegularExpressions.Regex.Replace(TempFN, "~TMPT", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Example: "Plan~tmpt.XLSX" becomes "Plan.XLSX". Any old output of that name is deleted
        ' before the new one is saved.
        Call KillFile(TmptName)
        '---------------------------------------------------------------
        ' Variables
        Dim LastErr As Integer
        Dim FiInp As New FileInfo(TempFN)
        Using package As New ExcelPackage(FiInp)
            '  
            Dim SheetsCount As Integer = package.Workbook.Worksheets.Count
            For iSheet = 1 To SheetsCount
                Dim ws As ExcelWorksheet = package.Workbook.Worksheets(iSheet)
                Dim shName As String = ws.Name
                ' Sheets without any cell have no Dimension and are skipped.
                If ws.Dimension IsNot Nothing Then
                    GenerateReport(ws, LastErr)
                End If
            Next
            ' SaveAs writes to the new name and leaves the opened template file as it was.
            package.SaveAs(New FileInfo(TmptName))
        End Using
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
        ReDim MessLine(0)
        ' There is no error output as this is automatic solution
    End Sub

    ''' <summary>
    ''' Resets the reference and source state and derives the report period from its two ends.
    ''' </summary>
    Private Sub InitReportRun(BegDate24 As Date, EndDate24 As Date)
        ReDim InUse.E(1, 0)
        ReDim InUse.s(1, 0)
        ReDim InUse.R(1, 0)
        ReDim InUse.U(1, 0)
        ReDim Src_E(1)
        ReDim Src_S(1)
        ReDim Src_R(1)
        ReDim Src_U(1)
        Src_E(1).Used = False
        ReDim RFR(0)
        Call RFR(0).Initialize()
        ReDim G_DailyArr2(0, 0)
        ReDim G_NonNum(0)
        ReDim Pass(0) : Pass(0) = ""
        G_PeriodStart24 = BegDate24
        G_PeriodEnd24 = EndDate24
        ' A period end at midnight is moved to 23:00 of that day, so the hourly range includes the
        ' last day.
        If Hour(G_PeriodEnd24) = 0 Then G_PeriodEnd24 = G_PeriodEnd24.AddHours(23.0)
        G_PeriodStart = DateSerial(Year(BegDate24), Month(BegDate24), BegDate24.Day)
        G_PeriodEnd = DateSerial(Year(EndDate24), Month(EndDate24), EndDate24.Day)
        ' The length counts both ends, so an end three days after the start gives 4. Any value
        ' below 1 is raised to 1.
        G_PeriodLen = CInt(DateDiff("d", G_PeriodStart, G_PeriodEnd) + 1)
        If G_PeriodLen < 1 Then G_PeriodLen = 1
        Count_R = 0 : Count_S = 0 : Count_E = 0 : Count_U = 0
        gstrUserName = USR.ID
    End Sub

    ''' <summary>
    ''' Runs a report for the period from BegDate24 to EndDate24. It resets the state, fills the
    ''' selected templates through ProcessTempEPPlus, refreshes the form, saves grouped errors and
    ''' then releases the shared arrays. Nothing happens without EPPlus.
    ''' </summary>
    Public Sub RunReportEPPLus(BegDate24 As Date, EndDate24 As Date, TheCount As Integer)
        ' Using EPPlus to create file in .XLSX format
        If Not G_EPPlus Then Exit Sub
        '
        InitReportRun(BegDate24, EndDate24)

        Call ProcessTempEPPlus(TheCount)
        ' Clean the APP after processing
        Call MessBar(G_CurForm, "", MessBarType.Regular)
        Call RefreshForm(G_CurForm)
        ErrGroupSave()     ' If there was an error, then save it

        ReDim RFR(0)
        ReDim G_DailyArr2(0, 0)
        ReDim G_NonNum(0)
        ReDim Src_R(1)
        ReDim Src_S(1)
        ReDim Src_E(1)
        ReDim Src_U(1)
        Src_E(1).Used = False
        ' The InUse arrays shrink to (0, 0) after the run, and InitReportRun gives them the shape
        ' (1, 0) again before the next one.
        ReDim InUse.E(0, 0)
        ReDim InUse.s(0, 0)
        ReDim InUse.R(0, 0)
        ReDim InUse.U(0, 0)
        '

    End Sub

    ''' <summary>
    ''' Produces one report per selected group. The template G_GroupName + ".XLSX" is copied from
    ''' G_PathToXltAct into the report folder. Each sheet of the copy is then either removed, or
    ''' unlocked, filled by GenerateReport and locked again. BDT, GUI and WRK are cloned at the
    ''' start and restored from those copies in Finally. A group whose sheets produced errors is
    ''' deselected, and with several reports the group list on the form then shows only the groups
    ''' that succeeded.
    ''' </summary>
    Public Sub ProcessTempEPPlus(TheCount As Integer)
        ' Variables
        ' -------------- BDT
        Dim BDT1 As New TypeBDT
        Dim GUI1 As TypeGUI
        Dim ReportFN As String
        Dim RepName As String
        Dim strTemplate As String
        Dim HelpA As Integer
        Dim HelpC As Integer
        Dim ErrNum As Integer
        Dim PassBDT As String
        Dim ResultMsg As String

        Call CursorWait2Current()
        ' The copies are taken before CloseHistory and before any report work, so the state
        ' restored in Finally is the state the run started with.
        BDT1 = CloneObj(BDT)
        GUI1 = CloneObj(GUI)
        WRK_Prev = CloneObj(WRK)
        Call CloseHistory(False)
        Try
            ' for all groups
            Dim selGrpCnt As Integer = 0
            For HelpA = 1 To UBound(G_GroupName)
                HelpC = HelpA
                ' G_GroupName is read from index 1, while G_SelGroup and the list box are
                ' zero-based, hence HelpC - 1.
                If G_SelGroup(HelpC - 1) Then
                    G_SeriousErr = False
                    ErrNum = 0
                    If G_CurForm IsNot Nothing Then
                        G_Books0.SetSelected(HelpC - 1, True)
                    End If

                    ' A missing template folder is reported and the group is skipped.
                    If Not PathPresent(G_PathToXltAct) Then
                        ResultMsg = Msg(1923, -1) & " '" & G_PathToXltAct & "'"
                        Call MessInfo(ResultMsg, 48)
                        Continue For
                    End If

                    strTemplate = G_GroupName(HelpC) & ".XLSX"
                    G_Template = G_GroupName(HelpC)
                    Call MessBar(G_CurForm, Msg(1927, -1) & " " & strTemplate & " ...", MessBarType.Regular)
                    NewRepName = Path.GetFileNameWithoutExtension(G_GroupName(HelpC))  ' New report name
                    ReportFN = G_PathToXltAct & strTemplate.ToUpper
                    ' A template that is a real old-format XLS is converted to XLSX first, and the
                    ' check is repeated after the conversion.
                    Dim BlnIsRealXls As Boolean = IsRealXls(ReportFN)
                    If BlnIsRealXls Then
                        ConvertFormatToXlsx(ReportFN)
                    End If

                    BlnIsRealXls = IsRealXls(ReportFN)
                    ' The report is a copy of the template in the report folder, named as the
                    ' template without "~TMPT" and coded with the closing date when asked. The
                    ' package below opens that copy, not the template.
                    RepName = G_PathToXlsAct & GetCodedName(AppendDateCode, NewRepName.Replace("~TMPT", ""), G_PeriodEnd) & ".XLSX"
                    ' An existing report of that name is deleted before the copy, unless the
                    ' template is still an old-format XLS.
                    If Not BlnIsRealXls Then KillFile(RepName)
                    BookFullNameAct = RepName
                    Dim blnOK As Boolean = APIFileCopy(ReportFN, RepName, 0)

                    Dim FiInp As FileInfo = New FileInfo(RepName)
                    Using package As New ExcelPackage(FiInp)
                        Dim SheetCount As Integer = package.Workbook.Worksheets.Count
                        ' Sheets are walked from last to first, so deleting one does not shift the
                        ' indexes still to be visited.
                        For SheetIndex As Integer = SheetCount To 1 Step -1
                            ' Process all sheets
                            Dim iSheet As Integer = SheetIndex
                            Dim ws As ExcelWorksheet = package.Workbook.Worksheets(iSheet)
                            Dim shName As String = ws.Name
                            If ws.Dimension IsNot Nothing Then
                                ' Find out whether a sheet is included in the report
                                Dim TmptIndex As Integer = GetVectorIdx(1, shName, G_SelTemplates)
                                ' Sheets not listed in G_SelTemplates are removed from the report;
                                ' an empty list (several groups, the automatic report) keeps them all.
                                If TmptIndex < 1 AndAlso UBound(G_SelTemplates) > 0 Then
                                    package.Workbook.Worksheets.Delete(iSheet)
                                Else
                                    ' GetPass supplies the sheet password, and the same value is
                                    ' used both to unlock the sheet and to lock it again.
                                    PassBDT = GetPass(0, True)
                                    UnlockEPPlusSheet(ws, PassBDT)
                                    '
                                    Try
                                        ' Any error is caught and counted in ErrNum, so the sheet
                                        ' is always locked again with the same password.
                                        Call GenerateReport(ws, ErrNum)
                                    Catch ex As Exception
                                        Dim virt As String = ex.Message
                                        ErrNum = ErrNum + 1
                                    End Try

                                    LockEPPlusSheet(ws, PassBDT)
                                End If
                            End If
                        Next
                        ' Save writes the filled copy; the template in G_PathToXltAct is not
                        ' touched.
                        package.Save()
                        selGrpCnt += 1
                    End Using

                    ' Remove from the group those that did not work out 
                    If ErrNum <> 0 Then G_SelGroup(HelpC - 1) = False
                    GC.Collect() : GC.WaitForPendingFinalizers() : GC.Collect()
                End If
            Next HelpA
            Call MessBar(G_CurForm, "", MessBarType.Regular)
            CursorDefault2Current()
            ' recover G_Books0 and G_Sheets0
            If G_CurForm IsNot Nothing Then
                If G_MultiRep Then
                    ' With more than one report the sheet list is cleared, and the group list box
                    ' is re-selected to match G_SelGroup.
                    If TheCount > 1 Then G_Sheets0.Items.Clear()
                    For k = 1 To UBound(G_GroupName)
                        G_Books0.SetSelected(k - 1, G_SelGroup(k - 1))
                    Next
                    G_CurForm.Refresh()
                End If
            End If

        Catch ex As Exception
            ErrBeep()
            Dim virt1 As String = ex.Message
        Finally
            BDT = CloneObj(BDT1)
            GUI = CloneObj(GUI1)
            WRK = CloneObj(WRK_Prev)
            Call CloseHistory(False)
            Call CursorDefault2Current()
        End Try
    End Sub

    ''' <summary>
    ''' Writes date, time and user values for a type D reference into its cell or into a run of
    ''' cells next to it, chosen by the function name in cellRFR.FN. WVal takes a vertical shift,
    ''' then a horizontal shift, from the reference cell. Names with "&gt;" write along a row and
    ''' names with "^" write down a column. Names with "+" start with the earliest time and names
    ''' with "-" start with the latest. DP names give one date per day of the period, DP24 names one
    ''' timestamp per hour of the period, and DD24 names the 24 hours of the last day.
    ''' </summary>
    Public Sub ProcessDatesEPPlus(ByRef cellRFR As TypeRFR)
        ' Processing date/time
        '
        If cellRFR.Type = "D" Then
            Call CursorWait2Current()
            Call MessBar(G_CurForm, Msg(1013, -1), MessBarType.Regular)
            Dim HourCur As Integer = Hour(G_PeriodStart24)
            Select Case HourCur
            End Select
            On Error Resume Next
            ' Clearing Type marks the reference as handled.
            cellRFR.Type = ""
            Dim h0 As Integer = 1
            Dim h9 As Integer = 24
            Dim vntArr2(,) As Object
            Select Case cellRFR.FN
                Case "USER"
                    WVal(cellRFR, 0, 0, gstrUserName, 1.0)
                Case "DR"
                    WVal(cellRFR, 0, 0, Now.Date, 1.0)
                Case "DPO"      ' First day of the reference period
                    ' The first day is the end minus the length plus 1, so a 7-day period starts 6
                    ' days before G_PeriodEnd.
                    WVal(cellRFR, 0, 0, G_PeriodEnd.AddDays(-G_PeriodLen + 1), 1.0)
                Case "DPC"
                    WVal(cellRFR, 0, 0, G_PeriodEnd, 1.0)
                Case "DPC+1"
                    WVal(cellRFR, 0, 0, G_PeriodEnd.AddDays(1), 1.0)
                Case "DPL"      ' Number of days in the reference period
                    WVal(cellRFR, 0, 0, CLng(G_PeriodLen), 1.0)
                Case "BTS"      ' Balance type
                    ' For the marker in B3, the cells one column left and two and one rows up,
                    ' which are A1 and A2, receive the captions.
                    If cellRFR.Addr.ToString = "B3" Then
                        WVal(cellRFR, -2, -1, GetAppCapt(True), 1.0)
                        WVal(cellRFR, -1, -1, GetTaskCapt(True, False), 1.0)
                    End If
                    If BDT.BalTime2 <> "" Then
                        ' The cell receives the interval text, or "N" when BDT.BalTime2 is empty.
                        cellRFR.Addr.Value = GetBalInterval2(BDT.BalTime2)
                    Else
                        cellRFR.Addr.Value = "N"
                    End If
                Case "+>DP"
                    For rr = 1 To G_PeriodLen
                        WVal(cellRFR, 0, rr - 1, G_PeriodEnd.AddDays(-G_PeriodLen + rr), 1.0)
                    Next
                Case "->DP"
                    For cc = 1 To G_PeriodLen
                        WVal(cellRFR, 0, cc - 1, G_PeriodEnd.AddDays(1 - cc), 1.0)
                    Next
                Case "+^DP"
                    For rr = 1 To G_PeriodLen
                        WVal(cellRFR, rr - 1, 0, G_PeriodEnd.AddDays(-G_PeriodLen + rr), 1.0)
                    Next
                Case "-^DP"
                    For cc = 1 To G_PeriodLen
                        WVal(cellRFR, cc - 1, 0, G_PeriodEnd.AddDays(1 - cc), 1.0)
                    Next
                Case "+>DP24"
                    ' One timestamp is written per hour: a 2-day period gives 48 entries from
                    ' G_PeriodStart24 on, formatted as "dd.MM.yyyy HH:mm" text.
                    ReDim vntArr2(0, (G_PeriodLen * 24) - 1)
                    For cc = 0 To vntArr2.Length - 1
                        vntArr2(0, cc) = Format(G_PeriodStart24.AddHours(cc), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "->DP24"
                    ReDim vntArr2(0, (G_PeriodLen * 24) - 1)
                    For cc = 0 To vntArr2.Length - 1
                        vntArr2(0, cc) = Format(G_PeriodEnd24.AddHours(0 - cc), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "+^DP24"
                    ReDim vntArr2((G_PeriodLen * 24) - 1, 0)
                    For rr = 0 To vntArr2.Length - 1
                        vntArr2(rr, 0) = Format(G_PeriodStart24.AddHours(rr), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "-^DP24"
                    ReDim vntArr2((G_PeriodLen * 24) - 1, 0)
                    For rr = 0 To vntArr2.Length - 1
                        vntArr2(rr, 0) = Format(G_PeriodEnd24.AddHours(0 - rr), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "+>DD24"
                    ReDim vntArr2(0, 23)
                    For cc = 0 To vntArr2.Length - 1
                        ' The DD24 names start (G_PeriodLen - 1) * 24 hours after the period
                        ' start, which is the first hour of the last day. With 3 days that is 48
                        ' hours in.
                        vntArr2(0, cc) = Format(G_PeriodStart24.AddHours(((G_PeriodLen - 1) * 24) + cc), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "->DD24"
                    ReDim vntArr2(0, 23)
                    For cc = 0 To vntArr2.Length - 1
                        ' The descending variants count back hour by hour from G_PeriodEnd24,
                        ' which InitReportRun sets to 23:00 when the end had no hour.
                        vntArr2(0, cc) = Format(G_PeriodEnd24.AddHours(0 - cc), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "+^DD24"
                    ReDim vntArr2(23, 0)
                    For rr = 0 To vntArr2.Length - 1
                        vntArr2(rr, 0) = Format(G_PeriodStart24.AddHours(((G_PeriodLen - 1) * 24) + rr), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case "-^DD24"
                    ReDim vntArr2(23, 0)
                    For rr = 0 To vntArr2.Length - 1
                        vntArr2(rr, 0) = Format(G_PeriodEnd24.AddHours(0 - rr), "dd.MM.yyyy HH:mm")
                    Next
                    WArr(cellRFR, vntArr2, "dd.MM.yyyy HH:mm", 1.0)
                Case Else
                    Dim ACol0, ARow0 As Integer ' Actual column inside array, # of record in DT
                    ' A name not handled above writes "*" into the reference cell once and leaves
                    ' the loop.
                    For G_RepDay = 1 To G_PeriodLen
                        ARow0 = G_PeriodLen - G_RepDay
                        Select Case cellRFR.FN
                            Case "+>DP"
                                WVal(cellRFR, 0, ARow0, G_PeriodEnd.AddDays(1 - G_RepDay), 1.0)
                            Case "->DP"
                                WVal(cellRFR, 0, ARow0, G_PeriodStart.AddDays(G_RepDay - 1), 1.0)
                            Case "+^DP"
                                WVal(cellRFR, ARow0, 0, G_PeriodEnd.AddDays(1 - G_RepDay), 1.0)
                            Case "-^DP"
                                WVal(cellRFR, ARow0, 0, G_PeriodStart.AddDays(G_RepDay - 1), 1.0)
                            Case Else
                                WVal(cellRFR, 0, 0, "*", 1.0)
                                Exit For
                        End Select
                    Next G_RepDay
            End Select
            On Error GoTo 0
            Call MessBar(G_CurForm, "", MessBarType.Regular)
            Call CursorDefault2Current()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Decodes one R or E reference and appends it to RFR at the next index, together with its cell
    ''' address, so it can be resolved after the whole sheet is scanned. R references default their
    ''' book to the task's own name and their path to WRK.Path. E references default their path to
    ''' the report folder and their end cell to their start cell, and they also get a matching empty
    ''' InUse.E slot and an entry through List_E. The two types read From and Txt from different
    ''' parts: R takes From from part 4 and Txt from part 5, E the reverse.
    ''' </summary>
    Public Sub StoreReferences(ws As ExcelWorksheet, ReferTxt As String, DataTp As String, Row As Integer, Col As Integer, ByRef ErrNum As Integer)
        ' EPPlus based - very fast
        Dim cellRFR As New TypeRFR
        '
        If ReferTxt = "" Or DataTp = "" Then Exit Sub
        '
        Dim strArr() As String = New String() {} ' Field for extracting and iterating
        Dim strItem As String = ""
        DemountReferText(ReferTxt, strArr)
        ReDim Preserve strArr(7) ' 0-7 for cross-article sources 
        strItem = Left(strArr(1), 1)

        cellRFR.Type = strItem.ToUpper
        cellRFR.No = 1
        Dim blnAlias As Boolean = False
        Dim strAlias As String = ""
        cellRFR.FN = GetAlias(strArr(2), blnAlias, strAlias)
        cellRFR.Addr = ws.Cells(Row, Col)
        cellRFR.Template = G_Template

        Select Case DataTp
            Case "R"
                ' An empty or "*" book means the task's own book, and a "*" start address means
                ' none.
                If strArr(3) = "" Or strArr(3) = "*" Then strArr(3) = WRK.JustName
                If strArr(4) = "*" Then strArr(4) = ""
                If InStr(strArr(3), "\") = 0 Then
                    cellRFR.tag = WRK.Path
                    cellRFR.Mater = strArr(3)
                Else
                    cellRFR.tag = SlashAddition(BasePath(strArr(3)))
                    cellRFR.Mater = BaseName(strArr(3))
                End If
                cellRFR.No = 1
                cellRFR.From = strArr(4)
                cellRFR.Txt = strArr(5)
                cellRFR.Into = strArr(6)
                cellRFR.Dbl = 0
                cellRFR.str = ""
                cellRFR.Count = 0
                cellRFR.Times = GetTimes(strArr(7))
                cellRFR.Attr = "E"
                Src_R(1).Used = True    ' There is a link to CSV 
                ' RFR grows by one slot with ReDim Preserve. Index 0 stays unused, so the first
                ' stored reference gets index 1 and Count_R equals the last index.
                Dim Cidx As Integer = RFR.GetUpperBound(0)
                Cidx = Cidx + 1
                ReDim Preserve RFR(Cidx)
                RFR(Cidx) = cellRFR
                Count_R = Cidx
                cellRFR.No = Cidx
            Case "E"
                If strArr(6) = "" Then strArr(6) = strArr(5)
                If InStr(strArr(3), "\") = 0 Then
                    cellRFR.tag = G_PathToXlsAct
                    cellRFR.Mater = strArr(3)
                Else
                    cellRFR.tag = SlashAddition(BasePath(strArr(3)))
                    cellRFR.Mater = BaseName(strArr(3))
                End If
                cellRFR.Txt = strArr(4)
                cellRFR.From = strArr(5)
                cellRFR.Into = strArr(6)
                cellRFR.Dbl = 0
                cellRFR.str = ""
                cellRFR.Count = 0
                cellRFR.Times = GetTimes(strArr(7))
                cellRFR.Attr = "E"
                Src_E(1).Used = True   ' There is a link to CSV
                Dim Cidx As Integer = RFR.GetUpperBound(0)
                Cidx = Cidx + 1
                ReDim Preserve RFR(Cidx)
                RFR(Cidx) = cellRFR
                ' InUse.E is extended to the same index, so slot Cidx describes reference Cidx.
                ' Its path, book, sheet and row start empty and FilledD starts False until later
                ' steps fill them.
                ReDim Preserve InUse.E(1, Cidx)
                InUse.E(1, Cidx).ThePath = ""
                InUse.E(1, Cidx).TheBook = ""
                InUse.E(1, Cidx).TheSheet = ""
                InUse.E(1, Cidx).TheRow = 0
                InUse.E(1, Cidx).FilledD = False
                List_E(Cidx, 1, RFR(Cidx).tag, RFR(Cidx).Mater, RFR(Cidx).Txt)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Resolves the stored E references after GetDataEPPlus has loaded their source data. A
    ''' reference whose function is not excluded for the day is handled in one of two ways. If it is
    ''' its own Cell entry, ProcessExcValues2 computes it from Dat_E; if it points to another entry,
    ''' CopyRefer copies that entry's result. Type is cleared right afterwards, so each reference is
    ''' handled in the first day pass, with G_RepDay 1 and ARow0 = G_PeriodLen - 1. Nothing is done
    ''' when Count_E is below 1.
    ''' </summary>
    Public Sub ProcessEPPlusValues()
        '===============================================================================================
        'Reading data from E source (but individual data areas must be evaluated per cell)
        If Count_E < 1 Then Exit Sub  ' if there are no data references, then we finished
        GetDataEPPlus()                 ' Get data for all data and source references E
        Call CursorWait2Current()
        Call MessBar(G_CurForm, Msg(1013, -1), MessBarType.Regular)
        For G_RepDay = 1 To G_PeriodLen + 1
            ' ARow0 counts back from the last day, so for a 3-day period passes 1 to 4 give 2, 1,
            ' 0 and -1.
            Dim ARow0 As Integer = G_PeriodLen - G_RepDay   ' Actual row inside array, # of record in DT
            Dim vntResult As Boolean
            For k = 1 To UBound(RFR)
                If RFR(k).Type = "E" Then
                    If UnusedFunction(RFR(k).FN, G_RepDay) Then
                        ' Do nothing
                    Else
                        If k = RFR(k).Cell Then
                            Call ProcessExcValues2(RFR(k).Type, RFR(k).No, k, ARow0, Dat_E, vntResult)
                        Else
                            Call CopyRefer(k, RFR(k).Cell)
                        End If
                    End If
                    RFR(k).Type = ""  ' E-reference has been processed
                End If
            Next
        Next G_RepDay
        Call MessBar(G_CurForm, "", MessBarType.Regular)
        Call CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Loads the values behind all E references from dated source workbooks into Dat_E. For each
    ''' source, files named as the book plus six characters plus ".XLSX" are listed in the source
    ''' folder. Their dates are decoded from the names, and each file is stored in arrFilf by its
    ''' age in days, today being 1. Next, the oldest and newest file indexes are noted overall,
    ''' within the period and within the end month. Then, going from the oldest day to the newest,
    ''' each file that BookInUse selects is opened and the sheets named by InUse.E are read into
    ''' Dat_E or written to the report through WriteData_E_Spec. Missing files within G_StockDayCum
    ''' days are collected and reported at the end.
    ''' </summary>
    Public Sub GetDataEPPlus()
        'Populate arrays and DT with reference data within the template and external
        If Count_E < 1 Then Exit Sub
        '
        Dim TheFrom As Integer  ' Day index of the file (days before today)
        Dim ARow0 As Integer    ' Actual row inside array, # of rec in DT
        Dim iSheet As Integer   ' Index of the sheet in the workbook
        Dim k As Integer        ' Count of files
        Dim i As Integer        ' Horizontal shift
        Dim ACol0 As Integer    ' Actual column
        Dim FilSheet As String  ' Name of the actual Worksheet
        Dim obj_Val As Object   ' obj_value of the cell
        Dim DT As Date          ' Date decoded from the file name
        '
        Dim arrFilf(Count_E, 0) As String
        Dim RowIdx(Count_E) As Integer      ' Row of the source in the vector
        Dim strMask(0) As String
        Dim AllFrom(Count_E) As Integer   ' First used 
        Dim AllLast(Count_E) As Integer   ' Last used
        Dim DayFrom(Count_E) As Integer   ' First used - in the period 
        Dim DayLast(Count_E) As Integer   ' Last used
        Dim MonFrst(Count_E) As Integer   ' First used - in the month
        Dim MonLast(Count_E) As Integer   ' Last used
        ReDim Dat_E.TD(Count_E, G_StockDayCum)
        ReDim Dat_E.AN(Count_E)
        ReDim Dat_E.Miss(1)
        '
        Call CursorWait2Current()
        Dim Tisk As Boolean
        Dim strMsg As String = "GetDataEPPlus "
        Dim Msg1 As String = "Mapping files"
        Dim RecD As String
        Try
            ' _________________ Read files with filled rows to focus on non-empty files
            Dim DateNow As Date = Now.Date
            Dim TheSheet As Integer
            Dim LastUse As Integer = InUse.E.GetUpperBound(1)
            Dim TheLast As Integer
            For TheSheet = 1 To LastUse
                Dim r0 As Integer = InUse.E(1, TheSheet).TheRow      ' row # in vector
                ' RowIdx marks which source rows are in use; an entry with row 0 is not marked.
                If r0 > 0 Then RowIdx(r0) = r0
                Dim ThePath As String = (InUse.E(1, TheSheet).ThePath & "").Trim.ToUpper
                Dim TheBook As String = (InUse.E(1, TheSheet).TheBook & "").Trim.ToUpper
                ' Each book is searched only once. Entries that share its source row then get the
                ' same FilledD value.
                If TheBook <> "" AndAlso Not InUse.E(1, TheSheet).FilledD Then
                    ' The mask is the book name followed by six single-character wildcards and
                    ' .XLSX, so only names of that exact shape match.
                    Dim RDform As String = TheBook & "??????.XLSX"
                    ObsahDir(ThePath, RDform, strMask, 0)
                    For i = UBound(strMask) To 1 Step -1
                        Dim RecB As String = (GetDecodedName(strMask(i), DT) & "").ToUpper      ' File Book name only
                        If RecB = TheBook And DT > Date.MinValue Then
                            ' The age counts today as 1, so a file dated yesterday gets TheFrom 2.
                            TheFrom = CInt(DateDiff(DateInterval.Day, DT, DateNow) + 1) ' How old is the file
                            If TheFrom > 0 Then
                                If TheFrom > UBound(arrFilf, 2) Then
                                    ReDim Preserve arrFilf(Count_E, TheFrom)
                                End If
                                arrFilf(r0, TheFrom) = (GetCodedName(True, TheBook, DT) & ".XLSX" & "").ToUpper
                                InUse.E(1, TheSheet).FilledD = True ' Files are in the location
                            End If
                        End If
                    Next
                    For i = TheSheet + 1 To LastUse
                        If r0 = InUse.E(1, i).TheRow Then InUse.E(1, i).FilledD = InUse.E(1, TheSheet).FilledD
                    Next
                End If
            Next
            ' --- Range
            TheFrom = CInt(DateDiff(DateInterval.Day, G_PeriodStart, DateNow) + 1)
            ' The array must reach back at least to the period start, so that days without files
            ' still have a slot.
            If TheFrom > UBound(arrFilf, 2) Then
                ReDim Preserve arrFilf(Count_E, TheFrom)
            End If
            '
            ReDim strMask(0)
            Msg1 = "Evaluating time span"
            TheLast = arrFilf.GetUpperBound(1)
            ' ------------- LOOP array of files for filling
            For k = 1 To Count_E
                Dim r0 As Integer = RowIdx(k)
                For TheFrom = TheLast To 1 Step -1
                    Dim RecC As String = (arrFilf(r0, TheFrom) & "").Trim.ToUpper
                    If RecC <> "" Then
                        Dim RecB As String = (GetDecodedName(BaseName(RecC), DT) & "").ToUpper
                        ' TheFrom runs downward, so the first hit is the oldest file and the last
                        ' hit the newest. AllFrom keeps the first and AllLast the last, and the
                        ' period and month pairs work the same way.
                        If AllFrom(r0) = 0 Then AllFrom(r0) = TheFrom
                        AllLast(r0) = TheFrom
                        If DT <= G_PeriodEnd AndAlso DT >= G_PeriodStart Then
                            If DayFrom(r0) = 0 Then DayFrom(r0) = TheFrom
                            DayLast(r0) = TheFrom
                        End If
                        If Month(DT) = Month(G_PeriodEnd) AndAlso Year(DT) = Year(G_PeriodEnd) Then
                            If MonFrst(r0) = 0 Then MonFrst(r0) = TheFrom
                            MonLast(r0) = TheFrom
                        End If
                    End If
                Next
            Next
            ' --------------- continues in cascade
            Msg1 = "Starting reading"
            ' ------------- LOOP days
            For TheFrom = TheLast To 1 Step -1
                ' ARow0 is the day's row counted back from the period end, where the end day is 1.
                ' With the period ending yesterday, yesterday's file (TheFrom 2) gives ARow0 1 and
                ' today's file gives 0. DT is the matching date, end - ARow0 + 1.
                ARow0 = CInt(TheFrom - DateDiff(DateInterval.Day, G_PeriodEnd, DateNow))
                DT = G_PeriodEnd.AddDays(-ARow0 + 1)
                ' ------------- LOOP source references
                For idx = 1 To Count_E
                    Dim r0 As Integer = RowIdx(idx)
                    ' BookInUse decides, from the indexes worked out above, whether this source
                    ' needs its file for this day.
                    Tisk = BookInUse(r0, DateNow, TheFrom, AllFrom(r0), AllLast(r0), DayFrom(r0), DayLast(r0), MonFrst(r0), MonLast(r0), TheSheet)
                    Dim ThePath As String = (InUse.E(1, TheSheet).ThePath & "").Trim.ToUpper
                    RecD = (arrFilf(r0, TheFrom) & "").Trim.ToUpper
                    ' A file is opened only when it exists for the day and is needed. A needed
                    ' file that is absent is recorded as missing instead.
                    If RecD <> "" And Tisk Then
                        Call MessBar(G_CurForm, Msg(1920, -1) & " " & UCase(RecD) & ".XLSX ...", MessBarType.Regular)
                        Msg1 = "Opening - " & RecD
                        Dim FiInp As New FileInfo(ThePath & RecD)
                        Using package As New ExcelPackage(FiInp)
                            Msg1 = "Going through sheets - " & RecD
                            For iSheet = 1 To package.Workbook.Worksheets.Count
                                Dim ws As ExcelWorksheet = package.Workbook.Worksheets(iSheet)
                                Msg1 = "Taking sheet name - " & RecD & ", #" & CStr(iSheet)
                                FilSheet = (ws.Name & "").ToUpper   ' Name of sheet
                                ' Read only the required sheet according to Range 
                                For TheSheet = 1 To LastUse
                                    Dim sheetName As String = (InUse.E(1, TheSheet).TheSheet & "").Trim.ToUpper
                                    Dim r1 As Integer = InUse.E(1, TheSheet).TheRow
                                    ' A sheet is read only when it belongs to this source row and
                                    ' its name matches the InUse entry, both compared in upper
                                    ' case.
                                    If idx = r1 AndAlso sheetName = FilSheet Then                          ' Check by NameSheet
                                        If FunctionInUse(RFR(TheSheet).FN, DateNow, TheFrom, AllFrom(idx), AllLast(idx), DayFrom(idx), DayLast(idx), MonFrst(idx), MonLast(idx), ACol0) Then
                                            Msg1 = "Reading values - " & CStr(iSheet)
                                            ' A negative ACol0 from FunctionInUse means a
                                            ' single-cell read. The cell text goes into Dat_E.TD
                                            ' at the day's row, and AN flags that the source holds
                                            ' a non-numeric value.
                                            If ACol0 < 0 Then
                                                Dim TheRange As String = ws.Cells(RFR(TheSheet).From).Text   ' Reading a required reference
                                                Select Case TheRange
                                                    Case Else
                                                        Dim CellVal As Double = 0
                                                        If IsAppDbl(TheRange, CellVal) Then
                                                            obj_Val = ws.Cells(RFR(TheSheet).From).Value
                                                        Else    ' Cell content is not double
                                                            Dat_E.AN(idx) = True
                                                        End If
                                                End Select
                                                Dat_E.TD(idx, ARow0) = TheRange   ' A single cell goes directly to the actual array
                                            Else
                                                ' For range reads, k counts the files that exist
                                                ' from index ACol0 - 1 down to this day, and that
                                                ' count becomes the vertical shift passed to
                                                ' WriteData_E_Spec.
                                                k = 0
                                                For iDay = ACol0 - 1 To TheFrom Step -1
                                                    If arrFilf(idx, iDay).Trim <> "" Then k = k + 1
                                                Next
                                                Dim strDecDate As String
                                                ' Functions that use the file date write the decoded
                                                ' date in place of the cell value. From is set to
                                                ' Into, so WriteData_E_Spec takes its single-cell
                                                ' branch.
                                                If DateInUse(RFR(TheSheet).FN) Then
                                                    Dim strDecod As String = GetDecodedName(BaseName(RecD), DT)
                                                    strDecDate = CStr(DT)
                                                    RFR(TheSheet).From = RFR(TheSheet).Into
                                                Else
                                                    strDecDate = ""
                                                End If
                                                i = 0
                                                Call WriteData_E_Spec(ws, RFR(TheSheet), strDecDate, k, i)
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End Using
                    Else
                        ' add blank line to  Date Range file
                        If Tisk Then
                            ' A missing file is listed only when its day row falls inside the
                            ' stock range, 1 to G_StockDayCum.
                            If 1 <= ARow0 And ARow0 <= G_StockDayCum Then
                                RecD = GetCodedName(True, InUse.E(1, TheSheet).TheBook.Trim, DT) & ".XLSX"
                                EnhanceList3(Dat_E.Miss(1).Names, RecD)
                            End If
                        End If
                    End If
                Next idx            ' --------------------------- idx
            Next TheFrom            ' ---------------------- days
            ' ------------------------------
        Catch ex As Exception
            If Not G_MultiRep Then
                ' This error number gets a message without the "Can't continue" note. All messages
                ' are suppressed when several reports run.
                If Err.Number = -2147417851 Then
                    ShowErrorVBW(strMsg & Msg1, "")
                Else
                    ShowErrorVBW(strMsg & Msg1, "Can't continue")
                End If
            End If
            ' Not shown in G_MultiRep mode, more error messages would disturb there
        Finally
            Msg1 = "Leaving"
            Call MessBar(G_CurForm, "", MessBarType.Regular)
            ' Miss.Names() = file names, this is a report at the end of sources read by E
            Call MissingInfo(Dat_E.Miss(1).Names, Msg(1953, -1) & ":")
            ' The missing-file list is reported in Finally and then cleared, so it appears even
            ' when reading stopped on an error.
            ReDim Dat_E.Miss(0)     ' Empty
            Call CursorDefault2Current()
        End Try
    End Sub

    ''' <summary>
    ''' Writes source data into the report through the reference. When From and Into name the same
    ''' cell, one value is written at the given shifts: strVal when given, otherwise the source
    ''' cell's displayed text. Otherwise the whole block from From's top-left corner to Into's
    ''' bottom-right corner is read and written cell by cell at its own row and column offsets,
    ''' without the shift arguments. Errors are added to the message list, and they are also shown
    ''' unless the task is an automatic report.
    ''' </summary>
    Public Sub WriteData_E_Spec(ByRef ws As ExcelWorksheet, ByRef cellRFR As TypeRFR, strVal As String, ShiftVert As Integer, ShiftHoriz As Integer)
        ' Write a value or a range of values into the reference
        ' strVal - value to be written
        ' ShiftVert - vertical shift of the value
        ' ShiftHoriz - horizontal shift of the value
        If ShiftVert < 0 Then Exit Sub  ' Exclude XLS cells where the target date is present multiple times 
        If ShiftHoriz < 0 Then Exit Sub ' Exclude XLS cells where the target date is present multiple times 
        strVal = Trim(strVal & "")
        Dim cellTxt As String = cellRFR.From & ""    ' Value at the beginning
        Dim AddrTxt As String = cellRFR.Into & ""    ' Final address
        Try
            ' Example: From "B3" and Into "B3" write one value, while From "B3" and Into "D5" copy
            ' a 3 by 3 block.
            If AddrTxt = cellTxt Then
                If strVal = "" Then
                    Dim ResultValue As String = ws.Cells(cellTxt).Text
                    WVal(cellRFR, ShiftVert, ShiftHoriz, ResultValue, 1.0)
                Else
                    WVal(cellRFR, ShiftVert, ShiftHoriz, strVal, 1.0)
                End If
            Else
                Dim topRow As Integer = ws.Cells(cellTxt).Start.Row
                Dim leftColumn As Integer = ws.Cells(cellTxt).Start.Column
                Dim bottomRow As Integer = ws.Cells(AddrTxt).End.Row
                Dim rightColumn As Integer = ws.Cells(AddrTxt).End.Column

                ' Define a range
                Dim ER As ExcelRange = ws.Cells(topRow, leftColumn, bottomRow, rightColumn)

                ' Get the values from the range into a 2D array
                Dim xlData(,) As Object = ER.Value

                ' ER.Value is a zero-based 2D array for a multi-cell block, so nRow and nCol start
                ' at 0.
                For nRow As Integer = 0 To bottomRow - topRow
                    For nCol As Integer = 0 To rightColumn - leftColumn
                        WVal(cellRFR, nRow, nCol, xlData(nRow, nCol), 1.0)
                    Next
                Next
            End If
        Catch ex As Exception
            Dim ErMsg As String = String.Format("{0}: ""{1}""", Msg(1303, -1), ex.Message) & vbCrLf
            ErMsg += String.Format("{0}: {1}", Msg(806, -1), ex.HResult)
            Dim DestName As String = ws.Name
            Dim AdrMess As String = Msg(1917, -1) & " """ & cellRFR.Mater & """"
            AdrMess = AdrMess & " / " & Msg(1918, -1) & " """ & DestName & """: "
            AdrMess = AdrMess & vbCrLf & vbCrLf & ErMsg
            If Not TSK.AutoRep Then Call ShowError(AdrMess, "WriteData_E_Spec:")
            Call AddMess(AdrMess)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Converts every old-format template matching "*.XLT" in ThePath through UpdateXltToXltx.
    ''' ObsahDir fills the names from index 1, and a file that fails is skipped so the others are
    ''' still converted.
    ''' </summary>
    Public Sub ConvertTemplateGroups(ThePath As String)
        ' Conversion of XLT + XLTX
        Dim strWild As String = "*.XLT"
        Dim BookFullPath As String = ThePath & strWild  ' XLT old Excel 2003 format
        Dim TempCnt(0) As String       ' Counts templates
        ' Counting templates
        Call ObsahDir(ThePath, strWild, TempCnt, 0)
        Dim i As Integer = TempCnt.GetUpperBound(0)
        For j = 1 To i
            Dim SavedReport As String = ""      ' New output file form
            Try
                BookFullPath = System.IO.Path.Combine(ThePath, TempCnt(j))
                Call UpdateXltToXltx(BookFullPath, SavedReport)
            Catch ex As Exception
                Dim virt As String = ex.Message
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Converts report files matching "*.XLS" in the same way, through ConvertXlsToXlsx.
    ''' </summary>
    Public Sub ConvertReportGroups(ThePath As String)
        ' Conversion of XLS + XLSX
        Dim strWild As String = "*.XLS"
        Dim BookFullPath As String = ThePath & strWild
        Dim Cnt(0) As String      ' Groups names
        ' Count of counting groups
        Call ObsahDir(ThePath, strWild, Cnt, 0)
        Dim i As Integer = Cnt.GetUpperBound(0)
        For j = 1 To i
            Dim SavedReport As String = ""      ' Output file name
            Try
                BookFullPath = System.IO.Path.Combine(ThePath, Cnt(j))
                Call ConvertXlsToXlsx(BookFullPath, SavedReport)
            Catch ex As Exception
                Dim virt As String = ex.Message
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Makes sheetName the selected and active tab of the workbook at pathXlsx, puts the selection
    ''' on A1 and saves. An empty name does nothing, and the named sheet must exist in the workbook.
    ''' </summary>
    Public Sub SetEPPlusSheet(pathXlsx As String, sheetName As String)
        ' activation of sheets in EXCEL
        If sheetName = "" Then Exit Sub
        Dim fi As New FileInfo(pathXlsx)
        Using package As New ExcelPackage(fi)
            Dim ws As ExcelWorksheet = package.Workbook.Worksheets(String.Format("{0}", sheetName))
            ' Set the selected sheet as the active sheet
            ws.View.TabSelected = True
            ' ActiveTab is zero-based, hence the - 1 on the sheet's index, so the third sheet gets
            ' ActiveTab 2.
            package.Workbook.View.ActiveTab = ws.Index - 1 ' Index starts from 0
            ws.Select("A1")
            package.Save()
            '-------------------------------------
        End Using
        GC.Collect() : GC.WaitForPendingFinalizers() : GC.Collect()
    End Sub

    ''' <summary>
    ''' Returns the sheet names of a workbook in tab order. It returns Nothing when the file is
    ''' missing, has no sheets or cannot be read. With EPPlus, an old-format XLS is converted to
    ''' XLSX first and the names are read from the package. Without EPPlus, Excel automation reads
    ''' .XLSX files and XMLSheetVector reads .XML files, and any other extension gives an empty
    ''' array.
    ''' </summary>
    Public Function GetSheetVector(TheFullName As String) As String()
        ' Open any EXCEL and fill sheet names into vector
        Dim SheetNames() As String = New String() {}
        If Not FilePresent(TheFullName) Then Return Nothing
        StoreCursor()
        CursorWait2Current()
        Try
            Dim ext = System.IO.Path.GetExtension(TheFullName)
            If G_EPPlus Then
                Dim BlnIsRealXls As Boolean = IsRealXls(TheFullName)
                If BlnIsRealXls Then
                    ConvertFormatToXlsx(TheFullName)
                End If
                '****************
                Dim fiInp As New FileInfo(TheFullName)
                Using package As New ExcelPackage(fiInp)
                    package.Workbook.CalcMode = ExcelCalcMode.Manual
                    Dim SheetCount As Integer = package.Workbook.Worksheets.Count
                    If SheetCount = 0 Then
                        GetSheetVector = Nothing
                        Exit Function
                    End If
                    ReDim SheetNames(SheetCount - 1)
                    Dim SheetIndex As Integer = -1
                    For Each ws As ExcelWorksheet In package.Workbook.Worksheets
                        SheetIndex += 1
                        SheetNames(SheetIndex) = ws.Name
                    Next
                    '*************************************
                    package.Workbook.Calculate()    ' Calculates only Cells
                End Using
            Else
                If ext = ".XLSX" Then
                    ' Open a new instance of Excel
                    Dim NewInstance As New Microsoft.Office.Interop.Excel.Application()
                    ' A separate Excel instance is started and quit at the end. A failed open sets
                    ' G_Failed and returns Nothing.
                    G_Failed = False
                    Dim TheWrkBook As Microsoft.Office.Interop.Excel.Workbook
                    Try
                        TheWrkBook = NewInstance.Workbooks.Open(TheFullName)
                    Catch ex As Exception       ' # error for 64b
                        RestoreCursor()
                        G_Failed = True
                        NewInstance.Quit()
                        GetSheetVector = Nothing
                        Exit Function
                    End Try

                    Dim xa As Integer = TheWrkBook.Worksheets.Count
                    If xa > 0 Then
                        ReDim SheetNames(xa - 1)
                        Dim InvBook As New XWorkbook(TheWrkBook)
                        For j = 1 To xa
                            SheetNames(j - 1) = InvBook.Sheet(j).Name
                        Next
                    End If
                    ' Close the current book
                    TheWrkBook.Saved = True
                    ' Saved was set to True just before, so Close does not ask to save the
                    ' workbook.
                    TheWrkBook.Close()
                    TheWrkBook = Nothing
                    NewInstance.Quit()
                    NewInstance = Nothing
                ElseIf ext = ".XML" Then
                    XMLSheetVector(TheFullName, SheetNames)
                End If
            End If
        Catch ex As Exception
            SheetNames = Nothing
        Finally
        End Try
        RestoreCursor()
        Return SheetNames
    End Function
End Module
End Namespace
