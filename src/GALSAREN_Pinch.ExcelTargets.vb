' Exports one or more string tables to an Excel workbook, one worksheet per table, or writes them
' as HTML pages opened by the shell when IsExcelCreated reports no usable workbook. TargetsToExcel
' drives the whole path. GetExcelWholeArr builds each sheet's full block with header rows, the
' block is written in one assignment, and purely numeric sheets are then rewritten as doubles.
' Module-level state is read from G_Exc, BDT, WRK and USR. BDT.BalTime2 and G_Exc.JustNameXLS are
' changed only temporarily and restored before they are used again.
Imports System.Reflection
Imports EPPlus.Interfaces
Imports Microsoft.Office.Interop
Imports Spire.Doc.Documents
Imports Spire.Xls
Imports WordVBATools
Imports WC = System.Windows.Controls
Imports WM = System.Windows.Media
Imports Xcl = Microsoft.Office.Interop.Excel
Imports Z = Torlafen.Net.M95_ZedGraph

Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

    ''' <summary>
    ''' vntTitle, vntSheet, vntCol and vntFrm are indexed in parallel with vntArr2D. Inside each
    ''' vntCol and vntFrm entry, column formats and captions are read from index 1 upward.
    ''' </summary>
    Public Sub TargetsToExcel(ByVal Frm As System.Windows.Forms.Form, ByVal vntTitle() As String, ByVal vntSheet() As String, ByVal vntCol()() As String,
                              ByVal vntFrm()() As String, ByVal vntArr2D()(,) As String, ByRef objExc As Excel.Application)

        Dim i, j, lUpp, lCol1, lRow1, lCol2, lRow2, lHght As Integer
        Dim x, y As Integer
        Dim str As String
        Dim vntTit() As String
        Dim vntShe() As String
        Dim strCapt1 As String
        Dim strUser As String
        Dim strReported As String
        Dim strBalTime2 As String
        Dim vntCell1 As Object
        Dim vntCell2 As Object
        Dim strCapt2() As String
        Dim strForm() As String
        Dim arrExcel(,) As String
        Dim bolValue As Boolean
        Dim x1 As Integer = 7
        Dim bolExc As Boolean
        Dim dblTmp As Double
        Dim s_xls As Single
        Dim lngRowSt As Integer
        Dim arrComm(,) As String
        Dim lngCol As Integer
        Dim arrCol(,) As Integer
        Dim arrValue(,) As Double
        Dim strCol As String

        M07_Common3.CursorWait2Current()

        Try

            ' lUpp stays -1 when vntArr2D is not an array. In that case the routine exits, unless
            ' IsArrayOK accepts it, and then the sheet loop runs zero times.
            lUpp = -1
            If IsArray(vntArr2D) Then lUpp = GetMax({lUpp, UBound(vntArr2D)})

            ReDim vntTit(0), vntShe(0)
            If lUpp >= 0 Then
                ReDim vntTit(lUpp), vntShe(lUpp)
                For j = 0 To lUpp
                    ' Missing title or sheet entries are swallowed here and left as Nothing, so
                    ' shorter title or sheet arrays do not stop the export.
                    Try
                        vntTit(j) = vntTitle(j)
                        vntShe(j) = vntSheet(j)
                    Catch ex As Exception
                    End Try
                Next
            ElseIf Not IsArrayOK(vntArr2D) Then
                Exit Sub
            End If

            M11_DESC2.MessBar(Frm, Msg(1519, -1), 4)
            ' When IsExcelCreated returns False, any existing Excel instance is quit and the same
            ' data goes to an HTML file instead. G_Exc.JustNameXLS is saved first and restored
            ' after SaveHTMLPages and the launch.
            bolExc = IsExcelCreated(objExc, G_Exc.FullNameXLSX, "EmptySheet")
            If Not bolExc Then
                If objExc IsNot Nothing Then objExc.Application.Quit()
                str = G_Exc.JustNameXLS
                Call SaveHTMLPages(Frm, vntTitle, vntSheet, vntCol, vntFrm, vntArr2D)
                Call System.Diagnostics.Process.Start(G_Exc.PathXLS & G_Exc.JustNameXLS & ".HTML")
                G_Exc.JustNameXLS = str
                Exit Sub
            End If

            ' BalTime2 is blanked only while GetTaskCapt builds the caption, then restored.
            ' strBalTime2 is reused afterwards for the printed timestamp line.
            strBalTime2 = BDT.BalTime2
            BDT.BalTime2 = "" : strCapt1 = GetTaskCapt(True, True)
            If WRK.JustName = "" Then strCapt1 = ""
            BDT.BalTime2 = strBalTime2
            strUser = "" : If USR.ID <> "" Then strUser = Msg(1334, -1) & ": " & USR.ID
            strBalTime2 = Msg(1333, -1) & ":  " & GetAppDate(Now.Date) & " " & GetAppTime(Now)
            strReported = ""
            For j = 0 To lUpp
                arrComm = vntArr2D(j)
                If IsArray(arrComm) Then
                    ' The first dimension of arrComm runs across sheet columns and the second down
                    ' sheet rows. Example: arrComm(4, 9) gives lCol2 = 5 columns, lRow2 = 10 rows
                    ' and lHght = 17 with the 7 header rows. Fewer than 3 columns are widened to
                    ' 3.
                    lCol2 = UBound(arrComm) + 1 : If lCol2 <= 2 Then lCol2 = 3
                    lRow2 = UBound(arrComm, 2) + 1
                    lHght = lRow2 + x1
                    ReDim strCapt2(UBound(vntCol(j))), strForm(UBound(vntFrm(j)))
                    strCapt2 = vntCol(j) : strForm = vntFrm(j)
                    arrExcel = GetExcelWholeArr(x1, lHght, lCol2, strCapt2, strForm, arrComm)
                    ' A workbook holding only "EmptySheet" has that sheet reused for the first
                    ' table. Every later table gets a new sheet, which Excel makes active.
                    If objExc.Application.Sheets.Count = 1 And objExc.Application.Sheets(1).Name = "EmptySheet" Then
                    Else
                        objExc.Application.Sheets.Add()
                    End If
                    ' If Excel rejects the requested name, for example a duplicate, vntShe(j)
                    ' takes the sheet's actual name, because every later lookup uses vntShe(j).
                    If vntShe(j) <> "" Then
                        Try
                            objExc.Application.ActiveSheet.Name = vntShe(j)
                            If Err.Number > 0 Then
                                vntShe(j) = objExc.Application.ActiveSheet.Name
                            End If
                        Catch ex As Exception
                            vntShe(j) = objExc.Application.ActiveSheet.Name
                        End Try
                    Else
                        vntShe(j) = objExc.Application.ActiveSheet.Name
                    End If
                    objExc.Application.Sheets(vntShe(j)).Range(objExc.Application.Sheets(vntShe(j)).Cells(1, 1), objExc.Application.Sheets(vntShe(j)).Cells(1, 1)).Select()
                    ' lHght now takes the first-dimension upper bound of the whole array,
                    ' including header rows, which gives the row count of the block written at
                    ' 139.
                    lHght = UBound(arrExcel, 1)
                    lUpp = GetMin({lCol2, UBound(strCapt2)})
                    ' Formats run from row 8 (x1 + 1) down. strForm(i) applies to sheet column i,
                    ' and the loop stops at whichever is smaller: the column count or the caption
                    ' upper bound.
                    For i = 1 To lUpp
                        vntCell1 = objExc.Sheets(vntShe(j)).Cells(x1 + 1, i)
                        vntCell2 = objExc.Sheets(vntShe(j)).Cells(x1 + 1, i).Offset(lHght - 1, 0)
                        objExc.Sheets(vntShe(j)).Range(vntCell1, vntCell2).Select()
                        objExc.Selection.NumberFormat = strForm(i)
                    Next i
                    ' bolValue stays True only when every format from index 1 up is non-empty and
                    ' not "@" (text). Only such sheets are rewritten as numbers below.
                    bolValue = True
                    lUpp = strForm.GetUpperBound(0)
                    For i = 1 To lUpp
                        If String.IsNullOrEmpty(strForm(i)) OrElse (Not String.IsNullOrEmpty(strForm(i)) AndAlso strForm(i) = "@") Then
                            bolValue = False : Exit For
                        End If
                    Next i
                    lUpp = strForm.GetUpperBound(0)
                    ' This pass starts one row higher, at row 7, so the caption row gets each
                    ' column's format too. It spans the data rows plus one.
                    For i = 1 To lUpp
                        vntCell1 = objExc.Sheets(vntShe(j)).Cells(x1, i)
                        vntCell2 = vntCell1.Offset(arrComm.GetUpperBound(1) + 1, 0)
                        objExc.Sheets(vntShe(j)).Range(vntCell1, vntCell2).Select()
                        objExc.Selection.NumberFormat = strForm(i)
                    Next
                    vntCell1 = objExc.Sheets(vntShe(j)).Cells(1, 1)
                    vntCell2 = objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(lHght - 1, lCol2 - 1)
                    objExc.Sheets(vntShe(j)).Range(vntCell1, vntCell2).Select()
                    objExc.Application.Selection.Value = arrExcel
                    If bolValue Then
                        ' arrValue is transposed to (row, column) to match the sheet. Cells that
                        ' IsAppDbl cannot parse keep 0 in arrValue, and their (column, row) pair
                        ' is logged in arrCol.
                        lCol1 = arrComm.GetUpperBound(0)
                        lRow1 = arrComm.GetUpperBound(1)
                        ReDim arrCol(1, 0)
                        ReDim arrValue(lRow1, lCol1)
                        lngCol = -1
                        For x = 0 To lCol1
                            For y = 0 To lRow1
                                If IsAppDbl(arrComm(x, y), dblTmp) Then
                                    arrValue(y, x) = dblTmp
                                Else
                                    lngCol += 1
                                    ' ReDim Preserve may only grow the last dimension, so arrCol
                                    ' keeps the pair in dimension 0 and grows along dimension 1.
                                    ReDim Preserve arrCol(1, lngCol) : arrCol(0, lngCol) = x : arrCol(1, lngCol) = y
                                End If
                            Next y
                        Next x
                        vntCell1 = objExc.Sheets(vntShe(j)).Cells(x1 + 1, 1)
                        vntCell2 = objExc.Sheets(vntShe(j)).Cells(x1 + 1, 1).Offset(lRow1, lCol1)
                        objExc.Sheets(vntShe(j)).Range(vntCell1, vntCell2).Select()
                        objExc.Application.Selection.Value = arrValue
                        If lngCol > -1 Then
                            ' Each logged non-numeric cell is blanked over its 0. Example:
                            ' arrComm(2, 1) = "abc" is logged as (2, 1), and the cell at row 9,
                            ' column 3 is set to "".
                            For i = 0 To lngCol
                                vntCell2 = objExc.Sheets(vntShe(j)).Cells(x1 + 1, 1).Offset(arrCol(1, i), arrCol(0, i))
                                objExc.Sheets(vntShe(j)).Range(vntCell2, vntCell2).Select()
                                objExc.Application.Selection.Value = ""
                            Next
                        End If
                    End If
                    ' Row 7, the caption row, is bolded across all lCol2 columns.
                    vntCell1 = objExc.Sheets(vntShe(j)).Cells(x1, 1)
                    vntCell2 = objExc.Sheets(vntShe(j)).Cells(x1, 1).Offset(0, lCol2 - 1)
                    objExc.Sheets(vntShe(j)).Range(vntCell1, vntCell2).Select()
                    objExc.Selection.Font.Bold = True
                    objExc.Sheets(vntShe(j)).Cells.EntireColumn.AutoFit()

                    objExc.Sheets(vntShe(j)).Rows.AutoFit()

                    ' For example, lCol2 = 5 gives "E", so columns A:E are vertically centred.
                    strCol = ConvertColNumberToLetter(lCol2)

                    objExc.Sheets(vntShe(j)).Columns("A:" & strCol).Select()
                    With objExc.Selection
                        .VerticalAlignment = xlCenter
                    End With

                    objExc.Sheets(vntShe(j)).Range("A1").Value = GetAppCapt(True) : objExc.Sheets(vntShe(j)).Range("A1").Font.Size = 12 : objExc.Sheets(vntShe(j)).Range("A1").Font.Bold = True
                    objExc.Sheets(vntShe(j)).Range("A5").Value = vntTit(j)
                    objExc.Sheets(vntShe(j)).Range("A5").Font.Size = 11 : objExc.Sheets(vntShe(j)).Range("A5").Font.Bold = True : objExc.Sheets(vntShe(j)).Range("A5").Font.Underline = False
                    objExc.Sheets(vntShe(j)).Range("A4").Value = strCapt1 : objExc.Sheets(vntShe(j)).Range("A4").Font.Size = 11 : objExc.Sheets(vntShe(j)).Range("A4").Font.Bold = True

                    ' Selecting A8 on the active sheet before FreezePanes keeps rows 1 to 7 fixed
                    ' while scrolling.
                    vntCell1 = objExc.Cells(x1 + 1, 1)
                    vntCell2 = objExc.Cells(x1 + 1, 1).Offset(0, 0)
                    objExc.Range(vntCell1, vntCell2).Select()
                    objExc.ActiveWindow.FreezePanes = True

                    ' lngRowSt becomes the first index from 10 down to 2 whose GetCellHorz value
                    ' is below 300. If none qualifies, it ends at 2. It is used as a column
                    ' offset.
                    For i = 10 To 2 Step -1
                        lngRowSt = i
                        s_xls = GetCellHorz(objExc.Application.ActiveWorkbook, 1, i)
                        If s_xls < 300 Then Exit For
                    Next i
                    ' Row 2 holds the user text at column lngRowSt + 1 and the timestamp in column
                    ' A. Row 3 receives strReported, which is empty here.
                    objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(1, lngRowSt).Value = strUser
                    objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(1, 0).Value = strBalTime2
                    objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(2, lngRowSt).Value = strReported
                    objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(1, lngRowSt).Font.Bold = False
                    objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(1, 0).Font.Bold = False
                    objExc.Sheets(vntShe(j)).Cells(1, 1).Offset(2, lngRowSt).Font.Bold = False
                    objExc.Sheets(vntShe(j)).Range("A1").Select()

                End If
            Next j

            M11_DESC2.MessBar(Frm, "", 4)
            M07_Common3.CursorDefault2Current()

        Catch ex As Exception
            ' A failure at any step clears the message bar and reports the exception. Sheets
            ' already written stay in the workbook.
            M11_DESC2.MessBar(Frm, "", 4)
            ShowErrorNET("TargetsToExcel", ex, "")
        Finally
            ' The cursor is reset here on every exit path, including the early Exit Sub returns
            ' after the wait cursor was set.
            M07_Common3.CursorDefault2Current()
        End Try

    End Sub

End Module
End Namespace
