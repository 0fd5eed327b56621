' Loads one worksheet of an .xlsx workbook into an in-memory SQLite table named ExcelData and
' answers aggregate or last-value queries over it. Open must run first to create the connection.
' ImportExcelViaSqliteReader then streams the sheet with OpenXmlReader, builds the table from the
' first row, and inserts each later row through SetParameter, which turns date cells into ISO text
' and other cells into numbers. AggregateValue takes column names from the M02_Declar.src arrays,
' builds SQL through GetAggregateValueSQL or GetLastValueSQL, and runs it with GetScalarValue.
' Close or Dispose drops the connection, and with it the in-memory data.
Option Explicit On

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Microsoft.Data.Sqlite
Imports System.Data
Imports System.Text
Imports System.IO
Imports System

Namespace Torlafen.Net


    ''' <summary>
    ''' Holds a single SqliteConnection. TimeColumn, and for Narrow also TagColumn, must be set
    ''' before import, because the header matching calls ToUpper on them and a Nothing value throws
    ''' NullReferenceException.
    ''' </summary>
    Public Class SQLiteReader
        Implements IDisposable

        ''' <summary>
        ''' Narrow keeps the tag column as TEXT and stores it unchanged. Wide treats every column
        ''' except the time column as REAL.
        ''' </summary>
        Public Enum ExcelFormat
            Narrow
            Wide
        End Enum

        Private _tagCol As String
        Private _timeCol As String
        Private _valCol As String

        Private _cn As SqliteConnection
        Private _format As ExcelFormat

        ''' <summary>
        ''' Bounds of the import filter. They are compared with String.Compare to decide whether
        ''' filtering is on, then converted with CDate for the actual row test.
        ''' </summary>
        Private _tsFrom As String
        Private _tsTo As String
        Private _AvgFun As String


        Public Property TimeColumn As String
            Get
                Return _timeCol
            End Get
            Set(value As String)
                _timeCol = value
            End Set
        End Property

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

        Public Property Format As ExcelFormat
            Get
                Return _format
            End Get
            Set(value As ExcelFormat)
                _format = value
            End Set
        End Property


        Public ReadOnly Property Connection As SqliteConnection
            Get
                Return _cn
            End Get
        End Property


        Public Property IsoDate1 As String
            Get
                Return _tsFrom
            End Get
            Set(value As String)
                _tsFrom = value
            End Set
        End Property

        Public Property IsoDate2 As String
            Get
                Return _tsTo
            End Get
            Set(value As String)
                _tsTo = value
            End Set
        End Property

        Public Property AvgFun As String
            Get
                Return _AvgFun
            End Get
            Set(value As String)
                _AvgFun = value
            End Set
        End Property



        ' Otevře vstupní In-Memory https://www.connectionstrings.com/sqlite/
        Public Sub Open()
            ' Repeated calls keep the existing connection and the data already imported.
            If _cn IsNot Nothing Then Exit Sub
            ' A :memory: database lives only as long as this connection, so closing it discards
            ' ExcelData.
            _cn = New SqliteConnection("Data Source=:memory:")
            _cn.Open()
        End Sub

        Public Sub Close()
            If _cn IsNot Nothing Then
                _cn.Close()
                _cn.Dispose()
                ' Clearing the field lets Close run again harmlessly and lets Open create a fresh,
                ' empty database.
                _cn = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Call Close()
        End Sub


        ''' <summary>
        ''' Requires Open first, since every command uses _cn. It creates ExcelData without IF NOT
        ''' EXISTS, so a second import on the same connection throws at CREATE TABLE.
        ''' </summary>
        Public Sub ImportExcelViaSqliteReader(fileName As String, sheetName As String)
            Using doc = SpreadsheetDocument.Open(fileName, False)
                Dim wp = doc.WorkbookPart

                ' Najdi list podle jména
                Dim sheet As DocumentFormat.OpenXml.Spreadsheet.Sheet = Nothing
                For Each s In wp.Workbook.Sheets.Elements(Of DocumentFormat.OpenXml.Spreadsheet.Sheet)()
                    ' The sheet name is matched case-insensitively and the first match wins.
                    If s.Name IsNot Nothing AndAlso s.Name.Value.ToUpper() = sheetName.ToUpper Then
                        sheet = s
                        Exit For
                    End If
                Next

                If sheet Is Nothing Then
                    Throw New Exception($"Excelový list '{sheetName}' nebyl nalezen.")
                End If

                Dim wsPart = CType(wp.GetPartById(sheet.Id.Value), WorksheetPart)
                ' This is Nothing when the workbook has no shared string part; GetCellText then
                ' returns the raw index text.
                Dim sharedStrings = wp.SharedStringTablePart

                ' Řádkování, aby se raději netáhly miliony řádků do RAM
                Dim rowIndex = 0
                Dim insertedCount As Integer = 0

                ' Filtering is on only when both bounds are set and the first sorts before the
                ' second; equal or reversed bounds import every row.
                Dim hasDateFilter = (_tsFrom IsNot Nothing) AndAlso (_tsTo IsNot Nothing) AndAlso String.Compare(_tsFrom, _tsTo) < 0

                ' Jedeme přes všechny řádky ve worksheetu pomocí OpenXmlReader
                Using oxr = OpenXmlReader.Create(wsPart)
                    Dim insertBatchSql As New StringBuilder()
                    ' The key is the number returned by ExcelColumnNumber and also names the
                    ' parameter, so column key 3 binds to "@p3".
                    Dim columns As New Dictionary(Of Integer, String)()   ' colIndex -> headerName
                    Dim colDate As Integer = -1       ' index sloupce s datem
                    Dim colTag As Integer = -1        ' index sloupce s TAG (jen pro Narrow)


                    ' hlavičky dle prvního radku
                    While oxr.Read()
                        If oxr.ElementType = GetType(Row) Then
                            Dim r As Row = CType(oxr.LoadCurrentElement(), Row)
                            ' Only Row elements are counted, so the first Row element in the sheet
                            ' becomes the header, whatever its sheet row number.
                            rowIndex += 1

                            ' ze začátku načti pouze HLAVICKY dle prvního řádku
                            If rowIndex = 1 Then
                                If r Is Nothing Then Throw New Exception("Excel neobsahuje žádná data.")

                                ' Načti hlavičky z prvního řádku
                                For Each c In r.Elements(Of Cell)()
                                    Dim ColNumZero = M50_Excel.ExcelColumnNumber(c.CellReference.Value)
                                    Dim headerName = GetCellText(c, sharedStrings)
                                    ' A blank header gets a generated name; a blank cell whose
                                    ' column key is 3 becomes "Column4".
                                    If String.IsNullOrWhiteSpace(headerName) Then headerName = "Column" & (ColNumZero + 1).ToString()

                                    ' Zajištění jedinečnosti názvu sloupce
                                    Dim baseName As String = headerName
                                    Dim i As Integer = 1
                                    ' Duplicate headers are suffixed; three "Temp" headers become
                                    ' Temp, Temp_2 and Temp_3.
                                    Do While columns.Values.Contains(headerName)
                                        i += 1
                                        headerName = baseName & "_" & i.ToString()
                                    Loop
                                    columns(ColNumZero) = headerName

                                    ' DATUM
                                    If headerName.ToUpper = _timeCol.ToUpper Then
                                        colDate = ColNumZero
                                    End If
                                    ' TAG (jen pro Narrow)
                                    If _format = ExcelFormat.Narrow Then
                                        If headerName.ToUpper = _tagCol.ToUpper Then
                                            colTag = ColNumZero
                                        End If
                                    End If

                                Next

                                If columns.Count = 0 Then
                                    Throw New Exception("První řádek Excelu neobsahuje názvy sloupců.")
                                End If

                                ' Vytvoření tabulky ExcelData
                                Dim sbCreate As New StringBuilder()
                                sbCreate.Append("CREATE TABLE ExcelData (")
                                sbCreate.Append("_RowId INTEGER PRIMARY KEY")
                                ' Both CREATE TABLE and INSERT iterate columns ordered by key, so
                                ' their column lists line up with the @pN names.
                                For Each kvp In columns.OrderBy(Function(x) x.Key)
                                    sbCreate.Append(", ")
                                    Dim colName As String = QuoteIdentifier(kvp.Value)
                                    sbCreate.Append(colName)

                                    ' pro jistotu, Date, Tag nastavím jako TEXT, jinak REAL
                                    If kvp.Value.ToUpper = _timeCol.ToUpper Then
                                        sbCreate.Append(" TEXT")
                                    ElseIf _format = ExcelFormat.Narrow AndAlso (kvp.Value.ToUpper = _tagCol.ToUpper) Then
                                        sbCreate.Append(" TEXT")
                                    Else
                                        ' prozatím REAL
                                        sbCreate.Append(" REAL")
                                    End If
                                Next
                                sbCreate.Append(")")

                                Using cmdCreate As New SqliteCommand(sbCreate.ToString(), _cn)
                                    cmdCreate.ExecuteNonQuery()
                                End Using

                                ' vyřeším INSERT plnící.SQL
                                insertBatchSql.Append("INSERT INTO ExcelData (")
                                ' With keys 1 and 2 named Time and Val, this builds INSERT INTO
                                ' ExcelData ([Time], [Val]) VALUES (@p1, @p2).
                                insertBatchSql.Append(String.Join(", ", columns.OrderBy(Function(x) x.Key).Select(Function(x) QuoteIdentifier(x.Value))))
                                insertBatchSql.Append(") VALUES (")
                                insertBatchSql.Append(String.Join(", ", columns.OrderBy(Function(x) x.Key).Select(Function(x) "@p" & x.Key.ToString())))
                                insertBatchSql.Append(")")

                                ' The header row only defines the schema and is never inserted.
                                Continue While
                            End If
                            ' A dále se vkládají sekvenčně další data
                            Using tr = _cn.BeginTransaction()
                                ' Each data row gets its own transaction and command, with every
                                ' parameter re-added as Text.
                                Using insert As New SqliteCommand(insertBatchSql.ToString(), _cn, tr)
                                    ' Data
                                    For Each kvp In columns.OrderBy(Function(x) x.Key)
                                        insert.Parameters.Add("@p" & kvp.Key.ToString(), SqliteType.Text)
                                    Next

                                    Dim cells = r.Elements(Of Cell)().ToList()
                                    ' A row with no cells is skipped; leaving the Using blocks
                                    ' disposes the transaction without committing it.
                                    If cells.Count = 0 Then Continue While

                                    ' Resetuji parameters na DbNull
                                    For Each kvp In columns
                                        ' Reset so that cells missing from this row insert NULL.
                                        insert.Parameters("@p" & kvp.Key.ToString()).Value = System.DBNull.Value
                                    Next

                                    ' Naplnění parametrů hodnotami z aktuálního řádku
                                    Dim filled As Integer = 0
                                    For Each c In r.Elements(Of Cell)()
                                        Dim colIndex = M50_Excel.ExcelColumnNumber(c.CellReference.Value)

                                        ' Cells to the right of the header's columns have no
                                        ' parameter and are ignored.
                                        If Not columns.ContainsKey(colIndex) Then
                                            ' buňka ve sloupci, který není v hlavičce – přeskočit
                                            Continue For
                                        End If

                                        Dim valText As String = GetCellText(c, sharedStrings)

                                        If valText Is Nothing Then
                                            insert.Parameters("@p" & colIndex.ToString()).Value = System.DBNull.Value
                                            Continue For
                                        End If

                                        ' SetParameter writes the converted value into @pN for
                                        ' this column.
                                        Call SetParameter(colIndex, colDate, colTag, valText, insert)

                                        ' ----------------------------------------------------------------------------------------
                                        ' 3) Filtrování svislého sloupce podle Narrow / Wide a definovaného rozsahu datuma
                                        ' ----------------------------------------------------------------------------------------
                                        '
                                        If colIndex = colDate Then
                                            ' The value is read back after conversion, so only a
                                            ' date SetParameter could parse takes part in the
                                            ' test; an unparseable date is NULL and the row is
                                            ' kept.
                                            Dim dt As Object = insert.Parameters("@p" & colDate.ToString()).Value
                                            ' Filtrování řádků podle Date from - to
                                            If hasDateFilter AndAlso Not (dt.Equals(System.DBNull.Value)) Then
                                                ' Dolní mez včetně, horní mez bez hraniční hodnoty
                                                If CDate(dt) < CDate(_tsFrom) OrElse CDate(dt) >= CDate(_tsTo) Then
                                                    ' řádek mimo rozsah – nevkládám
                                                    Continue While
                                                End If
                                            End If

                                        End If

                                        ' This counts every header-column cell that has text, even
                                        ' when its conversion produced NULL.
                                        filled += 1
                                    Next
                                    ' pokud jsou úplně prázdné -> přeskočit insert
                                    If filled = 0 Then Continue While

                                    insertedCount += 1
                                    ' A failing insert is caught, so that row is lost while the
                                    ' transaction is still committed and import continues.
                                    Try
                                        insert.ExecuteNonQuery()
                                    Catch ex As Exception
                                        Dim msg = ex.Message
                                    End Try
                                End Using

                                tr.Commit()
                            End Using
                        End If
                    End While

                End Using
            End Using
        End Sub

        ' Načtení textové podoby buňky (včetně sdílených řetězců)
        Private Function GetCellText(cell As Cell, sharedStrings As SharedStringTablePart) As String
            ' Returns Nothing for a missing cell or a cell without a value, which the import turns
            ' into NULL.
            If cell Is Nothing Then Return Nothing

            ' inline string
            If cell.InlineString IsNot Nothing Then
                ' Inline strings carry their text directly, with no table lookup.
                Return cell.InlineString.InnerText
            End If

            If cell.CellValue Is Nothing Then Return Nothing
            Dim cellTextRaw As String = cell.CellValue.InnerText
            ' An untyped cell returns its raw stored text; dates and numbers therefore arrive as
            ' plain numeric text.
            If cell.DataType Is Nothing Then Return cellTextRaw


            Select Case cell.DataType.Value
                Case CellValues.SharedString
                    If sharedStrings Is Nothing Then Return cellTextRaw
                    Dim sIndex As Integer
                    If Integer.TryParse(cellTextRaw, sIndex) Then
                        ' The stored value is an index into the shared string table; ElementAt
                        ' throws if the index is past its end.
                        Dim sit = sharedStrings.SharedStringTable.Elements(Of SharedStringItem)().ElementAt(sIndex)
                        cellTextRaw = sit.InnerText
                        Return cellTextRaw
                    Else
                        Return cellTextRaw
                    End If

                Case CellValues.Boolean
                    ' Boolean cells are normalized so that "1" stays "1" and any other value
                    ' becomes "0".
                    Return If(cellTextRaw = "1", "1", "0")

                Case CellValues.String
                    Return cellTextRaw

                Case Else
                    Return cellTextRaw

            End Select
        End Function

        ''' <summary>
        ''' Requires Open first. The whole result set is loaded into memory through DataTable.Load.
        ''' </summary>
        Public Function ExecuteDataTable(sql As String) As DataTable
            'Vrať jako DataTable
            If _cn Is Nothing Then Throw New InvalidOperationException("SQLiteReader není otevřen.")

            Dim Dtb As New DataTable()
            Using cmd As New SqliteCommand(sql, _cn)
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    Call Dtb.Load(rdr)
                End Using
            End Using

            Return Dtb
        End Function

        ' Pomocná metoda pro uzavření názvu sloupce (např. obsahuje mezery nebo ])
        Private Function QuoteIdentifier(name As String) As String
            ' SQLite: např. [So_Observation_Reading].[TimeStamp]
            Return "[" & name.Replace("]", "]]") & "]"
        End Function


        Public Function GetAggregateValueSQL(FMT As Integer, AgrFun As String, strTag As String, DCol As String, TCol As String, VCol As String) As String
            Dim colDate As String = QuoteIdentifier(DCol)
            Dim colTag As String = QuoteIdentifier(TCol)
            Dim colValue As String = QuoteIdentifier(VCol)
            Dim SQL As String

            If FMT = 0 Then
                ' wide table – každý sloupec = samostatný TAG
                SQL = "SELECT " & AgrFun & "(" & colValue &
                          ") FROM ExcelData WHERE " &
                          colTag & " = @tag AND " &
                          colDate & " >= @date1 AND " &
                          colDate & " < @date2"
            Else
                ' narrow table – všechny TAGy v jedné sloupcové proměnné
                Dim colVValue As String = QuoteIdentifier(strTag)
                ' Otherwise strTag names the column being aggregated, and no @tag parameter
                ' appears.
                SQL = "SELECT " & AgrFun & "(" & colVValue & ") FROM ExcelData WHERE " &
                           colDate & " >= @date1 AND " &
                           colDate & " < @date2"
            End If

            Return SQL
        End Function

        ''' <summary>
        ''' Builds the same filters as GetAggregateValueSQL but returns the value itself, sorted so
        ''' that the latest timestamp in range comes first.
        ''' </summary>
        Public Function GetLastValueSQL(FMT As Integer, strTag As String, DCol As String, TCol As String, VCol As String) As String
            Dim colDate As String = QuoteIdentifier(DCol)
            Dim colTag As String = QuoteIdentifier(TCol)
            Dim colValue As String = QuoteIdentifier(VCol)
            Dim SQL As String

            If FMT = 0 Then
                ' wide table – každý sloupec = samostatný TAG
                SQL = "SELECT " & colValue &
                          " FROM ExcelData WHERE " &
                          colTag & " = @tag AND " &
                          colDate & " >= @date1 AND " &
                          colDate & " < @date2 "
            Else
                ' narrow table – všechny TAGy v jedné sloupcové proměnné
                Dim colValue2 As String = QuoteIdentifier(strTag)
                SQL = "SELECT " & colValue2 & " FROM ExcelData WHERE " &
                           colDate & " >= @date1 AND " &
                           colDate & " < @date2 "
            End If
            ' Ordering by the ISO date text is chronological, so LIMIT 1 keeps the newest row in
            ' the half-open range.
            SQL = SQL & "ORDER BY " & colDate & "desc LIMIT 1 "
            Return SQL
        End Function

        Public Function GetScalarValue(FMT As Integer, ByVal SQL As String, strTag As String, strDatum1 As String, strDatum2 As String) As Object
            Dim result As Object = Nothing

            Using cmd As New SqliteCommand(SQL, _cn)
                If FMT = 0 Then cmd.Parameters.AddWithValue("@tag", strTag)
                cmd.Parameters.AddWithValue("@date1", strDatum1)
                cmd.Parameters.AddWithValue("@date2", strDatum2)
                result = cmd.ExecuteScalar()
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Idx selects FMT and the date, tag and value column names from M02_Declar.src. The
        ''' function name is checked case-insensitively; an empty name or LAST returns the latest
        ''' value, and anything else throws ArgumentException.
        ''' </summary>
        Public Function AggregateValue(ByVal Idx As Integer, ByVal tag As String, date1 As String, date2 As String, AgrFun As String) As Object

            Dim Sql As String = ""
            Dim result As Object = Nothing

            Dim FMT As Integer = M02_Declar.src.FMT(Idx)
            Dim tCol As String = M02_Declar.src.TCOL(Idx)
            Dim dCol As String = M02_Declar.src.DCOL(Idx)
            Dim VCol As String = M02_Declar.src.VCOL(Idx)


            Select Case AgrFun.ToUpperInvariant()
                Case "SUM", "AVG", "MIN", "MAX", "COUNT"
                    ' AgrFun keeps its original case here, which is fine because SQLite function
                    ' names are case-insensitive.
                    Sql = GetAggregateValueSQL(FMT, AgrFun, tag, dCol, tCol, VCol)
                Case "", "LAST"
                    Sql = GetLastValueSQL(FMT, tag, dCol, tCol, VCol)
                Case Else
                    Throw New ArgumentException("Nepovolená agregační funkce: " & AgrFun)
            End Select

            result = GetScalarValue(M02_Declar.src.FMT(Idx), Sql, tag, date1, date2)

            Return result

        End Function

        Public Sub SetParameter(col As Integer, _
                                dateCol As Integer, _
                                tagCol As Integer, _
                                value As Object, _
                                ByRef cmd As SqliteCommand)     ' SqliteType.Text

            Dim ok As Boolean = False

            If col = dateCol Then
                Dim odb As Double
                ' A date cell is expected as an OLE Automation serial number; 1.5, for example,
                ' means noon on the day after the OA epoch.
                ok = Double.TryParse(value.ToString, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, odb)
                If ok Then
                    ' The timestamp passes through NormalizeTs before formatting.
                    Dim dt As DateTime = M82_Libra.NormalizeTs(DateTime.FromOADate(odb))
                    ' This fixed format sorts as text in time order, which the range filters and
                    ' ORDER BY in the query builders depend on.
                    Dim iso As String = dt.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                    cmd.Parameters("@p" & col.ToString()).Value = iso
                Else
                    ' pokud to není datum, dej NULL
                    cmd.Parameters("@p" & col.ToString()).Value = System.DBNull.Value
                End If

            ElseIf _format = ExcelFormat.Narrow AndAlso (col = tagCol) Then
                ' The Narrow tag value is stored exactly as read.
                cmd.Parameters("@p" & col.ToString()).Value = value

            Else
                ' Ostatní sloupce – pokusit se je číst jako Double
                Dim s As String = value.ToString().Replace(",", M82_Libra.GetDelim())
                Dim od As Double
                ' NumberStyles.Float accepts a sign, a decimal point, an exponent and surrounding
                ' spaces, but no thousands separators; such text becomes NULL.
                ok = Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, od)
                If ok Then
                    cmd.Parameters("@p" & col.ToString()).Value = od
                Else
                    ' pokud to není Double, dej NULL
                    cmd.Parameters("@p" & col.ToString()).Value = System.DBNull.Value
                End If
            End If

        End Sub


    End Class

End Namespace
