' Builds a heat-exchanger network table and a temperature–enthalpy chart on an Excel worksheet.
' GridToExcel lays out the network by running GridToExcel2's map, split, order and compact steps.
' It then reorders the hot and cold exchanges, rerunning that layout whenever a reorder asks for a
' restart, before summing duties, naming nodes and drawing and formatting the grid. NetGrid,
' Address, nHot, nCold and the first and last stream rows pass between these helpers by reference,
' so each step works on the layout the previous step left. ChartsToExcel reads column pairs
' already written below header row 7 and plots each pair as a scatter series in a chart placed to
' the right of the data.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Partial Module GALSAREN_Pinch
    ''' <summary>
    ''' These integer constants hold Excel's enumeration values for a scatter-with-lines chart, an
    ''' embedded chart location and upward text orientation, for use in the late-bound chart calls
    ''' below.
    ''' </summary>
    Public Const xlXYScatterLinesNoMarkers As Integer = 75
    Public Const xlLocationAsObject As Integer = 2
    Public Const xlUpward As Integer = -4171

    Public Sub GridToExcel(ByVal objExc As Excel.Application, _
                           ByVal strTitle As String, _
                           ByVal strSheet As String, _
                           ByVal tpHot As Double, _
                           ByVal tpCold As Double, _
                           ByVal ForGrid2D(,) As String, _
                           ByVal NetGrid(,) As String)
        'This method exports data from NetGrid and write to workbook in a traditional table format
        Dim blnRestart As Boolean

        Dim HeadRow As Integer

        Dim nHot As Integer
        Dim nCold As Integer

        Dim FirstRowHS As Integer
        Dim LastRowCS As Integer

        Dim NumCols As Integer
        Dim Address(,) As String

        ' An empty two-dimensional array, so that Address is an allocated array before it is
        ' passed by reference into the layout steps.
        ReDim Address(-1, -1)

        CursorWait2Current()

        'Set home Row
        HeadRow = 7

        ' First full layout pass; the two reorder calls below need NetGrid already mapped, ordered
        ' and compacted.
        GridToExcel2(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)

        'Reorder the exchanges of the hot streams (must be done before every other fn to ord Rank# column in NetGrid(,))
        ReorderExchHS(ForGrid2D, NetGrid, blnRestart)
        ' If reordering the hot-stream exchanges changed the grid, the whole map, split, order and
        ' compact pipeline runs again so Address and the row bounds match the new order.
        If blnRestart Then GridToExcel2(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)

        'Reorder the exchanges of the cold streams (must be done before every other fn to ord Rank# column in NetGrid(,))
        ReorderExchCS(ForGrid2D, NetGrid, blnRestart)
        If blnRestart Then GridToExcel2(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)

        ' Duties are summed only after every restart, so they are taken from the final layout and
        ' the final Address.
        SumNetGridDuty(nHot, nCold, Address, NetGrid)
        ExchNodesNames(ForGrid2D, NetGrid)

        'Developing of the Network starts here ----
        FormatNetGridNumbers(objExc, strSheet, HeadRow, NetGrid)
        'Draws data columns from netgrid array for each pair of exchanged streams. total exchanged duty (associated to this pairs), and first temperatures
        NumCols = UBound(NetGrid, 2) + 1
        ' NumCols - 1 is the last column index of NetGrid; for example, columns 0 to 9 give
        ' NumCols 10 and pass 9.
        DrawNetGrid(objExc, strSheet, FirstRowHS, LastRowCS, NumCols - 1, Address)

        'Draw rank, streams and rows, type of exchange, percentage of duty and q names of the network
        FinishNetGrid(objExc, HeadRow, tpHot, tpCold, NetGrid)

        SheetPageSetup(objExc)

        CursorDefault2Current()

    End Sub

    ''' <summary>
    ''' Runs the layout steps in a fixed order, where each step may set blnRestart. Each step that
    ''' sets blnRestart is followed by one MapNetGrid call, which gets the same ByRef counts, row
    ''' bounds and Address and so works from the grid that step changed.
    ''' </summary>
    Public Sub GridToExcel2(ByVal HeadRow As Integer, _
                            ByVal tpHot As Double, _
                            ByVal tpCold As Double, _
                            ByRef nHot As Integer, _
                            ByRef nCold As Integer, _
                            ByVal ForGrid2D(,) As String, _
                            ByRef NetGrid(,) As String, _
                            ByRef FirstRowHS As Integer, _
                            ByRef LastRowCS As Integer, _
                            ByRef Address(,) As String)

        Dim blnRestart As Boolean

        MapNetGrid(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)
        BreakImproperPairs(nHot, nCold, NetGrid, blnRestart)
        If blnRestart Then MapNetGrid(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)

        OrderNetGrid(Address, nHot, nCold, NetGrid, blnRestart)
        If blnRestart Then MapNetGrid(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)

        CompactNetGrid(nHot, nCold, NetGrid, blnRestart)
        If blnRestart Then MapNetGrid(HeadRow, tpHot, tpCold, nHot, nCold, ForGrid2D, NetGrid, FirstRowHS, LastRowCS, Address)

    End Sub

    Public Sub ChartsToExcel(ByVal objExc As Excel.Application, _
                          ByVal strTitle As String, _
                          ByVal strSheet As String, _
                          ByVal vntData(,) As String, _
                          ByVal intGR1 As Integer, _
                          ByVal intGRows As Integer)

        Dim intPos As Integer, intLastRow As Integer
        Dim I As Integer, intX As Integer, intSerie As Integer
        Dim y As Single, x As Single
        Dim sRang As String
        Dim intPosH As Integer, intPosV As Integer
        Dim chtActive As Microsoft.Office.Interop.Excel.Chart
        Dim chtTemp As Microsoft.Office.Interop.Excel.Chart
        Dim objSerie As Object
        Dim vntSerie(), vntSerieX(), vntSerieY() As String
        Dim intMaxCol As String

        intPosV = 7
        intPosH = 1

        intPos = intPosV
        intPos = intPos + 1
        ' Data rows run from one row below the header to intLastRow. For example, vntData rows 0..20
        ' fill sheet rows 8..28.
        intLastRow = intPos + UBound(vntData, 1)

        With objExc.Application

            .Sheets(strSheet).Activate()
            ReDim vntSerie(0)
            ReDim vntSerieY(0)
            vntSerie(0) = "Enthalpy"
            intX = (UBound(vntData, 2) + 1) / 2
            ReDim vntSerieX(0)

            ' Steps over odd offsets, one per X/Y column pair. The header tested for intSerie = 3
            ' is in row 7, column 4 (D); that series takes column C as its first range and column
            ' D as its second, and is named by the R1C1 reference R7C4.
            For intSerie = 1 To UBound(vntData, 2) + 1 Step 2
                If .Cells.Item(intPosV, intPosH + intSerie).Value <> "" Then
                    ' Index 0 holds only the "Enthalpy" placeholder, so the first pair found goes
                    ' to index 1, matching the 1-based series numbers used when the chart is
                    ' filled.
                    I = UBound(vntSerie) + 1
                    ReDim Preserve vntSerie(I)
                    ReDim Preserve vntSerieX(I)
                    ReDim Preserve vntSerieY(I)
                    vntSerie(I) = "R" & intPosV & "C" & intPosH + intSerie - 0
                    vntSerieX(I) = GetValRange(intPos, intPosH + intSerie - 1, intLastRow, intPosH + intSerie - 1)
                    vntSerieY(I) = GetValRange(intPos, intPosH + intSerie - 0, intLastRow, intPosH + intSerie - 0)
                    ' Each pair of ranges goes through Swap before being used, so the chart takes
                    ' them in the order Swap leaves them.
                    Swap(vntSerieX(I), vntSerieY(I))
                End If
            Next

            intMaxCol = ConvertColNumberToLetter(UBound(vntData, 2) + 1)
            sRang = "A" & intPos & ":" & intMaxCol & intLastRow & ""

            .Charts.Add()
            chtActive = .ActiveChart
            chtActive.ChartType = xlXYScatterLinesNoMarkers
            ' Removes, last first, any series Excel put in the new chart, so the nth NewSeries
            ' call below yields series number n.
            Do While chtActive.SeriesCollection().Count > 0
                chtActive.SeriesCollection(chtActive.SeriesCollection().Count).Delete()
            Loop
            For intSerie = 1 To UBound(vntSerie)

                chtActive.SeriesCollection.NewSeries()
                objSerie = chtActive.SeriesCollection(intSerie)
                With objSerie
                    .Format.Line.Visible = False
                    .Format.Line.Visible = True
                    ' The sheet name is wrapped in single quotes so that names containing spaces
                    ' still form valid references.
                    .xValues = "='" & strSheet & "'!" & vntSerieX(intSerie)
                    .Values = "='" & strSheet & "'!" & vntSerieY(intSerie)
                    .Name = "='" & strSheet & "'!" & vntSerie(intSerie)
                    ' Series one to six alternate red and blue; any later series keep Excel's
                    ' default colour.
                    Select Case intSerie
                        Case 1, 3, 5
                            .Format.Line.ForeColor.RGB = RGB(255, 0, 0)
                        Case 2, 4, 6
                            .Format.Line.ForeColor.RGB = RGB(0, 0, 255)
                    End Select
                End With
                objSerie = Nothing
            Next

            ' Moves the chart from its own chart sheet into strSheet as an embedded object; the
            ' embedded chart is then fetched again through ActiveChart.
            chtActive.Location(xlLocationAsObject, strSheet)
            chtActive = Nothing

            chtTemp = .ActiveChart
            With chtTemp
                .HasTitle = True
                If .HasTitle Then
                    .ChartTitle.Caption = strTitle
                    .ChartTitle.Font.Size = 12
                End If
                .HasLegend = False
                .Axes(xlCategory, xlPrimary).HasTitle = True
                .Axes(xlCategory, xlPrimary).AxisTitle.Characters.Text = "Enthalpy " & GetTaskUnit("Q", True)
                .Axes(xlCategory, xlPrimary).AxisTitle.font.Size = 10
                .Axes(xlValue, xlPrimary).HasTitle = True
                .Axes(xlValue, xlPrimary).AxisTitle.Characters.Text = "Temperature " & GetTaskUnit("T", True)
                .Axes(xlValue, xlPrimary).AxisTitle.font.Size = 10
                .HasAxis(xlCategory) = True
                .HasAxis(3) = True
                .HasAxis(xlValue) = True
                With .Axes(xlCategory, xlPrimary)
                    .HasMajorGridlines = True
                    .HasMinorGridlines = False
                End With
                With .Axes(xlValue, xlPrimary)
                    .HasMajorGridlines = True
                    .HasMinorGridlines = False
                End With
                .WallsAndGridlines2D = False

                .HasDataTable = False

            End With
            chtTemp = Nothing

            'Place and size the chart
            With .ActiveSheet.shapes(.ActiveSheet.shapes.Count)

                ' The chart starts two columns right of the last data column. With six data
                ' columns (UBound 5) this gives column 8 (H), leaving G empty, and intX = 16 sets
                ' the chart's right edge eight columns further on.
                intPos = intPosH + UBound(vntData, 2) + 2
                intX = intPos + 8
                intSerie = intGR1
                ' intSerie is reused as the chart's last row; for example, intGR1 = 10 and
                ' intGRows = 20 give row 29.
                intSerie = (intGR1 + intGRows - 1)
                ' The shape is moved by the offsets GetCellHorz and GetCellVert return between its
                ' current top-left cell and column intPos, row intGR1.
                .IncrementLeft(GetCellHorz(objExc.ActiveWorkbook, .TopLeftCell.Column, intPos))
                .IncrementTop(GetCellVert(objExc.ActiveWorkbook, .TopLeftCell.Row, intGR1))

                ' ScaleHeight and ScaleWidth take a ratio of the current size, so the target size
                ' is divided by the current one. For example, 300 pt wanted over 200 pt now gives
                ' 1.485 after the 0.99 margin.
                y = 0.99 * GetCellVert(objExc.ActiveWorkbook, intGR1, intSerie) / .Height
                'Columns = 8
                x = 0.99 * GetCellHorz(objExc.ActiveWorkbook, intPos, intX) / .Width
                ' Passing 0, 0 scales relative to the current size and keeps the top-left corner
                ' fixed, so the position set above is kept.
                .ScaleHeight(y, 0, 0)
                .ScaleWidth(x, 0, 0)

            End With

            chtTemp = .ActiveChart
            With chtTemp
                ' The plot area takes 85% of the chart height, leaving the rest of the chart area
                ' outside it.
                .PlotArea.Height = .ChartArea.Height * 0.85
                .PlotArea.Width = .ChartArea.Width
                .AutoScaling = True
                With .Axes(xlCategory, xlPrimary)
                    .TickLabels.AutoScaleFont = True
                    .TickLabels.font.Size = 8
                End With
                With .Axes(xlValue, xlPrimary)
                    .AxisTitle.HorizontalAlignment = xlCenter
                    .AxisTitle.VerticalAlignment = xlCenter
                    ' Rotates the value-axis title so it reads from bottom to top along the
                    ' vertical axis.
                    .AxisTitle.Orientation = xlUpward
                    .TickLabels.font.Size = 8
                End With
            End With
            chtTemp = Nothing
        End With

    End Sub

End Module
End Namespace
