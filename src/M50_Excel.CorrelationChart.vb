' Exports a correlation matrix report by passing every argument to CorrelationsToEPPlus and
' returning at once. The Excel-interop steps after that return lay out the same report through
' automation. They copy the string grid to the sheet, then rewrite its value block as numbers.
' They style the header row and row labels, draw a shape per matrix cell and a legend of |R2|
' thresholds, and fill the caption cells. The shared variables HeadLines, K, Le and XR tie these
' steps to one cell layout.
Imports System.Reflection
Imports System.Windows.Forms

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel


Namespace Torlafen.Net
Partial Module M50_Excel

    ''' <summary>
    ''' vntArr2D is read as a zero-based grid: row 0 holds headers, column 1 the row labels, and
    ''' columns 2 onward the correlation values. HeadLines is the sheet row where the grid starts.
    ''' </summary>
    Public Sub CorrelationsToExcel2(ByRef Frm As Form, strTitle As String, strSheet As String, strCol() As String, strFrm() As String, ByRef vntArr2D(,) As String, Optional ByVal HeadLines As Int32 = 7)

        'Excel General: Прорекционируване от EPPlus
        Call CorrelationsToEPPlus(Frm, strTitle, strSheet, strCol, strFrm, vntArr2D, HeadLines)
        ' Returns here, so the report comes from CorrelationsToEPPlus alone.
        Exit Sub

        On Error GoTo ErrorExit

        Dim I As Int32, J As Int32, K As Int32, XB As Int32, H As Double
        Dim sYears As String, sPeriod As String, sCaption As String, sTextRange As String, sCell As String
        Dim Rng1 As Excel.Range, Rng2 As Excel.Range, vntArr(,) As Object, appExcel As Excel.Application
        Dim Ti As Single, Le As Single, Wi As Single, He As Single

        'Excel Draw Prihodi
        Dim arrDraw(,) As Double, arrLevels() As Double
        Dim XR As Int32

        Call CursorWait2Current()

        'Excel Params
        Dim RowHeight As Int32 = 25

        If IsNothing(vntArr2D) Then GoTo ErrorExit

        Call MessBar(Frm, Msg(1519, -1), MessBarType.Regular) : If Not IsReportKilled(Frm, ".XLS") Then GoTo ErrorExit
        If Not IsExcelCreated(appExcel, "EmptySheet") Then
            Call CloseObject(appExcel)
            GoTo ErrorExit
        End If

        'Заглавни редове
        sCaption = BDT.BalTime2 : BDT.BalTime2 = ""
        sPeriod = GetTaskCapt(True, True)
        If WRK.JustName = "" Then sPeriod = ""
        BDT.BalTime2 = sCaption
        sYears = ""
        If USR.ID <> "" Then sYears = Msg(1334, -1) & ": " & USR.ID
        sCaption = Msg(1333, -1) & ":  " & GetAppDateTime(Date.Now, True)

        'Дефтите
        sTextRange = ""
        vntArr = vntArr2D
        If IsArray(vntArr) Then
            ' K is the number of data rows plus two; five attributes give rows 0..5, so K = 7,
            ' which also spans the two leading columns plus the matrix.
            K = UBound(vntArr, 1) + 2
            ' If Excel rejects strSheet as a sheet name, the sheet's current name is kept in
            ' strSheet so every later Sheets(strSheet) lookup still resolves.
            On Error Resume Next : appExcel.ActiveSheet.Name = strSheet : If Err.Number > 0 Then strSheet = appExcel.ActiveSheet.Name
            On Error GoTo ErrorExit
            vntArr(0, vntArr.GetUpperBound(1)) = strCol(strCol.GetUpperBound(0))
            ' arrDraw holds only the numeric block, so its indices are shifted by one row and two
            ' columns. Cells that IsAppDbl cannot parse stay 0.
            ReDim arrDraw(vntArr.GetUpperBound(0) - 1, vntArr.GetUpperBound(1) - 2)

            For I = 1 To vntArr.GetUpperBound(0)
                For J = 2 To vntArr.GetUpperBound(1)
                    If IsAppDbl(vntArr(I, J), H) Then
                        arrDraw(I - 1, J - 2) = H
                    End If
                Next
            Next

            With appExcel
                Rng1 = .Sheets(strSheet).Cells(HeadLines, 1)
                ' Offsetting by the upper bounds of a zero-based array gives a range exactly one
                ' row and one column per element.
                Rng2 = Rng1.Offset(vntArr.GetUpperBound(0), vntArr.GetUpperBound(1))
                .Sheets(strSheet).Range(Rng1, Rng2).Select : .Selection.Value = vntArr
                ' strFrm(0) is skipped. Each format J is applied to two adjacent columns starting
                ' at column J, over all grid rows.
                For J = 1 To strFrm.GetUpperBound(0)
                    Rng1 = .Sheets(strSheet).Cells(HeadLines, J)
                    Rng2 = Rng1.Offset(vntArr.GetUpperBound(0), 1)
                    .Sheets(strSheet).Range(Rng1, Rng2).Select : .Selection.NumberFormat = strFrm(J)
                Next

                'Корелационна матрица
                Rng1 = .Sheets(strSheet).Cells(HeadLines + 1, 3)
                Rng2 = Rng1.Offset(arrDraw.GetUpperBound(0), arrDraw.GetUpperBound(1))
                .Sheets(strSheet).Range(Rng1, Rng2).Select : .Selection.Value = arrDraw

                'Заглавия
                Rng1 = .Sheets(strSheet).Cells(HeadLines, 1)
                Rng2 = Rng1.Offset(0, K)
                .Sheets(strSheet).Range(Rng1, Rng2).Select
                .Selection.font.Bold = True
                'Alignment
                With .Selection
                    ' -4108 is xlCenter, -4107 xlBottom and -5002 xlContext in the Excel
                    ' constants.
                    .HorizontalAlignment = -4108
                    .VerticalAlignment = -4107
                    .WrapText = False
                    .Orientation = 0
                    .AddIndent = False
                    .IndentLevel = 0
                    .ShrinkToFit = False
                    .ReadingOrder = -5002
                    .MergeCells = False
                End With

                'ВертикалниATT1 - ATTn заглавия
                For I = 1 To UBound(vntArr)
                    .Sheets(strSheet).Cells(HeadLines, 1).Offset(0, 1 + I).Value = vntArr(I, 1)
                Next I

                'Размер на колоните-затварарям
                Rng1 = .Sheets(strSheet).Cells(HeadLines, 1).Offset(0, 2)
                Rng2 = .Sheets(strSheet).Cells(HeadLines, 1).Offset(0, K - 1)
                .Sheets(strSheet).Range(Rng1, Rng2).Select
                'Alignment
                With .Selection
                    .HorizontalAlignment = 1
                    .VerticalAlignment = -4107
                    .WrapText = False
                    ' Column titles over the matrix, columns 3 through K, are turned 90 degrees to
                    ' keep columns narrow.
                    .Orientation = 90
                    .AddIndent = False
                    .IndentLevel = 0
                    .ShrinkToFit = False
                    .ReadingOrder = -5002
                    .MergeCells = False
                End With
                .Sheets(strSheet).Cells.EntireColumn.AutoFit()
                For I = 1 To 2
                    ' Le sums the widths of columns 1 and 2 after AutoFit, giving the left edge of
                    ' the matrix in points for the shapes below.
                    Le += .Sheets(strSheet).Cells(HeadLines, I).Width
                Next

                .Sheets(strSheet).Cells(HeadLines, 1).Offset(1, 1).font.Bold = True
                'Теглим най-горния ред - заглавията
                For I = 1 To K
                    .Sheets(strSheet).Cells(HeadLines, 1).Offset(0, I).font.Bold = True
                    .Sheets(strSheet).Cells(HeadLines, 1).Offset(I + 1, 1).font.Bold = True
                    ' Rows HeadLines+1 to HeadLines+K get a fixed height, so matrix cells have a
                    ' uniform size for the shapes.
                    .Sheets(strSheet).Rows(HeadLines + I).Select
                    .Selection.RowHeight = RowHeight
                Next I

                'Цикъл-Определяне стойности
                For I = 1 To K - 2
                    For J = 0 To K - 3
                        Rng1 = .Sheets(strSheet).Cells(HeadLines, 1).Offset(I, J + 2) : Rng2 = Rng1
                        .Sheets(strSheet).Range(Rng1, Rng2).Select
                        He = .Selection.Cells.Height : Wi = .Selection.Cells.Width : sCell = CStr(.Selection.Cells.Value2)
                        If Trim(sCell) <> "" Then
                            H = CDbl(sCell) : Ti = .Selection.Cells.Top
                            If I <> J + 1 Then
                                ' Left is Le + Wi*J, which assumes every matrix column has the
                                ' width of the current cell.
                                Call CreateShape(appExcel, Le + (Wi * J), Ti, Wi, He, H)
                            Else
                                .Sheets(strSheet).Range(Rng1, Rng2).Select
                                .Selection.Cells.Value2 = ""
                                .Sheets(strSheet).Range(Rng1, Rng2).Select
                                Call CreateLine(appExcel, Le + (Wi * J), Ti, Wi, He)
                            End If
                        End If
                    Next J
                Next I

                'Рисуване на амплитуди - горе
                XR = HeadLines + K - 1
                .Sheets(strSheet).Cells(XR, 1).Offset(0, 1).font.Bold = True
                .Sheets(strSheet).Cells(XR, 1).Offset(0, 1).HorizontalAlignment = -4108
                arrLevels = {0.99, 0.9, 0.8, 0.6}
                Ti = -1
                'Amplitudes
                For I = 0 To UBound(arrLevels)
                    If Ti < 0 Then
                        ' Ti is taken once as the bottom edge of row XR, and each legend shape
                        ' then steps down one row height: I = 2 puts it at Ti + 2*He.
                        Ti = .Sheets(strSheet).Cells(XR, 1).Offset(0, 0).Top
                        Ti = Ti + .Sheets(strSheet).Cells(XR, 1).Offset(0, 0).Height
                    End If
                    'Цикъл-Определяне стойности
                    For J = 0 To 0
                        .Sheets(strSheet).Rows(XR + I + 1).Select
                        .Selection.RowHeight = RowHeight

                        Rng1 = .Sheets(strSheet).Cells(XR, 1).Offset(I + 1, J + 1)
                        Rng2 = .Sheets(strSheet).Cells(XR, 1).Offset(I + 1, J + 1)
                        .Sheets(strSheet).Range(Rng1, Rng2).Select

                        He = .Selection.Cells.Height : Wi = .Selection.Cells.Width
                        H = arrLevels(I)
                        'Top - oTop + Height - нов ред 
                        Call CreateShape(appExcel, 0, Ti + (He * I), Wi, He, H)
                        ' Each legend row shows its threshold text in column 3, for example "|R2|
                        ' >= 0.80", left-aligned (-4131 is xlLeft).
                        .Sheets(strSheet).Cells(XR, 1).Offset(I + 1, 2).Value = "|R2| >= " & Format(H, "0.00")
                        .Sheets(strSheet).Cells(XR, 1).Offset(I + 1, 2).HorizontalAlignment = -4131
                    Next

                Next

                'Main Caption
                .Sheets(strSheet).Range("A1").Value = GetAppCapt(True)
                .Sheets(strSheet).Range("A1").Font.Size = 12 : .Sheets(strSheet).Range("A1").Font.Bold = True
                .Sheets(strSheet).Range("A4").Value = sPeriod
                .Sheets(strSheet).Range("A4").Font.Size = 11 : .Sheets(strSheet).Range("A4").Font.Bold = True
                .Sheets(strSheet).Range("A5").Value = strTitle
                .Sheets(strSheet).Range("A5").Font.Size = 11 : .Sheets(strSheet).Range("A5").Font.Bold = True : .Sheets(strSheet).Range("A5").Font.Underline = False

                'BHRM
                For J = 10 To 2 Step -1
                    ' Scans columns 10 down to 2 and keeps the first whose GetCellHorz value is
                    ' under 300; if none is, XB ends at 2.
                    XB = J : If GetCellHorz(.ActiveWorkbook, 1, J) < 300 Then Exit For
                Next
                .Sheets(strSheet).Cells(1, 1).Offset(1, XB).Value = sYears
                .Sheets(strSheet).Cells(1, 1).Offset(1, 0).Value = sCaption
                .Sheets(strSheet).Cells(1, 1).Offset(2, XB).Value = sTextRange
                .Sheets(strSheet).Cells(1, 1).Offset(1, XB).font.Bold = False
                .Sheets(strSheet).Cells(1, 1).Offset(1, 0).font.Bold = False
                .Sheets(strSheet).Cells(1, 1).Offset(2, XB).font.Bold = False

                'Column Headers
                Rng1 = .Sheets(strSheet).Cells(HeadLines, 1).Offset(1, 2)
                .Sheets(strSheet).Range(Rng1, Rng1).Select
                ' Freezing at row HeadLines+1, column 3 keeps the header row and the two label
                ' columns visible while scrolling.
                .ActiveWindow.FreezePanes = True

                .ActiveWindow.DisplayGridlines = False
                .ActiveWindow.DisplayHeadings = False

                .Sheets(strSheet).Range("A1").Select

                'ORIENTATION PORTRAIT
                With .Sheets(strSheet).PageSetup
                    ' 2 is the xlLandscape value of XlPageOrientation.
                    .Orientation = 2
                End With
            End With
        End If

        ' Shows Excel and saves the workbook, then jumps to the cleanup label, leaving the
        ' workbook open in Excel.
        appExcel.Visible = True : appExcel.Application.ScreenUpdating = True : appExcel.Application.ActiveWorkbook.Save()
        GoTo ErrorExit

        appExcel.ActiveWorkbook.Save()
        appExcel.Quit() : Call CloseObject(appExcel)

        'Open in MS Excel
        If FilePresent(G_Exc.PathXLS & G_Exc.JustNameXLS & ".XLS") Then Call Process.Start(G_Exc.PathXLS & G_Exc.JustNameXLS & ".XLS")

' Every exit path runs through here: the cursor is restored, any pending error is reported, and
' the message bar is cleared.
ErrorExit:
        Call CursorDefault2Current()

        If Err.Number <> 0 Then Call ShowErrorVBW("CorrelationsToExcel2", "")
        Call MessBar(Frm, "", MessBarType.Regular)

        If IsNothing(appExcel) Then Exit Sub
        Exit Sub

        appExcel.Quit()
        Call CloseObject(appExcel)

    End Sub

End Module
End Namespace
