' Reads one worksheet of an .xlsx workbook through the Open XML SDK and turns it into per-tag time
' series, from a narrow layout (time, tag, value per row) or a wide one (time in the first column,
' one column per tag). Both layouts become a flat UzkyZaznam array that feeds whole-sheet
' statistics and is grouped by tag into PametovyIndex, which a process-wide cache keeps per file,
' sheet, layout and column names. The ProcessValues methods try that cache, import on a miss, then
' fill tagNames, tagValues or tagImports. Other paths read headers or tag units, or load rows into
' SQLite for SQL statistics. Results return through ByRef blnSuccess and public arrays, and the
' import methods turn exceptions into False.
Imports System.Data.Common
Imports Microsoft.Data.Sqlite
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports DocumentFormat.OpenXml
Imports Math = System.Math
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace Torlafen.Net
''' <summary>
''' Each call overwrites the public result arrays and PametovyIndex of the instance, so a caller
''' must read tagNames, tagValues, tagImports or tagLastVals before starting the next import on the
''' same object; only PametovyIndexCache is shared between instances.
''' </summary>
Public Class ExcelImporter

    ''' <summary>
    ''' Maps each tag to its records in the order they sit in the flat array the import built, which
    ''' for both layouts follows sheet row order rather than sorted time. After a cache hit this is
    ''' the very dictionary held in PametovyIndexCache, shared with every instance that loaded the
    ''' same key, so it and its arrays must be treated as read-only.
    ''' </summary>
    Public PametovyIndex As Dictionary(Of String, UzkyZaznam())

    Private _excelFile As String
    Private _sheetName As String
    Private _tagCol As String
    Private _timeCol As String
    Private _valCol As String
    Private _unitCol As String
    ''' <summary>
    ''' Part of the cache key; the ProcessValues methods set it before looking in the cache so that
    ''' a narrow and a wide reading of the same sheet never share an entry.
    ''' </summary>
    Private _layout As String = ""

    ''' <summary>
    ''' Lives for the whole process and is shared by all instances; the ConcurrentDictionary lets
    ''' several instances load and store entries at once. Nothing in this class evicts entries
    ''' except RemoveCurrentFromCache, RemoveByPredicate and ClearPametovyIndexCache, so an index
    ''' stays in memory until one of these runs.
    ''' </summary>
    Private Shared ReadOnly PametovyIndexCache As New ConcurrentDictionary(Of String, Dictionary(Of String, UzkyZaznam()))

    Public Property SheetName As String
        Get
            Return _sheetName
        End Get
        Set(value As String)
            _sheetName = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the file does not clear PametovyIndex or the output arrays; the next ProcessValues
    ''' call builds a new cache key from it and either finds a stored index or reads the workbook
    ''' again.
    ''' </summary>
    Public Property ExcelFile As String
        Get
            Return _excelFile
        End Get
        Set(value As String)
            _excelFile = value
        End Set
    End Property

    Public Property TimeColumn As String
        Get
            Return _timeCol
        End Get
        Set(value As String)
            _timeCol = value
        End Set
    End Property

    ''' <summary>
    ''' TagColumn, TimeColumn and ValColumn are matched case-insensitively against header texts of
    ''' row 1 and are also part of the cache key, so changing any of them makes the next
    ''' ProcessValues call miss the cache.
    ''' </summary>
    Public Property TagColumn As String
        Get
            Return _tagCol
        End Get
        Set(value As String)
            _tagCol = value
        End Set
    End Property

    Public Property ValColumn As String
        Get
            Return _valCol
        End Get
        Set(value As String)
            _valCol = value
        End Set
    End Property

    ''' <summary>
    ''' Matched against shared-string header texts by ImportUnits and, together with a list of
    ''' synonyms, by ImportUnitsClassic; it also names the unit column of the SQLite TagUnit table.
    ''' </summary>
    Public Property UnitColumn As String
        Get
            Return _unitCol
        End Get
        Set(value As String)
            _unitCol = value
        End Set
    End Property

    ''' <summary>
    ''' Header texts of row 1, filled by ImportColumns, ImportUnits and ImportUnitsClassic;
    ''' ImportUnitsClassic indexes it by column position, leaving Nothing where a column had no
    ''' header cell.
    ''' </summary>
    Public Property colNames As String()
    Public Property tagNames As String()
    ''' <summary>
    ''' Last value per tag, aligned by position with tagNames; after a cache hit it holds boxed
    ''' Doubles or DBNull.Value from GetTagLastValuesFromIndex, after a fresh import with
    ''' blnJustOneTime it holds the strings of tagLastVals.
    ''' </summary>
    Public Property tagValues As Object()
    Public Property tagUnits As Object()
    ''' <summary>
    ''' One row per tag with ten string columns in this order: name, sample count, average, minimum,
    ''' maximum, last value, time-weighted average, total seconds, largest gap and smallest gap;
    ''' CalculateIntervalStats and RunIntervalStatistics both produce this layout.
    ''' </summary>
    Public Property tagImports As String(,)
    ''' <summary>
    ''' Two columns per tag, name and LastVal text, built by TakeTagLastVals during the in-memory
    ''' imports; the ProcessValues methods copy it into tagNames and tagValues when only the latest
    ''' values are wanted.
    ''' </summary>
    Public Property tagLastVals As String(,)

    ''' <summary>
    ''' One sample of one tag. The statistics code casts every Value that is not DBNull.Value
    ''' straight to Double, so any code that fills this structure must store either a boxed Double
    ''' or DBNull.Value.
    ''' </summary>
    Public Structure UzkyZaznam
        Dim Timestamp As DateTime
        Dim Tag As String
        Dim Value As Object
    End Structure

#Region "One-time import"

    ''' <summary>
    ''' Fills the narrow-layout results in two steps: get PametovyIndex from the cache or from
    ''' ImportValuesNarrow, then either copy last values (blnJustOneTime) or compute statistics for
    ''' each tag over tsFrom..tsTo, both bounds included by ZiskejCasovyRezTagu. blnSuccess is False
    ''' only when the import fails; exceptions from the statistics step are not caught here.
    ''' </summary>
    Public Sub ProcessValuesNarrow(tsFrom As Date, tsTo As Date, ByRef blnSuccess As Boolean,
                            Optional blnJustOneTime As Boolean = False)

        ' Clearing the outputs first means a failed import leaves Nothing in them rather than the
        ' results of an earlier call; tagLastVals and tagUnits are not cleared here.
        colNames = Nothing
        tagNames = Nothing
        tagImports = Nothing
        tagValues = Nothing

        ' Must be set before TryLoadPametovyIndexFromCache, because GetCacheKey includes the
        ' layout.
        _layout = "narrow"
        Dim blnLoadedFromCache As Boolean = TryLoadPametovyIndexFromCache()

        ' !!! Krok 1: načtení a indexace
        If blnLoadedFromCache = False Then
            ' On success this has filled tagLastVals, tagNames, tagValues and PametovyIndex and
            ' has stored a copy of the index in the cache, so the next call with the same file and
            ' settings takes the other branch.
            ImportValuesNarrow(blnSuccess)
            If blnSuccess = False Then Exit Sub
            Dim dtmStart As DateTime = Now

            ' !!! Krok 2: jen jeden nebo statistika za vybrané datum
            If blnJustOneTime = True Then

                ' tagNames and the rows of tagLastVals both come from the same set of distinct
                ' tags, so the loop can walk tagLastVals by the upper bound of tagNames; each
                ' position takes name and value from one tagLastVals row, which keeps the two
                ' arrays paired even if their orders differed.
                Dim u As Integer = tagNames.GetUpperBound(0)
                ReDim tagValues(u)
                For i = 0 To u
                    tagNames(i) = tagLastVals(i, 0)
                    tagValues(i) = tagLastVals(i, 1)
                Next

            Else

                ' Spočítat statistiky k tagNames
                tagImports = CalculateIntervalStats(tagNames, tsFrom, tsTo)

            End If
        Else

            Dim dtmStart As DateTime = Now
            ' !!! Krok 2: jen jeden nebo statistika za vybrané datum
            tagNames = GetTagNamesFromIndex()

            ' Here tagLastVals is not rebuilt; it keeps whatever an earlier import on this
            ' instance left, so last values come from scanning the cached index backwards instead,
            ' and are boxed Doubles rather than strings.
            If blnJustOneTime = True Then
                tagValues = GetTagLastValuesFromIndex(tagNames)

            Else

                ' Spočítat statistiky k tagNames
                tagImports = CalculateIntervalStats(tagNames, tsFrom, tsTo)

            End If

            ' No import ran on this path, so success has to be set here.
            blnSuccess = True

        End If

    End Sub

    ''' <summary>
    ''' Same two-step flow as ProcessValuesNarrow for a sheet whose first column holds the time and
    ''' each further column one tag. ImportValuesWide takes tagNames from the header row and does
    ''' not set tagValues, so the last-value branch builds them from tagLastVals.
    ''' </summary>
    Public Sub ProcessValuesWide(tsFrom As Date, tsTo As Date, ByRef blnSuccess As Boolean,
                            Optional blnJustOneTime As Boolean = False)

        colNames = Nothing
        tagNames = Nothing
        tagImports = Nothing
        tagValues = Nothing

        _layout = "wide"
        Dim blnLoadedFromCache As Boolean = TryLoadPametovyIndexFromCache()

        ' !!! Krok 1: načtení a indexace
        If blnLoadedFromCache = False Then
            ' ImportValuesWide does not set _layout itself, which is why the assignment above
            ' comes first; it sizes tagNames to the number of value columns and fills tagLastVals
            ' and the cached index.
            ImportValuesWide(blnSuccess)
            If blnSuccess = False Then Exit Sub
            Dim dtmStart As DateTime = Now
            ' !!! Krok 2: jen jeden nebo statistika za vybrané datum
            If blnJustOneTime = True Then

                ' tagNames here holds the header names, one slot per value column; the loop
                ' replaces each entry with the name from tagLastVals so every name lines up with
                ' the value taken from the same row.
                Dim u As Integer = tagNames.GetUpperBound(0)
                ReDim tagValues(u)
                For i = 0 To u
                    tagNames(i) = tagLastVals(i, 0)
                    tagValues(i) = tagLastVals(i, 1)
                Next

            Else

                ' Spočítat statistiky k tagNames
                tagImports = CalculateIntervalStats(tagNames, tsFrom, tsTo)

            End If
        Else

            Dim dtmStart As DateTime = Now

            ' !!! Krok 2: jen jeden nebo statistika za vybrané datum
            tagNames = GetTagNamesFromIndex()

            If blnJustOneTime = True Then
                tagValues = GetTagLastValuesFromIndex(tagNames)

            Else

                ' Spočítat statistiky k tagNames
                tagImports = CalculateIntervalStats(tagNames, tsFrom, tsTo)

            End If

            blnSuccess = True

        End If

    End Sub

#End Region

#Region "Columns"
    ''' <summary>
    ''' Reads only the header row. Header cells whose shared-string index resolves go to rawHeaders;
    ''' cells marked as shared strings whose index does not resolve go to rawHeadersCZ as raw text;
    ''' numeric or inline cells go to neither list. colNames takes rawHeadersCZ when it has any
    ''' entry, otherwise rawHeaders, and success requires at least one resolved header.
    ''' </summary>
    Public Sub ImportColumns(ByRef blnSuccess As Boolean)
        blnSuccess = False

        Try
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(_excelFile, False)
                Dim workbookPart As WorkbookPart = document.WorkbookPart
                ' Each early Exit Sub leaves blnSuccess False, as set above, and colNames
                ' unchanged.
                If workbookPart Is Nothing OrElse workbookPart.Workbook Is Nothing Then Exit Sub

                ' The first sheet whose name matches case-insensitively wins; Sheets being Nothing
                ' makes the ?. chain yield Nothing, handled by the next check.
                Dim sheet As Sheet = workbookPart.Workbook.Sheets?.Elements(Of Sheet)().FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                ' The Sheet element only carries a relationship id; GetPartById resolves it to the
                ' part that holds the rows.
                Dim worksheetPart As WorksheetPart = DirectCast(workbookPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If worksheetPart Is Nothing Then Exit Sub

                ' Loaded once per call so that each shared-string cell becomes an array lookup
                ' instead of a walk through the table.
                Dim sharedStrings As String() = NacistSharedStrings(document)
                Dim uzkaTabulka As New List(Of String())

                Dim rawHeaders As New List(Of String)
                Dim rawHeadersCZ As New List(Of String)

                Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)
                    Dim blnIsHeaderProcessed As Boolean = False
                    Dim timeColumnIndex As Integer = -1
                    Dim tagColumnIndex As Integer = -1
                    Dim valueColumnIndex As Integer = -1

                    While reader.Read()
                        ' The streaming reader visits start and end tags; only start tags of rows
                        ' are loaded, and LoadCurrentElement builds just that row in memory, so
                        ' large sheets are not loaded whole.
                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            Dim row As Row = DirectCast(reader.LoadCurrentElement(), Row)

                            ' Hlavička
                            If row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = 1 Then

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)
                                    Dim val As String = Nothing

                                    If cell.CellValue IsNot Nothing Then
                                        Dim raw As String = cell.CellValue.InnerText
                                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                            Dim idx As Integer
                                            ' The range check keeps a corrupt index from throwing:
                                            ' with two shared strings, a raw value of "5" fails
                                            ' the test and is kept as text in rawHeadersCZ.
                                            If Integer.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                                val = sharedStrings(idx)
                                                rawHeaders.Add(val)
                                            Else
                                                val = raw
                                                rawHeadersCZ.Add(raw)
                                            End If
                                        Else
                                            val = raw
                                        End If
                                    End If
                                Next
                                blnIsHeaderProcessed = True

                            End If

                            ' The header row itself reaches the code below with the flag already
                            ' set, so the loop stops right after reading row 1 and never touches
                            ' data rows.
                            If blnIsHeaderProcessed = False Then Continue While

                            ' Jména sloupců převzít dle pořadí z listu
                            If rawHeadersCZ.Count > 0 Then
                                colNames = rawHeadersCZ.ToArray
                            Else
                                colNames = rawHeaders.ToArray
                            End If

                            ' Only resolved shared-string headers count, so a header row of
                            ' numbers, or one where every index failed, reports False.
                            blnSuccess = rawHeaders.Count > 0

                            ' Stačí hlavička
                            Exit While
                        End If
                    End While
                End Using

            End Using

        Catch ex As Exception
            ' The message is captured but not passed on; the caller sees only blnSuccess False and
            ' whatever colNames held before.
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try
    End Sub

#End Region

#Region "Tag Units"

    ''' <summary>
    ''' Builds paired tagNames and tagUnits from the two header columns named by TagColumn and
    ''' UnitColumn. Row 1 supplies the column positions, every later row whose tag and unit cells
    ''' both carry text adds one pair in sheet order, duplicates included, and the outputs are set
    ''' only when at least one pair was found.
    ''' </summary>
    Public Sub ImportUnits(ByRef blnSuccess As Boolean)
        blnSuccess = False

        ' Cleared before the Try so a failure leaves both arrays Nothing rather than the results
        ' of an earlier call.
        tagNames = Nothing
        tagUnits = Nothing

        Try
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(_excelFile, False)
                Dim workbookPart As WorkbookPart = document.WorkbookPart
                If workbookPart Is Nothing OrElse workbookPart.Workbook Is Nothing Then Exit Sub

                Dim sheet As Sheet = workbookPart.Workbook.Sheets?.Elements(Of Sheet)().FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim worksheetPart As WorksheetPart = DirectCast(workbookPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If worksheetPart Is Nothing Then Exit Sub

                Dim sharedStrings As String() = NacistSharedStrings(document)
                Dim uzkaTabulka As New List(Of String())

                Dim rawHeaders As New List(Of String)
                Dim rawHeadersCZ As New List(Of String)
                Dim tags As New List(Of String)
                Dim units As New List(Of String)

                Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)
                    Dim blnIsHeaderProcessed As Boolean = False
                    Dim tagColumnIndex As Integer = -1
                    Dim unitColumnIndex As Integer = -1
                    ' Counts every row element including the header, so when the header is the
                    ' first row the check below skips it: the header gives 1 and is skipped, the
                    ' next row gives 2 and is read.
                    Dim rowsProcessed As Integer = 0

                    While reader.Read()
                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            Dim row As Row = DirectCast(reader.LoadCurrentElement(), Row)
                            rowsProcessed += 1

                            ' Hlavička
                            If row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = 1 Then

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)
                                    Dim val As String = Nothing

                                    If cell.CellValue IsNot Nothing Then
                                        Dim raw As String = cell.CellValue.InnerText
                                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                            Dim idx As Integer
                                            If Integer.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                                val = sharedStrings(idx)
                                                rawHeaders.Add(val)
                                                If String.Equals(val, _tagCol, StringComparison.OrdinalIgnoreCase) Then tagColumnIndex = currentColumnIndex
                                                If String.Equals(val, _unitCol, StringComparison.OrdinalIgnoreCase) Then unitColumnIndex = currentColumnIndex
                                            Else
                                                val = raw
                                                rawHeadersCZ.Add(raw)
                                            End If
                                        Else
                                            val = raw
                                        End If
                                    End If
                                Next
                                blnIsHeaderProcessed = True

                            End If

                            If blnIsHeaderProcessed = False Then Continue While

                            If rowsProcessed < 2 Then Continue While

                            ' Fewer than two resolved shared-string headers cannot hold both a tag
                            ' and a unit column, so the import stops with False.
                            If rawHeaders.Count < 2 Then blnSuccess = False : Exit While

                            ' Jména sloupců převzít dle pořadí z listu
                            colNames = rawHeaders.ToArray

                            ' Inicializovat hodnoty v řádku listu
                            Dim n As Integer = colNames.Count - 1
                            ' Sized by the header count and indexed by column position, so a data
                            ' cell to the right of the last header raises an exception, which the
                            ' Catch turns into False.
                            Dim rowValues(n) As String

                            ' Hodnoty v ostatních buňkách
                            For Each cell As Cell In row.Elements(Of Cell)()
                                Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)

                                If cell.CellValue IsNot Nothing Then
                                    Dim raw As String = cell.CellValue.InnerText
                                    If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                        Dim idx As Integer
                                        If Integer.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                            ' A shared-string index that does not resolve leaves
                                            ' the slot Nothing; Visual Basic compares Nothing
                                            ' equal to "", so such a row is skipped by the test
                                            ' below.
                                            rowValues(currentColumnIndex) = sharedStrings(idx)
                                        End If
                                    Else
                                        rowValues(currentColumnIndex) = raw
                                    End If
                                End If
                            Next

                            ' Načítat jen pokud máme hodnotu v buňce
                            If rowValues(tagColumnIndex) <> "" AndAlso rowValues(unitColumnIndex) <> "" Then
                                ' Units stay as the cell text; nothing is parsed, so symbols such
                                ' as "kg" or "%" are kept as written.
                                tags.Add(rowValues(tagColumnIndex))
                                units.Add(rowValues(unitColumnIndex))
                            End If

                        End If
                    End While
                End Using

                ' An empty result counts as failure and leaves tagNames and tagUnits Nothing.
                blnSuccess = tags.Count > 0

                If blnSuccess Then
                    tagNames = tags.ToArray
                    tagUnits = units.ToArray
                End If

            End Using
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try
    End Sub

#End Region

#Region "Index, GroupBy, Distinct atd."

    ''' <summary>
    ''' Streams the narrow sheet into string triples of time, tag and value, converts them to
    ''' UzkyZaznam records, computes whole-sheet statistics for tagLastVals, builds and caches
    ''' PametovyIndex, and fills tagNames and tagValues from it. Column positions come from matching
    ''' header texts against TimeColumn, TagColumn and ValColumn; a tag or value column that is not
    ''' found leaves that field empty in every record, and a missing time column leaves no usable
    ''' row.
    ''' </summary>
    Public Sub ImportValuesNarrow(ByRef blnSuccess As Boolean)
        ' interní načtení - nepoužívejte přímo, ale jen přes ProcessValuesNarrow
        _layout = "narrow"

        blnSuccess = False

        Dim uzkaTabulka As UzkyZaznam()

        Try
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(_excelFile, isEditable:=False)
                Dim workbookPart As WorkbookPart = document.WorkbookPart
                If workbookPart Is Nothing OrElse workbookPart.Workbook Is Nothing Then Exit Sub

                ' Case-insensitive name match; the first matching sheet is used.
                Dim sheet As Sheet = workbookPart.Workbook.Sheets?.Elements(Of Sheet).FirstOrDefault(
                                                                            Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim worksheetPart As WorksheetPart = DirectCast(workbookPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If worksheetPart Is Nothing Then Exit Sub

                Dim sharedStrings As String() = NacistSharedStrings(document)
                Dim uzkaTabulka_list As New List(Of String())

                Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)
                    Dim blnIsHeaderProcessed As Boolean = False
                    Dim timeColumnIndex As Integer = -1
                    Dim tagColumnIndex As Integer = -1
                    Dim valueColumnIndex As Integer = -1

                    While reader.Read()
                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            Dim row As Row = DirectCast(reader.LoadCurrentElement(), Row)

                            ' Hlavička
                            If row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = 1 Then
                                ' Převzít pozice pracovních sloupců
                                For Each cell As Cell In row.Elements(Of Cell)()
                                    ' The code treats ExcelColumnNumber results as positions that
                                    ' start at 0 for column A, the same scale used for
                                    ' timeColumnIndex and the other indexes.
                                    Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)

                                    ' Najít hodnotu
                                    Dim val As String = Nothing
                                    If cell.CellValue IsNot Nothing Then
                                        Dim raw As String = cell.CellValue.InnerText
                                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                            Dim idx As Integer
                                            If Int32.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                                val = sharedStrings(idx)
                                            Else
                                                val = raw
                                            End If
                                        Else
                                            val = raw
                                        End If
                                    End If

                                    ' Zaručit něco v hlavičce, jinak by to mohl být prázdný string
                                    If String.IsNullOrWhiteSpace(val) Then
                                        ' A blank header still gets a name: a blank cell at
                                        ' position 2 becomes "Column3", so a configured column
                                        ' name of that form can select an untitled column.
                                        val = "Column" & (currentColumnIndex + 1).ToString()
                                    End If

                                    ' If two headers match the same configured name, the later
                                    ' column wins because the loop keeps overwriting the index.
                                    If String.Equals(val, _timeCol, StringComparison.OrdinalIgnoreCase) Then timeColumnIndex = currentColumnIndex
                                    If String.Equals(val, _tagCol, StringComparison.OrdinalIgnoreCase) Then tagColumnIndex = currentColumnIndex
                                    If String.Equals(val, _valCol, StringComparison.OrdinalIgnoreCase) Then valueColumnIndex = currentColumnIndex

                                Next
                                blnIsHeaderProcessed = True
                            Else
                                ' Data rows that precede the header row are ignored.
                                If blnIsHeaderProcessed = False Then Continue While

                                ' Plnit daty do struktur
                                Dim timeVal As String = Nothing
                                Dim tagVal As String = Nothing
                                Dim seriesValue As String = Nothing

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)

                                    ' Hodnoty
                                    Dim val As String = Nothing
                                    If cell.CellValue IsNot Nothing Then
                                        Dim raw As String = cell.CellValue.InnerText
                                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                            Dim idx As Integer
                                            If Int32.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                                val = sharedStrings(idx)
                                            Else
                                                val = raw
                                            End If
                                        Else
                                            val = raw
                                        End If
                                    End If

                                    ' Naplnit data do proměnných
                                    If currentColumnIndex = timeColumnIndex Then timeVal = val
                                    ' A column index still at -1 never equals a cell position, so
                                    ' a missing tag or value column leaves that field Nothing for
                                    ' every row.
                                    If currentColumnIndex = tagColumnIndex Then tagVal = val
                                    If currentColumnIndex = valueColumnIndex Then seriesValue = val

                                Next

                                ' Přeskakovat řádky bez procesního času
                                If String.IsNullOrEmpty(timeVal) Then Continue While

                                ' Buňka má v Excelu čas, ale čte se jako string
                                ' - může být jako datum, nebo jako číslo reprezentující datum (OADate)
                                Dim parsed As Boolean = False
                                ' Excel stores dates as numbers, so numeric text is read first as
                                ' an OLE Automation date, where the whole part counts days and the
                                ' fraction the time of day: a fraction of .5 gives 12:00. Only
                                ' text that is not a number goes through DateTime.TryParse, and a
                                ' number outside the OADate range throws, ending the whole import
                                ' with False.
                                Dim parsedTime As DateTime
                                If Not String.IsNullOrEmpty(timeVal) Then
                                    Dim oad As Double
                                    If Double.TryParse(timeVal, NumberStyles.Any, CultureInfo.InvariantCulture, oad) Then
                                        parsedTime = DateTime.FromOADate(oad)
                                        parsed = True
                                    Else
                                        ' Text dates are parsed with the invariant culture, not
                                        ' the user's locale.
                                        parsed = DateTime.TryParse(timeVal, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedTime)
                                    End If
                                End If

                                ' Rows whose time cannot be parsed are dropped. The interpolations
                                ' turn a missing tag or value into an empty string, so an empty
                                ' tag becomes a real group in the index.
                                If parsed Then uzkaTabulka_list.Add({IsoDateTimeStr(parsedTime), $"{tagVal}", $"{seriesValue}"})

                            End If

                        End If
                    End While
                End Using

                ' No usable row means failure; PametovyIndex keeps its previous contents.
                If uzkaTabulka_list.Count = 0 Then blnSuccess = False : Exit Sub

                ' The string triples are kept until here so the list can grow while streaming; the
                ' final array is sized exactly once the row count is known.
                ReDim uzkaTabulka(uzkaTabulka_list.Count - 1)
                For i = 0 To uzkaTabulka_list.Count - 1
                    Dim row As String() = uzkaTabulka_list(i)

                    Dim uzkyZaznam As New UzkyZaznam() With {
                        .Timestamp = CDate(row(0)),
                        .Tag = row(1),
                        .Value = M82_Libra.ToDoubleSafe(row(2))
                    }

                    uzkaTabulka(i) = uzkyZaznam
                Next

                ' SpoctiKompletniStatistiky cuts the flat array into blocks of this size and
                ' stamps each block with its first record's time, so with 2 it treats records 0
                ' and 1, then 2 and 3, and so on as simultaneous samples for the time-weighted
                ' sums.
                Dim velikostBloku As Integer = 2
                Dim statistiky As Dictionary(Of String, TagStatistika) = SpoctiKompletniStatistiky(velikostBloku, uzkaTabulka)

                ' Naplní tagLastVals()
                tagLastVals = TakeTagLastVals(statistiky)

                ' Naplnit paměťový index
                InicializujPametovyIndex(uzkaTabulka)

                ' Taken from the index rather than from tagLastVals, so on this path tagValues
                ' holds boxed Doubles or DBNull.Value, which the last-value branch of
                ' ProcessValuesNarrow then replaces with tagLastVals text.
                tagNames = GetTagNamesFromIndex()
                tagValues = GetTagLastValuesFromIndex(tagNames)
                blnSuccess = True
            End Using
        Catch ex As Exception
            ' Any exception, such as FromOADate rejecting a number or a failing cast, ends up here
            ' with blnSuccess False.
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Reads a wide sheet in two passes over memory: the streaming reader copies each data row into
    ''' a string buffer with the time in slot 0, then a parallel loop flattens the buffers into one
    ''' UzkyZaznam per row and tag, laid out row by row so every consecutive run of (columnMax - 1)
    ''' records shares a timestamp. That layout is what SpoctiKompletniStatistiky needs for its
    ''' block step; the index and cache are built last.
    ''' </summary>
    Private Sub ImportValuesWide(ByRef blnSuccess As Boolean)
        ' interní načtení - nepoužívejte přímo, ale jen přes ProcessValuesWide

        blnSuccess = False

        Try
            Using sDoc As SpreadsheetDocument = SpreadsheetDocument.Open(_excelFile, isEditable:=False)

                ' Krok 1: Načtení
                Dim wbPart As WorkbookPart = sDoc.WorkbookPart
                If wbPart Is Nothing OrElse wbPart.Workbook Is Nothing Then Exit Sub

                Dim sheet As Sheet = wbPart.Workbook.Sheets?.Cast(Of Sheet)().
                                                    FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim wsPart As WorksheetPart = DirectCast(wbPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If wsPart Is Nothing Then Exit Sub

                Dim sst As String() = NacistSharedStrings(sDoc)

                ' Určení velikosti listu
                ' ... dimension reference "A1:BA20"
                Dim sheetRange As String = ZiskejRozsahListu(wsPart)
                ' The dimension element gives the used range, for example "A1:D20", which splits
                ' into "A1" and "D20". A sheet without a dimension element, or with a single-cell
                ' range such as "A1", leaves no second part, and the resulting exception makes the
                ' import report False.
                Dim arrRange As String() = sheetRange.Split(":"c)

                ' Rozsah řádků a sloupců, pro určení počtu sloupců hodnot
                Dim rowMin As Integer = GetRowNumberFromCellReference(arrRange(0))
                Dim rowMax As Integer = GetRowNumberFromCellReference(arrRange(1))
                ' The width comes from the last column of the range: with "D20" and column A at 0,
                ' D gives 3 and columnMax becomes 4, one time column plus three tag columns.
                Dim columnMax As Integer = ExcelColumnNumber(arrRange(1)) + 1

                ' One name slot per value column, so with columnMax 4 the array holds three names.
                ReDim tagNames(columnMax - 2)

                ' Used only as the initial capacity of radky, so a wrong dimension affects memory
                ' use but not which rows are kept.
                Dim iRowsCount As Integer = rowMax - rowMin
                Dim startTime As DateTime = Now

                Dim radky As New List(Of String())(iRowsCount)

                Dim radekCislo As Integer = 0

                ' Krok 1: Načítat do interní pracovní struktury (pole)
                ' Čas na výstupu je string!
                Using reader As OpenXmlReader = OpenXmlReader.Create(wsPart)

                    ' Pracovní řádek
                    Dim vodniRozsahDat(columnMax - 1) As String

                    While reader.Read()

                        ' Začátek řádku
                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            ' Counts row elements as they stream by; the first row element met is
                            ' taken as the header, whatever its r attribute says.
                            radekCislo += 1

                            ' Each data row needs its own array, because radky stores a reference
                            ' to the buffer; reusing one array would make every stored row show
                            ' the values of the last row read.
                            If radekCislo > 1 Then
                                ' Nový buffer pro každý datový řádek
                                ReDim vodniRozsahDat(columnMax - 1)
                            End If
                        End If

                        ' Buňky řádku
                        If reader.ElementType = GetType(Cell) AndAlso reader.IsStartElement Then
                            ' A1 nebo B9 - vždy plná reference včetně sloupce a řádku
                            Dim r As String = If(reader.Attributes.FirstOrDefault(Function(a) a.LocalName = "r").Value, "")
                            ' The r attribute holds the cell reference and t the cell type, where
                            ' "s" marks a shared-string index. An absent attribute comes back as a
                            ' default attribute whose Value is Nothing, which If turns into "".
                            Dim t As String = If(reader.Attributes.FirstOrDefault(Function(a) a.LocalName = "t").Value, "")

                            ' Cells whose position falls outside 0..columnMax-1 are skipped, so
                            ' data beyond the dimension range is ignored rather than overflowing
                            ' the buffer.
                            Dim col As Integer = ZiskejIndexSloupceZReference(r)

                            If col >= 0 AndAlso col < columnMax Then
                                Dim strValAsText As String = ""
                                ' Only a <v> element that is the cell's first child is read; a
                                ' cell whose first child is something else, such as an inline
                                ' string, yields "".
                                If reader.ReadFirstChild() AndAlso reader.ElementType = GetType(CellValue) Then strValAsText = reader.GetText()

                                ' Nahrazení číselného odkazu na sharedString jeho textem
                                Dim rawText As String = strValAsText
                                If t = "s" AndAlso Not String.IsNullOrEmpty(strValAsText) Then
                                    ' Int32.Parse throws on text that is not an integer and
                                    ' sst(idx) throws on an index past the table, either of which
                                    ' ends the import with False.
                                    Dim idx As Integer = Int32.Parse(strValAsText)
                                    rawText = If(sst(idx), "")
                                End If

                                If radekCislo = 1 Then
                                    ' Řádek hlaviček - naplnit názvy tagů
                                    If col > 0 Then
                                        If col <= tagNames.Length Then
                                            tagNames(col - 1) = rawText
                                            Continue While
                                        End If
                                    End If
                                Else
                                    ' Cells absent from a row leave their slot Nothing, which the
                                    ' flattening step turns into DBNull.Value.
                                    vodniRozsahDat(col) = rawText
                                End If

                            End If
                        End If

                        ' Konec řádku - uložit data
                        If reader.ElementType = GetType(Row) AndAlso reader.IsEndElement Then

                            ' The end tag of the header row is ignored; only data rows are stored.
                            If radekCislo > 1 Then

                                ' Slot 0 holds the raw time text of column A, later replaced by
                                ' its normalized form.
                                Dim t As String = vodniRozsahDat(0)
                                Dim blnSucessParsingDate As Boolean = False
                                Dim dtParsed As DateTime

                                If Not String.IsNullOrEmpty(t) Then
                                    Dim d As Double

                                    ' Open XML vrací čas jako číslo (OADate), případně jako text
                                    If Double.TryParse(t, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
                                        ' Numeric text is an OLE Automation date, whole days plus
                                        ' a fraction of a day; only non-numeric text is tried as a
                                        ' date string.
                                        dtParsed = DateTime.FromOADate(d)
                                        blnSucessParsingDate = True
                                    Else
                                        blnSucessParsingDate = DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed)
                                    End If

                                End If

                                If blnSucessParsingDate Then
                                    ' Writing the time back as invariant "yyyy-MM-dd HH:mm:ss"
                                    ' text gives the flattening step one fixed form to convert;
                                    ' any fraction of a second is dropped here.
                                    vodniRozsahDat(0) = dtParsed.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)

                                    ' Rows with an empty or unparsable time are not stored at all,
                                    ' so they contribute no records and do not shift the slot
                                    ' layout.
                                    radky.Add(vodniRozsahDat)
                                End If

                            End If
                        End If

                    End While

                End Using

                Dim radkuCelkem As Integer = radky.Count
                ' No data rows leaves blnSuccess False and PametovyIndex untouched, though
                ' tagNames already holds the header names.
                If radkuCelkem = 0 Then Exit Sub

                ' Krok 2: Transformace dat do formátu pro paměťový index
                Dim prirustekZaznamu As Integer = radkuCelkem
                ' One slot per data row and tag: 100 stored rows with columnMax 4 give 300
                ' records.
                Dim uzkaTabulka(prirustekZaznamu * (columnMax - 1) - 1) As UzkyZaznam

                Dim totalTagValues As Integer = columnMax - 1

                startTime = Now

                ' Paralelní zpracování řádků
                Parallel.For(0, radky.Count,
                             Sub(i As Integer)

                                 ' Each iteration writes only its own slots, from i *
                                 ' totalTagValues to i * totalTagValues + totalTagValues - 1, and
                                 ' tagNames is only read, so the iterations need no locking.
                                 Dim row As String() = radky(i)
                                 ' CDate reads the "yyyy-MM-dd HH:mm:ss" text written during
                                 ' streaming.
                                 Dim timestamp As DateTime = CDate(row(0))

                                 ' Sloupec 0 obsahuje timestamp, hodnoty začínají sloupcem 1
                                 For j = 1 To columnMax - 1
                                     Dim rawValue As String = row(j)

                                     ' DBNull pro prázdnou nebo nečíselnou buňku
                                     Dim val As Object = DBNull.Value
                                     ' Blank or non-numeric cells such as "n/a" stay DBNull.Value
                                     ' and are skipped by every statistic; the current culture is
                                     ' tried only when the invariant culture rejects the text.
                                     If Not String.IsNullOrWhiteSpace(rawValue) Then
                                         Dim parsed As Double
                                         If Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) OrElse
                                            Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then
                                             val = parsed
                                         End If
                                     End If

                                     Dim uzkyZaznam As New UzkyZaznam() With {
                                         .Timestamp = timestamp,
                                         .Tag = tagNames(j - 1),
                                         .Value = val
                                     }

                                     ' Row-major layout: with three tags, row i = 2 and column j =
                                     ' 1 go to slot 6, so the records of row 2 occupy slots 6, 7
                                     ' and 8.
                                     Dim slot As Integer = i * totalTagValues + (j - 1)
                                     uzkaTabulka(slot) = uzkyZaznam
                                 Next

                             End Sub)

                startTime = Now

                ' Statistiky po blocích záznamů
                Dim velikostBloku As Integer = totalTagValues
                ' The block size equals the number of tags in a row, so each block of
                ' SpoctiKompletniStatistiky is exactly one sheet row with one timestamp.
                Dim statistiky As Dictionary(Of String, TagStatistika) = SpoctiKompletniStatistiky(velikostBloku, uzkaTabulka)

                startTime = Now

                ' Naplní tagLastVals()
                tagLastVals = TakeTagLastVals(statistiky)

                ' Vytvořit index v paměti
                startTime = Now
                ' Also stores a copy of the index in PametovyIndexCache, keyed with the layout set
                ' by ProcessValuesWide.
                InicializujPametovyIndex(uzkaTabulka)

                blnSuccess = True

            End Using
        Catch ex1 As OutOfMemoryException
            ' OutOfMemoryException gets its own clause but the same outcome as any other failure:
            ' blnSuccess False.
            Dim strMessage As String = ex1.Message
            blnSuccess = False
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Copies TagName and LastVal of every statistics entry into a two-column string table in the
    ''' dictionary's enumeration order; LastVal is formatted with the current culture. An empty
    ''' dictionary gives an array with zero rows.
    ''' </summary>
    Public Function TakeTagLastVals(statistiky As Dictionary(Of String, TagStatistika)) As String(,)
        Dim pocetZaznamu As Integer = statistiky.Count
        ' For three tags this declares res(2, 1), three rows by two columns.
        Dim res(pocetZaznamu - 1, 1) As String
        Dim idx As Integer = 0

        For Each kvp As KeyValuePair(Of String, TagStatistika) In statistiky
            Dim d As TagStatistika = kvp.Value

            res(idx, 0) = d.TagName
            res(idx, 1) = d.LastVal.ToString

            idx += 1
        Next

        Return res

    End Function

    ''' <summary>
    ''' Returns one row of ten strings per requested tag, in the order of tagNames, by running
    ''' ZiskejCasovyRezTagu over PametovyIndex for each name; numbers are formatted with the current
    ''' culture. PametovyIndex must already be built or loaded, and a name absent from it yields a
    ''' row holding the name and the defaults of TagStatistika.
    ''' </summary>
    Public Function CalculateIntervalStats(tagNames As String(), tsFrom As Date, tsTo As Date) As String(,)

        Dim pocetPoli As Integer = tagNames.Count

        ' Ten columns, indexes 0 through 9, in the layout described for tagImports.
        Dim ret As String(,) = New String(pocetPoli - 1, 9) {}

        For i As Integer = 0 To pocetPoli - 1

            Dim tagName As String = tagNames(i)
            Dim stat As TagStatistika = ZiskejCasovyRezTagu(tagName, tsFrom, tsTo)

            ret(i, 0) = stat.TagName
            ret(i, 1) = stat.SampleCount.ToString()
            ret(i, 2) = stat.AvgVal.ToString()
            ret(i, 3) = stat.MinVal.ToString()
            ret(i, 4) = stat.MaxVal.ToString()
            ret(i, 5) = stat.LastVal.ToString()
            ret(i, 6) = stat.TimeWeightedAvg.ToString()
            ret(i, 7) = stat.CelkovaDobaVterin.ToString()
            ret(i, 8) = stat.MaxGapSeconds.ToString()
            ret(i, 9) = stat.MinGapSeconds.ToString()

        Next

        Return ret

    End Function

    ''' <summary>
    ''' Same ten-column layout as CalculateIntervalStats but over whole-sheet statistics and with
    ''' the numbers left unformatted, so callers get Doubles and counts rather than text.
    ''' </summary>
    Public Function CalculateWholeStats(statistiky As Dictionary(Of String, TagStatistika)) As Object(,)

        Dim pocetPoli As Integer = statistiky.Count

        Dim ret As Object(,) = New Object(pocetPoli - 1, 9) {}

        Dim i As Integer = 0
        For Each kvp As KeyValuePair(Of String, TagStatistika) In statistiky
            Dim stat As TagStatistika = kvp.Value

            ret(i, 0) = stat.TagName
            ret(i, 1) = stat.SampleCount
            ret(i, 2) = stat.AvgVal
            ret(i, 3) = stat.MinVal
            ret(i, 4) = stat.MaxVal
            ret(i, 5) = stat.LastVal
            ret(i, 6) = stat.TimeWeightedAvg
            ret(i, 7) = stat.CelkovaDobaVterin
            ret(i, 8) = stat.MaxGapSeconds
            ret(i, 9) = stat.MinGapSeconds

            i += 1
        Next

        Return ret

    End Function

    ''' <summary>
    ''' GroupBy keeps tags in the order of their first record and keeps each tag's records in array
    ''' order, so every group is in sheet order; ZiskejCasovyRezTagu measures gaps between
    ''' neighbours in that order. The cache store runs afterwards and its failures are swallowed, so
    ''' a usable PametovyIndex is kept even when caching fails.
    ''' </summary>
    Public Sub InicializujPametovyIndex(uzkaTabulka As UzkyZaznam())
        ' Klíč je Tag, hodnota je pole záznamů daného tagu

        PametovyIndex = uzkaTabulka _
        .GroupBy(Function(z) z.Tag) _
        .ToDictionary(Function(g) g.Key, Function(g) g.ToArray)

        ' Uložit index pro další použití (cache)
        Try
            ' Stores a copy, so later changes to this instance's PametovyIndex do not reach the
            ' cached entry.
            StorePametovyIndexToCache()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Scans one tag's records, keeps those with casOd &lt;= time &lt;= casDo and a numeric value,
    ''' and accumulates count, sum, minimum, maximum and last value. For the time-weighted part each
    ''' kept value is weighted by the seconds until the next kept value, so the last one gets no
    ''' weight. Example: 10 at 0 s, 20 at 60 s and 5 at 180 s give weighted sum 10*60 + 20*120 =
    ''' 3000, total 180 s, largest gap 120, smallest gap 60 and last value 5.
    ''' </summary>
    Public Function ZiskejCasovyRezTagu(tagName As String, casOd As Date, casDo As Date) As TagStatistika
        Dim statistiky As New TagStatistika With {.TagName = tagName}

        ' A tag not in the index returns a statistic carrying only its name.
        If Not PametovyIndex.ContainsKey(tagName) Then Return statistiky

        Dim data As UzkyZaznam() = PametovyIndex(tagName)

        Dim posledniCas As Date? = Nothing
        Dim posledniHodnota As Double

        For i = 0 To data.Length - 1
            Dim z As UzkyZaznam = data(i)

            ' Hlídat meze
            If z.Timestamp < casOd OrElse z.Timestamp > casDo Then Continue For

            If z.Value Is DBNull.Value Then Continue For

            ' Values are boxed Doubles, so DirectCast unboxes them; any other type in Value would
            ' throw here.
            Dim hodnota As Double = DirectCast(z.Value, Double)

            ' Základní sčítací parametry
            With statistiky
                .SampleCount += 1
                .Suma += hodnota
            End With

            ' MinMax hodnoty
            If hodnota > statistiky.MaxVal Then statistiky.MaxVal = hodnota
            If hodnota < statistiky.MinVal Then statistiky.MinVal = hodnota

            ' Poslední hodnota
            statistiky.LastVal = hodnota

            ' Časově vážená statistika - přeskakovat, pokud je čas stejný (dělení nulou)
            If posledniCas.HasValue Then
                ' Measured between neighbouring kept samples in array order, which is sheet order
                ' rather than sorted time.
                Dim rozdilCasuVSekundach As Double = (z.Timestamp - posledniCas.Value).TotalSeconds

                ' A repeated or earlier timestamp gives zero or a negative difference and adds no
                ' weight, yet the sample still becomes the reference for the next gap.
                If rozdilCasuVSekundach > 0 Then
                    ' Předchozí hodnota vážená dobou trvání
                    statistiky.SumaVazenychHodnot += posledniHodnota * rozdilCasuVSekundach

                    ' Celková doba
                    statistiky.CelkovaDobaVterin += rozdilCasuVSekundach

                    ' Maximální rozestup mezi hodnotami
                    If rozdilCasuVSekundach > statistiky.MaxGapSeconds Then statistiky.MaxGapSeconds = rozdilCasuVSekundach

                    ' Minimální rozestup mezi hodnotami
                    If rozdilCasuVSekundach < statistiky.MinGapSeconds OrElse statistiky.MinGapSeconds = Double.MaxValue Then statistiky.MinGapSeconds = rozdilCasuVSekundach

                End If

            End If

            ' Zapamatovat pro další interval
            posledniCas = z.Timestamp
            ' The value is remembered because it is weighted only once the next sample's time is
            ' known.
            posledniHodnota = hodnota

        Next

        ' Korekce pro min-max gap
        If statistiky.MaxGapSeconds = Double.MinValue Then statistiky.MaxGapSeconds = 0
        ' Fewer than two distinct times in the interval leave the gaps unset, and they are
        ' reported as 0. MinVal and MaxVal get no such correction here, unlike in
        ' SpoctiKompletniStatistiky.
        If statistiky.MinGapSeconds = Double.MaxValue Then statistiky.MinGapSeconds = 0

        Return statistiky

    End Function

    ''' <summary>
    ''' Opens its own reader over the worksheet and returns the ref of the first dimension element,
    ''' such as "A1:D20", or "" when there is none. The dimension element comes before the sheet
    ''' data in a worksheet, so the scan normally stops early.
    ''' </summary>
    Public Function ZiskejRozsahListu(worksheetPart As WorksheetPart) As String
        Dim ret As String = ""

        Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)

            While reader.Read()

                If reader.ElementType = GetType(SheetDimension) Then

                    ' Rozměr listu
                    Dim [dim] As SheetDimension = CType(reader.LoadCurrentElement(), SheetDimension)
                    ' A dimension element without a ref attribute makes Reference Nothing and
                    ' throws here; the importing callers catch that and report False.
                    ret = [dim].Reference.Value

                    Exit While
                End If

            End While

        End Using

        Return ret

    End Function

    ''' <summary>
    ''' Two passes over the flat array. Step 1 gives every tag an entry and adds count, sum,
    ''' minimum, maximum and last value over its numeric records. Step 2 cuts the array into blocks
    ''' of velikostBloku records, takes each block's time from its first record, and when time moves
    ''' forward weights every numeric value of the previous block by the elapsed seconds. Example
    ''' with size 2 and tags A, B: rows at 0 s (A=1, B empty), 10 s (A=3, B=4) and 30 s; A gets 1*10
    ''' + 3*20 = 70 over 30 s, B gets 4*20 = 80 over 20 s.
    ''' </summary>
    Public Function SpoctiKompletniStatistiky(velikostBloku As Integer, uzkaTabulka As UzkyZaznam()) As Dictionary(Of String, TagStatistika)
        ' Velikost bloku = počet tagů zaznamenaných ve stejném okamžiku (jeden řádek Wide formátu)
        Dim statistiky As New Dictionary(Of String, TagStatistika)(velikostBloku)

        ' Holds the time of the previous block; Nothing on the first block, which therefore adds
        ' no weight.
        Dim posledniCas As Date? = Nothing

        ' --  krok 1 --
        ' Základní statistiky každého tagu
        For j As Integer = 0 To uzkaTabulka.Length - 1
            Dim x As UzkyZaznam = uzkaTabulka(j)

            Dim stat As TagStatistika = Nothing

            ' Pokud záznam pro tag neexistuje
            If Not statistiky.TryGetValue(x.Tag, stat) Then
                stat = New TagStatistika With {.TagName = x.Tag}
                statistiky.Add(x.Tag, stat)
            End If

            ' Přeskočit prázdné buňky
            If x.Value Is DBNull.Value Then Continue For
            ' Only boxed Doubles reach this cast; DBNull.Value was skipped just above.
            Dim hodnota As Double = DirectCast(x.Value, Double)

            ' Základní sčítací parametry
            With stat
                .SampleCount += 1
                .Suma += hodnota
            End With

            ' MinMax hodnoty
            If hodnota > stat.MaxVal Then stat.MaxVal = hodnota
            If hodnota < stat.MinVal Then stat.MinVal = hodnota

            ' Poslední hodnota
            stat.LastVal = hodnota
        Next

        ' -- krok 2 --
        ' Časově vážené statistiky po blocích
        Dim pocetBloku As Integer = uzkaTabulka.Length \ velikostBloku

        ' Integer division drops a partial block at the end: 7 records with size 2 give 3 blocks,
        ' and record 6 takes part only in step 1.
        For i As Integer = 0 To pocetBloku - 1

            Dim poziceBloku As Integer = i * velikostBloku
            ' The first record stands for the whole block, which is exact for the wide layout
            ' where all records of a row share one time.
            Dim casBloku As DateTime = uzkaTabulka(poziceBloku).Timestamp

            ' Přeskakovat, pokud je čas stejný (dělení nulou)
            If posledniCas.HasValue Then
                ' The last block is never weighted, because weighting only happens when the
                ' following block arrives.
                Dim rozdilCasuVSekundach As Double = (casBloku - posledniCas.Value).TotalSeconds

                If rozdilCasuVSekundach > 0 Then

                    ' Vždy pracuji s předchozím blokem
                    Dim pozicePredchozihoBloku As Integer = (i - 1) * velikostBloku

                    ' Walks the previous block, whose values held from its own time until this
                    ' block's time.
                    For j As Integer = 0 To velikostBloku - 1

                        Dim rawHodnota As UzkyZaznam = uzkaTabulka(pozicePredchozihoBloku + j)

                        If rawHodnota.Value Is DBNull.Value Then Continue For

                        ' Always found, since step 1 added an entry for every tag in the array.
                        Dim stat As TagStatistika = statistiky(rawHodnota.Tag)
                        Dim cteneHodnota As Double = DirectCast(rawHodnota.Value, Double)

                        With stat
                            ' Accumulates value times seconds and the seconds themselves per tag;
                            ' for tag A in the example above the sums end at 70 and 30.
                            .SumaVazenychHodnot += cteneHodnota * rozdilCasuVSekundach
                            .CelkovaDobaVterin += rozdilCasuVSekundach
                        End With

                        ' Maximální rozestup mezi hodnotami
                        If rozdilCasuVSekundach > stat.MaxGapSeconds Then stat.MaxGapSeconds = rozdilCasuVSekundach

                        ' Minimální rozestup mezi hodnotami
                        If rozdilCasuVSekundach < stat.MinGapSeconds OrElse stat.MinGapSeconds = Double.MaxValue Then stat.MinGapSeconds = rozdilCasuVSekundach

                    Next
                End If

            End If

            ' Zapamatovat pro další interval
            posledniCas = casBloku
        Next

        ' Korekce pro min-max
        For Each x As TagStatistika In statistiky.Values
            ' Gaps and extremes still holding Double.MinValue or Double.MaxValue mean no gap or no
            ' numeric sample was seen for that tag; they are reported as 0 instead.
            If x.MaxGapSeconds = Double.MinValue Then x.MaxGapSeconds = 0
            If x.MinGapSeconds = Double.MaxValue Then x.MinGapSeconds = 0

            If x.MaxVal = Double.MinValue Then x.MaxVal = 0
            If x.MinVal = Double.MaxValue Then x.MinVal = 0

        Next

        ' Keys are tag names as they appear in the records, compared case-sensitively by the
        ' default dictionary comparer.
        Return statistiky

    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Returns the strings indexed by shared-string number, or an empty array when the workbook has
    ''' none. The array size is the number of si items in the table, and each si item fills the
    ''' next slot with its text runs joined, phonetic runs left out.
    ''' </summary>
    Public Function NacistSharedStrings(document As SpreadsheetDocument) As String()
        Dim sstPart = document.WorkbookPart.SharedStringTablePart
        If sstPart Is Nothing Then
            Return Array.Empty(Of String)()
        End If

        ' Counting the si items through SharedStringTable loads the table into memory once to size
        ' the array; the streaming pass below then fills it.
        Dim count As Integer = sstPart.SharedStringTable.Elements(Of SharedStringItem)().Count()

        Dim sst(count - 1) As String

        Dim i As Integer = 0
        Dim sb As StringBuilder = Nothing
        Dim blnPhonetic As Boolean = False
        Using textReader As OpenXmlReader = OpenXmlReader.Create(sstPart)
            While textReader.Read()
                If textReader.ElementType = GetType(SharedStringItem) Then
                    If textReader.IsStartElement Then
                        ' A new builder starts at each si start tag and its end tag stores the
                        ' text into the next slot, so slot i matches shared-string index i.
                        sb = New StringBuilder()
                    ElseIf textReader.IsEndElement AndAlso sb IsNot Nothing Then
                        ' The bound check stops a surplus si item from overflowing the array; the
                        ' counter still advances.
                        If i < sst.Length Then sst(i) = sb.ToString()
                        i += 1
                        sb = Nothing
                    End If
                ElseIf textReader.ElementType = GetType(PhoneticRun) Then
                    ' The flag is True between the start and end tags of a phonetic run, so its
                    ' reading text is left out: an si with runs "ab" and "cd" plus a phonetic run
                    ' "x" becomes "abcd".
                    blnPhonetic = textReader.IsStartElement
                ElseIf textReader.ElementType = GetType(DocumentFormat.OpenXml.Spreadsheet.Text) AndAlso textReader.IsStartElement Then
                    ' Text elements outside any si item are ignored because sb is Nothing there.
                    If sb IsNot Nothing AndAlso Not blnPhonetic Then sb.Append(textReader.GetText())
                End If
            End While
        End Using

        Return sst
    End Function

    ''' <summary>
    ''' Turns a configured column name into an SQL identifier for CREATE and INSERT statements. With
    ''' allowDots each dot-separated part is quoted on its own; a part already wrapped in double
    ''' quotes, brackets or backticks keeps that wrapping with its quote character doubled inside,
    ''' and any other part is wrapped in double quotes after doubling inner quotes. Examples: my tag
    ''' becomes "my tag", and Tag.Name becomes "Tag"."Name".
    ''' </summary>
    Private Function QuoteIdentifier(name As String, Optional allowDots As Boolean = True) As String
        If name Is Nothing Then Throw New ArgumentNullException(NameOf(name))
        name = name.Trim()
        If name = "" Then Throw New ArgumentException("Identifier je prázdný.", NameOf(name))

        Dim parts As IEnumerable(Of String)
        ' Callers pass True or the default, so a column name such as Temp.1 becomes "Temp"."1"
        ' rather than one quoted name.
        If allowDots AndAlso name.Contains(".") Then
            parts = name.Split("."c)
        Else
            ' celý název jako jeden segment
            ' pokud allowDots = False, tečka se považuje za součást jména
            parts = {name}
        End If

        Dim quotedParts As New List(Of String)
        For Each p In parts
            p = p.Trim()
            ' Leading, trailing or doubled dots leave an empty part: a..b throws here.
            If p = "" Then Throw New ArgumentException($"Prázdná část identifikátoru v '{name}'.", NameOf(name))

            ' Pokud už je uvozený, zdvojit vnitřní uvozovky a ponechat
            If p.Length >= 2 AndAlso p(0) = """"c AndAlso p(p.Length - 1) = """"c Then
                Dim inner As String = p.Substring(1, p.Length - 2)
                inner = inner.Replace("""", """""")
                quotedParts.Add(""""c & inner & """"c)
            ElseIf p.Length >= 2 AndAlso p(0) = "["c AndAlso p(p.Length - 1) = "]"c Then
                Dim inner As String = p.Substring(1, p.Length - 2)
                inner = inner.Replace("]", "]]")
                quotedParts.Add("["c & inner & "]"c)
            ElseIf p.Length >= 2 AndAlso p(0) = "`"c AndAlso p(p.Length - 1) = "`"c Then
                Dim inner As String = p.Substring(1, p.Length - 2)
                inner = inner.Replace("`", "``")
                quotedParts.Add("`"c & inner & "`"c)
            Else
                ' Není uvozené: zdvojit vnitřní uvozovky a uvozovat dvojitými uvozovkami
                Dim s As String = p.Replace("""", """""")
                ' Řídicí znaky nejsou povoleny
                If s.IndexOfAny(New Char() {ChrW(13), ChrW(10), ChrW(9), ChrW(0)}) >= 0 Then
                    ' Control characters are rejected only for unwrapped parts; parts already
                    ' wrapped pass through without this check.
                    Throw New ArgumentException($"Identifikátor obsahuje nepovolené řídicí znaky: '{name}'", NameOf(name))
                End If
                quotedParts.Add(""""c & s & """"c)
            End If
        Next

        ' Spojení segmentů tečkou
        Return String.Join(".", quotedParts)
    End Function

    ''' <summary>
    ''' Copies the index keys in dictionary enumeration order; both an unset and an empty index give
    ''' an empty array.
    ''' </summary>
    Public Function GetTagNamesFromIndex() As String()
        ' Vrátí pole názvů tagů z PametovyIndex
        If PametovyIndex Is Nothing OrElse PametovyIndex.Count = 0 Then Return Array.Empty(Of String)()

        Dim res(PametovyIndex.Count - 1) As String

        PametovyIndex.Keys.CopyTo(res, 0)

        Return res

    End Function

    ''' <summary>
    ''' For each name, walks that tag's records from the end and returns the first value that is
    ''' neither Nothing nor DBNull.Value, so records 5.0, DBNull, DBNull give 5.0. A missing name or
    ''' a tag with only empty values gives DBNull.Value. PametovyIndex must be set whenever names is
    ''' not empty. Values keep their boxed type, unlike the text in tagLastVals.
    ''' </summary>
    Public Function GetTagLastValuesFromIndex(names As String()) As Object()
        ' Vrátí pole posledních hodnot pro dané názvy tagů (v pořadí odpovídajícím names)
        If names.Length = 0 Then Return Array.Empty(Of Object)()

        Dim vals(names.Length - 1) As Object

        For i = 0 To names.Length - 1
            Dim arr As UzkyZaznam() = Nothing
            If PametovyIndex.TryGetValue(names(i), arr) AndAlso arr IsNot Nothing Then

                If arr.Length = 0 Then
                    vals(i) = DBNull.Value
                Else
                    Dim last As Object = DBNull.Value

                    ' Procházej od konce, najdi poslední dostupnou hodnotu
                    For j As Integer = arr.Length - 1 To 0 Step -1
                        Dim val = arr(j).Value
                        If val IsNot Nothing Then
                            If Not Object.Equals(val, DBNull.Value) Then
                                last = val
                                Exit For
                            End If
                        End If
                    Next

                    vals(i) = last
                End If
            Else
                vals(i) = DBNull.Value
            End If
        Next
        Return vals
    End Function

#End Region

#Region "Units Classic"

    ''' <summary>
    ''' The SQLite database lives in memory only for this call, and closing the connection discards
    ''' the TagUnit table. Results reach callers only through tagNames and tagUnits. A failure
    ''' before or during ImportUnitsClassic leaves blnSuccess False.
    ''' </summary>
    Public Sub ProcessUnitsClassic(ByRef blnSuccess As Boolean)

        ' Krok 1: Vytvořit paměťovou databázi
        Using conn = New SqliteConnection("Data Source=:memory:")
            ' Failures from table creation as well as from the import end with blnSuccess False.
            Try
                ' An in-memory database exists only while this connection is open, so the table
                ' must be created on this same connection before ImportUnitsClassic inserts into
                ' it.
                conn.Open()

                ' Krok 2: Tabulka tagů a přiřazených jednotek
                Using cmd = conn.CreateCommand()
                    Dim qTagCol As String = QuoteIdentifier(_tagCol)
                    Dim qUnitCol As String = QuoteIdentifier(_unitCol)

                    ' Column names come from the configuration and are quoted by QuoteIdentifier;
                    ' the unit column is declared REAL, and under SQLite type affinity text that
                    ' does not look like a number, such as "kg", is still stored as text.
                    cmd.CommandText =
                    $"CREATE TABLE IF NOT EXISTS TagUnit (
                            {qTagCol} TEXT,
                            {qUnitCol} REAL,
                            source TEXT
                        );"
                    cmd.ExecuteNonQuery()

                    ' IF NOT EXISTS makes both statements repeatable on the same connection.
                    cmd.CommandText =
                    $"CREATE INDEX IF NOT EXISTS idx_tag
                        ON TagUnit({qTagCol});"
                    cmd.ExecuteNonQuery()

                End Using

                ' Krok 3: Načíst názvy tagů a jednotky
                tagNames = Nothing
                tagUnits = Nothing
                ' ImportUnitsClassic sets blnSuccess itself and replaces tagNames, tagUnits and
                ' colNames; the two arrays are cleared first so a failure leaves them Nothing.
                Me.ImportUnitsClassic(conn, _excelFile, blnSuccess)

            Catch ex As Exception
                Dim strMessage As String = ex.Message
                blnSuccess = False

            Finally

                If conn IsNot Nothing Then
                    conn.Close()
                    conn.Dispose()
                End If

            End Try
        End Using
    End Sub

#End Region

#Region "Data Classic"

    ''' <summary>
    ''' A narrow import that takes file and sheet as arguments but column names from the instance,
    ''' keeps only rows inside [tsFrom, tsTo) when both bounds are set and ordered, and fills
    ''' PametovyIndex, tagNames and tagValues. It computes no statistics, so tagLastVals is left as
    ''' it was.
    ''' </summary>
    Public Sub ImportValuesNarrowZaloha(filePath As String, sheetName As String, tsFrom As Date, tsTo As Date, ByRef blnSuccess As Boolean)

        blnSuccess = False

        Dim uzkaTabulka As UzkyZaznam()

        Try
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(filePath, isEditable:=False)
                Dim workbookPart As WorkbookPart = document.WorkbookPart
                If workbookPart Is Nothing OrElse workbookPart.Workbook Is Nothing Then Exit Sub

                Dim sheet As Sheet = workbookPart.Workbook.Sheets?.Elements(Of Sheet).FirstOrDefault(
                                                                            Function(s) String.Equals(s.Name?.Value, sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim worksheetPart As WorksheetPart = DirectCast(workbookPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If worksheetPart Is Nothing Then Exit Sub

                Dim sharedStrings As String() = NacistSharedStrings(document)

                ' Filtr intervalu jen pokud jsou obě meze zadané a platné
                Dim blnFilter As Boolean = Not tsFrom.Equals(DateTime.MinValue) AndAlso Not tsTo.Equals(DateTime.MinValue) AndAlso tsFrom < tsTo

                ' Holds string triples until the row count is known, then the final array is sized
                ' exactly.
                Dim uzkaTabulka_list As New List(Of String())

                Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)
                    Dim blnIsHeaderProcessed As Boolean = False
                    Dim timeColumnIndex As Integer = -1
                    Dim tagColumnIndex As Integer = -1
                    Dim valueColumnIndex As Integer = -1

                    While reader.Read()
                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            Dim row As Row = DirectCast(reader.LoadCurrentElement(), Row)

                            ' Hlavička
                            If row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = 1 Then
                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)

                                    Dim val As String = Nothing
                                    If cell.CellValue IsNot Nothing Then
                                        Dim raw As String = cell.CellValue.InnerText
                                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                            Dim idx As Integer
                                            If Int32.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                                val = sharedStrings(idx)
                                            Else
                                                val = raw
                                            End If
                                        Else
                                            val = raw
                                        End If
                                    End If

                                    If String.IsNullOrWhiteSpace(val) Then
                                        ' Blank headers get a positional name, so a blank cell at
                                        ' position 4 becomes "Column5".
                                        val = "Column" & (currentColumnIndex + 1).ToString()
                                    End If

                                    ' Matching uses the instance's TimeColumn, TagColumn and
                                    ' ValColumn, not arguments of this method; the later of two
                                    ' equal headers wins.
                                    If String.Equals(val, _timeCol, StringComparison.OrdinalIgnoreCase) Then timeColumnIndex = currentColumnIndex
                                    If String.Equals(val, _tagCol, StringComparison.OrdinalIgnoreCase) Then tagColumnIndex = currentColumnIndex
                                    If String.Equals(val, _valCol, StringComparison.OrdinalIgnoreCase) Then valueColumnIndex = currentColumnIndex

                                Next
                                blnIsHeaderProcessed = True
                            Else
                                If blnIsHeaderProcessed = False Then Continue While

                                Dim timeVal As String = Nothing
                                Dim tagVal As String = Nothing
                                Dim seriesValue As String = Nothing

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim currentColumnIndex As Integer = ExcelColumnNumber(cell.CellReference)

                                    Dim val As String = Nothing
                                    If cell.CellValue IsNot Nothing Then
                                        Dim raw As String = cell.CellValue.InnerText
                                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                                            Dim idx As Integer
                                            If Int32.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                                                val = sharedStrings(idx)
                                            Else
                                                val = raw
                                            End If
                                        Else
                                            val = raw
                                        End If
                                    End If

                                    ' A column that was not found keeps index -1 and never
                                    ' matches, leaving its field Nothing.
                                    If currentColumnIndex = timeColumnIndex Then timeVal = val
                                    If currentColumnIndex = tagColumnIndex Then tagVal = val
                                    If currentColumnIndex = valueColumnIndex Then seriesValue = val

                                Next

                                ' Přeskakovat řádky bez procesního času
                                If String.IsNullOrEmpty(timeVal) Then Continue While

                                Dim parsed As Boolean = False
                                Dim parsedTime As DateTime
                                If Not String.IsNullOrEmpty(timeVal) Then
                                    Dim oad As Double
                                    ' Numeric text is taken as an OLE Automation date; other text
                                    ' is tried as a date string in the invariant culture.
                                    If Double.TryParse(timeVal, NumberStyles.Any, CultureInfo.InvariantCulture, oad) Then
                                        parsedTime = DateTime.FromOADate(oad)
                                        parsed = True
                                    Else
                                        parsed = DateTime.TryParse(timeVal, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedTime)
                                    End If
                                End If

                                If parsed Then
                                    ' The range is half open: with tsTo at 10:00 a row at exactly
                                    ' 10:00 is dropped, while one at tsFrom is kept.
                                    ' ImportValuesWideZaloha2 and ZiskejCasovyRezTagu include both
                                    ' ends instead.
                                    If blnFilter AndAlso (parsedTime < tsFrom OrElse parsedTime >= tsTo) Then Continue While
                                    ' If turns a missing tag or value into "", so empty cells
                                    ' still yield a record grouped under the empty tag or carrying
                                    ' an empty value text.
                                    uzkaTabulka_list.Add({IsoDateTimeStr(parsedTime), If(tagVal, ""), If(seriesValue, "")})
                                End If

                            End If

                        End If
                    End While
                End Using

                ' No row in range means failure; PametovyIndex keeps its previous contents.
                If uzkaTabulka_list.Count = 0 Then blnSuccess = False : Exit Sub

                ReDim uzkaTabulka(uzkaTabulka_list.Count - 1)
                For i = 0 To uzkaTabulka_list.Count - 1
                    Dim row As String() = uzkaTabulka_list(i)

                    Dim uzkyZaznam As New UzkyZaznam() With {
                        .Timestamp = CDate(row(0)),
                        .Tag = row(1),
                        .Value = M82_Libra.ToDoubleSafe(row(2))
                    }

                    uzkaTabulka(i) = uzkyZaznam
                Next

                ' The index is kept only in this instance and not stored in the shared cache,
                ' because the cache key is built from ExcelFile and SheetName and holds no time range.
                PametovyIndex = uzkaTabulka _
                .GroupBy(Function(z) z.Tag) _
                .ToDictionary(Function(g) g.Key, Function(g) g.ToArray)

                ' Names and last values are taken from the new index, so tagValues holds boxed
                ' values or DBNull.Value.
                tagNames = GetTagNamesFromIndex()
                tagValues = GetTagLastValuesFromIndex(tagNames)
                blnSuccess = True
            End Using
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' A wide import that finds each cell's column by counting cell elements within its row rather
    ''' than reading the r attribute, so a row that omits an empty cell shifts every later value one
    ''' column to the left. Header cells are always read as shared-string indexes, whatever their t
    ''' attribute; data cells keep their raw &lt;v&gt; text, shared-string indexes included.
    ''' </summary>
    Private Sub ImportValuesWideSimple(filePath As String, ByRef blnSuccess As Boolean)

        blnSuccess = False

        Try
            Using sDoc As SpreadsheetDocument = SpreadsheetDocument.Open(_excelFile, isEditable:=False)

                Dim wbPart As WorkbookPart = sDoc.WorkbookPart
                If wbPart Is Nothing OrElse wbPart.Workbook Is Nothing Then Exit Sub

                Dim sheet As Sheet = wbPart.Workbook.Sheets?.Cast(Of Sheet)().
                                                    FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim wsPart As WorksheetPart = DirectCast(wbPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If wsPart Is Nothing Then Exit Sub

                Dim sst As String() = NacistSharedStrings(sDoc)

                Dim sheetRange As String = ZiskejRozsahListu(wsPart)
                Dim arrRange As String() = sheetRange.Split(":"c)

                Dim rowMin As Integer = GetRowNumberFromCellReference(arrRange(0))
                Dim rowMax As Integer = GetRowNumberFromCellReference(arrRange(1))
                Dim columnMax As Integer = ExcelColumnNumber(arrRange(1)) + 1

                ReDim tagNames(columnMax - 2)

                Dim iRowsCount As Integer = rowMax - rowMin
                Dim startTime As DateTime = Now

                Dim radky As New List(Of String())(iRowsCount)

                Dim radekCislo As Integer = 0

                Using reader As OpenXmlReader = OpenXmlReader.Create(wsPart)

                    ' The first buffer serves the header row, which never writes to it; each later
                    ' row gets a fresh array because radky keeps a reference to it.
                    Dim vodniRozsahDat(columnMax - 1) As String
                    ' Pořadí buňky v řádku
                    Dim col As Integer = -1

                    While reader.Read()

                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            radekCislo += 1
                            ' Reset at each row start so the first cell of every row counts as
                            ' position 0.
                            col = -1
                            If radekCislo > 1 Then ReDim vodniRozsahDat(columnMax - 1)
                        End If

                        If reader.ElementType = GetType(Cell) AndAlso reader.IsStartElement Then
                            col += 1

                            Dim strValAsText As String = ""
                            If reader.ReadFirstChild() AndAlso reader.ElementType = GetType(CellValue) Then strValAsText = reader.GetText()

                            If radekCislo = 1 Then
                                ' Hlavička - názvy tagů ze sharedStrings
                                If col > 0 AndAlso col <= tagNames.Length Then
                                    If Not String.IsNullOrEmpty(strValAsText) Then
                                        ' Int32.Parse throws for a header cell whose value is not
                                        ' an integer and sst(idx) throws for an index past the
                                        ' table; either ends the import with False.
                                        Dim idx As Integer = Int32.Parse(strValAsText)
                                        tagNames(col - 1) = If(sst(idx), "")
                                    End If
                                End If
                            Else
                                ' A row with more cell elements than columnMax throws on this
                                ' index, which also ends with False.
                                vodniRozsahDat(col) = strValAsText
                            End If
                        End If

                        If reader.ElementType = GetType(Row) AndAlso reader.IsEndElement Then
                            If radekCislo > 1 Then

                                Dim t As String = vodniRozsahDat(0)
                                Dim blnSucessParsingDate As Boolean = False
                                Dim dtParsed As DateTime

                                If Not String.IsNullOrEmpty(t) Then
                                    Dim d As Double
                                    If Double.TryParse(t, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
                                        dtParsed = DateTime.FromOADate(d)
                                        blnSucessParsingDate = True
                                    Else
                                        blnSucessParsingDate = DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed)
                                    End If
                                End If

                                If blnSucessParsingDate Then
                                    ' Stored as IsoDateTimeStr text and converted back with CDate
                                    ' in the parallel step.
                                    vodniRozsahDat(0) = IsoDateTimeStr(dtParsed)
                                    radky.Add(vodniRozsahDat)
                                End If

                            End If
                        End If

                    End While

                End Using

                Dim radkuCelkem As Integer = radky.Count
                If radkuCelkem = 0 Then Exit Sub

                Dim prirustekZaznamu As Integer = radkuCelkem
                Dim uzkaTabulka(prirustekZaznamu * (columnMax - 1) - 1) As UzkyZaznam

                Dim totalTagValues As Integer = columnMax - 1

                startTime = Now

                Parallel.For(0, radky.Count,
                             Sub(i As Integer)

                                 Dim row As String() = radky(i)
                                 Dim timestamp As DateTime = CDate(row(0))
                                 timestamp = NormalizeTs(timestamp)

                                 For j = 1 To columnMax - 1
                                     Dim rawValue As String = row(j)

                                     Dim val As Object = DBNull.Value
                                     If Not String.IsNullOrWhiteSpace(rawValue) Then
                                         Dim parsed As Double
                                         If Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) OrElse
                                            Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then
                                             val = parsed
                                         End If
                                     End If

                                     Dim uzkyZaznam As New UzkyZaznam() With {
                                         .Timestamp = timestamp,
                                         .Tag = tagNames(j - 1),
                                         .Value = val
                                     }

                                     Dim slot As Integer = i * totalTagValues + (j - 1)
                                     uzkaTabulka(slot) = uzkyZaznam
                                 Next

                             End Sub)

                startTime = Now

                Dim statistiky As Dictionary(Of String, TagStatistika) = SpoctiKompletniStatistiky(totalTagValues, uzkaTabulka)

                startTime = Now

                tagLastVals = TakeTagLastVals(statistiky)

                startTime = Now
                InicializujPametovyIndex(uzkaTabulka)

                blnSuccess = True

            End Using
        Catch ex1 As OutOfMemoryException
            Dim strMessage As String = ex1.Message
            blnSuccess = False
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' A wide import that loads each cell element into memory and reads it with GetCellRawText and
    ''' ExcelColumnNumber, so shared strings are resolved in header and data rows alike and
    ''' positions follow the r attribute. Positions are not range-checked, so a cell beyond the
    ''' dimension range throws and the import reports False.
    ''' </summary>
    Private Sub ImportValuesWideZaloha1(ByRef blnSuccess As Boolean)

        blnSuccess = False

        Try
            Using sDoc As SpreadsheetDocument = SpreadsheetDocument.Open(_excelFile, isEditable:=False)

                Dim wbPart As WorkbookPart = sDoc.WorkbookPart
                If wbPart Is Nothing OrElse wbPart.Workbook Is Nothing Then Exit Sub

                Dim sheet As Sheet = wbPart.Workbook.Sheets?.Cast(Of Sheet)().
                                                    FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim wsPart As WorksheetPart = DirectCast(wbPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If wsPart Is Nothing Then Exit Sub

                Dim sst As String() = NacistSharedStrings(sDoc)

                Dim sheetRange As String = ZiskejRozsahListu(wsPart)
                Dim arrRange As String() = sheetRange.Split(":"c)

                Dim rowMin As Integer = GetRowNumberFromCellReference(arrRange(0))
                Dim rowMax As Integer = GetRowNumberFromCellReference(arrRange(1))
                Dim columnMax As Integer = ExcelColumnNumber(arrRange(1)) + 1

                ReDim tagNames(columnMax - 2)

                Dim iRowsCount As Integer = rowMax - rowMin
                Dim startTime As DateTime = Now

                Dim radky As New List(Of String())(iRowsCount)

                Dim radekCislo As Integer = 0

                Using reader As OpenXmlReader = OpenXmlReader.Create(wsPart)

                    Dim vodniRozsahDat(columnMax - 1) As String

                    While reader.Read()

                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            radekCislo += 1
                            If radekCislo > 1 Then ReDim vodniRozsahDat(columnMax - 1)
                        End If

                        If reader.ElementType = GetType(Cell) AndAlso reader.IsStartElement Then
                            ' LoadCurrentElement reads the whole cell, so its value comes from the
                            ' loaded element rather than by moving the reader.
                            Dim cell As Cell = DirectCast(reader.LoadCurrentElement(), Cell)
                            Dim cellText As String = GetCellRawText(cell, sst)
                            Dim col As Integer = ExcelColumnNumber(cell.CellReference)

                            If radekCislo = 1 Then
                                ' Column A's header is skipped, and Continue While keeps header
                                ' cells out of the data buffer.
                                If col > 0 Then tagNames(col - 1) = cellText
                                Continue While
                            End If

                            vodniRozsahDat(col) = cellText
                        End If

                        If reader.ElementType = GetType(Row) AndAlso reader.IsEndElement Then
                            If radekCislo > 1 Then

                                Dim t As String = vodniRozsahDat(0)
                                Dim blnSucessParsingDate As Boolean = False
                                Dim dtParsed As DateTime

                                If Not String.IsNullOrEmpty(t) Then
                                    Dim d As Double
                                    If Double.TryParse(t, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
                                        dtParsed = DateTime.FromOADate(d)
                                        blnSucessParsingDate = True
                                    Else
                                        blnSucessParsingDate = DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed)
                                    End If
                                End If

                                If blnSucessParsingDate Then
                                    vodniRozsahDat(0) = IsoDateTimeStr(dtParsed)
                                    radky.Add(vodniRozsahDat)
                                End If

                            End If
                        End If

                    End While

                End Using

                ViewElapsedTime("1. KROK ", startTime)

                Dim radkuCelkem As Integer = radky.Count
                If radkuCelkem = 0 Then Exit Sub

                Dim prirustekZaznamu As Integer = radkuCelkem
                Dim uzkaTabulka(prirustekZaznamu * (columnMax - 1) - 1) As UzkyZaznam

                Dim totalTagValues As Integer = columnMax - 1

                startTime = Now

                Parallel.For(0, radky.Count,
                             Sub(i As Integer)

                                 Dim row As String() = radky(i)
                                 Dim timestamp As DateTime = CDate(row(0))
                                 timestamp = NormalizeTs(timestamp)

                                 For j = 1 To columnMax - 1
                                     Dim rawValue As String = row(j)

                                     Dim val As Object = DBNull.Value
                                     If Not String.IsNullOrWhiteSpace(rawValue) Then
                                         Dim parsed As Double
                                         If Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) OrElse
                                            Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then
                                             val = parsed
                                         End If
                                     End If

                                     Dim uzkyZaznam As New UzkyZaznam() With {
                                         .Timestamp = timestamp,
                                         .Tag = tagNames(j - 1),
                                         .Value = val
                                     }

                                     Dim slot As Integer = i * totalTagValues + (j - 1)
                                     uzkaTabulka(slot) = uzkyZaznam
                                 Next

                             End Sub)

                startTime = Now

                Dim statistiky As Dictionary(Of String, TagStatistika) = SpoctiKompletniStatistiky(totalTagValues, uzkaTabulka)

                startTime = Now

                tagLastVals = TakeTagLastVals(statistiky)

                startTime = Now
                InicializujPametovyIndex(uzkaTabulka)

                blnSuccess = True

            End Using
        Catch ex1 As OutOfMemoryException
            Dim strMessage As String = ex1.Message
            blnSuccess = False
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Like ImportValuesWideZaloha1, with the file passed in and an optional time filter that keeps
    ''' rows with tsFrom &lt;= time &lt;= tsTo when both bounds are set and tsFrom is earlier; rows
    ''' outside are dropped before flattening, so they take no slots.
    ''' </summary>
    Private Sub ImportValuesWideZaloha2(filePath As String, tsFrom As Date, tsTo As Date, ByRef blnSuccess As Boolean)

        blnSuccess = False

        Try
            Using sDoc As SpreadsheetDocument = SpreadsheetDocument.Open(filePath, isEditable:=False)

                Dim wbPart As WorkbookPart = sDoc.WorkbookPart
                If wbPart Is Nothing OrElse wbPart.Workbook Is Nothing Then Exit Sub

                Dim sheet As Sheet = wbPart.Workbook.Sheets?.Cast(Of Sheet)().
                                                    FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Exit Sub

                Dim wsPart As WorksheetPart = DirectCast(wbPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If wsPart Is Nothing Then Exit Sub

                ' Filtr intervalu jen pokud jsou obě meze zadané a platné
                Dim blnFilter As Boolean = Not tsFrom.Equals(DateTime.MinValue) AndAlso Not tsTo.Equals(DateTime.MinValue) AndAlso tsFrom < tsTo

                Dim sst As String() = NacistSharedStrings(sDoc)

                Dim sheetRange As String = ZiskejRozsahListu(wsPart)
                Dim arrRange As String() = sheetRange.Split(":"c)

                Dim rowMin As Integer = GetRowNumberFromCellReference(arrRange(0))
                Dim rowMax As Integer = GetRowNumberFromCellReference(arrRange(1))
                Dim columnMax As Integer = ExcelColumnNumber(arrRange(1)) + 1

                ReDim tagNames(columnMax - 2)

                Dim iRowsCount As Integer = rowMax - rowMin
                Dim startTime As DateTime = Now

                Dim radky As New List(Of String())(iRowsCount)

                Dim radekCislo As Integer = 0

                Using reader As OpenXmlReader = OpenXmlReader.Create(wsPart)

                    Dim vodniRozsahDat(columnMax - 1) As String

                    While reader.Read()

                        If reader.ElementType = GetType(Row) AndAlso reader.IsStartElement Then
                            radekCislo += 1
                            If radekCislo > 1 Then ReDim vodniRozsahDat(columnMax - 1)
                        End If

                        If reader.ElementType = GetType(Cell) AndAlso reader.IsStartElement Then
                            Dim cell As Cell = DirectCast(reader.LoadCurrentElement(), Cell)
                            Dim cellText As String = GetCellRawText(cell, sst)
                            Dim col As Integer = ExcelColumnNumber(cell.CellReference)

                            If radekCislo = 1 Then
                                If col > 0 Then tagNames(col - 1) = cellText
                                Continue While
                            End If

                            vodniRozsahDat(col) = cellText
                        End If

                        ' There is no header check here: the header row also reaches this block,
                        ' but its cells go through Continue While and never write to the buffer,
                        ' so slot 0 is Nothing and the row is dropped by the empty-time test.
                        If reader.ElementType = GetType(Row) AndAlso reader.IsEndElement Then

                            Dim t As String = vodniRozsahDat(0)
                            Dim blnSucessParsingDate As Boolean = False
                            Dim dtParsed As DateTime

                            If Not String.IsNullOrEmpty(t) Then
                                Dim d As Double
                                If Double.TryParse(t, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
                                    dtParsed = DateTime.FromOADate(d)
                                    blnSucessParsingDate = True
                                Else
                                    blnSucessParsingDate = DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed)
                                End If
                            End If

                            If blnSucessParsingDate Then
                                If blnFilter Then
                                    ' Both bounds are inclusive, unlike the half-open filter of
                                    ' ImportValuesNarrowZaloha.
                                    If dtParsed >= tsFrom AndAlso dtParsed <= tsTo Then
                                        vodniRozsahDat(0) = IsoDateTimeStr(dtParsed)
                                        radky.Add(vodniRozsahDat)
                                    End If
                                Else
                                    vodniRozsahDat(0) = IsoDateTimeStr(dtParsed)
                                    radky.Add(vodniRozsahDat)
                                End If
                            End If

                        End If

                    End While

                End Using

                Dim radkuCelkem As Integer = radky.Count
                If radkuCelkem = 0 Then Exit Sub

                Dim prirustekZaznamu As Integer = radkuCelkem
                Dim uzkaTabulka(prirustekZaznamu * (columnMax - 1) - 1) As UzkyZaznam

                Dim totalTagValues As Integer = columnMax - 1

                startTime = Now

                Parallel.For(0, radky.Count,
                             Sub(i As Integer)

                                 Dim row As String() = radky(i)
                                 Dim timestamp As DateTime = CDate(row(0))
                                 timestamp = NormalizeTs(timestamp)

                                 For j = 1 To columnMax - 1
                                     Dim rawValue As String = row(j)

                                     Dim val As Object = DBNull.Value
                                     If Not String.IsNullOrWhiteSpace(rawValue) Then
                                         Dim parsed As Double
                                         If Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) OrElse
                                            Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then
                                             val = parsed
                                         End If
                                     End If

                                     Dim uzkyZaznam As New UzkyZaznam() With {
                                         .Timestamp = timestamp,
                                         .Tag = tagNames(j - 1),
                                         .Value = val
                                     }

                                     Dim slot As Integer = i * totalTagValues + (j - 1)
                                     uzkaTabulka(slot) = uzkyZaznam
                                 Next

                             End Sub)

                startTime = Now

                Dim statistiky As Dictionary(Of String, TagStatistika) = SpoctiKompletniStatistiky(totalTagValues, uzkaTabulka)

                startTime = Now

                tagLastVals = TakeTagLastVals(statistiky)

                startTime = Now
                InicializujPametovyIndex(uzkaTabulka)

                blnSuccess = True

            End Using
        Catch ex1 As OutOfMemoryException
            Dim strMessage As String = ex1.Message
            blnSuccess = False
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Streams a wide sheet row by row. Row 1 gives the header positions and the tag names of
    ''' columns from B onward; each later row needs a numeric OADate in column A. With
    ''' blnJustOneTime it only remembers the last non-empty text per column; otherwise it inserts
    ''' one TagValue row per non-empty value cell through a single prepared command in one
    ''' transaction, so conn must already hold the table made by CreateSchema. tagImports is only
    ''' sized here.
    ''' </summary>
    Private Sub ImportValuesWideSlow(conn As SqliteConnection, filePath As String, tsFrom As Date, tsTo As Date, blnJustOneTime As Boolean, ByRef blnSuccess As Boolean)

        blnSuccess = False

        Dim totalRowsInserted As Integer = 0

        Try
            Using sDoc As SpreadsheetDocument = SpreadsheetDocument.Open(filePath, isEditable:=False)
                Dim wbPart As WorkbookPart = sDoc.WorkbookPart
                If wbPart Is Nothing OrElse wbPart.Workbook Is Nothing Then Return

                Dim sheet As Sheet = wbPart.Workbook.Sheets?.Cast(Of Sheet)().FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Return

                Dim wsPart As WorksheetPart = DirectCast(wbPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If wsPart Is Nothing Then Return

                ' Filtr intervalu jen pokud jsou obě meze zadané a platné
                Dim blnFilter As Boolean = Not tsFrom.Equals(DateTime.MinValue) AndAlso Not tsTo.Equals(DateTime.MinValue) AndAlso tsFrom < tsTo

                Dim sharedStrings As String() = NacistSharedStrings(sDoc)
                Dim sstPart As SharedStringTablePart = wbPart.SharedStringTablePart
                ' GetCellText works on the SharedStringTable element, while the header uses the
                ' preloaded string array.
                Dim sst As SharedStringTable = If(sstPart IsNot Nothing, sstPart.SharedStringTable, Nothing)

                Dim headers As New List(Of String)
                Dim maxColumn As Integer = 0
                Dim firstValueColumn As Integer = 1
                Dim valueTags As New List(Of String)
                Dim lastValues As Object() = Nothing
                Dim blnAnyValue As Boolean = False

                Dim cmd As SqliteCommand = Nothing
                Dim pTag As DbParameter = Nothing, pTs As DbParameter = Nothing, pVal As DbParameter = Nothing
                Dim tran As SqliteTransaction = Nothing

                ' Writing is skipped entirely for a last-value snapshot, so no transaction or
                ' command exists in that mode.
                Dim blnWriteToDb As Boolean = Not blnJustOneTime

                Using reader As OpenXmlReader = OpenXmlReader.Create(wsPart)
                    Dim blnIsHeaderProcessed As Boolean = False

                    While reader.Read()
                        If reader.ElementType Is GetType(Row) AndAlso reader.IsStartElement Then
                            Dim row As Row = DirectCast(reader.LoadCurrentElement(), Row)

                            ' Hlavička
                            If row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = 1UI Then

                                ' Nejvyšší index sloupce
                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                    ' The first pass only finds the highest column position so the
                                    ' header list can be sized before it is filled.
                                    maxColumn = Math.Max(maxColumn, col)
                                Next

                                ' One slot per position from column A up to the last header
                                ' column, all starting as "".
                                headers = Enumerable.Repeat(String.Empty, Math.Max(maxColumn + 1, 0)).ToList()

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                    Dim raw As String = cell.CellValue.InnerText
                                    ' Every header cell is read as a shared-string index: a header
                                    ' cell without a value, or with a number that is not a valid
                                    ' index, throws and the import reports False.
                                    Dim headerText As String = sharedStrings(Integer.Parse(raw))
                                    If col >= 0 AndAlso col < headers.Count Then headers(col) = If(headerText, "")
                                Next

                                ' Názvy tagů ze sloupců hodnot
                                Dim lastColumn As Integer = Math.Max(firstValueColumn, headers.Count - 1)
                                ' Tags are taken by position from column B (firstValueColumn 1) to
                                ' the last header column: headers in A to D give three tags from
                                ' B, C and D.
                                valueTags.Clear()
                                For c = firstValueColumn To lastColumn
                                    Dim tag As String = If(headers(c), "")
                                    valueTags.Add(tag)
                                Next

                                If valueTags.Count > 0 Then
                                    ' One slot per value column, matching valueTags by position.
                                    ReDim lastValues(Math.Max(valueTags.Count - 1, 0))
                                Else
                                    ReDim lastValues(0)
                                End If

                                ' Připrav transakci a insert command
                                If blnWriteToDb Then
                                    tran = conn.BeginTransaction()
                                    cmd = conn.CreateCommand()
                                    Dim qTagCol As String = QuoteIdentifier(_tagCol, True)
                                    Dim qTimeCol As String = QuoteIdentifier(_timeCol, True)
                                    Dim qValCol As String = QuoteIdentifier(_valCol, True)

                                    ' The statement is prepared once; each cell only changes the
                                    ' bound values, and binding keeps cell text out of the SQL
                                    ' text.
                                    cmd.CommandText = $"INSERT INTO TagValue({qTagCol},{qTimeCol},{qValCol}, source) VALUES (@tag, @ts, @val, 'Excel');"
                                    pTag = cmd.CreateParameter() : pTag.ParameterName = "@tag" : pTag.DbType = DbType.String
                                    cmd.Parameters.Add(pTag)
                                    pTs = cmd.CreateParameter() : pTs.ParameterName = "@ts" : pTs.DbType = DbType.DateTime
                                    cmd.Parameters.Add(pTs)
                                    pVal = cmd.CreateParameter() : pVal.ParameterName = "@val"
                                    cmd.Parameters.Add(pVal)
                                    ' Microsoft.Data.Sqlite requires a command on a connection
                                    ' with an open transaction to carry that transaction, so it is
                                    ' assigned before Prepare.
                                    cmd.Transaction = tran
                                    cmd.Prepare()
                                End If

                                blnIsHeaderProcessed = True
                            Else
                                If blnIsHeaderProcessed = False Then Continue While

                                ' Čas ze sloupce 0
                                Dim ts As DateTime = DateTime.MinValue
                                Dim blnHasTime As Boolean = False

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    If String.IsNullOrEmpty(cell.CellReference) Then Continue For
                                    Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                    If col = 0 Then
                                        Dim cellText As String = GetCellText(cell, sst)
                                        Dim oad As Double
                                        ' Only a number in column A counts as a time; the
                                        ' invariant culture is tried first, then the current one,
                                        ' and text dates are not accepted.
                                        Dim blnParsed As Boolean = Double.TryParse(cellText, NumberStyles.Float, CultureInfo.InvariantCulture, oad)
                                        If Not blnParsed Then blnParsed = Double.TryParse(cellText, NumberStyles.Float, CultureInfo.CurrentCulture, oad)
                                        If blnParsed Then
                                            ts = NormalizeTs(DateTime.FromOADate(oad))
                                            blnHasTime = True
                                            Exit For
                                        End If
                                        ' A column-A cell that fails to parse leaves the row
                                        ' without a time, and the row is skipped below.
                                        blnHasTime = False
                                    End If
                                Next

                                If Not blnHasTime Then Continue While

                                If blnJustOneTime Then
                                    ' Jen poslední hodnoty
                                    For Each cell As Cell In row.Elements(Of Cell)()
                                        If String.IsNullOrEmpty(cell.CellReference) Then Continue For
                                        Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                        ' Accepts positions 1 to valueTags.Count, so cells right
                                        ' of the last header are ignored.
                                        If col >= firstValueColumn AndAlso col <= firstValueColumn + valueTags.Count - 1 Then
                                            Dim cellText As String = GetCellText(cell, sst)
                                            If Not String.IsNullOrEmpty(cellText) Then
                                                Dim idx As Integer = col - firstValueColumn
                                                ' Later rows overwrite earlier ones, so after the
                                                ' last row each slot holds the latest non-empty text
                                                ' of its column, unparsed.
                                                lastValues(idx) = cellText
                                                blnAnyValue = True
                                            End If
                                        End If
                                    Next
                                Else
                                    If blnFilter Then
                                        ' Half-open filter: a row at exactly tsTo is skipped, one
                                        ' at tsFrom is kept.
                                        If ts < tsFrom Then Continue While
                                        If ts >= tsTo Then Continue While
                                    End If

                                    ' Set once per row and shared by all its value cells.
                                    pTs.Value = ts

                                    For Each cell As Cell In row.Elements(Of Cell)()
                                        If String.IsNullOrEmpty(cell.CellReference) Then Continue For
                                        Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                        If col >= firstValueColumn AndAlso col <= firstValueColumn + valueTags.Count - 1 Then
                                            Dim cellText As String = GetCellText(cell, sst)
                                            ' Empty cells insert nothing, so absent samples are
                                            ' absent rows in TagValue rather than NULL values.
                                            If String.IsNullOrEmpty(cellText) Then Continue For

                                            Dim idx As Integer = col - firstValueColumn
                                            Dim tag As String = If(valueTags(idx), "")
                                            pTag.Value = tag
                                            pVal.Value = M82_Libra.ToDoubleSafe(cellText)
                                            cmd.ExecuteNonQuery()
                                            totalRowsInserted += 1
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End While
                End Using

                ' All inserts become visible only at this commit; an exception before it leaves
                ' them uncommitted.
                If blnWriteToDb AndAlso tran IsNot Nothing Then
                    tran.Commit()
                    Debug.Print(totalRowsInserted.ToString())
                End If

                If blnJustOneTime Then
                    ' A snapshot with no non-empty value at all counts as failure and leaves
                    ' one-slot arrays holding Nothing.
                    If blnAnyValue Then
                        Dim cnt As Integer = valueTags.Count
                        ReDim tagNames(Math.Max(cnt - 1, 0))
                        ReDim tagValues(Math.Max(cnt - 1, 0))
                        For i = 0 To cnt - 1
                            tagNames(i) = valueTags(i)
                            ' Each value is the cell text, not a number; a column that never had
                            ' text gives Nothing.
                            tagValues(i) = lastValues(i)
                        Next
                        blnSuccess = True
                    Else
                        ReDim tagNames(0)
                        ReDim tagValues(0)
                        blnSuccess = False
                    End If
                    Return
                End If

                If valueTags.Count > 0 Then
                    ' Sized with two columns and left empty; RunIntervalStatistics replaces it
                    ' with the ten-column statistics read from the table.
                    ReDim tagImports(Math.Max(valueTags.Count - 1, 0), 1)
                    ReDim tagNames(valueTags.Count - 1)
                    ReDim tagValues(valueTags.Count - 1)
                    For i = 0 To valueTags.Count - 1
                        tagNames(i) = valueTags(i)
                        tagValues(i) = Nothing
                    Next
                Else
                    ReDim tagImports(0, 1)
                    tagNames = Array.Empty(Of String)()
                    tagValues = Array.Empty(Of Object)()
                End If

                blnSuccess = True

            End Using
        Catch ex As OutOfMemoryException
            Dim strMessage As String = ex.Message
            blnSuccess = False
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub

    ''' <summary>
    ''' Reads tag and unit pairs into the TagUnit table of conn and into the instance's tagNames and
    ''' tagUnits. Row 1 locates the two columns by the configured names or common synonyms; each
    ''' later row with text in both cells is inserted, while the arrays keep each tag once, by first
    ''' appearance, compared case-insensitively. The TagUnit table must exist on conn, as
    ''' ProcessUnitsClassic ensures.
    ''' </summary>
    Private Sub ImportUnitsClassic(conn As SqliteConnection, filePath As String, ByRef blnSuccess As Boolean)
        blnSuccess = False

        Try
            Using sDoc As SpreadsheetDocument = SpreadsheetDocument.Open(filePath, isEditable:=False)
                Dim wbPart As WorkbookPart = sDoc.WorkbookPart
                If wbPart Is Nothing OrElse wbPart.Workbook Is Nothing Then Return

                ' Najdi list
                Dim sheet As Sheet = wbPart.Workbook.Sheets?.Cast(Of Sheet)().FirstOrDefault(Function(s) String.Equals(s.Name?.Value, _sheetName, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Return

                ' Worksheet part
                Dim wsPart As WorksheetPart = DirectCast(wbPart.GetPartById(sheet.Id.Value), WorksheetPart)
                If wsPart Is Nothing Then Return

                ' Shared strings
                Dim sstPart As SharedStringTablePart = wbPart.SharedStringTablePart
                ' GetCellText walks this table element for each shared-string cell.
                Dim sst As SharedStringTable = If(sstPart IsNot Nothing, sstPart.SharedStringTable, Nothing)

                ' Stays False until a header row has been accepted, so data rows before it, or all
                ' rows when no header was accepted, are skipped.
                Dim definovaneSloupceNalezeny As Boolean = False
                ' 0 doubles as the not-found value, so while a position is 0 a later matching
                ' header can still take it.
                Dim indexCol_Tag As Integer
                Dim indexCol_Unit As Integer

                ' These locals hide the properties of the same names; the code below reaches the
                ' properties through Me. Keys compare case-insensitively, so "Pump1" and "PUMP1"
                ' count as one tag and the first spelling is kept; each value is the tag's
                ' position in order of first appearance.
                Dim tagNames As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                Dim tagUnits As New List(Of Object)

                ' Připrav INSERT příkaz
                Dim cmd As SqliteCommand = Nothing, tran As SqliteTransaction = Nothing
                Dim pTagC As DbParameter = Nothing, pUnitC As DbParameter = Nothing

                Using reader As OpenXmlReader = OpenXmlReader.Create(wsPart)

                    While reader.Read()
                        If reader.ElementType Is GetType(Row) AndAlso reader.IsStartElement Then
                            Dim row As Row = DirectCast(reader.LoadCurrentElement(), Row)

                            ' A) Jen první řádek (očekávaná hlavička)
                            If row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = 1UI Then

                                Dim dctHeaders As New Dictionary(Of Integer, String)

                                ' 1. Projdi buňky hlavičky a urči pozice sloupců (tolerance k prohození sloupců)
                                For Each cell In row.Elements(Of Cell)()
                                    ' Cells without a reference are skipped because their position
                                    ' cannot be known.
                                    If String.IsNullOrEmpty(cell.CellReference) Then Continue For
                                    Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                    Dim val As String = GetCellText(cell, sst)
                                    dctHeaders(col) = If(val, "").Trim()
                                    ' Upper-cased for the synonym tests; the configured name is
                                    ' compared case-insensitively anyway.
                                    Dim sVal As String = dctHeaders(col).ToUpperInvariant()

                                    If indexCol_Tag = 0 Then
                                        If String.Equals(sVal, _tagCol.ToUpperInvariant(), StringComparison.OrdinalIgnoreCase) OrElse sVal = "TAG" OrElse sVal = "TAGNAME" Then
                                            indexCol_Tag = col
                                        End If
                                    End If

                                    If indexCol_Unit = 0 Then
                                        If String.Equals(sVal, _unitCol.ToUpperInvariant(), StringComparison.OrdinalIgnoreCase) OrElse sVal = "UNIT" OrElse sVal = "JEDNOTKA" OrElse sVal = "M.U." OrElse sVal = "M.J." Then
                                            indexCol_Unit = col
                                        End If
                                    End If

                                Next

                                ' 2. Jinak hledat podle uložených názvů sloupců
                                If indexCol_Tag = 0 Then
                                    ' A second chance by exact configured name, without synonyms;
                                    ' when several headers match, the last one wins.
                                    For Each kvp As KeyValuePair(Of Integer, String) In dctHeaders
                                        If String.Equals(kvp.Value, _tagCol, StringComparison.OrdinalIgnoreCase) Then
                                            indexCol_Tag = kvp.Key
                                        End If
                                    Next
                                End If

                                If indexCol_Unit = 0 Then
                                    For Each kvp As KeyValuePair(Of Integer, String) In dctHeaders
                                        ' For the unit column this fallback compares with
                                        ' ValColumn.
                                        If String.Equals(kvp.Value, _valCol, StringComparison.OrdinalIgnoreCase) Then
                                            indexCol_Unit = kvp.Key
                                        End If
                                    Next
                                End If

                                ' Only when both columns are still unfound does the import stop,
                                ' returning blnSuccess False with no transaction opened.
                                If indexCol_Tag = 0 AndAlso indexCol_Unit = 0 Then Exit Sub

                                ' Inicializace názvů sloupců
                                ReDim colNames(If(dctHeaders.Count > 0, Math.Max(dctHeaders.Keys.Max(), 0), 0))
                                For Each kvp As KeyValuePair(Of Integer, String) In dctHeaders
                                    colNames(kvp.Key) = kvp.Value
                                Next

                                definovaneSloupceNalezeny = True

                                ' Připrav transakci a insert command
                                tran = conn.BeginTransaction()
                                cmd = conn.CreateCommand()
                                Dim qTagCol As String = QuoteIdentifier(_tagCol, True)
                                Dim qUnitCol As String = QuoteIdentifier(_unitCol, True)

                                ' Every qualifying row is inserted, repeated tags included, with
                                ' 'Excel' as source; the values are bound, not spliced into the
                                ' SQL.
                                cmd.CommandText = $"INSERT INTO TagUnit({qTagCol},{qUnitCol}, source) VALUES (@tag, @unit, 'Excel');"
                                pTagC = cmd.CreateParameter() : pTagC.ParameterName = "@tag" : pTagC.DbType = DbType.String
                                cmd.Parameters.Add(pTagC)
                                pUnitC = cmd.CreateParameter() : pUnitC.ParameterName = "@unit"
                                cmd.Parameters.Add(pUnitC)
                                cmd.Transaction = tran
                                cmd.Prepare()

                            Else
                                If definovaneSloupceNalezeny = False Then Continue While

                                ' Datový řádek: sestav hodnoty tagu a jednotky
                                Dim touchedTag As Boolean = False
                                Dim touchedUnit As Boolean = False

                                Dim strTag As String = Nothing
                                Dim strUnit As String = Nothing

                                For Each cell As Cell In row.Elements(Of Cell)()
                                    If String.IsNullOrEmpty(cell.CellReference) Then Continue For
                                    Dim col As Integer = ExcelColumnNumber(cell.CellReference)
                                    If col = indexCol_Tag Then
                                        strTag = GetCellText(cell, sst)
                                        touchedTag = Not String.IsNullOrEmpty(strTag)

                                    ElseIf col = indexCol_Unit Then
                                        strUnit = GetCellText(cell, sst)
                                        touchedUnit = Not String.IsNullOrEmpty(strUnit)

                                    End If

                                Next

                                ' Both cells must hold text; rows missing either are skipped for
                                ' the table and the arrays alike.
                                If touchedTag = False OrElse touchedUnit = False Then Continue While

                                Dim nrmTag As String = strTag.Trim()
                                If String.IsNullOrEmpty(nrmTag) Then Continue While

                                ' Každý tag jen jednou, s pořadovým číslem
                                If Not tagNames.ContainsKey(nrmTag) Then
                                    ' The dictionary value records order of first appearance, and
                                    ' adding the unit at the same moment keeps it at the same
                                    ' position; later rows with the same tag keep the first unit.
                                    tagNames.Add(nrmTag, tagNames.Count)
                                    tagUnits.Add(If(strUnit, Nothing))
                                End If

                                If cmd IsNot Nothing Then
                                    pTagC.Value = nrmTag
                                    ' The raw unit text is bound; the column's REAL affinity keeps
                                    ' non-numeric text as text.
                                    pUnitC.Value = strUnit
                                    cmd.ExecuteNonQuery()

                                End If

                            End If
                        End If
                    End While
                End Using

                ' When no header was accepted there is no transaction and nothing is committed;
                ' the call then still reports True with empty arrays.
                If tran IsNot Nothing Then tran.Commit()

                Dim n1 As Integer = Math.Max(tagNames.Count, 0)

                If n1 > 0 Then

                    ReDim Me.tagNames(n1 - 1)
                    ReDim Me.tagUnits(n1 - 1)

                    ' Each entry goes to its first-appearance position, so the result does not
                    ' depend on the dictionary's enumeration order.
                    For Each kvp As KeyValuePair(Of String, Integer) In tagNames
                        Dim iIdx As Integer = kvp.Value

                        Me.tagNames(iIdx) = kvp.Key
                        Me.tagUnits(iIdx) = tagUnits(iIdx)
                    Next

                Else
                    ' Prázdný vstupní soubor, prázdná pole
                    Me.tagNames = Array.Empty(Of String)()
                    ' No qualifying rows still count as success, with empty arrays rather than
                    ' Nothing.
                    Me.tagUnits = Array.Empty(Of Object)()

                End If

                blnSuccess = True

            End Using
        Catch ex As OutOfMemoryException
            Dim strMessage As String = ex.Message
            blnSuccess = False
        Catch ex As Exception
            Dim strMessage As String = ex.Message
            blnSuccess = False
        End Try

    End Sub
#End Region

#Region "Import Classic Data"

    ''' <summary>
    ''' Creates TagValue on conn with the tag, time and value columns named by the configuration,
    ''' plus an index on tag and time that matches the PARTITION BY and ORDER BY of StatisticsSQL.
    ''' The time column is TEXT, so ordering and strftime work on the stored text. IF NOT EXISTS
    ''' lets it run more than once per connection.
    ''' </summary>
    Private Sub CreateSchema(conn As SqliteConnection)

        Using cmd = conn.CreateCommand()
            Dim qTagCol As String = QuoteIdentifier(_tagCol)
            Dim qTimeCol As String = QuoteIdentifier(_timeCol)
            Dim qValCol As String = QuoteIdentifier(_valCol)

            cmd.CommandText =
            $"CREATE TABLE IF NOT EXISTS TagValue (
                    {qTagCol} TEXT,
                    {qTimeCol} TEXT,
                    {qValCol} REAL,
                    source TEXT
                );"
            cmd.ExecuteNonQuery()

            cmd.CommandText =
            $"CREATE INDEX IF NOT EXISTS idx_tag_time
                ON TagValue({qTagCol}, {qTimeCol});"
            cmd.ExecuteNonQuery()

        End Using

    End Sub

#End Region

#Region "Statistics Classic" ' Statistiky v databázi

    ''' <summary>
    ''' Runs StatisticsSQL against TagValue and copies each tag with at least one sample into
    ''' tagImports, ten string columns in the fixed order of colNames, and the tag names into
    ''' tagNames. Columns are located by name, so the query may order its columns differently; a
    ''' name for which GetOrdinal throws IndexOutOfRangeException is recorded as -1 and yields "".
    ''' </summary>
    Private Sub RunIntervalStatistics(conn As SqliteConnection)

        Using cmd = conn.CreateCommand()
            cmd.CommandText = Me.StatisticsSQL()

            Using reader As SqliteDataReader = cmd.ExecuteReader()
                ' A local that hides the colNames property; it fixes the column order of
                ' tagImports.
                Dim colNames As String() = {
                    "TagName", "SampleCount", "AvgVal", "MinVal", "MaxVal", "LastVal", "TimeWeightedAvg",
                    "TotalDurationSeconds", "MaxGapSeconds", "MinGapSeconds"
                }

                ' Názvy sloupců -> ordinal (nebo -1, pokud sloupec chybí)
                Dim ordinals As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                For Each nm In colNames
                    Try
                        ' Column lookup happens once before reading rows, so each row needs only
                        ' ordinal access.
                        ordinals(nm) = reader.GetOrdinal(nm)
                    Catch ex As IndexOutOfRangeException
                        ordinals(nm) = -1
                    End Try
                Next

                ' Nejdřív načteme všechny záznamy tagů
                Dim rows As New List(Of String())

                While reader.Read()
                    ' Je sample count > 0 ?
                    Dim sc As Long = 0
                    Dim idxSample = ordinals("SampleCount")
                    If idxSample >= 0 AndAlso Not reader.IsDBNull(idxSample) Then
                        Try
                            ' Convert handles numeric types; if that throws, Val reads the leading
                            ' number of the text, so "12abc" counts as 12.
                            sc = Convert.ToInt64(reader.GetValue(idxSample))
                        Catch
                            sc = CLng(Val(Convert.ToString(reader.GetValue(idxSample))))
                        End Try
                    End If

                    ' Tags without samples, or whose count cannot be read, are left out of both
                    ' arrays.
                    If sc <= 0 Then Continue While

                    ' Záznam jako pole stringů
                    Dim record(colNames.Length - 1) As String
                    For j = 0 To colNames.Length - 1
                        Dim colIdx As Integer = ordinals(colNames(j))
                        If colIdx >= 0 AndAlso Not reader.IsDBNull(colIdx) Then
                            ' Values are stored as text with Convert.ToString; NULL columns, such
                            ' as the time-weighted average of a single-sample tag, become "".
                            record(j) = Convert.ToString(reader.GetValue(colIdx))
                        Else
                            record(j) = ""
                        End If
                    Next

                    rows.Add(record)
                End While

                Dim pocetTagU As Integer = rows.Count
                Dim pocetNazvuSloupcuCastecne As Integer = colNames.Length - 1

                If pocetTagU > 0 Then
                    ' Rows follow the query's ORDER BY on the tag column.
                    ReDim tagImports(pocetTagU - 1, pocetNazvuSloupcuCastecne)
                    ReDim Me.tagNames(pocetTagU - 1)

                    For i = 0 To pocetTagU - 1
                        For j = 0 To pocetNazvuSloupcuCastecne
                            tagImports(i, j) = rows(i)(j)
                        Next
                        Me.tagNames(i) = rows(i)(0)
                    Next
                Else
                    ' Prázdný import
                    ReDim tagImports(0, pocetNazvuSloupcuCastecne)
                    ' An empty import leaves a one-row tagImports of Nothing entries and no names.
                    Me.tagNames = {}
                End If

            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Builds one SQL statement returning one statistics row per tag. The CTE turns each row's time
    ''' into epoch seconds with strftime('%s'), takes the next sample time of the same tag with LEAD
    ''' and the value of the tag's latest row with LAST_VALUE over the whole partition. The outer
    ''' query aggregates per tag; the time-weighted average is the sum of value times seconds to the
    ''' next sample over the sum of those seconds, so 10 at 0 s, 20 at 60 s and 5 at 180 s give 3000
    ''' / 180 ≈ 16.67, the same weighting as ZiskejCasovyRezTagu.
    ''' </summary>
    Private Function StatisticsSQL() As String
        ' Vrátí jeden řádek statistiky pro každý tag
        Dim qTagCol As String = QuoteIdentifier(_tagCol)
        Dim qValCol As String = QuoteIdentifier(_valCol)
        Dim qTimeCol As String = QuoteIdentifier(_timeCol)

        ' Sixteen placeholders, {0} to {15}, are filled in order by the quoted names below. NULLIF
        ' turns a zero total into NULL, which makes the average NULL for a tag with one sample;
        ' SUM, MAX and MIN skip the NULL difference of each tag's last row, and LastValue is the
        ' same for every row of a tag, so MAX(LastValue) just returns it.
        Dim zpetnaStatistika As String = String.Format(
        "WITH intervals AS (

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

            SUM(
                CASE
                    WHEN t_next IS NOT NULL
                    THEN {13} * (t_next - t)
                    ELSE 0
                END
            )
            /
            NULLIF(
                SUM(
                    CASE
                        WHEN t_next IS NOT NULL
                        THEN (t_next - t)
                        ELSE 0
                    END
                ),
                0
            )
            AS TimeWeightedAvg,
            
            SUM(t_next - t) AS TotalDurationSeconds, 
            
            MAX(t_next - t) AS MaxGapSeconds,

            MIN(t_next - t) AS MinGapSeconds

        FROM intervals

        GROUP BY {14}

        ORDER BY {15}; ", qTagCol, qValCol, qTimeCol, qTimeCol, qTagCol, qTimeCol, qValCol, qTagCol,
    qTimeCol, qTagCol, qValCol, qValCol, qValCol, qValCol, qTagCol, qTagCol)

        Return zpetnaStatistika

    End Function

#End Region

#Region "Metody pro čtení z Open XML "

    ''' <summary>
    ''' Returns the cell's text with shared strings resolved through the preloaded array; a missing
    ''' cell or value gives "", and an index that does not resolve returns the raw index text.
    ''' </summary>
    Private Function GetCellRawText(cell As Cell, sharedStrings As String()) As String

        If cell Is Nothing Then Return ""

        If cell.CellValue Is Nothing Then Return ""

        Dim raw As String = cell.CellValue.InnerText

        ' Pokud je buňka sharedString, přelož odkaz na text
        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
            Dim idx As Integer
            If Int32.TryParse(raw, idx) AndAlso idx >= 0 AndAlso idx < sharedStrings.Length Then
                Return If(sharedStrings(idx), "")
            End If
        End If

        Return raw

    End Function

    ''' <summary>
    ''' Returns a cell's display text using the SharedStringTable element: shared-string cells are
    ''' looked up by walking the table from the start, booleans become TRUE or FALSE, and other
    ''' types return the stored text. A missing cell gives Nothing but a missing value gives "".
    ''' Each lookup costs time in proportion to the index, which adds up when many cells refer to
    ''' late entries.
    ''' </summary>
    Private Function GetCellText(cell As Cell, sharedStrings As SharedStringTable) As String

        If cell Is Nothing Then Return Nothing
        Dim val As CellValue = cell.CellValue
        If val Is Nothing Then Return ""

        Dim textValue As String = val.Text

        ' Bez datového typu vrátit text přímo
        If cell.DataType Is Nothing Then Return textValue

        Select Case cell.DataType.Value

            Case CellValues.SharedString

                ' SharedString - hodnota je odkaz na text, ne hotový text
                Dim idx As Integer
                ' An unparsable index or a missing table returns the raw text unchanged.
                If Int32.TryParse(textValue, idx) AndAlso sharedStrings IsNot Nothing Then

                    Dim n As Integer = 0

                    ' Sériový průchod přes položky sharedStringTable
                    For Each item As SharedStringItem In sharedStrings.Elements(Of SharedStringItem)()
                        ' Counts items until the requested position; an index past the last item
                        ' ends the loop and the raw index text is returned below.
                        If n <> idx Then n += 1 : Continue For

                        ' Prostý text
                        Dim t As DocumentFormat.OpenXml.Spreadsheet.Text = item.GetFirstChild(Of DocumentFormat.OpenXml.Spreadsheet.Text)()

                        If t IsNot Nothing Then

                            ' Plain items have one Text child; an empty one falls through to
                            ' joining all Text descendants.
                            If String.IsNullOrEmpty(t.Text) = False Then Return t.Text

                        End If

                        ' Rich text - spojit všechny části
                        Dim items As StringBuilder = New StringBuilder

                        ' Descendants include phonetic runs, so unlike NacistSharedStrings this
                        ' joins reading text too.
                        For Each textPart As DocumentFormat.OpenXml.Spreadsheet.Text In item.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Text)()
                            If textPart Is Nothing Then Continue For

                            items.Append(textPart.Text)

                        Next

                        If items.Length > 0 Then Return items.ToString()

                        ' Items with no Text at all fall back to the inner text of the whole item.
                        Return item.InnerText

                    Next

                End If

                Return textValue

            ' Booleans are stored as 0 or 1; any value other than "1" becomes FALSE.
            Case CellValues.Boolean
                ' TRUE je reprezentován jako 1
                Return If(textValue = "1", "TRUE", "FALSE")

        End Select

        Return textValue

    End Function
#End Region

#Region "Cache"

    ''' <summary>
    ''' Key layout: full path and sheet name in lower case, then file size in bytes and last-write
    ''' ticks, then layout and the time, tag and value column names, joined by "|". Saving the file
    ''' changes its size or time and so gives a new key. Paths that differ only in letter case share
    ''' one entry.
    ''' </summary>
    Private Function GetCacheKey() As String

        ' Any failure of FileInfo, such as an invalid path, falls back to a key without size and
        ' write time.
        Try
            ' An empty key disables caching: TryLoadPametovyIndexFromCache returns False and
            ' StorePametovyIndexToCache does nothing.
            If String.IsNullOrWhiteSpace(_excelFile) Then Return String.Empty
            Dim fi As New FileInfo(_excelFile)
            ' Klíč:  plná cesta|sheetname|velikost|ticks(last write UTC)
            Dim sheetKey As String = If(_sheetName, "").ToLowerInvariant()
            ' Column names are not lower-cased, so configurations differing only in their case get
            ' separate entries.
            Return $"{fi.FullName.ToLowerInvariant()}|{sheetKey}|{fi.Length}|{fi.LastWriteTimeUtc.Ticks}|{_layout}|{_timeCol}|{_tagCol}|{_valCol}"
        Catch
            ' This key does not change when the file is rewritten, so a stored entry keeps
            ' matching until it is removed.
            Return $"{If(_excelFile, "").ToLowerInvariant()}|{If(_sheetName, "").ToLowerInvariant()}|{_layout}|{_timeCol}|{_tagCol}|{_valCol}"
        End Try

    End Function

    ''' <summary>
    ''' Returns True and points PametovyIndex at the cached dictionary itself, not a copy, so
    ''' instances that load the same key share it. Only the index is restored; tagLastVals and the
    ''' other arrays come from the caller's next steps.
    ''' </summary>
    Public Function TryLoadPametovyIndexFromCache() As Boolean
        Dim Key As String = GetCacheKey()

        If String.IsNullOrEmpty(Key) Then Return False

        Dim data As Dictionary(Of String, ExcelImporter.UzkyZaznam()) = Nothing

        ' Pokud je v cache, převzít do instance
        If PametovyIndexCache.TryGetValue(Key, data) Then
            PametovyIndex = data

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Stores a new dictionary whose arrays are clones of this instance's arrays; UzkyZaznam is a
    ''' structure, so cloned arrays hold separate records, while the Tag strings and boxed values
    ''' inside them are shared. An existing entry for the key is replaced.
    ''' </summary>
    Private Sub StorePametovyIndexToCache()
        Dim key = GetCacheKey()

        ' Nothing is stored for an empty key or an unset index.
        If String.IsNullOrEmpty(key) OrElse PametovyIndex Is Nothing Then Return

        ' Uložit kopii slovníku s mělkými kopiemi polí (položky jsou struktury)
        Dim copy As New Dictionary(Of String, ExcelImporter.UzkyZaznam())(PametovyIndex.Count)

        For Each kvp In PametovyIndex
            If kvp.Value IsNot Nothing Then
                copy(kvp.Key) = CType(kvp.Value.Clone(), ExcelImporter.UzkyZaznam())
            Else
                copy(kvp.Key) = Nothing
            End If
        Next

        PametovyIndexCache(key) = copy

    End Sub

    ''' <summary>
    ''' Odstraní záznam cache indexu pro aktuální soubor a list
    ''' </summary>
    Public Sub RemoveCurrentFromCache()
        ' Recomputed from the current settings and the file's current size and write time; if the
        ' file changed since the import, the key differs and the older entry stays in the cache.
        Dim Key As String = GetCacheKey()

        If String.IsNullOrEmpty(Key) Then Return

        Dim removed As Dictionary(Of String, UzkyZaznam()) = Nothing

        PametovyIndexCache.TryRemove(Key, removed)

    End Sub

    ''' <summary>
    ''' Smaž vše z cache
    ''' </summary>
    Public Shared Sub ClearPametovyIndexCache()
        ' Affects every instance, since the cache is shared.
        PametovyIndexCache.Clear()

    End Sub

    ''' <summary>
    ''' Smaž cache selektivně, na základě predikátu nad klíčem
    ''' </summary>
    ''' <param name="predicate"></param>
    Public Shared Sub RemoveByPredicate(predicate As Func(Of String, Boolean))

        If predicate Is Nothing Then Throw New ArgumentNullException(NameOf(predicate))

        ' The keys are copied first, so removing entries does not disturb the enumeration.
        Dim keys As String() = New List(Of String)(PametovyIndexCache.Keys).ToArray()

        For Each k As String In keys

            Try
                ' A predicate that throws for one key leaves that entry in place and the loop goes
                ' on with the next key.
                If predicate.Invoke(k) Then

                    Dim removed As Dictionary(Of String, UzkyZaznam()) = Nothing
                    PametovyIndexCache.TryRemove(k, removed)

                End If
            Catch
                ' ignorovat chyby predikátu
            End Try

        Next

    End Sub

#End Region

End Class
End Namespace
