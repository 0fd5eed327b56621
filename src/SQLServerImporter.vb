' Reads tag-oriented measurements from a SQL Server table and turns them into parallel arrays that
' callers read back through the public properties. Callers first set connectionString, table and
' the column-name properties (tag, timestamp, value, unit). Each Process method then opens its own
' connection, builds SQL with names quoted by QuoteIdentifierSimple and QuoteColumn, and streams
' rows through a SqlDataReader. ProcessTagUnits fills tagNames and tagUnits. ProcessValuesNarrow
' handles one row per tag and timestamp, and ProcessValuesWide handles one row per tag and day
' with tHHmm columns; each either fetches the latest value per tag into tagValues or aggregates a
' time window into tagImports through the private TagAgg accumulator. Each Process method reports
' only through its ByRef blnSuccess flag and catches its own exceptions.
Imports System.Data.SqlClient

Namespace Torlafen.Net
    ''' <summary>
    ''' Inputs and outputs are plain mutable properties, so an instance keeps the arrays of its last
    ''' call until another call replaces them. A call that fails with an exception can leave arrays
    ''' from an earlier call in place.
    ''' </summary>
    Public Class SQLServerImporter
        Public Property connectionString As String
        Public Property table As String
        Public Property tag As String
        Public Property timestamp As String
        Public Property value As String
        Public Property unit As String
        ''' <summary>
        ''' Column names of table in server order, filled from the schema of a one-row query by
        ''' ProcessTagUnits and ProcessValuesWide.
        ''' </summary>
        Public Property colHeads As String()
        ''' <summary>
        ''' Tag names of the last call; index i here matches index i of tagValues, tagUnits or row i
        ''' of tagImports, whichever that call filled.
        ''' </summary>
        Public Property tagNames As String()
        ''' <summary>
        ''' Latest value per tag from the blnJustOneTime paths, aligned by index with tagNames; the
        ''' wide aggregation path resizes it and fills it with Nothing.
        ''' </summary>
        Public Property tagValues As Object()
        ''' <summary>
        ''' Unit per tag from ProcessTagUnits, aligned by index with tagNames; Nothing where every
        ''' row of that tag had a NULL unit.
        ''' </summary>
        Public Property tagUnits As Object()
        ''' <summary>
        ''' Result grid of the aggregation paths: one row per tag and six string columns (name,
        ''' count, average, minimum, maximum, last value), with numbers in invariant culture.
        ''' </summary>
        Public Property tagImports As String(,)  ' Aggregations per Tag
        ''' <summary>
        ''' Collects each distinct non-empty tag with its unit. Needs connectionString, table, tag
        ''' and unit; timestamp and value are not used. Tags compare case-insensitively after
        ''' trimming, so 'P1 ' and 'p1' become one entry under the spelling read first.
        ''' </summary>
        Public Sub ProcessTagUnits(ByRef blnSuccess As Boolean)
            blnSuccess = False
            ' Basic INP beállítások ellenőrzése
            If String.IsNullOrWhiteSpace(connectionString) OrElse
                    String.IsNullOrWhiteSpace(table) OrElse
                    String.IsNullOrWhiteSpace(tag) OrElse
                    String.IsNullOrWhiteSpace(unit) Then
                blnSuccess = False
                Exit Sub
            End If
            ' Any exception from opening the connection or from the tag/unit query lands in the
            ' outer Catch with blnSuccess False; only the column-header read has its own handler.
            Try
                Using conn = New SqlConnection(connectionString)
                    conn.Open()
                    ' Nevek idézése
                    Dim qTable As String = QuoteIdentifierSimple(table)
                    ' oszlopfejlécek kiderítése
                    Try
                        ' Only the schema of this result is read, so TOP(1) keeps the transfer to
                        ' at most one row while still yielding the column names, even for an empty
                        ' table.
                        Dim strSQL As String = $"SELECT TOP(1) * FROM {qTable};"
                        Using cmdC = New SqlCommand(strSQL, conn)
                            Using rdC = cmdC.ExecuteReader()
                                Dim schema As DataTable = rdC.GetSchemaTable()
                                If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then
                                    ' oszlopfejlécek bejegyzése
                                    Dim cols As New List(Of String)
                                    For Each row As DataRow In schema.Rows
                                        cols.Add(Convert.ToString(row("ColumnName")))
                                    Next
                                    ' colHeads is replaced only when the schema has at least one
                                    ' column; otherwise, or if this query throws, it keeps its
                                    ' earlier value.
                                    colHeads = cols.ToArray()
                                End If
                            End Using
                        End Using
                    Catch
                        ' nem gond, az opcionális
                    End Try
                    ' Tag- és Unit-olvasás
                    Dim strSQL2 As String = $"SELECT {QuoteColumn(tag)}, {QuoteColumn(unit)} FROM {qTable} WHERE {QuoteColumn(tag)} IS NOT NULL order by {QuoteColumn(tag)};"
                    ' The query orders by the tag column, so indices are handed out in the
                    ' server's sort order of tags.
                    Using cmd = New SqlCommand(strSQL2, conn)
                        Using rd = cmd.ExecuteReader()
                            ' OrdinalIgnoreCase makes the dictionary merge tags that differ only
                            ' in letter case.
                            Dim tagToIndex As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                            Dim unitList As New List(Of Object)
                            While rd.Read()
                                If rd.IsDBNull(0) Then Continue While
                                ' The trimmed text decides identity; a tag of only whitespace
                                ' becomes empty and is skipped on the next line.
                                Dim tagName As String = Convert.ToString(rd.GetValue(0)).Trim()
                                If String.IsNullOrEmpty(tagName) Then Continue While
                                ' unitVal stays Nothing for DB NULL, which the merge below treats
                                ' as no unit yet.
                                Dim unitVal As Object = Nothing
                                If Not rd.IsDBNull(1) Then
                                    unitVal = rd.GetValue(1)
                                End If
                                Dim idx As Integer
                                ' A new tag gets index Count and its unit is appended at the same
                                ' position, keeping tagToIndex and unitList aligned: tags A, B, A
                                ' give indices 0 and 1, and the second A only revisits slot 0.
                                If Not tagToIndex.TryGetValue(tagName, idx) Then
                                    ' új tag – eltesszük
                                    idx = tagToIndex.Count
                                    tagToIndex.Add(tagName, idx)
                                    unitList.Add(If(unitVal, Nothing))
                                Else
                                    ' Ha nincs még unit, és most van, akkor frissítjük
                                    If unitList(idx) Is Nothing AndAlso unitVal IsNot Nothing Then
                                        unitList(idx) = unitVal
                                    End If
                                End If
                            End While
                            ' –- Ha volt legalább 1 tag, feltöltjük a tömböket –-
                            If tagToIndex.Count > 0 Then
                                ' Sizes both arrays to the number of distinct tags, e.g. 3 tags
                                ' give indices 0 to 2.
                                ReDim tagNames(tagToIndex.Count - 1)
                                ReDim tagUnits(tagToIndex.Count - 1)

                                ' Each entry is placed at kvp.Value rather than by enumeration
                                ' order, so every name lands beside its own unit.
                                For Each kvp As KeyValuePair(Of String, Integer) In tagToIndex
                                    Dim i As Integer = kvp.Value
                                    tagNames(i) = kvp.Key
                                    tagUnits(i) = If(unitList(i), Nothing)
                                Next
                                blnSuccess = True
                            Else
                                ' Nincs egyetlen tag sem
                                tagNames = Array.Empty(Of String)()
                                tagUnits = Array.Empty(Of Object)()
                                blnSuccess = False
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                ' The message stays local; callers learn only of failure through blnSuccess.
                Dim details As String = ex.Message
                blnSuccess = False
            End Try
        End Sub
        ''' <summary>
        ''' NARROW adatmodell TE beolvasása SQL Servertől.
        ''' Tag–Timestamp–Value formátumú adatot fogad, és
        '''  TagName–Count–Avg–Min–Max–LastVal formátumúra hozza,
        ''' ahol az időintervallumot a tsFrom–tsTo adja meg.
        ''' </summary>
        Public Sub ProcessValuesNarrow(tsFrom As DateTime, tsTo As DateTime, ByRef blnSuccess As Boolean, Optional blnJustOneTime As Boolean = False)
            blnSuccess = False
            ' paraméterek ellenőrzése
            If String.IsNullOrWhiteSpace(connectionString) OrElse
                    String.IsNullOrWhiteSpace(table) OrElse
                    String.IsNullOrWhiteSpace(tag) OrElse
                    String.IsNullOrWhiteSpace(timestamp) OrElse
                    String.IsNullOrWhiteSpace(value) Then
                blnSuccess = False
                Exit Sub
            End If
            Try
                Using conn = New SqlConnection(connectionString)
                    conn.Open()
                    Dim qTable As String = QuoteIdentifierSimple(table)
                    If blnJustOneTime Then
                        ' Az utolsó időbélyeghez tartozó érték lekérése
                        Dim strSQL_1 As String = "SELECT t.tag, v." & QuoteColumn(value) & " AS val " &
                                         "FROM (SELECT " & QuoteColumn(tag) & " AS tag, MAX(" & QuoteColumn(timestamp) & ") AS ts " &
                                         "FROM " & qTable & " " &
                                         "WHERE " & QuoteColumn(tag) & " IS NOT NULL " &
                                         "GROUP BY " & QuoteColumn(tag) & ") AS t " &
                                         "INNER JOIN " & qTable & " AS v " &
                                         "ON v." & QuoteColumn(tag) & " = t.tag AND v." & QuoteColumn(timestamp) & " = t.ts " &
                                         "order by t.tag;"
                        ' The subquery finds each tag's largest timestamp and the join returns the
                        ' row or rows at that time; when two rows share a tag's latest timestamp,
                        ' both come back and only the first read is kept by the ContainsKey check
                        ' below.
                        Using cmd = New SqlCommand(strSQL_1, conn)
                            ' CommandTimeout is in seconds, so the grouped self-join may run up to
                            ' three minutes instead of the default 30 seconds.
                            cmd.CommandTimeout = 180
                            Using rd As SqlDataReader = cmd.ExecuteReader()
                                ' Same index scheme as ProcessTagUnits: a new tag gets index Count
                                ' and its value is appended at the same position.
                                Dim tagToIndex As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                                Dim valList As New List(Of Object)
                                While rd.Read()
                                    If rd.IsDBNull(0) Then Continue While
                                    Dim tagName As String = Convert.ToString(rd.GetValue(0)).Trim()
                                    If tagName = "" Then Continue While
                                    ' A NULL latest value is stored as Nothing, so the tag still
                                    ' appears, with an empty value.
                                    Dim val As Object = If(rd.IsDBNull(1), Nothing, rd.GetValue(1))
                                    If Not tagToIndex.ContainsKey(tagName) Then
                                        tagToIndex.Add(tagName, tagToIndex.Count)
                                        valList.Add(val)
                                    End If
                                End While
                                If tagToIndex.Count > 0 Then
                                    ReDim tagNames(tagToIndex.Count - 1)
                                    ReDim tagValues(tagToIndex.Count - 1)
                                    For Each kvp As KeyValuePair(Of String, Integer) In tagToIndex
                                        Dim idx As Integer = kvp.Value
                                        tagNames(idx) = kvp.Key
                                        tagValues(idx) = valList(idx)
                                    Next
                                    blnSuccess = True
                                Else
                                    tagNames = Array.Empty(Of String)()
                                    tagValues = Array.Empty(Of Object)()
                                    blnSuccess = False
                                End If
                            End Using
                        End Using
                        ' Leaving here skips the aggregation, so in this mode tagImports keeps
                        ' whatever it held before.
                        Exit Sub
                    End If
                    ' az időszak meghatározása
                    Dim strSQL As String = $"SELECT {QuoteColumn(tag)} AS tag, {QuoteColumn(timestamp)} AS ts, {QuoteColumn(value)} AS val
                      FROM {qTable}
                      WHERE {QuoteColumn(tag)} IS NOT NULL AND {QuoteColumn(timestamp)} >= @from AND {QuoteColumn(timestamp)} < @to
                      ORDER BY {QuoteColumn(tag)}, {QuoteColumn(timestamp)};"
                    ' The bounds go in as parameters, giving a half-open window. Ordering by tag
                    ' then timestamp means the last row read for a tag is its latest one in the
                    ' window, which the LastVal update below relies on.
                    Using cmd = New SqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@from", tsFrom)
                        cmd.Parameters.AddWithValue("@to", tsTo)
                        cmd.CommandTimeout = 180
                        Using rd As SqlDataReader = cmd.ExecuteReader()
                            ' Segédstruktura a tagenként gyűjtött összesítésekhez
                            Dim tagAgg As New Dictionary(Of String, TagAgg)(StringComparer.OrdinalIgnoreCase)
                            While rd.Read()
                                ' Alapvető mezők
                                If rd.IsDBNull(0) OrElse rd.IsDBNull(1) OrElse rd.IsDBNull(2) Then Continue While
                                Dim tagName As String = Convert.ToString(rd.GetValue(0)).Trim()
                                If String.IsNullOrEmpty(tagName) Then Continue While
                                ' Időbélyeg konvertálás
                                Dim ts As DateTime
                                ' A timestamp that cannot be converted skips just that row instead
                                ' of failing the whole import.
                                Try
                                    ts = Convert.ToDateTime(rd.GetValue(1))
                                Catch
                                    Continue While
                                End Try
                                ' Value kiolvasása; numerikussága kezelése
                                Dim vObj As Object = rd.GetValue(2)
                                Dim vNum As Double
                                ' ValueIsDouble is used to tell whether vObj is numeric and to
                                ' yield its number in vNum; only numeric values feed Sum, Min and
                                ' Max.
                                Dim isNum As Boolean = M82_Libra.ValueIsDouble(vObj, vNum)
                                ' Aggregátum bejegyzés kezelése
                                Dim agg As TagAgg = Nothing
                                If Not tagAgg.TryGetValue(tagName, agg) Then
                                    agg = New TagAgg()
                                    agg.TagName = tagName
                                    tagAgg.Add(tagName, agg)
                                End If
                                ' Rekords növelés
                                agg.Count += 1
                                If isNum Then
                                    agg.Sum += vNum
                                    ' HasMin and HasMax mark the first numeric value, so Min and
                                    ' Max never start from their 0.0 defaults: for values 5, 3, 8,
                                    ' Min goes 5 then 3 and Max goes 5 then 8.
                                    If Not agg.HasMin OrElse vNum < agg.Min Then
                                        agg.Min = vNum
                                        agg.HasMin = True
                                    End If
                                    If Not agg.HasMax OrElse vNum > agg.Max Then
                                        agg.Max = vNum
                                        agg.HasMax = True
                                    End If
                                Else
                                    ' Ha akárhány nem numerikus, az "értelmezett" átlag és min/max-ot legegyszerűbb
                                    ' üresen hagyni. Count ettől még növekszik.
                                    agg.NonNumericSeen = True
                                End If
                                ' Az időszak végén utoljára látott
                                agg.LastVal = vObj
                                agg.LastTimestamp = ts
                            End While
                            ' Eredmény feltöltése tagImports-be
                            If tagAgg.Count > 0 Then
                                ' One output row per tag that had at least one accepted row in the
                                ' window.
                                Dim iCount As Integer = tagAgg.Count
                                Dim iCols As Integer = 6
                                ReDim tagImports(iCount - 1, iCols - 1)
                                ReDim tagNames(iCount - 1)
                                Dim idx As Integer = 0
                                For Each kvp As KeyValuePair(Of String, TagAgg) In tagAgg
                                    Dim a = kvp.Value
                                    tagNames(idx) = a.TagName
                                    tagImports(idx, 0) = a.TagName
                                    tagImports(idx, 1) = a.Count.ToString()
                                    ' The average is written only when every value was numeric:
                                    ' values 2, 4 and 9 give Sum 15, Count 3 and '5'. A single
                                    ' text value among them blanks column 2, while Min and Max
                                    ' still reflect the numeric values.
                                    If a.Count > 0 AndAlso Not a.NonNumericSeen Then
                                        Dim avgValue As Double = If(a.Count > 0, (a.Sum / CDbl(a.Count)), 0)
                                        tagImports(idx, 2) = avgValue.ToString(
                                            Globalization.CultureInfo.InvariantCulture)
                                    Else
                                        tagImports(idx, 2) = ""
                                    End If
                                    ' Invariant culture keeps '.' as the decimal separator
                                    ' whatever the machine's culture is.
                                    tagImports(idx, 3) = If(a.HasMin, a.Min.ToString(
                                            Globalization.CultureInfo.InvariantCulture), "")
                                    tagImports(idx, 4) = If(a.HasMax, a.Max.ToString(
                                            Globalization.CultureInfo.InvariantCulture), "")
                                    ' LastVal uses the value's own ToString, so unlike columns 2
                                    ' to 4 it follows the current culture for numbers and dates.
                                    tagImports(idx, 5) = If(a.LastVal IsNot Nothing, a.LastVal.ToString(), "")
                                    idx += 1
                                Next
                                blnSuccess = True
                            Else
                                ' An empty window leaves tagImports as a single row of six Nothing
                                ' entries, not an empty array; tagValues is not touched in this
                                ' branch.
                                ReDim tagImports(0, 5)
                                tagNames = Array.Empty(Of String)()
                                blnSuccess = False
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                Dim details As String = ex.Message
                blnSuccess = False
            End Try
        End Sub
        ''' <summary>
        ''' WIDE adatmodell TE beolvasása:
        ''' - tag: a tag neve
        ''' - timestamp: dátum, csak a napot tekintve
        ''' - tHHmm (pl. t0000..t2359): az adott napi időponthoz tartozó értékek.
        ''' Az adatokból kézi módon kiszámítja az összesítő értékeket.
        ''' </summary>
        ''' <param name="tsFrom">Kezdő időbélyeg (ebben a modulban a year.--01.01 dátum.</param>
        ''' <param name="tsTo">Záró időbélyeg (ebben a modulban a year+1.--01.01 dátum.</param>
        ''' <param name="blnSuccess">Visszaadott érték ByRef változóban: a sikerét adja vissza.</param>
        ''' <param name="blnJustOneTime">Ha csak az utolsó értéket kéri le, akkor True értéket lehet átadni, 
        ''' és a függvény csak utoljára értéket fogja beolvasni, tsFrom és tsTo dátumban nem kér le adatokat.</param>
        Public Sub ProcessValuesWide(tsFrom As DateTime, tsTo As DateTime,
                  ByRef blnSuccess As Boolean, Optional blnJustOneTime As Boolean = False)
            ' Reads a table with one row per tag and day, whose tHHmm columns hold that day's
            ' values at those minutes. The value and unit properties are not used. The tsFrom/tsTo
            ' window and the blnJustOneTime mode mirror ProcessValuesNarrow.
            blnSuccess = False
            If String.IsNullOrWhiteSpace(connectionString) OrElse
                    String.IsNullOrWhiteSpace(table) OrElse
                    String.IsNullOrWhiteSpace(tag) OrElse
                    String.IsNullOrWhiteSpace(timestamp) Then
                Return           ' nincs időoszlop -> nem lehet szűrni, ezért kilépünk
            End If
            Try
                ' The tag column's position within colHeads; only the blnJustOneTime branch uses
                ' it, to read the tag from a v.* row.
                Dim tagPosition As Integer = 0
                Using conn = New SqlConnection(connectionString)
                    conn.Open()
                    Dim qTable As String = QuoteIdentifierSimple(table)
                    ' megjelenítendő oszlopfejlécek kigyűjtése
                    Dim colList As New List(Of String)()
                    ' This header read has no Try of its own, so unlike in ProcessTagUnits a
                    ' failure here ends the whole call with blnSuccess False.
                    Using cmdC = New SqlCommand($"SELECT TOP(1) * FROM {qTable};", conn)
                        Using rd0 = cmdC.ExecuteReader()
                            Dim schema0 As DataTable = rd0.GetSchemaTable()
                            If schema0 IsNot Nothing Then
                                For Each row As DataRow In schema0.Rows
                                    colList.Add(Convert.ToString(row("ColumnName")))
                                Next
                                colHeads = colList.ToArray()
                                ' a tag oszlop helyének lekérdezése
                                Dim col As String = tag
                                ' GetItemPosition receives 0, the tag column name and the header
                                ' list; its result is clamped to at least 0 before use below.
                                tagPosition = M82_Libra.GetItemPosition(0, col, colHeads)
                            End If
                        End Using
                    End Using
                    ' Without headers no time columns can be found, so the call returns with
                    ' blnSuccess still False.
                    If colList.Count = 0 Then Return
                    ' időmezők kigyűjtése (csak "Thhmm" formájúak)
                    Dim timeCols As New List(Of Tuple(Of String, Integer))
                    For Each c In colList
                        If String.IsNullOrWhiteSpace(c) Then Continue For
                        Dim nm As String = c.Trim()
                        ' A time column is a trimmed name of exactly five characters: t or T, then
                        ' four characters that parse as an integer and form a valid hour and
                        ' minute. For 't0930', hh is 9 and mm is 30, giving 570 minutes; 't2460'
                        ' fails the minute check and is ignored.
                        If nm.Length = 5 AndAlso Char.ToLowerInvariant(nm(0)) = "t"c Then
                            Dim rest As String = nm.Substring(1)
                            If TextIsInteger(rest) Then
                                Dim hh As Integer = CInt(rest.Substring(0, 2))
                                Dim mm As Integer = CInt(rest.Substring(2, 2))
                                If hh >= 0 AndAlso hh < 24 AndAlso mm >= 0 AndAlso mm < 60 Then
                                    Dim mins As Integer = hh * 60 + mm
                                    ' The untrimmed name c is kept for quoting, paired with
                                    ' minutes past midnight.
                                    timeCols.Add(Tuple.Create(c, mins))
                                End If
                            End If
                        End If
                    Next
                    If timeCols.Count = 0 Then Return    ' ha egyáltalán nincs időmező oszlop
                    ' Sorting by minutes fixes the time-column order that the backward scan for
                    ' the last value and the ordinal 2 + i mapping both depend on.
                    timeCols.Sort(Function(a, b) a.Item2.CompareTo(b.Item2))
                    If blnJustOneTime Then
                        ' Csak a legutolsó érték konkrét dátum és idő nélkül
                        ' --- oszlopok kiírása
                        Dim selectCols As New List(Of String)
                        selectCols.Add(QuoteColumn(tag))
                        selectCols.Add(QuoteColumn(timestamp))
                        For Each tc In timeCols
                            selectCols.Add(QuoteColumn(tc.Item1))
                        Next
                        ' The latest date per tag is found as in the narrow model, but the join
                        ' returns every column with v.*. That is why the tag is read at
                        ' tagPosition and each time column through GetOrdinal.
                        Dim strSQL As String = "SELECT v.* " &
                                 "FROM (SELECT " & QuoteColumn(tag) & " AS tag, MAX(" & QuoteColumn(timestamp) & ") AS ts " &
                                 "FROM " & qTable & " " &
                                 "WHERE " & QuoteColumn(tag) & " IS NOT NULL " &
                                 "GROUP BY " & QuoteColumn(tag) & ") t " &
                                 "INNER JOIN " & qTable & " v " &
                                 "ON v." & QuoteColumn(tag) & " = t.tag AND v." & QuoteColumn(timestamp) & " = t.ts " &
                                 "order by " & QuoteColumn(tag) & ";"
                        Using cmd = New SqlCommand(strSQL, conn)
                            cmd.CommandTimeout = 180
                            Using rd As SqlDataReader = cmd.ExecuteReader()
                                Dim tagToIndex As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                                Dim valList As New List(Of Object)
                                While rd.Read()
                                    If rd.IsDBNull(0) Then Continue While
                                    ' A negative position falls back to the first column.
                                    tagPosition = Math.Max(tagPosition, 0)
                                    Dim tagName As String = Convert.ToString(rd.GetValue(tagPosition)).Trim()
                                    If tagName = "" Then Continue While
                                    ' utolsó nem üres érték keresése
                                    Dim finalVal As Object = Nothing
                                    ' The scan runs from the latest minute backward, so the first
                                    ' non-NULL cell is the day's last reading: with t0000 = 4,
                                    ' t0015 = 7 and t0030 NULL, finalVal is 7.
                                    For i As Integer = 0 To timeCols.Count - 1
                                        Dim idxCol As Integer = timeCols.Count - 1 - i
                                        Dim colName As String = timeCols(idxCol).Item1
                                        Dim ord As Integer = rd.GetOrdinal(colName)
                                        If Not rd.IsDBNull(ord) Then
                                            finalVal = rd.GetValue(ord)
                                            Exit For
                                        End If
                                    Next
                                    ' A tag whose latest day has no values at all is left out;
                                    ' earlier days are not consulted.
                                    If finalVal Is Nothing Then Continue While
                                    If Not tagToIndex.ContainsKey(tagName) Then
                                        tagToIndex.Add(tagName, tagToIndex.Count)
                                        valList.Add(finalVal)
                                    End If
                                End While
                                If tagToIndex.Count > 0 Then
                                    ReDim tagNames(tagToIndex.Count - 1)
                                    ReDim tagValues(tagToIndex.Count - 1)
                                    For Each kvp As KeyValuePair(Of String, Integer) In tagToIndex
                                        Dim idx As Integer = kvp.Value
                                        tagNames(idx) = kvp.Key
                                        tagValues(idx) = valList(idx)
                                    Next
                                    blnSuccess = True
                                Else
                                    tagNames = Array.Empty(Of String)()
                                    tagValues = Array.Empty(Of Object)()
                                    blnSuccess = False
                                End If
                            End Using
                        End Using
                        ' Returns before the aggregation, so in this mode tagImports keeps its
                        ' previous content.
                        Exit Sub
                    End If
                    ' --- időszak szűrés meghatározása (napra vetítve)
                    Dim d1 As Date = tsFrom.Date
                    Dim d2 As Date = tsTo.Date
                    ' --- oszlopok kiírása
                    Dim selectCols2 As New List(Of String)
                    selectCols2.Add(QuoteColumn(tag))
                    selectCols2.Add(QuoteColumn(timestamp))
                    For Each tc In timeCols
                        selectCols2.Add(QuoteColumn(tc.Item1))
                    Next
                    ' Columns come out as tag, timestamp, then the time columns in sorted order,
                    ' so reader ordinal 2 + i holds timeCols(i). There is no IS NOT NULL filter on
                    ' the tag here; NULL tags are skipped in the loop.
                    Dim sql As String =
                            "SELECT " & String.Join(", ", selectCols2) &
                            " FROM " & qTable &
                            " WHERE " & QuoteColumn(timestamp) & " >= @dfrom AND " & QuoteColumn(timestamp) & " <= @dto" &
                            " ORDER BY " & QuoteColumn(tag) & ", " & QuoteColumn(timestamp) & ";"
                    Using cmd = New SqlCommand(sql, conn)
                        cmd.Parameters.AddWithValue("@dfrom", d1)
                        cmd.Parameters.AddWithValue("@dto", d2)
                        cmd.CommandTimeout = 180
                        Using rd As SqlDataReader = cmd.ExecuteReader()
                            ' tagonként összesítés
                            Dim tagAgg As New Dictionary(Of String, TagAgg)(StringComparer.OrdinalIgnoreCase)
                            While rd.Read()
                                If rd.IsDBNull(0) OrElse rd.IsDBNull(1) Then Continue While
                                Dim tagName As String = Convert.ToString(rd.GetValue(0)).Trim()
                                If String.IsNullOrEmpty(tagName) Then Continue While
                                ' dátum (napra vetítve)
                                Dim rowDate As DateTime
                                Try
                                    ' Only the date part is kept; each cell's time of day comes
                                    ' from its column's minutes.
                                    rowDate = Convert.ToDateTime(rd.GetValue(1)).Date
                                Catch
                                    Continue While
                                End Try
                                ' percenként az értékek
                                For i As Integer = 0 To timeCols.Count - 1
                                    Dim dataOrd As Integer = 2 + i
                                    ' Guards the ordinal mapping if the reader returns fewer
                                    ' columns than were selected.
                                    If rd.FieldCount <= dataOrd Then Exit For
                                    If rd.IsDBNull(dataOrd) Then Continue For
                                    Dim vObj As Object = rd.GetValue(dataOrd)
                                    Dim vNum As Double
                                    Dim isNum As Boolean = M82_Libra.ValueIsDouble(vObj, vNum)
                                    ' tényleges timestamp: dátum + perc
                                    Dim minsTr As Integer = timeCols(i).Item2
                                    ' A cell's timestamp is the row date plus its column's
                                    ' minutes: t0930 on day D becomes D at 09:30.
                                    Dim ts As DateTime = rowDate.AddMinutes(CDbl(minsTr))
                                    ' Időablak szűrés
                                    If ts < tsFrom OrElse ts >= tsTo Then Continue For
                                    ' Tag-aggregátum
                                    Dim agg As TagAgg = Nothing
                                    If Not tagAgg.TryGetValue(tagName, agg) Then
                                        agg = New TagAgg()
                                        agg.TagName = tagName
                                        tagAgg.Add(tagName, agg)
                                    End If
                                    ' Count is per non-NULL cell inside the window, not per row; a
                                    ' day with 96 filled quarter-hour cells adds 96.
                                    agg.Count += 1
                                    If isNum Then
                                        agg.Sum += vNum
                                        If Not agg.HasMin OrElse vNum < agg.Min Then agg.Min = vNum : agg.HasMin = True
                                        If Not agg.HasMax OrElse vNum > agg.Max Then agg.Max = vNum : agg.HasMax = True
                                    Else
                                        agg.NonNumericSeen = True
                                    End If
                                    ' Rows come in timestamp order and cells in ascending minutes,
                                    ' so the >= test takes each newer cell; the MinValue test
                                    ' covers a tag's first cell.
                                    If ts >= agg.LastTimestamp OrElse agg.LastTimestamp = DateTime.MinValue Then
                                        agg.LastTimestamp = ts
                                        agg.LastVal = vObj
                                    End If
                                Next
                            End While
                            ' eredmény feltöltése
                            If tagAgg.Count > 0 Then
                                Dim iCount As Integer = tagAgg.Count
                                Dim iCols As Integer = 6
                                ReDim tagImports(iCount - 1, iCols - 1)
                                ReDim tagNames(iCount - 1)
                                ' tagValues is resized alongside and set to Nothing per tag, so in
                                ' this mode it carries no values.
                                ReDim tagValues(iCount - 1)
                                Dim idx As Integer = 0
                                ' Row order follows the dictionary's enumeration; tagNames(idx)
                                ' always equals tagImports(idx, 0).
                                For Each kvp As KeyValuePair(Of String, TagAgg) In tagAgg
                                    Dim a = kvp.Value
                                    tagNames(idx) = a.TagName
                                    tagValues(idx) = Nothing
                                    tagImports(idx, 0) = a.TagName
                                    tagImports(idx, 1) = a.Count.ToString()
                                    ' Same average rule as the narrow model: blank once any
                                    ' non-numeric cell was counted.
                                    If a.Count > 0 AndAlso Not a.NonNumericSeen Then
                                        Dim avg As Double = If(a.Count > 0, (a.Sum / CDbl(a.Count)), 0)
                                        tagImports(idx, 2) = avg.ToString(Globalization.CultureInfo.InvariantCulture)
                                    Else
                                        tagImports(idx, 2) = ""
                                    End If
                                    tagImports(idx, 3) = If(a.HasMin,
                                                            a.Min.ToString(Globalization.CultureInfo.InvariantCulture),
                                                            "")
                                    tagImports(idx, 4) = If(a.HasMax,
                                                            a.Max.ToString(Globalization.CultureInfo.InvariantCulture),
                                                            "")
                                    ' Az utolsó nem üres érték stringben
                                    tagImports(idx, 5) = If(a.LastVal IsNot Nothing, a.LastVal.ToString(), "")
                                    idx += 1
                                Next
                                blnSuccess = True
                            Else
                                ' No cell in the window gives one row of six Nothing entries and
                                ' an empty tagNames; tagValues keeps its earlier content.
                                ReDim tagImports(0, 5)
                                tagNames = Array.Empty(Of String)()
                                blnSuccess = False
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                Dim details As String = ex.Message
                blnSuccess = False
            End Try
        End Sub

        ' Identifier idézés: [Oszlopnev]
        Private Function QuoteIdentifierSimple(name As String) As String
            If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException(NameOf(name))
            ' Támogatja a "schema.table" alakot is
            Dim parts As String() = name.Split(New Char() {"."c})
            For i As Integer = 0 To parts.Length - 1
                Dim p = parts(i).Trim()
                If p.StartsWith("[") AndAlso p.EndsWith("]") Then
                    parts(i) = p
                Else
                    parts(i) = "[" & p.Replace("]", "]]") & "]"
                End If
            Next
            Return String.Join(".", parts)
        End Function

        ' Oszlopnév idézés: [Oszlopnev], a "]" karakter kettőzésével
        Private Function QuoteColumn(name As String) As String
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' True when Text parses as a 32-bit integer in the current culture; here it only gates the
        ''' four characters after 't', and the hour and minute range check does the rest.
        ''' </summary>
        Public Function TextIsInteger(Text As String) As Boolean
            Dim value As Integer
            Return Integer.TryParse(Text, value)
        End Function

        ''' <summary>
        ''' Running totals for one tag during a window scan: Count of all accepted values, Sum, Min
        ''' and Max over numeric ones only, HasMin and HasMax marking that Min and Max hold a real
        ''' value, NonNumericSeen blanking the average, and LastVal with its LastTimestamp.
        ''' </summary>
        Private Class TagAgg
            Public Property TagName As String
            Public Property Count As Long = 0
            Public Property Sum As Double = 0.0
            Public Property Min As Double = 0.0
            Public Property Max As Double = 0.0
            Public Property HasMin As Boolean = False
            Public Property HasMax As Boolean = False
            Public Property LastVal As Object = Nothing
            ''' <summary>
            ''' DateTime.MinValue means no value recorded yet; the wide model's last-value test
            ''' checks for it.
            ''' </summary>
            Public Property LastTimestamp As DateTime = DateTime.MinValue
            ' Van-e legalább egy nem numerikus érték
            Public Property NonNumericSeen As Boolean = False

            ''' <summary>
            ''' Repeats the property initializers for the counters and flags; Min, Max, LastVal and
            ''' LastTimestamp keep their initializer values.
            ''' </summary>
            Public Sub New()
                Count = 0
                Sum = 0.0
                HasMin = False
                HasMax = False
                NonNumericSeen = False
            End Sub
        End Class

    End Class
End Namespace
