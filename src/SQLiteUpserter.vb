' Writes the tag/value pairs in tagExports into one worksheet of an Excel workbook through EPPlus,
' keyed by a timestamp. ExportToExcel opens or creates the file and sheet, and UpsertRow then
' keeps one row per timestamp and tag under three header columns. ExportToExcelWide follows the
' same path through UpsertRowWide, which keeps one row per timestamp and one column per tag.
' Callers set pathXlsx, sheet, tagExports and the header names before either call. Matching
' records are overwritten and new ones are appended.
Imports Microsoft.Data.Sqlite
Imports System.Data
Imports System.Data.OleDb
Imports Spire.Xls
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports System.IO
Imports System.Linq
Imports System.Data.Common
Imports System.Drawing.Text

Namespace Torlafen.Net
Public Class SQLiteUpserter
    Property pathXlsx As String
    Property sheet As String
    Property tag As String
    Property timestamp As String
    Property value As String
    Property Columns As String()
    Property tagNames As String()
    ''' <summary>
    ''' Row i holds a tag name at index 0 and its value at index 1.
    ''' </summary>
    Property tagExports As String(,)

    ''' <summary>
    ''' Opens or creates the workbook, upserts the records for ts, recalculates once and saves. The
    ''' Using block disposes the package even if the upsert throws.
    ''' </summary>
    Sub ExportToExcel(ts As Date)

        Dim fi As New IO.FileInfo($"{pathXlsx}")
        Using pkg As New ExcelPackage(fi)
            pkg.Workbook.CalcMode = OfficeOpenXml.ExcelCalcMode.Manual   'shall be set
            Dim ws = pkg.Workbook.Worksheets($"{sheet}")
            If ws Is Nothing Then ws = pkg.Workbook.Worksheets.Add($"{sheet}")

            UpsertRow(ws, ts)

            pkg.Workbook.Calculate() ' Do not pkg.Calculate(), pkg is a package, not workbook object
            pkg.Save()
        End Using

    End Sub
    ''' <summary>
    ''' Same cycle as ExportToExcel but in the wide layout, printing the elapsed open-upsert-save
    ''' time to the console.
    ''' </summary>
    Sub ExportToExcelWide(ts As Date)
        Dim start As Stopwatch = New Stopwatch
        start.Start()

        Dim fi As New IO.FileInfo($"{pathXlsx}")
        Using pkg As New ExcelPackage(fi)
            pkg.Workbook.CalcMode = OfficeOpenXml.ExcelCalcMode.Manual   'shall be set
            Dim ws = pkg.Workbook.Worksheets($"{sheet}")
            If ws Is Nothing Then ws = pkg.Workbook.Worksheets.Add($"{sheet}")

            UpsertRowWide(ws, ts)

            pkg.Workbook.Calculate() ' Do not pkg.Calculate(), pkg is a package, not workbook object
            pkg.Save()
        End Using
        start.Stop()
        Console.WriteLine(start.Elapsed)

    End Sub
    Private Sub UpsertRow(ws As ExcelWorksheet, ts As Date)
        Dim r As Integer, r1 As Integer, s As String, ds As Date, obj As Object, cnt As Integer
        If ws.Dimension Is Nothing Then
            ws.Cells(1, 1).Value = $"{timestamp.ToUpper}"
            ws.Cells(1, 2).Value = $"{tag.ToUpper}"
            ws.Cells(1, 3).Value = $"{value.ToUpper}"
        End If

        ' Header text is upper-cased on both sides so lookups ignore case. The first row must hold
        ' all three names, or the lookups below throw.
        Dim hdr = New Dictionary(Of String, Integer)
        Dim col As Integer = ws.Dimension.End.Column
        For i As Integer = 1 To col
            s = ws.Cells(1, i).Text.ToUpper
            hdr(s) = i
        Next

        Dim cTs = hdr($"{timestamp.ToUpper}")
        Dim cTag = hdr($"{tag.ToUpper}")
        Dim cValue = hdr($"{value.ToUpper}")

        ts = NormalizeTs(ts)
        Dim tsKey As Long = ts.Ticks

        ' Maps (timestamp ticks, tag text) to the first row with that pair. The tag part compares
        ' case-sensitively.
        Dim keys As New Dictionary(Of Tuple(Of Long, String), Integer)
        Dim rowLastData = ws.Dimension.End.Row
        ' The loop bound is fixed when the loop starts, so updating rowLastData only records the
        ' last row with both a timestamp and a tag. For example, if rows 9 and 10 lack a tag,
        ' appending starts at row 9.
        For r = 2 To rowLastData
            obj = ws.Cells(r, cTs).Value
            s = ws.Cells(r, cTag).Text
            If obj Is Nothing Then Continue For
            If String.IsNullOrEmpty(s) Then Continue For
            ds = NormalizeTs(CDate(obj))
            Dim key As Tuple(Of Long, String) = Tuple.Create(Of Long, String)(ds.Ticks, s)
            If keys.ContainsKey(key) = False Then
                keys.Add(key, r)
            End If
            rowLastData = r
        Next
        Dim rowEmpty As Integer = rowLastData + 1

        cnt = tagExports.GetLength(0) - 1
        For i = 0 To cnt
            Dim tagName As String = tagExports(i, 0).ToString
            Dim exportVal As Object = tagExports(i, 1)
            Dim rec As Tuple(Of Long, String) = Tuple.Create(Of Long, String)(tsKey, tagName)
            Dim rowData As Integer
            If keys.ContainsKey(rec) Then
                rowData = keys(rec)
            Else
                ' The format is read before the value is written. Unless it is System.DateTime,
                ' the date format of the row above is copied, or a default is used for row 2.
                Dim sFormat As String = ws.Cells(rowEmpty, cTs).Style.Numberformat.Format
                ws.Cells(rowEmpty, cTs).Value = ts
                If sFormat <> "System.DateTime" Then
                    r1 = Math.Max(rowEmpty - 1, 1)
                    If rowEmpty > 2 Then
                        sFormat = ws.Cells(r1, cTs).Style.Numberformat.Format
                    Else
                        sFormat = "m/d/yyyy\ h:mm;@"
                    End If
                    ws.Cells(rowEmpty, cTs).Style.Numberformat.Format = sFormat
                End If
                ws.Cells(rowEmpty, cTag).Value = tagName
                rowData = rowEmpty
                ' Registering the key makes a repeated tag in tagExports update this row instead
                ' of adding another.
                keys.Add(rec, rowEmpty)
                rowEmpty += 1
            End If
            Dim xVal As Double
            ' Values IsAppDbl accepts are stored as doubles with the number format of the cell
            ' above, and all other values are stored as given.
            If IsAppDbl(exportVal.ToString, xVal) Then
                ws.Cells(rowData, cValue).Value = xVal
                If rowData > 2 Then
                    Dim sFormat = ws.Cells(rowData - 1, cValue).Style.Numberformat.Format
                    ws.Cells(rowData, cValue).Style.Numberformat.Format = sFormat
                End If
            Else
                ws.Cells(rowData, cValue).Value = exportVal
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wide layout: one call fills at most one row, with column 1 holding the timestamp.
    ''' </summary>
    Private Sub UpsertRowWide(ws As ExcelWorksheet, ts As Date)
        Dim r As Integer
        Dim rows As Integer
        Dim cols As Integer

        ' An empty sheet gets the timestamp name, then each tag name upper-cased, in tagExports
        ' order.
        If ws.Dimension Is Nothing Then
            ws.Cells(1, 1).Value = $"{timestamp.ToUpper}"
            For i As Integer = 0 To tagExports.GetUpperBound(0)
                Dim tagName As String = tagExports(i, 0).ToUpper
                ws.Cells(1, 2 + i).Value = tagName
            Next
        End If

        rows = ws.Dimension.End.Row
        cols = ws.Dimension.End.Column
        Dim hdr = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        For i As Integer = 2 To cols ' First column is Timestamp
            Dim label = ws.Cells(1, i).Text
            hdr(label) = i
        Next

        ' Maps a normalised timestamp to its row, with the last duplicate winning. The variable
        ' rows ends at the last row whose first cell is filled.
        Dim keys As New Dictionary(Of Date, Integer)

        For i As Integer = 2 To rows
            Dim obj = ws.Cells(i, 1).Value
            If obj IsNot Nothing Then
                Dim d As Date = ws.Cells(i, 1).GetValue(Of Date)
                d = NormalizeTs(d)
                keys(d) = i
                rows = i
            End If
        Next
        ts = NormalizeTs(ts)

        Dim r0 As Integer
        If keys.ContainsKey(ts) Then
            r = keys(ts)
        Else
            r = rows + 1
            Dim fmt = ws.Cells(r, 1).Style.Numberformat.Format
            ws.Cells(r, 1).Value = ts
            If fmt <> "System.DateTime" Then
                r0 = Math.Max(r - 1, 1)
                If r > 2 Then
                    fmt = ws.Cells(r0, 1).Style.Numberformat.Format
                Else
                    fmt = "m/d/yyyy\ h:mm;@"
                End If
                ws.Cells(r, 1).Style.Numberformat.Format = fmt
            End If
        End If
        Dim cnt As Integer = tagExports.GetLength(0) - 1
        For i = 0 To cnt
            Dim tagName As String = tagExports(i, 0).ToString
            Dim exportVal As String = tagExports(i, 1)
            Dim c As Integer
            ' An unknown tag gets a new column after the last one and is registered so that later
            ' duplicates reuse it.
            If hdr.ContainsKey(tagName) Then
                c = hdr(tagName)
            Else
                cols = cols + 1
                c = cols
                ws.Cells(1, c).Value = tagName
                hdr(tagName) = c
            End If
            Dim xVal As Double
            If IsAppDbl(exportVal, xVal) Then
                ws.Cells(r, c).Value = xVal
                If r > 2 Then
                    Dim fmt = ws.Cells(r - 1, c).Style.Numberformat.Format
                    ws.Cells(r, c).Style.Numberformat.Format = fmt
                End If
            Else
                ws.Cells(r, c).Value = exportVal
            End If
        Next
    End Sub
End Class
End Namespace
