' Formats an Excel worksheet that already holds a net grid so that the grid reads as a finished
' table. FinishNetGrid works only through the application's active sheet and current selection: it
' selects a range, formats it, and moves on. It writes the hot temperature above the grid and the
' cold temperature below it, and it bolds, centres and rotates the header rows. It then freezes
' the panes, deletes two rows and switches the window to landscape. CellTextOrientation is the
' shared helper that rotates a block of header cells.
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.Constants
Imports Microsoft.Office.Interop.Excel.XlColorIndex
Imports Microsoft.Office.Interop.Excel.XlBorderWeight
Imports Microsoft.Office.Interop.Excel.XlLineStyle
Imports Microsoft.Office.Interop.Excel.XlBordersIndex
Imports DocumentFormat.OpenXml.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel.XLPageOrientation



Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

    '--- Global pinch table

    Public Const xlBottom As Integer = -4107
    Public Const xlContext As Integer = -5002

    ''' <summary>
    ''' Selects strRange on the active sheet and applies centred, unwrapped, unmerged formatting
    ''' with the text turned by intAngle degrees. The caller's selection is replaced as a side
    ''' effect.
    ''' </summary>
    Sub CellTextOrientation(ByRef objExc As Excel.Application, strRange As String, intAngle As Integer)

        With objExc
            .ActiveSheet.Range(strRange).Select
            With .Selection
                .HorizontalAlignment = xlCenter
                .VerticalAlignment = xlBottom
                .WrapText = False
                .Orientation = intAngle
                .AddIndent = False
                .IndentLevel = 0
                .ShrinkToFit = False
                .ReadingOrder = xlContext
                .MergeCells = False
            End With

        End With

    End Sub


    ''' <summary>
    ''' Row 0 of NetGrid holds the column headings. Sheet row HeadRow sits above the grid, and the
    ''' grid's rows follow from HeadRow + 1.
    ''' </summary>
    Sub FinishNetGrid(objExc As Excel.Application, HeadRow As Integer,
                      tpHot As Double, tpCold As Double,
                      NetGrid(,) As String)

        Dim NoCols As Integer, NoRows As Integer, Row As Integer
        Dim ColsStar() As String
        Dim PtCol As Integer
        Dim Rng1 As Excel.Range
        Dim AutoRng As String, FirstCol As String, FirstStarCol As String, LastCol As String

        Dim sD As String, TPHotCell As String, TPColdCell As String, NumFmt As String

        ' These are upper bounds, not counts. The bottom row offsets below (HeadRow + 1 + NoRows)
        ' are computed from them.
        NoRows = UBound(NetGrid, 1)
        NoCols = UBound(NetGrid, 2)

        PtCol = GetColIdx(5, G_PINCH, NetGrid, 0)
        ' The hot and cold temperature cells sit one and two column numbers to the right of PtCol.
        ' Their labels are built here and reused for both the top and the bottom rows.
        TPHotCell = ConvertColNumberToLetter(PtCol + 1)
        TPColdCell = ConvertColNumberToLetter(PtCol + 2)

        '--- Select range

        With objExc.Application

            FirstCol = ConvertColNumberToLetter(5)
            FirstStarCol = ConvertColNumberToLetter(NoCols + 1)
            LastCol = ConvertColNumberToLetter(NoCols)

            ' Clears the head row from column 5 through column NoCols + 1 before any values are
            ' written into it.
            sD = FirstCol & HeadRow & ":" & FirstStarCol & HeadRow

            .ActiveSheet.Range(sD).Select

            .Selection.ClearContents

            NumFmt = "#,##0.0"

            ' Colors increase the contrast of tables
            ' -------------------------------------------------------------
            sD = TPHotCell & (HeadRow + 0)
            .ActiveSheet.Range(sD).Select
            With .Selection
                .NumberFormat = NumFmt
                .HorizontalAlignment = xlCenter
                .Value = tpHot
                .Font.Color = RGB(255, 0, 0)
                .Font.Bold = True
            End With

            sD = TPColdCell & (HeadRow + 0)
            .ActiveSheet.Range(sD).Select
            With .Selection
                .Font.Color = RGB(255, 0, 0)
                ' Beside the red hot temperature, the neighbouring cell gets the temperature unit
                ' in the same colour.
                .Value = GetTaskUnit("T", False)

            End With

            ' With HeadRow = 3 and NoRows = 8, the cold temperature lands in row 3 + 1 + 8 + 1 =
            ' 13, two rows after the grid's last row, 11.
            sD = TPHotCell & (HeadRow + 1 + NoRows + 1)
            .ActiveSheet.Range(sD).Select
            With .Selection
                .NumberFormat = NumFmt
                .HorizontalAlignment = xlCenter
                .Value = tpCold
                .Font.Color = RGB(0, 0, 255)
                .Font.Bold = True
            End With

            sD = TPColdCell & (HeadRow + 1 + (NoRows + 1))
            .ActiveSheet.Range(sD).Select
            With .Selection
                .Font.Color = RGB(0, 0, 255)
                .Value = GetTaskUnit("T", False)

            End With


            ReDim ColsStar(NoCols)
            ' Array col names: the control row must contain text bots
            For Row = 0 To NoCols - 1
                If InStr(NetGrid(0, Row), "'", vbBinaryCompare) = 0 Then ColsStar(Row) = NetGrid(0, Row)
            Next Row

            .ActiveSheet.Range(FirstStarCol & HeadRow).Select
            ' Column NoCols + 1, one past the grid's last column, holds the bold label plus the
            ' unit returned by GetTaskUnit("Q", True).
            .Selection.Value = "Q " & GetTaskUnit("Q", True)
            .Selection.Font.Bold = True

            ' Orientation by rotating 45 degree text
            sD = "F" & (HeadRow + 1) & ":" & LastCol & (HeadRow + 1)
            ' Rotates the labels in the top header row and in the bottom one (HeadRow + 1 +
            ' NoRows) from column F through the last grid column.
            CellTextOrientation(objExc, sD, 45)
            sD = "F" & (HeadRow + 1 + (NoRows + 0)) & ":" & LastCol & (HeadRow + 1 + (NoRows + 0))
            CellTextOrientation(objExc, sD, 45)

            sD = "A" & (HeadRow + 1) & ":" & FirstStarCol & (HeadRow + 1)

            .ActiveSheet.Range(sD).Select
            .Selection.Font.Bold = True

            sD = "E" & (HeadRow + 1)

            .ActiveSheet.Range(sD).Select

            .Selection.value = ""

            sD = "A" & (HeadRow + 1) & ":" & LastCol & (HeadRow + 4)

            .ActiveSheet.Range(sD).Select
            .Selection.HorizontalAlignment = xlCenter
            .ActiveSheet.Range(TPHotCell & (HeadRow + 1)).Select
            .Selection.ClearContents

            .ActiveSheet.Range(sD).Select

            ' The freeze point is the cell at row HeadRow + 1, column C. Turning FreezePanes off
            ' and then on again moves any earlier freeze to this cell, keeping columns A:B and
            ' every row above it in view.
            Rng1 = .ActiveSheet.Cells(HeadRow, 1).Offset(1, 2)
            .ActiveSheet.Range(Rng1, Rng1).Select

            .ActiveWindow.FreezePanes = False
            .ActiveWindow.FreezePanes = True

            .ActiveSheet.Range(TPHotCell & (HeadRow + 1 + (NoRows + 0))).Select

            .Selection.ClearContents

            sD = "A" & (HeadRow + 1 + (NoRows + 0)) & ":" & FirstStarCol & (HeadRow + 1 + (NoRows + 0))
            .ActiveSheet.Range(sD).Select
            .Selection.Font.Bold = True

            sD = "A" & (HeadRow + 1 + (NoRows + 0) - 3) & ":" & LastCol & (HeadRow + 1 + (NoRows + 0))
            .ActiveSheet.Range(sD).Select
            .Selection.HorizontalAlignment = xlCenter


            .ActiveSheet.Range(TPHotCell & (HeadRow + 1)).Select
            .Selection.Value = G_PINCH
            .Selection.Font.Color = -11489280
            .ActiveSheet.Range(TPHotCell & (HeadRow + 1 + (NoRows + 0))).Select
            .Selection.Value = G_PINCH
            .Selection.Font.Color = RGB(34, 139, 34)

            ' The lower row (three above the bottom header) is deleted before row HeadRow + 2.
            ' Both addresses were computed before any row moved. Deleting the upper row first
            ' would shift the lower target up by one.
            sD = (HeadRow + 1 + (NoRows + 0) - 3) & ":" & (HeadRow + 1 + (NoRows + 0) - 3)

            .ActiveSheet.Range(sD).Select
            .Selection.Delete(Shift:=XlDeleteShiftDirection.xlShiftUp)


            sD = (HeadRow + 1 + 1) & ":" & (HeadRow + 1 + 1)
            .ActiveSheet.Range(sD).Select
            .Selection.Delete(Shift:=XlDeleteShiftDirection.xlShiftUp)

            ' These display switches affect only the active window, not the workbook.
            .ActiveWindow.DisplayGridlines = False
            .ActiveWindow.DisplayHeadings = False

            .ActiveSheet.Range("A1").Select

            With .ActiveSheet.PageSetup
                .Orientation = xlLandscape
            End With

        End With

    End Sub


End Module
End Namespace
