' Loads tag readings from one worksheet of an Excel workbook into a throwaway in-memory SQLite
' table and computes per-tag interval statistics. ProcessTimestamp reads a long layout, with one
' row per tag, time and value located by header names. ProcessTimestampWide reads a wide layout,
' with the time in column 1 and one tag per later column. Each entry point opens a fresh
' connection, builds the schema, clears the result arrays, imports the rows whose time lies in
' [tsFrom, tsTo) and then fills tagImports through RunIntervalStatistics. With blnJustOneTime only
' each tag's latest value is captured into tagNames and tagValues, and no statistics run.
Imports Microsoft.Data.Sqlite
Imports System.IO
Imports OfficeOpenXml


Namespace Torlafen.Net
Public Class SQLiteImporter
    ''' <summary>
    ''' Full path of the workbook, opened through EPlus's ExcelPackage on each import call.
    ''' </summary>
    Property pathXlsx As String
    ''' <summary>
    ''' Worksheet name looked up in the workbook; a name with no matching worksheet is not checked
    ''' before ws.Dimension is read.
    ''' </summary>
    Property sheet As String
    ''' <summary>
    ''' In the long layout this is the header text of the tag column, matched case-insensitively; in
    ''' both layouts it is also the SQLite column name, quoted by QuoteName.
    ''' </summary>
    Property tag As String
    Property timestamp As String
    Property value As String
    ''' <summary>
    ''' Header texts of the worksheet's first row; uppercased in the long layout and kept as typed
    ''' in the wide layout.
    ''' </summary>
    Property Columns As String()
    Property tagNames As String()
    ''' <summary>
    ''' Latest value per tag, kept index-aligned with tagNames.
    ''' </summary>
    Property tagValues As Object()
    ''' <summary>
    ''' One row per tag with nine text cells in this order: name, sample count, average, minimum,
    ''' maximum, last value, time-weighted average, total duration in seconds and largest gap in
    ''' seconds.
    ''' </summary>
    Property tagImports As String(,)

    Public Sub ProcessTimestamp(tsFrom As Date, tsTo As Date, ByRef blnSuccess As Boolean, Optional blnJustOneTime As Boolean = False)

        ' The database lives only as long as this connection, so every call starts empty and
        ' nothing persists between calls.
        Using sqliteConn As New SqliteConnection("Data Source=:memory:")

            Try

                sqliteConn.Open()
                CreateSchema(sqliteConn)

                ' The outputs are reset before the import because the import grows them with ReDim
                ' Preserve; leftovers from an earlier call would otherwise stay in the arrays.
                Columns = Nothing
                tagNames = Nothing
                tagImports = Nothing
                tagValues = Nothing
                ImportIntervalFromExcel(sqliteConn, pathXlsx, tsFrom, tsTo, blnJustOneTime, blnSuccess)

                If blnSuccess Then
                    ' The statistics are skipped in one-time mode, because that path inserts
                    ' nothing and leaves tagImports unsized.
                    If Not blnJustOneTime Then RunIntervalStatistics(sqliteConn)
                End If

            Catch ex As Exception

                Dim strError As String = ex.Message
                ' Any exception is reduced to blnSuccess = False; the message is not passed back
                ' to the caller.
                blnSuccess = False

            Finally

                If sqliteConn IsNot Nothing Then
                    sqliteConn.Close()
                    sqliteConn.Dispose()
                End If

            End Try

        End Using
    End Sub

    Public Sub ProcessTimestampWide(tsFrom As Date, tsTo As Date, ByRef blnSuccess As Boolean, Optional blnJustOneTime As Boolean = False)

        ' Same flow as ProcessTimestamp, differing only in the import routine, which reads the
        ' wide layout.
        Using sqliteConn As New SqliteConnection("Data Source=:memory:")

            Try

                sqliteConn.Open()
                CreateSchema(sqliteConn)

                Columns = Nothing
                tagNames = Nothing
                tagImports = Nothing
                tagValues = Nothing
                ImportIntervalFromExcelWide(sqliteConn,
                                        pathXlsx,
                                        tsFrom,
                                        tsTo,
                                        blnJustOneTime,
                                        blnSuccess)

                If blnSuccess Then
                    If Not blnJustOneTime Then RunIntervalStatistics(sqliteConn)
                End If


            Catch ex As Exception

                Dim strError As String = ex.Message
                blnSuccess = False

            Finally

                If sqliteConn IsNot Nothing Then
                    sqliteConn.Close()
                    sqliteConn.Dispose()
                End If

            End Try

        End Using
    End Sub

    Private Shared Function QuoteName(name As String) As String
        ' Wraps the name as an SQL double-quoted identifier and doubles any embedded quote, so a"b
        ' becomes "a""b"; Nothing yields the empty identifier "".
        Return """" & If(name, "").Replace("""", """""") & """"
    End Function

    Private Sub CreateSchema(conn As SqliteConnection)

        Dim cmd = conn.CreateCommand()

        ' Column names come from the tag, timestamp and value properties, so the same names must
        ' be used in the INSERT and statistics SQL. The value column has REAL affinity.
        cmd.CommandText = String.Format("CREATE TABLE TagValue 
                (
                {0} TEXT,
                {1} TEXT,
                {2} REAL,
                source TEXT _
                );",
QuoteName(tag),
QuoteName(timestamp),
QuoteName(value)
)


        cmd.ExecuteNonQuery()

        ' The composite (tag, time) index matches the PARTITION BY and ORDER BY pair used by the
        ' window functions in RunIntervalStatistics.
        cmd.CommandText = String.Format("CREATE INDEX idx_tag_time
              ON TagValue({0}, {1});",
QuoteName(tag),
QuoteName(timestamp)
)

        cmd.ExecuteNonQuery()

    End Sub

    Private Sub ImportIntervalFromExcel(
        conn As SqliteConnection,
        filePath As String,
        tsFrom As Date,
        tsTo As Date,
        blnJustOneTime As Boolean,
        ByRef blnSuccess As Boolean
)

        Dim fi As New FileInfo(filePath)
        Dim excelPackage As ExcelPackage = Nothing

        Try
            blnSuccess = True
            excelPackage = New ExcelPackage(fi)
            Dim ws As ExcelWorksheet = excelPackage.Workbook.Worksheets(String.Format("{0}",
sheet))

            ' A sheet with no used range exits early with blnSuccess still True and nothing
            ' imported.
            If ws.Dimension Is Nothing Then
                If excelPackage IsNot Nothing Then
                    excelPackage.Dispose()
                End If

                Exit Sub

            End If

            Dim rows As Integer
            Dim dtaA As Object(,)

            rows = 0
            Dim col As Integer = 1
            Dim rowStart As Integer = 1
            Dim rowEnd As Integer = ws.Dimension.End.Row

            ' For a multi-cell range, Value returns a zero-based Object(,), which is why the loop
            ' below indexes rir - 1.
            dtaA = ws.Cells(rowStart, col, rowEnd, col).Value

            ' Scans column 1 bottom-up to find the last non-empty row. For example, if cells
            ' A1:A10 hold data and A11:A15 only carry formatting, rows becomes 10. If the whole
            ' column is empty, rows stays 0 and the data loops below do not run.
            For Each rir As Integer In Enumerable.Range(start:=rowStart, count:=dtaA.GetLength(dimension:=0)).Reverse

                If dtaA(rir - 1, 0) IsNot Nothing Then

                    rows = rir
                    Exit For

                End If

            Next

            Dim cols As Integer = ws.Dimension.End.Column

            Dim lastTagId As Integer = 0
            Dim lastImportId As Integer = 8

            Dim tagsByTagName As New Dictionary(Of String, Integer)()
            Dim colsByHeader As New Dictionary(Of String, Integer)()

            ' Header keys are uppercased so lookups ignore case; with duplicate headers the
            ' rightmost column wins.
            For i As Integer = 1 To cols
                Dim key As String = ws.Cells(1, i).Text.ToUpper()
                colsByHeader(key) = i

                ReDim Preserve Columns(i - 1)
                Columns(i - 1) = key

            Next

            ' A header that is missing raises KeyNotFoundException, which the Catch turns into
            ' blnSuccess = False.
            Dim colTag As Integer = colsByHeader(String.Format("{0}",
tag.ToUpper()
))
            Dim colTs As Integer = colsByHeader(String.Format("{0}",
timestamp.ToUpper()
))
            Dim colVal As Integer = colsByHeader(String.Format("{0}",
value.ToUpper()
))

            If blnJustOneTime Then

                Dim dtaTS As Object(,)
                dtaTS = ws.Cells(2, colTs, rows, colTs).Value

                Dim dtaTag As Object(,)
                dtaTag = ws.Cells(2, colTag, rows, colTag).Value

                Dim dtaVal As Object(,)
                dtaVal = ws.Cells(2, colVal, rows, colVal).Value

                Dim tsIntoValueOne As Date = ws.Cells(rows, colTs).GetValue(Of Date)

                Dim tagsValuesByTagName As New Dictionary(Of String, Integer)()
                Dim posOne As Integer = -1

                Dim cnt As Integer = 0
                Dim cntIntoArray As Integer = 0

                ' Walking from the bottom row upward means the first time a tag is seen is its
                ' latest row, so each tag keeps its most recent value. Tags are compared
                ' case-insensitively here, while the display name keeps its original casing.
                For i = rows To 2 Step -1

                    If dtaTS IsNot Nothing AndAlso dtaTag IsNot Nothing Then

                        Dim tagIntoValueOne As String = ws.Cells(i, colTag).Text
                        Dim valIntoTagOne As Object = ws.Cells(i, colVal).Value

                        If Not tagsValuesByTagName.ContainsKey(tagIntoValueOne.ToUpper) Then
                            posOne += 1
                            tagsValuesByTagName(tagIntoValueOne.ToUpper) = posOne

                            ReDim Preserve tagNames(posOne)
                            ReDim Preserve tagValues(posOne)
                            tagNames(posOne) = tagIntoValueOne
                            tagValues(posOne) = valIntoTagOne

                        End If

                    End If

                Next

                If excelPackage IsNot Nothing Then
                    excelPackage.Dispose()
                End If

                Exit Sub

            End If

            ' All inserts share one transaction and one prepared command text, so a single commit
            ' writes the whole interval.
            Using tran = conn.BeginTransaction()
                Dim cmd = conn.CreateCommand()

                cmd.CommandText = String.Format("INSERT INTO TagValue(
                        {0},
                        {1},
                        {2},
                        source
                    )
                    VALUES (
                        @tag,
                        @ts,
                        @val,
                        'Excel'
                    )",
QuoteName(tag),
QuoteName(timestamp),
QuoteName(value)
)

                Dim countTag As Integer = 0

                ' Pre-sizes tagImports to a single row; it is re-dimensioned after the loop once
                ' the number of distinct tags is known.
                ReDim tagImports(lastTagId, lastImportId)

                For i As Integer = 2 To rows

                    Dim tsVal As Object = ws.Cells(i, colTs).Value

                    If tsVal Is Nothing Then Continue For


                    Dim tsExcel As Double
                    Dim ts As Date

                    ' Excel date cells usually arrive as OLE Automation serial numbers (Double),
                    ' for example 45000.5 is noon on that day; any other type goes through
                    ' Convert.ToDateTime.
                    If tsVal.GetType.ToString = "System.Double" Then

                        tsExcel = CDbl(tsVal)
                        ts = DateTime.FromOADate(tsExcel)

                    Else
                        ts = Convert.ToDateTime(tsVal)

                    End If


                    ' The range is half-open: a row stamped exactly tsFrom is kept, and a row
                    ' stamped exactly tsTo is dropped.
                    If ts < tsFrom Then Continue For
                    If ts >= tsTo Then Continue For


                    Dim TagName As Object = ws.Cells(i, colTag).Value
                    Dim TsValue As Date = ts
                    Dim valueValue As Object = ws.Cells(i, colVal).Value

                    If valueValue Is Nothing Then Continue For
                    countTag += 1

                    ' Each new tag text gets the next sequential id; here tag names are matched
                    ' case-sensitively on ToString.
                    If Not tagsByTagName.ContainsKey(TagName.ToString) Then
                        tagsByTagName.Add(TagName.ToString, lastTagId)
                        lastTagId += 1
                    End If

                    ' Parameters are cleared and re-added on every row so the same command object
                    ' can be reused inside the transaction.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@tag", TagName)
                    cmd.Parameters.AddWithValue("@ts", TsValue)
                    cmd.Parameters.AddWithValue("@val", valueValue)
                    cmd.ExecuteNonQuery()

                Next

                tran.Commit()
            End Using

            ' This sizes one tagImports row per distinct tag. For example, three tags leave
            ' lastTagId at 3, giving ReDim (2, 8), which is rows 0 to 2. With no tags there is
            ' still one row.
            lastTagId = System.Math.Max(lastTagId - 1, 0)

            ReDim tagImports(lastTagId, lastImportId)
            ' tagNames becomes the distinct imported tag texts, replacing any names set earlier.
            tagNames = tagsByTagName.Keys.ToArray()

        Catch ex As Exception
            Dim strError As String = ex.Message
            Dim iHResult As Integer = ex.HResult
            blnSuccess = False
        Finally
            If excelPackage IsNot Nothing Then
                excelPackage.Dispose()
            End If
        End Try


    End Sub

    Private Sub ImportIntervalFromExcelWide(
    conn As SqliteConnection,
    filePath As String,
    tsFrom As Date,
    tsTo As Date,
    blnJustOneTime As Boolean,
    ByRef blnSuccess As Boolean
)

        Dim fi As New FileInfo(filePath)
        Dim excelPackage As ExcelPackage = Nothing

        Try
            blnSuccess = True

            excelPackage = New ExcelPackage(fi)
            Dim ws As ExcelWorksheet = excelPackage.Workbook.Worksheets(String.Format("{0}",
sheet))

            If ws.Dimension Is Nothing Then

                If excelPackage IsNot Nothing Then
                    excelPackage.Dispose()
                End If

                Exit Sub
            End If

            Dim rows As Integer
            Dim dtaA As Object(,)


            rows = 0
            Dim col As Integer = 1
            Dim rowStart As Integer = 1
            Dim rowEnd As Integer = ws.Dimension.End.Row

            dtaA = ws.Cells(rowStart, col, rowEnd, col).Value

            For Each rir As Integer In Enumerable.Range(start:=rowStart, count:=dtaA.GetLength(dimension:=0)).Reverse

                If dtaA(rir - 1, 0) IsNot Nothing Then

                    rows = rir
                    Exit For

                End If

            Next

            Dim cols As Integer = ws.Dimension.End.Column

            Dim firsTagColumn As Integer = 2

            ' Tags occupy columns 2 to cols, which is cols - 1 tags. The upper bound cols - 2
            ' therefore gives exactly that many zero-based slots; for example, cols = 5 gives
            ' bounds 0 to 3 for four tags.
            Dim tagsCount As Integer = cols - firsTagColumn

            Dim columnsCount As Integer = 8

            Dim colsList(cols - 1) As String

            ReDim tagImports(tagsCount, columnsCount)
            ReDim tagNames(tagsCount)
            ReDim tagValues(tagsCount)

            ' Columns grows inside the loop until it holds all cols header texts, with column 1's
            ' header in slot 0.
            ReDim Columns(0)

            Columns(0) = ws.Cells(1, 1).Text

            For i As Integer = firsTagColumn To cols
                colsList(i - 1) = ws.Cells(1, i).Text

                tagNames(i - firsTagColumn) = colsList(i - 1)

                ' The latest value per tag is taken from the last data row found by the column-1
                ' scan, whether or not that cell is empty.
                tagValues(i - firsTagColumn) = ws.Cells(rows, i).Value


                ReDim Preserve Columns(i - 1)

                Columns(i - 1) = ws.Cells(1, i).Text


            Next

            Dim firstTs As Date = ws.Cells(2, 1).GetValue(Of Date)
            Dim lastTs As Date = ws.Cells(rows, 1).GetValue(Of Date)

            If blnJustOneTime Then

                If excelPackage IsNot Nothing Then
                    excelPackage.Dispose()
                End If

                Exit Sub

            End If

            Using tran = conn.BeginTransaction()
                Dim cmd = conn.CreateCommand()

                ' Same insert as the long layout, but the tag name comes from the column header,
                ' not from a cell.
                cmd.CommandText = String.Format("INSERT INTO TagValue(
                        {0},
                        {1},
                        {2},
                        source
                    )
                    VALUES (
                        @tag,
                        @ts,
                        @val,
                        'Excel'
                    )",
QuoteName(tag),
QuoteName(timestamp),
QuoteName(value)
)

                Dim cntVal As Integer = 0

                ' A single worksheet row expands into one insert per non-empty tag cell. For
                ' example, 3 time rows across 4 tag columns give up to 12 inserts, all sharing the
                ' row's normalized time.
                For i As Integer = 2 To rows

                    Dim tsObj As Object = ws.Cells(i, 1).Value
                    If tsObj Is Nothing Then Continue For

                    Dim ts As Date

                    If tsObj.GetType().ToString() = "System.Double" Then
                        Dim tsExcel As Double = CDbl(tsObj)
                        ts = DateTime.FromOADate(tsExcel)
                    Else
                        ts = Convert.ToDateTime(tsObj)
                    End If

                    ' Normalización
                    Dim tsNorm As Date = M82_Libra.NormalizeTs(ts)

                    ' Filtro de rango (temporalidad)
                    If tsNorm < tsFrom Then Continue For
                    ' The range check uses the normalized time, so the same half-open [tsFrom,
                    ' tsTo) rule applies after NormalizeTs.
                    If tsNorm >= tsTo Then Continue For


                    For colIdx As Integer = firsTagColumn To cols

                        Dim valueValue As Object = ws.Cells(i, colIdx).Value
                        If valueValue Is Nothing Then Continue For

                        cntVal += 1

                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@tag", colsList(colIdx - 1))
                        cmd.Parameters.AddWithValue("@ts", tsNorm)
                        cmd.Parameters.AddWithValue("@val", valueValue)
                        cmd.ExecuteNonQuery()

                    Next

                Next

                tran.Commit()
            End Using

        Catch ex As Exception
            Dim strError As String = ex.Message
            Dim iHResult As Integer = ex.HResult
            blnSuccess = False
        Finally

            If excelPackage IsNot Nothing Then
                excelPackage.Dispose()
            End If

        End Try

    End Sub

    Private Sub RunIntervalStatistics(conn As SqliteConnection)
        Dim cmd = conn.CreateCommand()

        ' LEAD pairs each sample with the next sample of the same tag, ordered by time; t and
        ' t_next are epoch seconds from strftime('%s'). The WHERE clause drops each tag's final
        ' sample, so every aggregate except LastVal covers intervals, not raw samples. For
        ' example, samples (0 s, 10), (60 s, 20) and (120 s, 30) give SampleCount 2, AvgVal 15,
        ' TimeWeightedAvg (10*60 + 20*60)/120 = 15, TotalDurationSeconds 120 and MaxGapSeconds 60.
        ' A tag with a single sample produces no row. LastValue is constant within a tag, so MAX
        ' simply returns it.
        cmd.CommandText = String.Format("WITH intervals AS (

            SELECT
                {0}, {1}, strftime('%s', {2}) AS t,

                LEAD(strftime('%s', {3}))
                    OVER (
                        PARTITION BY {4}
                        ORDER BY {5}
                    ) AS t_next,

                LAST_VALUE({6})
                    OVER (
                        PARTITION BY {7}
                        ORDER BY {8}
                        ROWS BETWEEN UNBOUNDED PRECEDING
                             AND UNBOUNDED FOLLOWING
                    ) AS LastValue

            FROM TagValue
        )

        SELECT

            {9} AS TagName,

            COUNT(*) AS SampleCount,

            AVG({10}) AS AvgVal,

            MIN({11}) AS MinVal,

            MAX({12}) AS MaxVal,

            MAX(LastValue) AS LastVal,

            SUM({13} * (t_next - t))  /  NULLIF(SUM(t_next - t), 0) AS TimeWeightedAvg, 
            
            SUM(t_next - t) AS TotalDurationSeconds, 
            
            MAX(t_next - t) AS MaxGapSeconds

        FROM intervals

        WHERE t_next IS NOT NULL

        GROUP BY {14}

        ORDER BY {15}; ",
QuoteName(tag),
QuoteName(value),
QuoteName(timestamp),
QuoteName(timestamp),
QuoteName(tag),
QuoteName(timestamp),
QuoteName(value),
QuoteName(tag),
QuoteName(timestamp),
QuoteName(tag),
QuoteName(value),
QuoteName(value),
QuoteName(value),
QuoteName(value),
QuoteName(tag),
QuoteName(tag)
)


        Dim reader = cmd.ExecuteReader()

        Dim countRow As Integer = 0

        While reader.Read()

            Dim tag_name As Object = reader("TagName")
            Dim sample_count As Object = reader("SampleCount")
            Dim avg_val As Object = reader("AvgVal")
            Dim min_val As Object = reader("MinVal")
            Dim max_val As Object = reader("MaxVal")
            Dim last_val As Object = reader("LastVal")
            Dim time_weighted_avg As Object = reader("TimeWeightedAvg")
            Dim total_duration_seconds As Object = reader("TotalDurationSeconds")
            Dim max_gap_seconds As Object = reader("MaxGapSeconds")


            ' Val turns the count into a number; groups only exist when a tag has at least one
            ' interval, so this mainly guards against a null column.
            If sample_count IsNot Nothing AndAlso Val(sample_count) > 0 Then

                tagImports(countRow, 0) = tag_name.ToString
                tagImports(countRow, 1) = sample_count.ToString
                tagImports(countRow, 2) = avg_val.ToString
                tagImports(countRow, 3) = min_val.ToString
                tagImports(countRow, 4) = max_val.ToString
                tagImports(countRow, 5) = last_val.ToString
                tagImports(countRow, 6) = time_weighted_avg.ToString
                tagImports(countRow, 7) = total_duration_seconds.ToString
                tagImports(countRow, 8) = max_gap_seconds.ToString

                countRow += 1

            End If

            ' Stops once every pre-sized tagImports row is filled, which keeps the row index
            ' within the array's first dimension.
            If countRow > tagImports.GetUpperBound(0) Then

                Exit Sub

            End If

        End While

    End Sub

    ''' <summary>
    ''' Performs a linear scan of column 1 from row 2 and returns the first row whose time is within
    ''' half a second of ts, or -1 when no row matches.
    ''' </summary>
    Private Function FindRowByTimestamp(
    ws As ExcelWorksheet,
    ts As Date) As Integer

        Dim lastRow As Integer = ws.Dimension.End.Row

        For r As Integer = 2 To lastRow

            Dim tsObj As Object = ws.Cells(r, 1).Value
            If tsObj Is Nothing Then Continue For

            Dim candidateTs As Date = Convert.ToDateTime(tsObj)

            If Math.Abs((candidateTs - ts).TotalSeconds) < 0.5 Then
                Return r
            End If

        Next

        Return -1

    End Function


End Class
End Namespace
