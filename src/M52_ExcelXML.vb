Namespace Torlafen.Net
''' <summary>
''' Builds SpreadsheetML workbooks as plain strings by filling placeholder templates, writes them to
''' disk and opens them, and can also read worksheet names back out of such a file.
''' </summary>
Module M52_ExcelXML


    ''' <summary>
    ''' Builds one worksheet per entry of vTitle. vSheet, aaCol, aaFrm and aaArr2D are read at the
    ''' same index i, so each needs at least as many entries as vTitle. aaArr2D(i) is indexed
    ''' (column, row). aaCol(i) and aaFrm(i) are read one-based (k + 1), so their index 0 is never
    ''' read and their upper bound must be at least the column upper bound plus one. The finished
    ''' book goes to G_Exc.PathXLS + G_Exc.JustNameXLS + ".XML" and is then opened.
    ''' </summary>
    Public Sub SaveSheetsXML(vTitle() As String, vSheet() As String, aaCol()() As String, aaFrm()() As String, aaArr2D()(,) As String)


        ' Paired with CursorDefault2Current at the end of the method. The cursor is only restored
        ' when control reaches that last line.
        Call CursorWait2Current()

        ' Each template is fetched once. String.Replace returns a new string, so every sheet, row
        ' and cell starts from the unchanged template text.
        Dim strXMLbook As String = GetXMLBookTemplate()
        Dim strXMLsheet As String = GetXMLSheetTemplate()
        Dim strXMLrow1 As String = GetXMLRow1Template()
        Dim strXMLrow2 As String = GetXMLRow2Template()

        Dim strXMLcellT1 = GetXMLCellT1Template()
        Dim strXMLcellT2 = GetXMLCellT2Template()
        Dim strXMLcellN = GetXMLCellNTemplate()
        Dim strXMLcellD1 = GetXMLCellD1Template()
        Dim strXMLcellD2 = GetXMLCellD2Template()

        Dim strAppCapt As String = GetAppCapt(True)
        ' BDT.BalTime2 is saved, blanked only around the GetTaskCapt call and put back right
        ' after. The task caption is therefore built while it is empty, and the shared value is
        ' the same afterwards as before.
        Dim strTimCapt As String = BDT.BalTime2
        BDT.BalTime2 = "" : Dim strRecCapt As String = GetTaskCapt(True, True)
        ' With no WRK.JustName the task caption row stays empty.
        If WRK.JustName = "" Then strRecCapt = ""
        BDT.BalTime2 = strTimCapt
        Dim strUsrCapt As String = ""
        If USR.ID <> "" Then strUsrCapt = Msg(1334) + ": " + USR.ID
        ' The variable that held the saved BalTime2 is reused for the timestamp caption: a message
        ' text, then the current date and time.
        strTimCapt = Msg(1333) + ":  " + GetAppDate(Now.Date) + " " + GetAppTime(Now)

        Dim strTmpSheets As String = ""
        For i = 0 To vTitle.GetUpperBound(0)
            Dim strTitle As String = vTitle(i)
            Dim strSpan As String = "1"
            ' The span is the upper bound of the column dimension, not the count. For example, 5
            ' data columns give bounds 0..4 and "4" is written into the second Column element.
            If Not IsNothing(aaArr2D(i)) Then strSpan = aaArr2D(i).GetUpperBound(0).ToString
            Dim strSheetName As String = vSheet(i)

            Dim strTmpSheet As String = strXMLsheet
            ' SecurityElement.Escape turns <, >, &, quotes and apostrophes into entities. The
            ' sheet name lands inside a double-quoted attribute, and the task and title go into
            ' element text. The app caption, time and user captions are inserted as they are.
            strTmpSheet = strTmpSheet.Replace("<#MYSHEETNAME>", System.Security.SecurityElement.Escape(strSheetName))
            strTmpSheet = strTmpSheet.Replace("<#MYSPAN>", strSpan)
            strTmpSheet = strTmpSheet.Replace("<#MYRECON>", strAppCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTIME>", strTimCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYUSER>", strUsrCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTASK>", System.Security.SecurityElement.Escape(strRecCapt))
            strTmpSheet = strTmpSheet.Replace("<#MYTITLE>", System.Security.SecurityElement.Escape(strTitle))

            ' -1 makes both header loops and the data loop run zero times when the sheet has no
            ' data array.
            Dim iRow1col As Integer = -1
            If Not IsNothing(aaArr2D(i)) Then iRow1col = aaArr2D(i).GetUpperBound(0)

            Dim strTmpRow As String = "" : Dim strTmpCells As String = ""
            Dim strTmpRow1 As String = "" : Dim strTmpRow2 As String = ""
            For j = 0 To iRow1col
                ' Captions are one-based, so column k of the data uses aaCol(i)(k + 1).
                Dim strCellVal As String = aaCol(i)(j + 1)
                strCellVal = ReplaceSpecialChars(strCellVal)

                ' Only the first line feed (char 10) is used to split a caption over the two
                ' header rows. For "Qty" + LF + "kg" the index is 3, giving "Qty" on the first row
                ' and "kg" below it. A value with no line feed returns -1. A line feed at position
                ' 0 also counts as "none", so the whole value stays on the first row.
                Dim aIdx() As Integer = GetAscIndexes(strCellVal, 10)
                If aIdx(0) < 1 Then
                    ' The first header row uses the bold text style s30. The second header row
                    ' still gets an empty plain cell, which keeps both rows the same width.
                    strTmpCells += strXMLcellT1.Replace("<#MYVAL>", strCellVal)
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", "")
                Else
                    strTmpCells += strXMLcellT1.Replace("<#MYVAL>", strCellVal.Substring(0, aIdx(0)))
                    ' Text after the first line feed, including any further line feeds, goes to
                    ' the second header row.
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                End If
                ' Line breaks are placed only between cells, never after the last one.
                If j < iRow1col Then strTmpCells += Environment.NewLine : strTmpRow2 += Environment.NewLine
            Next
            ' strXMLrow1 carries ss:Index="7", which puts the first header row right after the six
            ' fixed rows of the sheet template. The second header row has no index, so it becomes
            ' row 8 and data follows from row 9.
            strTmpRow = strXMLrow1.Replace("<#MYCELL>", strTmpCells)
            strTmpRow += strXMLrow2.Replace("<#MYCELL>", strTmpRow2)

            strTmpSheet = strTmpSheet.Replace("<#MYROW1>", strTmpRow)

            Dim iRow2col As Integer = -1
            ' Rows come from the second dimension of aaArr2D(i), while columns come from the
            ' first.
            If Not IsNothing(aaArr2D(i)) Then iRow2col = aaArr2D(i).GetUpperBound(1)

            strTmpRow = ""
            For j = 0 To iRow2col
                strTmpCells = ""
                For k = 0 To iRow1col
                    ' Concatenating "" turns a Nothing element into an empty string before Trim,
                    ' so empty array slots do not throw here.
                    Dim strCellVal As String = (aaArr2D(i)(k, j) + "").Trim
                    strCellVal = ReplaceSpecialChars(strCellVal)

                    ' Format "@" forces text. Empty values also become empty text cells, so later
                    ' cells keep their column positions.
                    If aaFrm(i)(k + 1) = "@" OrElse strCellVal = "" Then
                        strTmpCells += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                    ElseIf aaFrm(i)(k + 1) Like "yyyy*" AndAlso strCellVal <> "" Then
                        Try
                            strCellVal = CDate(strCellVal).ToString("yyyy-MM-ddTHH:00:00.000")
                            strTmpCells += strXMLcellD2.Replace("<#MYVAL>", strCellVal)
                        Catch ex As Exception
                            strTmpCells += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                        End Try
                    ElseIf IsNumeric(strCellVal) OrElse _
                           IsNumeric(strCellVal.Replace(".", GetDelim())) Then
                        ' A value counts as a number if it parses as it is, or after "." is
                        ' replaced by GetDelim(). Commas become dots because SpreadsheetML Number
                        ' data uses "." as the decimal mark, so "1,5" is written as 1.5.
                        strTmpCells += strXMLcellN.Replace("<#MYVAL>", strCellVal.Replace(",", "."))
                    Else
                        strTmpCells += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                    End If
                    If k < iRow1col Then strTmpCells += Environment.NewLine
                Next
                ' When the sheet has at least one column, each cell adds template text, so every
                ' data row is emitted even if all of its values are empty.
                If strTmpCells <> "" Then strTmpRow += strXMLrow2.Replace("<#MYCELL>", strTmpCells)
            Next

            ' When aaArr2D(i) is Nothing, no data row is built and the sheet is left out of the
            ' workbook entirely. The sheet is not written as an empty tab.
            If strTmpRow <> "" Then
                strTmpSheet = strTmpSheet.Replace("<#MYROW2>", strTmpRow)
                strTmpSheets += strTmpSheet
            End If
        Next

        ' All sheets are concatenated and put at the single <#MYSHEET> placeholder of the book
        ' template.
        Dim strTmpBook As String = strXMLbook.Replace("<#MYSHEET>", strTmpSheets)

        Dim strXMLFile As String = G_Exc.PathXLS + G_Exc.JustNameXLS + ".XML"

        ' A failed save only beeps. On success, the file path is handed to Process.Start, which
        ' opens it with the program associated with the file.
        If Not SaveXMLBook(strXMLFile, strTmpBook) Then
            Call ErrBeep()
        Else
            Process.Start(strXMLFile)
        End If

        Call CursorDefault2Current()

    End Sub
    ''' <summary>
    ''' Variant for history data. Every sheet gets the same title from Msg(1796). aaTit(i) adds an
    ''' extra two-line caption block above the column captions. aaArr2D(i) is indexed (row, column),
    ''' the transpose of SaveSheetsXML. aaCol(i) and aaFrm(i) are zero-based here. Sheet name, task
    ''' and title are inserted without escaping.
    ''' </summary>
    Public Sub SaveHistSheetsXML(vSheet() As String, aaTit()() As String, aaCol()() As String, aaFrm()() As String, aaArr2D()(,) As String)


        Call CursorWait2Current()

        Dim strXMLbook As String = GetXMLBookTemplate()
        Dim strXMLsheet As String = GetXMLSheetTemplate()
        Dim strXMLrow1 As String = GetXMLRow1Template()
        ' The column captions start at row 10. The aaTit captions take rows 7 and 8, so row 9 is
        ' left empty.
        Dim strXMLrow10 As String = GetXMLRow1Template(10)
        Dim strXMLrow2 As String = GetXMLRow2Template()

        Dim strXMLcellT1 = GetXMLCellT1Template()
        Dim strXMLcellT2 = GetXMLCellT2Template()
        Dim strXMLcellN = GetXMLCellNTemplate()
        Dim strXMLcellD1 = GetXMLCellD1Template()
        Dim strXMLcellD2 = GetXMLCellD2Template()

        Dim strAppCapt As String = GetAppCapt(True)
        Dim strTimCapt As String = BDT.BalTime2
        BDT.BalTime2 = "" : Dim strRecCapt As String = GetTaskCapt(True, True)
        If WRK.JustName = "" Then strRecCapt = ""
        BDT.BalTime2 = strTimCapt
        Dim strUsrCapt As String = ""
        If USR.ID <> "" Then strUsrCapt = Msg(1334) + ": " + USR.ID
        strTimCapt = Msg(1333) + ":  " + GetAppDate(Now.Date) + " " + GetAppTime(Now)

        Dim strTmpSheets As String = ""
        For i = 0 To vSheet.GetUpperBound(0)
            Dim strTitle As String = Msg(1796)
            Dim strSpan As String = "1"
            ' The span comes from the column dimension, which is the second dimension in this
            ' layout.
            If Not IsNothing(aaArr2D(i)) Then strSpan = aaArr2D(i).GetUpperBound(1).ToString
            Dim strSheetName As String = vSheet(i)

            Dim strTmpSheet As String = strXMLsheet
            strTmpSheet = strTmpSheet.Replace("<#MYSHEETNAME>", strSheetName)
            strTmpSheet = strTmpSheet.Replace("<#MYSPAN>", strSpan)
            strTmpSheet = strTmpSheet.Replace("<#MYRECON>", strAppCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTIME>", strTimCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYUSER>", strUsrCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTASK>", strRecCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTITLE>", strTitle)

            Dim strTmpRow1 As String = "" : Dim strTmpRow2 As String = ""
            Dim strTmpCells As String = "" : Dim strTmpCellsX As String = ""
            Dim iRow1col As Integer = -1
            ' When aaTit(i) is Nothing, the two title rows are still emitted, but with no cells.
            If Not IsNothing(aaTit(i)) Then iRow1col = aaTit(i).GetUpperBound(0)
            For j = 0 To iRow1col
                Dim strCellVal As String = aaTit(i)(j)
                strCellVal = ReplaceSpecialChars(strCellVal)

                Dim aIdx() As Integer = GetAscIndexes(strCellVal, 10)
                If aIdx(0) < 1 Then
                    strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal)
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", "")
                Else
                    strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal.Substring(0, aIdx(0)))
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                End If
                If j < iRow1col Then
                    strTmpRow1 += Environment.NewLine
                    strTmpRow2 += Environment.NewLine
                End If
            Next
            strTmpCells = strXMLrow1.Replace("<#MYCELL>", strTmpRow1)
            strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow2)

            strTmpRow1 = "" : strTmpRow2 = ""
            iRow1col = -1
            ' The caption loop runs over the data's column count and reads aaCol(i)(j) from index
            ' 0. aaCol(i) needs at least that many entries.
            If Not IsNothing(aaArr2D(i)) Then iRow1col = aaArr2D(i).GetUpperBound(1)
            For j = 0 To iRow1col
                Dim strCellVal As String = aaCol(i)(j)
                strCellVal = ReplaceSpecialChars(strCellVal)

                Dim aIdx() As Integer = GetAscIndexes(strCellVal, 10)
                If aIdx(0) < 1 Then
                    strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal)
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", "")
                Else
                    strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal.Substring(0, aIdx(0)))
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                End If
                If j < iRow1col Then
                    strTmpRow1 += Environment.NewLine
                    strTmpRow2 += Environment.NewLine
                End If
            Next
            ' The row at index 10 plus the following second caption row makes row 11, and the
            ' empty row below makes row 12, so data starts at row 13.
            strTmpCells += strXMLrow10.Replace("<#MYCELL>", strTmpRow1)
            strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow2)

            'empty col after item cols (current item - sum - finish)
            strTmpCells += strXMLrow2.Replace("<#MYCELL>", "")

            ' The title rows, caption rows and empty row together replace <#MYROW1>.
            strTmpSheet = strTmpSheet.Replace("<#MYROW1>", strTmpCells)

            Dim iRow2col As Integer = -1
            ' Data rows come from the first dimension here.
            If Not IsNothing(aaArr2D(i)) Then iRow2col = aaArr2D(i).GetUpperBound(0)

            strTmpCells = ""
            For j = 0 To iRow2col
                strTmpRow1 = ""
                For k = 0 To iRow1col
                    ' Indexing is (row j, column k), the opposite of SaveSheetsXML.
                    Dim strCellVal As String = (aaArr2D(i)(j, k) + "").Trim
                    strCellVal = ReplaceSpecialChars(strCellVal)

                    ' Formats are read zero-based, so aaFrm(i)(k) belongs to data column k.
                    If aaFrm(i)(k) = "@" OrElse strCellVal = "" Then
                        strTmpRow1 += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                    ElseIf aaFrm(i)(k) Like "yyyy*" AndAlso strCellVal <> "" Then
                        Try
                            strCellVal = CDate(strCellVal).ToString("yyyy-MM-ddTHH:00:00.000")
                            strTmpRow1 += strXMLcellD2.Replace("<#MYVAL>", strCellVal)
                        Catch ex As Exception
                            strCellVal = strCellVal
                            strTmpRow1 += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                        End Try
                    ElseIf IsNumeric(strCellVal) OrElse _
                           IsNumeric(strCellVal.Replace(".", GetDelim())) Then
                        strTmpRow1 += strXMLcellN.Replace("<#MYVAL>", strCellVal.Replace(",", "."))
                    Else
                        strTmpRow1 += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                    End If
                    If k < iRow1col Then strTmpRow1 += Environment.NewLine
                Next
                If strTmpRow1 <> "" Then strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow1)
            Next

            ' A sheet without a data array produces no rows and is dropped from the workbook, as
            ' in SaveSheetsXML.
            If strTmpCells <> "" Then
                strTmpSheet = strTmpSheet.Replace("<#MYROW2>", strTmpCells)
                strTmpSheets += strTmpSheet
            End If
        Next

        Dim strTmpBook As String = strXMLbook.Replace("<#MYSHEET>", strTmpSheets)

        Dim strXMLFile As String = G_Exc.PathXLS + G_Exc.JustNameXLS + ".XML"

        If Not SaveXMLBook(strXMLFile, strTmpBook) Then
            Call ErrBeep()
        Else
            Process.Start(strXMLFile)
        End If

        Call CursorDefault2Current()

    End Sub
    ''' <summary>
    ''' Variant for yield data. aaIdx(i) lists which source columns of aaCol, aaInp, aaOut and aaDif
    ''' are printed, and in what order. aaFrm(i)(k) is read by printed position k, not by source
    ''' column. Each of the three data blocks prints rows 1 to the last row first, then an empty
    ''' row, then row 0. The file path is G_PathToXlsAct + G_Exc.NameXLS, and no extension is added.
    ''' </summary>
    Public Sub SaveYieldSheetsXML(vSheet() As String, vTitle() As String, aaIdx()() As Integer, _
                                  aaTit()() As String, _
                              aaCol()() As String, aaFrm()() As String, _
                              aaInp()(,) As String, aaOut()(,) As String, aaDif()(,) As String)


        Call CursorWait2Current()

        Dim strXMLbook As String = GetXMLBookTemplate()
        Dim strXMLsheet As String = GetXMLSheetTemplate()
        Dim strXMLrow1 As String = GetXMLRow1Template()
        Dim strXMLrow10 As String = GetXMLRow1Template(10)
        Dim strXMLrow2 As String = GetXMLRow2Template()

        Dim strXMLcellT1 = GetXMLCellT1Template()
        Dim strXMLcellT2 = GetXMLCellT2Template()
        Dim strXMLcellN = GetXMLCellNTemplate()
        Dim strXMLcellD1 = GetXMLCellD1Template()
        Dim strXMLcellD2 = GetXMLCellD2Template()

        Dim strAppCapt As String = GetAppCapt(True)
        Dim strTimCapt As String = BDT.BalTime2
        BDT.BalTime2 = "" : Dim strRecCapt As String = GetTaskCapt(True, True)
        If WRK.JustName = "" Then strRecCapt = ""
        BDT.BalTime2 = strTimCapt
        Dim strUsrCapt As String = ""
        If USR.ID <> "" Then strUsrCapt = Msg(1334) + ": " + USR.ID
        strTimCapt = Msg(1333) + ":  " + GetAppDate(Now.Date) + " " + GetAppTime(Now)

        Dim strTmpSheets As String = ""
        For i = 0 To vSheet.GetUpperBound(0)
            Dim strTitle As String = vTitle(i)
            Dim strSpan As String = "1"
            ' The span is taken from aaIdx(i), but only when aaInp(i) is present. Whenever
            ' aaInp(i) exists, aaIdx(i) must exist too.
            If Not IsNothing(aaInp(i)) Then strSpan = aaIdx(i).GetUpperBound(0).ToString
            Dim strSheetName As String = vSheet(i)

            Dim strTmpSheet As String = strXMLsheet
            strTmpSheet = strTmpSheet.Replace("<#MYSHEETNAME>", System.Security.SecurityElement.Escape(strSheetName))
            strTmpSheet = strTmpSheet.Replace("<#MYSPAN>", strSpan)
            strTmpSheet = strTmpSheet.Replace("<#MYRECON>", strAppCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTIME>", strTimCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYUSER>", strUsrCapt)
            strTmpSheet = strTmpSheet.Replace("<#MYTASK>", System.Security.SecurityElement.Escape(strRecCapt))
            strTmpSheet = strTmpSheet.Replace("<#MYTITLE>", System.Security.SecurityElement.Escape(strTitle))

            'title row
            Dim strTmpRow1 As String = "" : Dim strTmpRow2 As String = ""
            Dim strTmpCells As String = ""
            Dim iRow1col As Integer = -1
            ' The loop bound is evaluated once when the loop starts, so lowering iRow1col inside
            ' it does not shorten the loop. iRow1col ends at the last non-empty title entry: {"A",
            ' "", "B", "", ""} gives 2. If every entry is empty, it keeps the full upper bound.
            If Not IsNothing(aaTit(i)) Then
                iRow1col = aaTit(i).GetUpperBound(0)
                For j = 0 To iRow1col
                    Dim strCellVal As String = (aaTit(i)(j) + "")
                    If strCellVal <> "" Then iRow1col = j
                Next
            End If

            ' Skipped when aaTit(i) is Nothing, because iRow1col is still -1.
            For j = 0 To iRow1col
                Dim strCellVal As String = (aaTit(i)(j) + "")
                strCellVal = ReplaceSpecialChars(strCellVal)

                Dim aIdx() As Integer = GetAscIndexes(strCellVal, 10)
                If aIdx(0) < 1 Then
                    ' Without a line feed, only the first column is bold. Every column gets an
                    ' empty placeholder cell on the second title row.
                    If j = 0 Then
                        strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal)
                        strTmpRow2 += GetEmptyCell()
                    Else
                        strTmpRow1 += strXMLcellT2.Replace("<#MYVAL>", strCellVal)
                        strTmpRow2 += GetEmptyCell()
                    End If
                Else
                    ' With a line feed, the first column shows both parts in bold. Other columns
                    ' show the first part in style s68 and the second part as a number when
                    ' IsNumeric accepts it, otherwise as text. This number path does not replace
                    ' commas.
                    If j = 0 Then
                        strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal.Substring(0, aIdx(0)))
                        strTmpRow2 += strXMLcellT1.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                    Else
                        strTmpRow1 += GetXMLCellT3Template().Replace("<#MYVAL>", strCellVal.Substring(0, aIdx(0)))
                        If IsNumeric(strCellVal.Substring(aIdx(0) + 1)) Then
                            strTmpRow2 += strXMLcellN.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                        Else
                            strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                        End If
                    End If
                End If
                If j < iRow1col Then
                    strTmpRow1 += Environment.NewLine
                    strTmpRow2 += Environment.NewLine
                End If
            Next
            strTmpCells = strXMLrow1.Replace("<#MYCELL>", strTmpRow1)
            strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow2)

            'item captions
            strTmpRow1 = "" : strTmpRow2 = ""
            iRow1col = -1
            ' Captions are picked through aaIdx, so aaCol(i) is indexed by source column. Both
            ' aaInp(i) and aaIdx(i) must be present, or no captions are written.
            If Not IsNothing(aaInp(i)) AndAlso Not IsNothing(aaIdx(i)) Then iRow1col = aaIdx(i).GetUpperBound(0)
            For j = 0 To iRow1col
                Dim strCellVal As String = aaCol(i)(aaIdx(i)(j))
                strCellVal = ReplaceSpecialChars(strCellVal)
                Dim aIdx() As Integer = GetAscIndexes(strCellVal, 10)
                If aIdx(0) < 1 Then
                    strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal)
                    strTmpRow2 += GetEmptyCell()
                Else
                    strTmpRow1 += strXMLcellT1.Replace("<#MYVAL>", strCellVal.Substring(0, aIdx(0)))
                    strTmpRow2 += strXMLcellT2.Replace("<#MYVAL>", strCellVal.Substring(aIdx(0) + 1))
                End If
                If j < iRow1col Then
                    strTmpRow1 += Environment.NewLine
                    strTmpRow2 += Environment.NewLine
                End If
            Next
            ' The column captions start at row 10, as in SaveHistSheetsXML.
            strTmpCells += strXMLrow10.Replace("<#MYCELL>", strTmpRow1)
            strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow2)

            'empty col after item cols (current item - sum - finish)
            strTmpCells += strXMLrow2.Replace("<#MYCELL>", "")

            strTmpSheet = strTmpSheet.Replace("<#MYROW1>", strTmpCells)

            'input, output, dif
            Dim iRow2input As Integer = -1 : Dim iRow2col As Integer = -1
            If Not IsNothing(aaInp(i)) AndAlso Not IsNothing(aaIdx(i)) Then
                ' Rows come from the first dimension of aaInp(i), and the printed column count
                ' comes from aaIdx(i).
                iRow2input = aaInp(i).GetUpperBound(0)
                iRow2col = aaIdx(i).GetUpperBound(0)
            End If


            strTmpCells = ""
            'INPUT
            For j = 1 To iRow2input + 1
                strTmpRow1 = ""
                ' The last pass (j = iRow2input + 1) is remapped to row 0 after an empty row is
                ' added. With upper bound 3 the order is rows 1, 2, 3, an empty row, then row 0.
                ' When aaInp(i) is missing, the loop runs 1 To 0 and prints nothing.
                Dim j0 As Integer = j
                If j = iRow2input + 1 Then
                    strTmpCells += GetEmptyRow()
                    j0 = 0
                End If
                For k = 0 To iRow2col
                    ' The second index goes through aaIdx(i)(k), so the printed order follows
                    ' aaIdx rather than the array's own column order.
                    Dim strCellVal As String = (aaInp(i)(j0, aaIdx(i)(k)) + "").Trim
                    strCellVal = ReplaceSpecialChars(strCellVal)
                    Dim strCurCell As String = ""
                    ' Row 0 is formatted with DefCurCell, which writes text and empty values in
                    ' bold. The other rows use DefCurCell2, which writes them in the plain style.
                    If j0 = 0 Then
                        strCurCell = DefCurCell(aaFrm(i)(k), strCellVal)
                    Else
                        strCurCell = DefCurCell2(aaFrm(i)(k), strCellVal)
                    End If
                    strTmpRow1 += strCurCell
                    If k < iRow2col Then strTmpRow1 += Environment.NewLine
                Next
                If strTmpRow1 <> "" Then strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow1)
            Next

            'OUTPUT
            iRow2input = -1 : iRow2col = -1
            If Not IsNothing(aaOut(i)) AndAlso Not IsNothing(aaIdx(i)) Then
                iRow2input = aaOut(i).GetUpperBound(0)
                iRow2col = aaIdx(i).GetUpperBound(0)
            End If
            ' This separator is added even when aaOut(i) is missing. Because of it, strTmpCells is
            ' never empty at the final check, so every sheet of this method is kept in the
            ' workbook.
            strTmpCells += GetEmptyRow()
            For j = 1 To iRow2input + 1
                strTmpRow1 = ""
                Dim j0 As Integer = j
                If j = iRow2input + 1 Then
                    strTmpCells += GetEmptyRow()
                    j0 = 0
                End If
                For k = 0 To iRow2col
                    Dim strCellVal As String = (aaOut(i)(j0, aaIdx(i)(k)) + "").Trim
                    strCellVal = ReplaceSpecialChars(strCellVal)
                    Dim strCurCell As String = ""
                    If j0 = 0 Then
                        strCurCell = DefCurCell(aaFrm(i)(k), strCellVal)
                    Else
                        strCurCell = DefCurCell2(aaFrm(i)(k), strCellVal)
                    End If
                    strTmpRow1 += strCurCell
                    If k < iRow2col Then strTmpRow1 += Environment.NewLine
                Next
                If strTmpRow1 <> "" Then strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow1)
            Next

            'DIF
            iRow2input = -1 : iRow2col = -1
            ' Unlike the output block, the difference block gets no separator row before it. Only
            ' its own row 0 is preceded by an empty row.
            If Not IsNothing(aaDif(i)) AndAlso Not IsNothing(aaIdx(i)) Then
                iRow2input = aaDif(i).GetUpperBound(0)
                iRow2col = aaIdx(i).GetUpperBound(0)
            End If
            For j = 1 To iRow2input + 1
                strTmpRow1 = ""
                Dim j0 As Integer = j
                If j = iRow2input + 1 Then
                    strTmpCells += GetEmptyRow()
                    j0 = 0
                End If
                For k = 0 To iRow2col
                    Dim strCellVal As String = (aaDif(i)(j0, aaIdx(i)(k)) + "").Trim
                    strCellVal = ReplaceSpecialChars(strCellVal)
                    Dim strCurCell As String = ""
                    If j0 = 0 Then
                        strCurCell = DefCurCell(aaFrm(i)(k), strCellVal)
                    Else
                        strCurCell = DefCurCell2(aaFrm(i)(k), strCellVal)
                    End If
                    strTmpRow1 += strCurCell
                    If k < iRow2col Then strTmpRow1 += Environment.NewLine
                Next
                If strTmpRow1 <> "" Then strTmpCells += strXMLrow2.Replace("<#MYCELL>", strTmpRow1)
            Next

            If strTmpCells <> "" Then
                strTmpSheet = strTmpSheet.Replace("<#MYROW2>", strTmpCells)
                strTmpSheets += strTmpSheet
            End If
        Next

        Dim strTmpBook As String = strXMLbook.Replace("<#MYSHEET>", strTmpSheets)

        ' The name is used exactly as G_Exc.NameXLS holds it, so any extension must already be
        ' part of it.
        Dim strXMLFile As String = G_PathToXlsAct + G_Exc.NameXLS

        If Not SaveXMLBook(strXMLFile, strTmpBook) Then
            Call ErrBeep()
        Else
            Process.Start(strXMLFile)
        End If

        Call CursorDefault2Current()

    End Sub

    ''' <summary>
    ''' Returns the workbook skeleton. The mso-application processing instruction lets the shell
    ''' hand the file to Excel. The cell templates refer to the styles defined here: s20 and s21 for
    ''' dates, s30 bold text, s31 plain, s33 and s35 numbers with fixed decimals, s65 and s67 for
    ''' the caption rows, and s68 plain font. &lt;#MYSHEET&gt; must appear only once, because
    ''' Replace fills every occurrence.
    ''' </summary>
    Public Function GetXMLBookTemplate() As String
        Dim strReturn As String = _
        "<?xml version=""1.0""?>" & vbNewLine & _
        "<?mso-application progid=""Excel.Sheet""?>" & vbNewLine & _
        "<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet""" & vbNewLine & _
        " xmlns:o=""urn:schemas-microsoft-com:office:office""" & vbNewLine & _
        " xmlns:x=""urn:schemas-microsoft-com:office:excel""" & vbNewLine & _
        " xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""" & vbNewLine & _
        " xmlns:html=""http://www.w3.org/TR/REC-html40"">" & vbNewLine & _
        " <DocumentProperties xmlns=""urn:schemas-microsoft-com:office:office"">" & vbNewLine & _
        "  <Author>User</Author>" & vbNewLine & _
        "  <LastAuthor>User</LastAuthor>" & vbNewLine & _
        "  <Created>2014-01-01T01:00:00Z</Created>" & vbNewLine & _
        "  <LastSaved>2013-06-21T06:42:31Z</LastSaved>" & vbNewLine & _
        "  <Company>VALBETOR</Company>" & vbNewLine & _
        "  <Version>12.00</Version>" & vbNewLine & _
        " </DocumentProperties>" & vbNewLine & _
        " <ExcelWorkbook xmlns=""urn:schemas-microsoft-com:office:excel"">" & vbNewLine & _
        "  <WindowHeight>12405</WindowHeight>" & vbNewLine & _
        "  <WindowWidth>19440</WindowWidth>" & vbNewLine & _
        "  <WindowTopX>240</WindowTopX>" & vbNewLine & _
        "  <WindowTopY>45</WindowTopY>" & vbNewLine & _
        "  <ProtectStructure>False</ProtectStructure>" & vbNewLine & _
        "  <ProtectWindows>False</ProtectWindows>" & vbNewLine & _
        " </ExcelWorkbook>" & vbNewLine & _
        " <Styles> " & vbNewLine & _
        "  <Style ss:ID=""Default"" ss:Name=""Normal"">" & vbNewLine & _
        "   <Alignment ss:Vertical=""Bottom""/>" & vbNewLine & _
        "   <Borders/>" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000""/>" & vbNewLine & _
        "   <Interior/>" & vbNewLine & _
        "   <NumberFormat/>" & vbNewLine & _
        "   <Protection/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s20"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""Short Date""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s21"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""General Date""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s30"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000"" ss:Bold=""1""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""@""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s31"">" & vbNewLine & _
        "   <NumberFormat/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s32"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000"" ss:Bold=""1""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""0.0""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s33"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""0.0""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s34"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000"" ss:Bold=""1""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""##,##0.000""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s35"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000""/>" & vbNewLine & _
        "   <NumberFormat ss:Format=""##,##0.000""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s65"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Size=""12"" ss:Color=""#000000"" ss:Bold=""1""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s67"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Size=""11"" ss:Color=""#000000"" ss:Bold=""1""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        "  <Style ss:ID=""s68"">" & vbNewLine & _
        "   <Font ss:FontName=""Arial"" x:CharSet=""238"" x:Family=""Swiss"" ss:Color=""#000000""/>" & vbNewLine & _
        "  </Style>" & vbNewLine & _
        " </Styles>" & vbNewLine & _
        " <#MYSHEET>" & vbNewLine & _
        "</Workbook>"

        Return strReturn

    End Function
    ''' <summary>
    ''' Returns one worksheet. It has two column width definitions, then six fixed caption rows
    ''' (app, time and user, empty, task, title, empty). The header rows follow at &lt;#MYROW1&gt;
    ''' and the data rows at &lt;#MYROW2&gt;. The default row index 7 in GetXMLRow1Template depends
    ''' on exactly these six rows coming first.
    ''' </summary>
    Public Function GetXMLSheetTemplate() As String
        Dim strReturn As String = _
        "<Worksheet ss:Name=""<#MYSHEETNAME>"">" & vbNewLine & _
        " <Table>" & vbNewLine & _
        "  <Column ss:AutoFitWidth=""0"" ss:Width=""82""/>" & vbNewLine & _
        "  <Column ss:AutoFitWidth=""0"" ss:Width=""65"" ss:Span=""<#MYSPAN>""/>" & vbNewLine & _
        "  <Row ss:AutoFitHeight=""0"" ss:Height=""15.75"" > " & vbNewLine & _
        "   <Cell ss:StyleID=""s65""><Data ss:Type=""String""><#MYRECON></Data></Cell>" & vbNewLine & _
        "  </Row>" & vbNewLine & _
        "  <Row ss:AutoFitHeight=""0"">" & vbNewLine & _
        "   <Cell ss:StyleID=""s68""><Data ss:Type=""String""><#MYTIME></Data></Cell>" & vbNewLine & _
        "   <Cell ss:Index=""5"" ss:StyleID=""s68""><Data ss:Type=""String""><#MYUSER></Data></Cell>" & vbNewLine & _
        "  </Row>" & vbNewLine & _
        "  <Row>" & vbNewLine & _
        "   <Cell ss:Index=""6"" ss:StyleID=""s68""/>" & vbNewLine & _
        "  </Row>" & vbNewLine & _
        "  <Row ss:Height=""15"">" & vbNewLine & _
        "   <Cell ss:StyleID=""s67""><Data ss:Type=""String""><#MYTASK></Data></Cell>" & vbNewLine & _
        "  </Row>" & vbNewLine & _
        "  <Row ss:Height=""15"">" & vbNewLine & _
        "   <Cell ss:StyleID=""s67""><Data ss:Type=""String""><#MYTITLE></Data></Cell>" & vbNewLine & _
        "  </Row>" & vbNewLine & _
        "  <Row>" & vbNewLine & _
        "  <Cell ss:Index=""6"" ss:StyleID=""s68""/>" & vbNewLine & _
        " </Row>" & vbNewLine & _
        " <#MYROW1>" & vbNewLine & _
        " <#MYROW2>" & vbNewLine & _
        " </Table>" & vbNewLine & _
        " <WorksheetOptions xmlns=""urn:schemas-microsoft-com:office:excel"">" & vbNewLine & _
        "  <PageSetup>" & vbNewLine & _
        "   <Header x:Margin=""0.3""/>" & vbNewLine & _
        "   <Footer x:Margin=""0.3""/>" & vbNewLine & _
        "   <PageMargins x:Bottom=""0.78740157499999996"" x:Left=""0.7"" x:Right=""0.7""" & vbNewLine & _
        "    x:Top=""0.78740157499999996""/>" & vbNewLine & _
        "  </PageSetup>" & vbNewLine & _
        "  <Selected/>" & vbNewLine & _
        "  <Panes>" & vbNewLine & _
        "   <Pane>" & vbNewLine & _
        "    <Number>3</Number>" & vbNewLine & _
        "    <ActiveRow>8</ActiveRow>" & vbNewLine & _
        "   </Pane>" & vbNewLine & _
        "  </Panes>" & vbNewLine & _
        "  <ProtectObjects>False</ProtectObjects>" & vbNewLine & _
        "  <ProtectScenarios>False</ProtectScenarios>" & vbNewLine & _
        " </WorksheetOptions>" & vbNewLine & _
        "</Worksheet>"

        Return strReturn

    End Function
    ''' <summary>
    ''' An explicit ss:Index makes Excel jump to that row number. Rows without an index follow on
    ''' from the previous one, so only the first row of each block needs a number. Callers use 7 for
    ''' the first header row and 10 for the column captions.
    ''' </summary>
    Public Function GetXMLRow1Template(Optional ByVal RowIdx As Integer = 7) As String

        Dim strRowIdx As String = RowIdx.ToString

        Dim strReturn As String = _
        "  <Row ss:Index=""" + strRowIdx + """>" & vbNewLine & _
        "   <#MYCELL>" & vbNewLine & _
        "  </Row>"

        Return strReturn

    End Function
    ''' <summary>
    ''' This row has no index, so it always lands directly below the row before it.
    ''' </summary>
    Public Function GetXMLRow2Template() As String
        Dim strReturn As String = _
        "  <Row>" & vbNewLine & _
        "   <#MYCELL>" & vbNewLine & _
        "  </Row>"

        Return strReturn
    End Function
    ''' <summary>
    ''' A row with no cells, used to put a visible gap between data blocks.
    ''' </summary>
    Public Function GetEmptyRow() As String
        Dim strReturn As String = _
        "  <Row>" & vbNewLine & _
        "  </Row>"

        Return strReturn
    End Function
    ''' <summary>
    ''' An empty cell still takes a column position, which keeps the cells to its right aligned.
    ''' </summary>
    Public Function GetEmptyCell() As String
        Dim strReturn As String = " <Cell></Cell>"
        Return strReturn
    End Function
    ''' <summary>
    ''' Date cells need the ISO form that callers produce with "yyyy-MM-ddTHH:00:00.000". This
    ''' variant uses style s20, Short Date.
    ''' </summary>
    Public Function GetXMLCellD1Template() As String
        Dim strReturn As String = _
        " <Cell ss:StyleID=""s20""><Data ss:Type=""DateTime""><#MYVAL></Data></Cell>"

        Return strReturn

    End Function
    ''' <summary>
    ''' Same as the template above but with style s21, General Date. Every date cell built in this
    ''' module uses this one.
    ''' </summary>
    Public Function GetXMLCellD2Template() As String
        Dim strReturn As String = _
        " <Cell ss:StyleID=""s21""><Data ss:Type=""DateTime""><#MYVAL></Data></Cell>"

        Return strReturn
    End Function
    ''' <summary>
    ''' The style is chosen from the suffix of the format via Like. "0.0" and "#,##0.0" end in ".0"
    ''' and get s33. "0.000" ends in ".000" and gets s35. "0.00", "" and any other format fall back
    ''' to s31. "0.000" does not match "*.0", because its last two characters are "00".
    ''' </summary>
    Public Function GetXMLCellNTemplate(Optional ByVal CellFormat As String = "") As String

        Dim strReturn As String
        If CellFormat Like "*.0" Then
            strReturn = " <Cell ss:StyleID=""s33""><Data ss:Type=""Number""><#MYVAL></Data></Cell>"
        ElseIf CellFormat Like "*.000" Then
            strReturn = " <Cell ss:StyleID=""s35""><Data ss:Type=""Number""><#MYVAL></Data></Cell>"
        Else
            strReturn = " <Cell ss:StyleID=""s31""><Data ss:Type=""Number""><#MYVAL></Data></Cell>"
        End If

        Return strReturn
    End Function
    ''' <summary>
    ''' Bold text cell, style s30. The value is wrapped in CDATA, so characters such as &lt; and
    ''' &amp; can go in without entity escaping.
    ''' </summary>
    Public Function GetXMLCellT1Template() As String
        Dim strReturn As String = _
        " <Cell ss:StyleID=""s30""><Data ss:Type=""String""><![CDATA[<#MYVAL>]]></Data></Cell>"
        Return strReturn
    End Function
    ''' <summary>
    ''' Plain text cell in style s31, with the value also wrapped in CDATA.
    ''' </summary>
    Public Function GetXMLCellT2Template() As String
        Dim strReturn As String = _
        " <Cell ss:StyleID=""s31""><Data ss:Type=""String""><![CDATA[<#MYVAL>]]></Data></Cell>"

        Return strReturn
    End Function
    ''' <summary>
    ''' Text cell in style s68. It is used only for the first part of split title entries after the
    ''' first column.
    ''' </summary>
    Public Function GetXMLCellT3Template() As String
        Dim strReturn As String = _
        " <Cell ss:StyleID=""s68""><Data ss:Type=""String""><![CDATA[<#MYVAL>]]></Data></Cell>"

        Return strReturn
    End Function
    ''' <summary>
    ''' Returns True when writing raised no exception. ErrInfo is ByVal, so the message it gets
    ''' stays local, and only the Boolean result reaches the caller. A failed delete only beeps;
    ''' writing is still attempted, and any error then shows up in the result.
    ''' </summary>
    Public Function SaveXMLBook(ByVal FullPath As String, ByVal strData As String, Optional ByVal ErrInfo As String = "") As Boolean

        ErrInfo = "" : Dim Fso As System.IO.StreamWriter
        Try
            If System.IO.File.Exists(FullPath) Then System.IO.File.Delete(FullPath)
        Catch
            Call ErrBeep()
        End Try
        Try
            If Not System.IO.File.Exists(FullPath) Then
                Fso = System.IO.File.CreateText(FullPath) : Fso.Close()
            End If
            ' StreamWriter(path) without an encoding writes UTF-8 with no byte order mark. That
            ' matches the XML declaration in the book template, which names no encoding.
            Fso = New System.IO.StreamWriter(FullPath)
            Fso.Write(strData) : Fso.Close()
        Catch ex As Exception
            ErrInfo = ex.Message
        End Try

        Return ErrInfo = ""

    End Function
    ''' <summary>
    ''' Returns its input unchanged. Every cell value in this module passes through here before it
    ''' is put into a template.
    ''' </summary>
    Public Function ReplaceSpecialChars(ByVal strText As String) As String

        ReplaceSpecialChars = strText

    End Function
    ''' <summary>
    ''' Returns the positions of every character whose Asc value equals WantedAsc. When there is no
    ''' match, or the input is Nothing or empty, the result is the single-element array {-1}. For
    ''' example, "a" + LF + "b" + LF + "c" searched for 10 gives {1, 3}. Callers in this module read
    ''' only element 0.
    ''' </summary>
    Public Function GetAscIndexes(ByVal strText As String, _
                                  ByVal WantedAsc As Integer) As Integer()

        Dim aIdx(0) As Integer : aIdx(0) = -1
        If IsNothing(strText) Then Return aIdx

        For i = 0 To strText.Length - 1
            Dim iAsc As Integer = Asc(strText.Substring(i, 1))
            If iAsc = WantedAsc Then
                ' The first match fills slot 0 without growing the array, because slot 0 still
                ' holds -1 at that point. Every later match adds one slot.
                If aIdx(0) > -1 Then ReDim Preserve aIdx(aIdx.GetUpperBound(0) + 1)
                aIdx(aIdx.GetUpperBound(0)) = i
            End If
        Next

        Return aIdx

    End Function
    ''' <summary>
    ''' Turns one value into a typed cell. A "@" format or an empty value gives bold text. A "yyyy*"
    ''' format gives a date when CDate succeeds and text otherwise. A numeric value gives a number
    ''' cell whose style depends on strFrm. Everything else gives plain text. SaveYieldSheetsXML
    ''' uses this for row 0 of each block.
    ''' </summary>
    Public Function DefCurCell(ByVal strFrm As String, ByVal strVal As String) As String
        Dim strReturn As String
        If strFrm = "@" OrElse strVal = "" Then
            strReturn = GetXMLCellT1Template.Replace("<#MYVAL>", strVal)
        ElseIf strFrm Like "yyyy*" AndAlso strVal <> "" Then
            Try
                strVal = CDate(strVal).ToString("yyyy-MM-ddTHH:00:00.000")
                strReturn = GetXMLCellD2Template.Replace("<#MYVAL>", strVal)
            Catch ex As Exception
                strVal = strVal
                strReturn = GetXMLCellT2Template.Replace("<#MYVAL>", strVal)
            End Try
        ElseIf IsNumeric(strVal) OrElse IsNumeric(strVal.Replace(".", GetDelim())) Then
            If strFrm = "" Then
                strReturn = GetXMLCellNTemplate().Replace("<#MYVAL>", strVal.Replace(",", "."))
            Else
                strReturn = GetXMLCellNTemplate(strFrm).Replace("<#MYVAL>", strVal.Replace(",", "."))
            End If
        Else
            strReturn = GetXMLCellT2Template.Replace("<#MYVAL>", strVal)
        End If

        Return strReturn
    End Function
    ''' <summary>
    ''' Same rules as DefCurCell, except that "@" formats and empty values become plain (s31) rather
    ''' than bold text cells. Used for the rows of each block other than row 0.
    ''' </summary>
    Public Function DefCurCell2(ByVal strFrm As String, ByVal strVal As String) As String
        Dim strReturn As String
        If strFrm = "@" OrElse strVal = "" Then
            strReturn = GetXMLCellT2Template.Replace("<#MYVAL>", strVal)
        ElseIf strFrm Like "yyyy*" AndAlso strVal <> "" Then
            Try
                strVal = CDate(strVal).ToString("yyyy-MM-ddTHH:00:00.000")
                strReturn = GetXMLCellD2Template.Replace("<#MYVAL>", strVal)
            Catch ex As Exception
                strVal = strVal
                strReturn = GetXMLCellT2Template.Replace("<#MYVAL>", strVal)
            End Try
        ElseIf IsNumeric(strVal) OrElse IsNumeric(strVal.Replace(".", GetDelim())) Then
            If strFrm = "" Then
                strReturn = GetXMLCellNTemplate().Replace("<#MYVAL>", strVal.Replace(",", "."))
            Else
                strReturn = GetXMLCellNTemplate(strFrm).Replace("<#MYVAL>", strVal.Replace(",", "."))
            End If
        Else
            strReturn = GetXMLCellT2Template.Replace("<#MYVAL>", strVal)
        End If

        Return strReturn
    End Function
    ''' <summary>
    ''' Fills Sheet with the ss:Name of each Worksheet, in document order. Sheet is reset to {""}
    ''' first, so a missing file or a book without named sheets leaves exactly one empty entry.
    ''' </summary>
    Public Sub XMLSheetVector(ByVal strFileXML As String, ByRef Sheet() As String)

        ReDim Sheet(0) : Sheet(0) = ""
        If Not FilePresent(strFileXML) Then Exit Sub

        Dim strAttr As String = "ss:Name"
        Dim strParent As String = "Worksheet"
        Dim XDoc As New Xml.XmlDocument
        ' With no resolver, the loader does not fetch external DTDs or entities the file might
        ' reference.
        XDoc.XmlResolver = Nothing
        ' Load is not wrapped in Try, so a malformed file raises its exception to the caller.
        XDoc.Load(strFileXML)
        Call TraverseBookXML(XDoc, strParent, strAttr, Sheet)
        XDoc = Nothing

    End Sub
    ''' <summary>
    ''' Walks the node tree depth first. It compares each node's qualified Name with strParent and
    ''' looks the attribute up by its qualified name as well. The prefixes must therefore be spelled
    ''' as in the file ("Worksheet", "ss:Name"). Duplicate names are all kept.
    ''' </summary>
    Public Sub TraverseBookXML(ByVal xNode As System.Xml.XmlNode, _
                               ByVal strParent As String, _
                               ByVal strAttrName As String, _
                           ByRef Vect() As String)

        Dim strNodeName As String = xNode.Name
        Dim XAttr As System.Xml.XmlAttribute
        Dim XItem As System.Xml.XmlNode
        Dim strItem As String, nDim As Integer
        Select Case strNodeName
            Case strParent
                ' Attributes is read only for nodes whose name matched. Nodes such as the document
                ' node, whose Attributes is Nothing, never reach this line.
                XItem = xNode.Attributes.GetNamedItem(strAttrName)
                If XItem IsNot Nothing Then
                    XAttr = CType(XItem, System.Xml.XmlAttribute)
                    strItem = (XAttr.Value + "").Trim
                    ' Names that are empty or all blank after Trim are skipped.
                    If strItem <> "" Then
                        nDim = Vect.GetUpperBound(0)
                        ' The first name overwrites the initial empty slot, and each later name
                        ' grows the array by one. Starting from {""}, the names "A" then "B" give
                        ' {"A"}, then {"A", "B"}.
                        If Vect(0) <> "" Then nDim += 1
                        ReDim Preserve Vect(nDim)
                        Vect(nDim) = strItem
                    End If
                End If
            Case Else
        End Select

        ' The recursion also enters text and other non-element nodes; they simply never match
        ' strParent.
        If xNode.HasChildNodes Then
            For Each XItem In xNode.ChildNodes
                Call TraverseBookXML(XItem, strParent, strAttrName, Vect)
            Next
        End If

    End Sub

End Module
End Namespace
