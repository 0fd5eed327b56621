Imports System.IO
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Namespace Torlafen.Net
Public Class ExcelUpserter
    Public Property pathXlsx As String
    Public Property sheet As String
    Public Property tag As String
    Public Property timestamp As String
    Public Property value As String
    Public Property tagExports As String(,) 'seznam tagu které budeme exportovat, striktně (?) zatím po sloupcích]


    'narrow
    Public Sub ExportToExcelNarrow(ts As DateTime)
        Dim xlsxFile As FileInfo = New FileInfo(String.Format("{0}", pathXlsx))

        Using package As New ExcelPackage(xlsxFile)
            package.Workbook.CalcMode = ExcelCalcMode.Manual
            Dim ws As ExcelWorksheet = package.Workbook.Worksheets(String.Format("{0}", sheet))
            If ws Is Nothing Then
                ws = package.Workbook.Worksheets.Add(String.Format("{0}", sheet))
            End If

            UpsertRowNarrow(ws, ts)


            package.Workbook.Calculate()
            package.Save()
        End Using
    End Sub
    Private Sub UpsertRowNarrow(ws As ExcelWorksheet, ts As DateTime)
        If ws Is Nothing Then Throw New ArgumentNullException(NameOf(ws))

        ' Pokud list neexistuje (prázdný), napíšeme hlavičku na první řádek.
        If ws.Dimension Is Nothing Then
            ' Writing the header also makes ws.Dimension non-null, which the header scan below
            ' relies on.
            ws.Cells(1, 1).Value = timestamp.ToUpperInvariant()
            ws.Cells(1, 2).Value = tag.ToUpperInvariant()
            ws.Cells(1, 3).Value = value.ToUpperInvariant()
        End If

        ' Zjisti existující hlavičky a přidej chybějící (tady jen základní 3).
        Dim maxCol As Integer = ws.Dimension.End.Column
        Dim headers As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For c = 1 To maxCol
            Dim nm As String = ws.Cells(1, c).Text
            ' Header lookup ignores case. If two columns share a header, the first column is used.
            If Not headers.ContainsKey(nm) Then headers.Add(nm, c)
        Next

        ' Pokud bys chtěl garantovat hlavičky i když list existoval bez nich:
        Dim ensureHeader = Sub(colName As String)
                               If Not headers.ContainsKey(colName) Then
                                   maxCol += 1
                                   ws.Cells(1, maxCol).Value = colName
                                   headers(colName) = maxCol
                               End If
                           End Sub

        ensureHeader(timestamp.ToUpperInvariant())
        ensureHeader(tag.ToUpperInvariant())
        ensureHeader(value.ToUpperInvariant())

        Dim tsCol As Integer = headers(timestamp.ToUpperInvariant())
        Dim tagCol As Integer = headers(tag.ToUpperInvariant())
        Dim valueCol As Integer = headers(value.ToUpperInvariant())

        ' Kanonický timestamp + ticky
        ts = NormalizeTs(ts)
        ' Key ticks are taken after NormalizeTs, the same step applied to every stored timestamp,
        ' so matching readings compare equal.
        Dim keyTicks As Long = ts.Ticks

        ' Poslední platný řádek (ignoruje vzorce bez obsahu, formát, barvy v prázdných buňkách, ...)
        Dim minCol As Integer = Math.Min(tsCol, Math.Min(tagCol, valueCol))
        Dim maxColUsed As Integer = Math.Max(tsCol, Math.Max(tagCol, valueCol))
        Dim lastRow As Integer = GetReliableLastRow(ws, minCol, maxColUsed, headerRows:=1)

        ' --- Prealloc index strom: párů (tsTicks, tagName) -> řádek ---
        Dim idx As New Dictionary(Of Tuple(Of Long, String), Integer)()
        Dim lastDataRow As Integer = 1
        For r = 2 To lastRow
            Dim cellTs As Object = ws.Cells(r, tsCol).Value
            Dim cellTag As String = ws.Cells(r, tagCol).Text
            If cellTs Is Nothing OrElse String.IsNullOrWhiteSpace(cellTag) Then Continue For
            ' lastDataRow moves before parsing, so a row whose timestamp cannot be read still
            ' counts, and new rows go below it.
            lastDataRow = r

            Dim t As DateTime
            ' Numeric cells are Excel serial dates (OLE Automation), for example 1.5 gives 31 Dec
            ' 1899 12:00.
            If TypeOf cellTs Is Double Then
                t = DateTime.FromOADate(CDbl(cellTs))
            Else
                Try
                    t = Convert.ToDateTime(cellTs)
                Catch
                    Continue For
                End Try
            End If

            t = NormalizeTs(t)
            Dim k = Tuple.Create(t.Ticks, cellTag)
            ' When the sheet already holds duplicate (timestamp, tag) rows, the first one is
            ' indexed and only that row is updated. Tags match case-sensitively, so "ex1" and
            ' "EX1" get separate rows.
            If Not idx.ContainsKey(k) Then idx.Add(k, r)
        Next
        ' New rows go directly under the last row that has both a timestamp and a tag. Rows below
        ' that, holding only formatting or partial data, can be written over. With no data rows,
        ' lastRow is 1 and the first new row is 2.
        lastRow = lastDataRow

        ' kandidát na nový řádek hned pod posledním datovým
        Dim nextRow As Integer = Math.Max(lastRow, 1) + 1

        ' --- UPSERT každé exportované tagu ---
        If tagExports Is Nothing Then Return
        ' tagExports is an N x 2 array: column 0 is the tag name, column 1 is the value. An empty
        ' array gives an upper bound of -1, so nothing is written.
        Dim last As Integer = tagExports.GetUpperBound(0)
        For i = 0 To last
            Dim tagName As String = tagExports(i, 0)  ' název tagu
            Dim tagVal As String = tagExports(i, 1)

            ' Only a null tag is skipped here. An empty tag name still gets a row.
            If tagName Is Nothing Then Continue For
            Dim tagStr As String = tagName.ToString()

            Dim k = Tuple.Create(keyTicks, tagStr)
            Dim rowToUse As Integer

            If idx.ContainsKey(k) Then
                rowToUse = idx(k)
            Else
                ' před vložením zkopíruj formát z posledního datového řádku
                If lastRow >= 2 Then
                    ' The new timestamp cell copies the previous data row's number format so it
                    ' displays the same way. Row 2 has no data row above it to copy from.
                    ws.Cells(nextRow, tsCol).Style.Numberformat.Format = ws.Cells(lastRow, tsCol).Style.Numberformat.Format
                End If
                ws.Cells(nextRow, tsCol).Value = ts
                ws.Cells(nextRow, tagCol).Value = tagStr
                rowToUse = nextRow
                ' Indexing the new row means a tag listed twice in tagExports updates the same
                ' row, and its last value wins.
                idx.Add(k, rowToUse)
                nextRow += 1
            End If

            ' zapiš hodnotu dle datového typu
            Dim s As String = tagVal
            ' A null value clears the cell but keeps the row.
            If s Is Nothing Then
                ws.Cells(rowToUse, valueCol).Value = Nothing
            Else
                Dim d As Double
                ' When IsAppDbl accepts s, the parsed Double is stored so Excel treats it as a
                ' number. Otherwise the raw text is stored.
                If IsAppDbl(s, d) Then
                    ws.Cells(rowToUse, valueCol).Value = d
                Else
                    ws.Cells(rowToUse, valueCol).Value = s
                End If
            End If
        Next
    End Sub

    'WIDE
    Public Sub ExportToExcelWide(ts As DateTime)
        Dim xlsxFile As FileInfo = New FileInfo(String.Format("{0}", pathXlsx))

        Using package As New ExcelPackage(xlsxFile)
            package.Workbook.CalcMode = ExcelCalcMode.Manual
            Dim ws As ExcelWorksheet = package.Workbook.Worksheets(String.Format("{0}", sheet))
            If ws Is Nothing Then
                ws = package.Workbook.Worksheets.Add(String.Format("{0}", sheet))
            End If

            UpsertRowWide(ws, ts)


            package.Workbook.Calculate()
            package.Save()
        End Using
    End Sub
    Private Sub UpsertRowWide(ws As ExcelWorksheet, ts As DateTime)
        If ws Is Nothing Then Throw New ArgumentNullException(NameOf(ws))
        ' Pokud list neexistuje (prázdný), napíšeme hlavičku na první řádek.
        If ws.Dimension Is Nothing Then
            ws.Cells(1, 1).Value = timestamp.ToUpperInvariant() 'sloupec TIMESTAMP

            ' PŘÍDÁME HLAVIČKY Z tagExports (EX1, EX2, ...)
            If tagExports IsNot Nothing Then
                Dim startTagCol As Integer = 2 ' první exportovaný tag sloupec
                Dim lastI As Integer = tagExports.GetUpperBound(0)
                For i = 0 To lastI
                    Dim colName As String = If(tagExports(i, 0) IsNot Nothing,
                                           tagExports(i, 0).ToString(), "")
                    ' Tag headers start in column 2 in tagExports order. A null tag name leaves an
                    ' empty header.
                    ws.Cells(1, startTagCol + i).Value = colName
                Next
            End If
        End If

        ' Zjisti existující hlavičky a přidej chybějící sloupec timestampu.
        Dim maxCol As Integer = ws.Dimension.End.Column
        Dim headers As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For c = 1 To maxCol
            Dim nm As String = ws.Cells(1, c).Text
            If Not headers.ContainsKey(nm) Then headers.Add(nm, c)
        Next

        Dim tsHeader As String = timestamp.ToUpperInvariant()
        ' A sheet that already has data but no timestamp header gets that column added at the
        ' right edge.
        If Not headers.ContainsKey(tsHeader) Then
            maxCol += 1
            ws.Cells(1, maxCol).Value = tsHeader
            headers(tsHeader) = maxCol
        End If
        Dim tsCol As Integer = headers(tsHeader)

        ' Poslední platný řádek (ignoruje vzorce bez obsahu, formát, barvy v prázdných buňkách, ...)
        Dim minCol As Integer = tsCol
        Dim maxColUsed As Integer = maxCol
        Dim lastRow As Integer = GetReliableLastRow(ws, minCol, maxColUsed, headerRows:=1)

        ' --- Prealloc index strom: párů (tsTicks) -> řádek ---
        Dim idx As New Dictionary(Of DateTime, Integer)()

        Dim lastDataRow As Integer = 1
        For r = 2 To lastRow
            Dim cellTsShort As Object = ws.Cells(r, tsCol).Value
            ' Only the timestamp column decides whether a row counts as data.
            If cellTsShort Is Nothing Then Continue For 'skip empty rows
            lastDataRow = r

            Dim t As DateTime
            If TypeOf cellTsShort Is Double Then
                t = DateTime.FromOADate(CDbl(cellTsShort))
            Else
                Try
                    t = Convert.ToDateTime(cellTsShort)
                Catch
                    Continue For 'skip unparseable
                End Try
            End If

            t = NormalizeTs(t)
            If Not idx.ContainsKey(t) Then idx.Add(t, r)
        Next

        lastRow = lastDataRow
        ts = NormalizeTs(ts)
        Dim rowToUse As Integer

        ' UPSERT timestampu
        Dim colTs As Integer = tsCol
        If idx.ContainsKey(ts) Then
            rowToUse = idx(ts)
        Else
            ' New timestamps go directly under the last row that has a timestamp cell.
            rowToUse = lastRow + 1
            If lastRow >= 2 Then
                Try
                    ws.Cells(rowToUse, colTs).Style.Numberformat.Format = ws.Cells(lastRow, colTs).Style.Numberformat.Format
                Catch
                End Try
            End If
            ws.Cells(rowToUse, colTs).Value = ts
        End If


        ' --- UPSERT každé exportované tagu ---
        If tagExports Is Nothing Then Return
        Dim last As Integer = tagExports.GetUpperBound(0)
        For i = 0 To last
            Dim colName As String = If(tagExports(i, 0) IsNot Nothing,
                                           tagExports(i, 0).ToString(), "")
            If String.IsNullOrWhiteSpace(colName) Then Continue For

            ' najdi/založ sloupec pro tento tag
            Dim addedNewCol As Boolean = False
            Dim col As Integer
            ' Case-insensitive lookup lets tag "ex1" reuse an existing "EX1" column.
            If headers.ContainsKey(colName) Then
                col = headers(colName)
            Else
                maxCol = maxCol + 1
                col = maxCol
                ' zapiš hlavičku tagu
                ws.Cells(1, col).Value = colName
                ' cache
                headers(colName) = col
                addedNewCol = True
            End If

            ' zapiš hodnotu dle datového typu
            Dim s As String = tagExports(i, 1) 'hodnota tagu
            If s Is Nothing Then
                ws.Cells(rowToUse, col).Value = Nothing
            Else
                Dim d As Double
                If IsAppDbl(s.ToString, d) Then
                    ws.Cells(rowToUse, col).Value = d
                Else
                    ws.Cells(rowToUse, col).Value = s
                End If
            End If

            ' nový sloupec - příp. zkopíruj formát ze sloupce (shora) pro pozdější vzorce a vizuální daný formát nad jiným v aktuaním sloupci
            If rowToUse > 2 Then
                Try
                    Dim col_fmt As String = ws.Cells(rowToUse - 1, col).Style.Numberformat.Format
                    If Not String.IsNullOrEmpty(col_fmt) Then _
                    ws.Cells(rowToUse, col).Style.Numberformat.Format = col_fmt
                Catch
                End Try
            End If
        Next
    End Sub


    'COMMON
    Private Function GetReliableLastRow(ws As ExcelWorksheet,
                                    Optional firstCol As Integer = 1,
                                    Optional lastCol As Integer = -1,
                                    Optional headerRows As Integer = 1,
                                    Optional maxExtraRowsToScan As Integer = 500,
                                    Optional consecutiveEmptyThreshold As Integer = 30) As Integer

        ' 1) Základ z hlášené dimense:
        ' Pokud list je prázdný, .Dimension.End.Row je 1 — to nás k ničemu neposune.
        If ws Is Nothing Then Return 0
        ' Returns the largest row among ws.Dimension, any cell with a value, formula or rich text,
        ' and the end of any table. A null sheet gives 0.
        Dim dim0 As ExcelAddressBase = ws.Dimension
        Dim lastRow As Integer = 0
        If dim0 IsNot Nothing Then lastRow = dim0.End.Row
        Dim tempRow = lastRow 'to scan


        ' 2) Projdi všechny buňky a najdi skutečný poslední obsazený řádek.
        '    "Obsazený" = value není null/whitespace, nebo existuje formula, nebo richtext > 0.
        Try
            For Each c As ExcelRangeBase In ws.Cells
                If c Is Nothing Then Continue For
                Dim hasValue As Boolean = (c.Value IsNot Nothing)
                Dim hasFormula As Boolean = Not String.IsNullOrWhiteSpace(Convert.ToString(c.Formula))
                Dim hasRich As Boolean = (c.RichText IsNot Nothing AndAlso c.RichText.Count > 0)
                If (hasValue OrElse hasFormula) OrElse hasRich Then
                    tempRow = Math.Max(tempRow, c.End.Row)
                End If
            Next
        Catch
        End Try

        ' 3) Pokud máš definované Tabulky (ListObjects), vezmi jejich konec.
        Try
            For Each t As ExcelTable In ws.Tables
                tempRow = Math.Max(tempRow, t.Address.End.Row)
            Next
        Catch
            ' Některé verze mohou ListObjects přístup jinak, ale EPPlus by je měl vystavit přes ws.Tables.
        End Try

        ' 4) Pokud chceš i "skipper" na konci (prázdný obdélník pod, ale nevykreslený v Dimension),
        '    tak se na x řádků dolů podíváme a pokud je tam nový blok dat, rozšíříme tempRow.
        If maxExtraRowsToScan > 0 AndAlso tempRow <= lastRow Then
            ' The scan never starts inside the header rows.
            Dim scanFrom As Integer = Math.Max(lastRow + 1, headerRows + 1)
            If lastCol <= 0 Then
                lastCol = If(ws.Dimension IsNot Nothing, ws.Dimension.End.Column, firstCol)
            End If
            Dim emptyStreak As Integer = 0

            For r = scanFrom To scanFrom + maxExtraRowsToScan - 1
                Dim hasAnyInRow As Boolean = False
                For c = firstCol To lastCol
                    Dim v As Object = ws.Cells(r, c).Value
                    If v IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Convert.ToString(v)) Then
                        hasAnyInRow = True
                        Exit For
                    End If
                Next

                If hasAnyInRow Then
                    tempRow = r
                    emptyStreak = 0
                Else
                    emptyStreak += 1
                End If

                ' Pokud se za sebou objeví dlouhá prázdnota, ukonči
                If emptyStreak >= consecutiveEmptyThreshold Then Exit For
            Next
        End If

        Return tempRow
    End Function
End Class
End Namespace
