' Helpers that create, fill, format and save Excel workbooks through the shared Excel instance
' G_Excel and workbook G_Wkb. AddWBook normally leaves a one-sheet book in G_Wkb, and the fill and
' format routines act on named worksheets of G_Wkb, so it must be set before they run. Large
' two-dimensional arrays are written as whole ranges, and FillSheet splits them into 20000-row
' blocks. HistToExcel runs an export: it restarts Excel unless G_EPPlus is set, widens the end
' date by a day, hands off to HistToExcel2 or HistToExcel3, then restores the date and quits
' Excel.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO

Namespace Torlafen.Net
Partial Module M50_Excel

    Public Sub AddWBook(ByRef objWkb As Workbook)
        Dim iSheets As Integer
        ' The user's SheetsInNewWorkbook value is kept so it can be restored after the new book is
        ' created with exactly one sheet.
        iSheets = G_Excel.Application.SheetsInNewWorkbook
        G_Excel.Application.SheetsInNewWorkbook = 1
        On Error GoTo L0
        objWkb = G_Excel.Application.Workbooks.Add
        objWkb.Application.Sheets(1).Name = "EmptySheet"
        G_Excel.Application.SheetsInNewWorkbook = iSheets
        objWkb.Application.DisplayAlerts = False
        Exit Sub
L0:
        ' Error -2147023174 recreates the Excel instance through CreateExcel and adds the workbook
        ' again. Any other error restores the sheet count and is raised again to the caller.
        Select Case Err.Number
        Case -2147023174
            Call CreateExcel(G_Excel, "") 'QUESTION - could be any Excel error
            objWkb = G_Excel.Application.Workbooks.Add
        Case Else
            G_Excel.Application.SheetsInNewWorkbook = iSheets
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Select
    End Sub

    Public Sub SaveBookAs(ByRef TheBook As Workbook,
                   ByVal TheName As String,
                   ByVal TheFormat As Integer,
                   ByVal ThePass As String,
                   ByVal TheWritePass As String)
        ' SaveAs errors are swallowed, so the only sign of success is TheBook.Saved, which is set
        ' from whether Err.Number stayed zero.
        On Error Resume Next
        TheBook.SaveAs(TheName, TheFormat, ThePass, TheWritePass, False, False)
        TheBook.Saved = (Err.Number = 0)
        On Error GoTo 0
    End Sub

    Public Sub FormatHorzRange(
                  ByVal SheetNm As String,
                  ByVal RgNm As String,
                  ByVal HorzShift As Integer,
                  ByVal FtSize As Integer,
                  ByVal Align As Integer,
                  ByVal ColWidth As Integer,
                  ByVal FtBold As Boolean)
        Dim j As Integer
        With G_Wkb.Worksheets(SheetNm)
            With .Range(RgNm)
                ' The loop bound is inclusive, so HorzShift + 1 columns are formatted; for
                ' example, HorzShift 2 formats RgNm and the two cells to its right.
                For j = 0 To HorzShift
                    With .Offset(0, j)
                        .HorizontalAlignment = Align
                        .ColumnWidth = ColWidth
                        .font.Size = FtSize
                        .font.Bold = FtBold
                    End With
                Next
            End With
        End With
    End Sub

    Public Sub FormatVertRange(
                  ByVal SheetNm As String,
                  ByVal RgNm As String,
                  ByVal RgNm2 As String,
                  ByVal FtSize As Integer,
                  ByVal Align As Integer,
                  ByVal ColWidth As Integer,
                  ByVal FtBold As Boolean)
        With G_Wkb.Worksheets(SheetNm)
            With .Range(RgNm, RgNm2)
                ' Selecting the range lets the settings be applied through Application.Selection,
                ' which changes the user's current selection.
                .Select()
                With G_Wkb.Application.Selection
                    .HorizontalAlignment = Align
                    .ColumnWidth = ColWidth
                    .font.Size = FtSize
                    .font.Bold = FtBold
                End With
            End With
        End With
    End Sub

    Public Sub FillTheCell(ByVal SheetNm As String,
                           ByVal iRow As Integer,
                           ByVal iCol As Integer,
                           ByVal CellVal As Object)
        ' A bad sheet name or an out-of-range cell is ignored, and the cell is simply not written.
        On Error Resume Next
        With G_Wkb.Worksheets(SheetNm)
            With .Cells(iRow, iCol)
                .Value = CellVal
            End With
        End With
        On Error GoTo 0
    End Sub 'FillTheCell

    Public Sub FillAllRows(ByVal SheetNm As String, ByVal iRowStart As Integer, ByVal iColStart As Integer, ByVal Arr As Object(,))
        Dim iRows, iCols As Integer
        iRows = Arr.GetUpperBound(0)
        iCols = Arr.GetUpperBound(1)

        With G_Wkb.Worksheets(SheetNm)
            ' Upper bounds are last indexes, so a 0-based array of 3 rows by 2 columns gives
            ' Offset(2, 1), which is a 3×2 range that matches the array exactly.
            With .Range(.Cells(iRowStart, iColStart), .Cells(iRowStart, iColStart).Offset(iRows, iCols))
                .Select()
                G_Wkb.Application.Selection.Value = Arr
            End With
            .Range(.Cells(iRowStart, iColStart), .Cells(iRowStart, iColStart)).Select()
        End With
    End Sub

    Public Sub FillSheet(ByVal iRowStart As Integer, ByVal iColStart As Integer, ByVal strSheet As String, ByRef ValArr(,) As Object)
        Const MaxRows As Integer = 20000
        Dim iRowFirst As Integer = iRowStart
        Dim iRows, iCols As Integer
        iRows = UBound(ValArr, 1)
        iCols = UBound(ValArr, 2)

        ' Example: an upper bound of 44999 means 45000 rows, so iPgs is 2 with a remainder of
        ' 5000, which makes 3 blocks covering rows 0–19999, 20000–39999 and 40000–44999.
        Dim iPgs As Integer = (iRows + 1) \ MaxRows
        Dim iRes As Integer = (iRows + 1) Mod MaxRows
        If iRes > 0 Then iPgs += 1
        If iRows > MaxRows Then MsgBox("Row count: " & iRows)
        For i1 As Integer = 1 To iPgs
            Dim iFrom As Integer = (i1 - 1) * MaxRows
            Dim iTo As Integer = iFrom + (MaxRows - 1)
            If iTo > iRows Then iTo = iRows
            Dim ValSub(-1, -1) As Object
            ' ValSub receives rows iFrom through iTo of ValArr, so each block is written with a
            ' single range assignment.
            CopyMatr(ValArr, ValSub, iFrom, iTo)
            With G_Wkb.Worksheets(strSheet)
                With .Range(.Cells(iRowStart, iColStart), .Cells(iRowStart, iColStart).Offset(iTo - iFrom, iCols))
                    .Select()
                    G_Wkb.Application.Selection.Value = ValSub
                End With
            End With
            ' Each block lands MaxRows rows below the previous one, which keeps the sheet rows
            ' continuous.
            iRowStart += MaxRows
        Next i1

        ' iRowFirst still holds the starting row, so the selection returns to the first cell.
        With G_Wkb.Worksheets(strSheet)
            With .Range(.Cells(iRowFirst, iColStart), .Cells(iRowFirst, iColStart))
                .Select()
            End With
        End With
    End Sub 'FillSheet

    Public Sub FillTheCol(ByVal SheetNm As String,
                          ByVal iRowStart As Integer,
                          ByVal iCol As Integer,
                          ByVal Arr() As String)
        Dim iel As Integer
        Dim CellVal As Object
        For iel = 0 To UBound(Arr, 1)
            CellVal = Arr(iel)
            ' Element iel goes to row iRowStart + iel - 1; with iRowStart 2, Arr(0) lands in row
            ' 1.
            FillTheCell(SheetNm, iRowStart + iel - 1, iCol, CellVal)
        Next iel
    End Sub

    Public Function IsWBookClosed(ByVal Obj As Object,
                                  ByVal Mess As String) As Boolean
        ' The result starts as True, so a Nothing object, a hidden one, or an error while reading
        ' Visible all return True; only a visible object shows Mess and returns False.
        IsWBookClosed = True
        If Obj Is Nothing Then Exit Function
        On Error GoTo L0 'QUESTION - error handling
        If Obj.Visible Then ShowError(Mess, "") : IsWBookClosed = False
L0:
    End Function

    Public Sub HistToExcel()
        Dim TM As Date, TM2 As Date
        CursorWait2Current()
        Call PrepareExcelPath("HISTORY")
        ' Without EPPlus, the export continues only when G_Bits is 32.
        If Not G_EPPlus AndAlso G_Bits <> 32 Then Exit Sub

        CursorWait2Current()
        Dim ext As String = Path.GetExtension(G_Exc.NameXLS)

        ' The interop path quits any running Excel, then creates a new instance and a fresh G_Wkb.
        If Not G_EPPlus Then
            QuitExcel()
            Call CreateExcel(G_Excel, "")
            If G_Excel IsNot Nothing Then Call AddWBook(G_Wkb)
        Else

        End If

        Dim arr(-1)(,) As String, arr2(-1)(,) As String
        TM = HST.InitDate : TM2 = HST.LastDate
        ' The end passed to the export is the day after LastDate, put through GetBegDtm; TM2 holds
        ' the original value so LastDate can be restored afterwards.
        HST.LastDate = DateAdd("d", 1, HST.LastDate)
        HST.LastDate = GetBegDtm(HST.LastDate)

        MessBar(frmHist3, Msg(161, -1), MessBarType.Regular)
        ' A GrpIdx of 0 uses HistToExcel2, and any other value passes the group index to
        ' HistToExcel3.
        If HST.GrpIdx = 0 Then
            HistToExcel2(TM, HST.LastDate, arr, arr2)
        Else
            HistToExcel3(HST.GrpIdx, TM, HST.LastDate, arr, arr2)
        End If

        HST.LastDate = TM2

        QuitExcel()
        CursorDefault2Current()

    End Sub 'HistToExcel

End Module 'M50_Excel
End Namespace
