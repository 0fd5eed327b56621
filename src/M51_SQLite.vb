Option Explicit On
Imports Microsoft.Data.Sqlite
Imports OfficeOpenXml
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports SQLitePCL


Namespace Torlafen.Net
Module M51_SQLite
    Public Const QM As String = """"
    '-----------------------------------------------------------------
    ' 2025-01-26: vraceno, jinak se naseda pristrojum
    Public Function IsSQLiteAvailable() As Boolean
        Try
            ' The native SQLite provider must be set before the first connection opens. If the
            ' native library is missing, the error lands in the Catch and the function returns
            ' False instead of throwing.
            raw.SetProvider(New SQLite3Provider_e_sqlite3())
            Using cn As SqliteConnection = New SqliteConnection("Data Source=:memory:")
                cn.Open()
                Using cmd As SqliteCommand = cn.CreateCommand()
                    cmd.CommandText = "CREATE TABLE Test(Id INTEGER, Value REAL); "
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "INSERT INTO Test(Id, Value) VALUES(1, 123.45); "
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "SELECT COUNT(*) FROM Test; "
                    Dim rowCount As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                    SaveDebug("SQLite fully functional")
                    ' The in-memory database disappears when the connection closes. True means
                    ' exactly one row was written and read back.
                    Return rowCount = 1
                End Using
            End Using
        Catch ex As Exception
            SaveDebug("SQLite not available; " & ex.ToString)
            Return False
        End Try
    End Function
    '-----------------------------------------------------------------
    Public Function TestSQLite(ByRef message As String) As Boolean
        Try
            Using cn As SqliteConnection = New SqliteConnection("Data Source=:memory:")
                cn.Open()
                ' ServerVersion gives the version of the SQLite library that was loaded.
                message = "SQLite OK, version: " & cn.ServerVersion
                Return True
            End Using
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function
    '---------------------------------------------------------------------
    Public Sub CheckSQLiteVersion()
        ' There is no Try here, so a failure to open or query reaches the caller.
        Using sqlConnection1 As New SqliteConnection("Data Source=:memory:")
            Dim Result As Object

            sqlConnection1.Open()
            Using cmd As SqliteCommand = sqlConnection1.CreateCommand
                cmd.CommandText = "SELECT sqlite_version(); "
                Result = cmd.ExecuteScalar
                MessageBox.Show(Result.ToString)
            End Using
        End Using
    End Sub
    '---------------------------------------------------------------------
    ' kontrola, zda nacteni listu nevraci chybu
    '   (u souboru soucasne otevreneho v Open XML pak, pokud se exceptuje, 
    '   tak to blokuje spolecny pristup programu z vice uzivatelu)
    Public Function CheckExcelVersion(excelFile As String) As Boolean
        Dim msg As String = ""
        Using cn = New SqliteConnection("Data Source=:memory:")
            Try
                cn.Open()
                Dim FI As System.IO.FileInfo
                Dim xlPackage As ExcelPackage = Nothing

                FI = New System.IO.FileInfo(excelFile)
                Try
                    ' Building the package is the actual test of whether the file can be read. Its
                    ' exception message is the only failure signal.
                    xlPackage = New ExcelPackage(FI)
                Catch ex As Exception
                    msg = ex.Message
                Finally
                    If xlPackage IsNot Nothing Then
                        xlPackage.Dispose()
                    End If
                    If Not (cn Is Nothing) Then
                        cn.Close()
                        cn.Dispose()
                    End If
                End Try
            Catch ex As Exception
                msg = ex.Message
            Finally
                cn.Close()
                cn.Dispose()
            End Try
        End Using
        ' The result is True only when no exception message was recorded.
        Return msg = ""

    End Function
    '---------------------------------------------------------------------
    Function ProvideSourceXLSX(OrigFile As String, ByRef FileCopy As String) As String
        FileCopy = ""
        ' Check the lock first, because the in-place XLSX conversion cannot run on a locked file.
        Dim Locked As Boolean = FileInUse(OrigFile)
        Dim fileCopied As Boolean = False
        Dim isRealexcel As Boolean = IsRealXls(OrigFile)
        ' Returns the original path after converting it in place. A file that is neither a real
        ' Excel file nor locked is returned unconverted.
        If isRealexcel AndAlso Not Locked Then
            ConvertFormatToXlsx(OrigFile)
            Return OrigFile
        End If
        ' na zamcenem souboru nelze provest XLSX konverzi -> pokus o copy
        Dim strSource As String = OrigFile

        If Locked Then
            ' The copy name repeats the extension, e.g. "log.xlsx" becomes "log.xlsx.xlsx". The
            ' caller must delete FileCopy whenever it is not empty.
            FileCopy = OrigFile & System.IO.Path.GetExtension(OrigFile)
            fileCopied = APIFileCopy(OrigFile, FileCopy, 0)
            If fileCopied Then
                ' musi se provest nad kopii
                If isRealexcel Then
                    ConvertFormatToXlsx(FileCopy)
                End If
            Else
                SaveDebug("ProvideSourceXLSX: File " & QM & OrigFile & QM & " locked, can't read")
                ErrBeep()
                ' An empty result means neither the original nor a copy could be read.
                Return ""
            End If
            strSource = FileCopy
        End If
        Return strSource
    End Function
    '------------------------------------
    Public Sub ReadExcelColsViaSQLite(Idx As Integer, ByRef ColVect() As String, ByRef blnSuccess As Boolean)
        ColVect = Nothing
        blnSuccess = False
        ' zjisteni, zda je soubor nebo kopie volny k precteni, pri nutnosti vytvorit kopii
        Dim File2Kill As String = ""

        ' File2Kill is filled only when a temporary copy was made.
        Dim strSource As String = ProvideSourceXLSX(src.Cnn(Idx), File2Kill)
        If strSource = "" Then Exit Sub

        '--------------------------------
        ' vytvoreni pomoci class
        Dim xls = New ExcelImporter() _
            With {.ExcelFile = strSource, .SheetName = src.VTAB(Idx)}
        ' nacteni dat do sloupcu
        xls.ImportColumns(blnSuccess)
        ' back read - seznam nactenych sloupcu
        ColVect = xls.colNames
        xls = Nothing  ' destruction

        ' Delete the temporary copy only after the importer has been released.
        If File2Kill <> "" Then
            KillFile(File2Kill)
        End If
        If Not (ColVect Is Nothing) Then
            ' Success requires the first column name to be non-empty.
            blnSuccess = (ColVect(0) <> "")
        End If
        Exit Sub
    End Sub
    '------------------------------------
    Public Sub ReadExcelColsViaSQLiteZaloha(Idx As Integer, ByRef ColVect() As String, ByRef blnSuccess As Boolean)
        ColVect = Nothing
        blnSuccess = False
        ' zjisteni, zda je soubor nebo kopie volny k precteni, pri nutnosti vytvorit kopii
        Dim File2Kill As String = ""

        Dim strSource As String = ProvideSourceXLSX(src.Cnn(Idx), File2Kill)
        If strSource = "" Then Exit Sub
        Dim colNames() As String
        Dim tagNames() As String
        Dim tagValues()
        Dim dtm1 As Date
        Dim dtm2 As Date
        ' The window is anchored at Now and then moved by ShiftBothDatums(-1).
        CalcImportDates(Idx, Now, dtm1, dtm2)
        ShiftBothDatums(-1, dtm1, dtm2)
        '--------------------------------
        ' vytvoreni pomoci class
        Dim xls = New ExcelImporter() _
            With {.ExcelFile = strSource, .SheetName = src.VTAB(Idx), .TimeColumn = src.DCOL(Idx)}
        ' FMT 0 is the narrow layout, which has separate time, tag and value columns. The wide
        ' layout uses the fixed names TAG and VALUE.
        If src.FMT(Idx) = SF_NARROW Then ' narrow
            xls.TagColumn = src.TCOL(Idx)
            xls.ValColumn = src.VCOL(Idx)
            ' nacteni vsech tagu
            xls.ProcessValuesNarrow(dtm1, dtm2, blnSuccess, True)
            ' The returned list is replaced by the three configured columns (narrow) or the time
            ' column alone (wide).
            xls.colNames = New String() {xls.TimeColumn, xls.TagColumn, xls.ValColumn}
        Else
            xls.TagColumn = "TAG"
            xls.ValColumn = "VALUE"
            ' nacteni vsech sloupcu
            xls.ProcessValuesWide(dtm1, dtm2, blnSuccess, True)
            xls.colNames = New String() {xls.TimeColumn}
        End If
        ' back read - seznam nactenych sloupcu
        colNames = xls.colNames
        tagNames = xls.tagNames
        tagValues = xls.tagValues
        xls = Nothing  ' destruction

        If File2Kill <> "" Then
            KillFile(File2Kill)
        End If
        If Not (colNames Is Nothing) Then
            Dim ubnd = colNames.GetUpperBound(0)
            ReDim ColVect(ubnd)
            For i = 0 To ubnd
                ColVect(i) = colNames(i)
            Next
            ' Sort before testing element 0, so success depends on the first name after sorting.
            SortAndOrderVector(0, ColVect)
            blnSuccess = (ColVect(0) <> "")
        End If
        Exit Sub
    End Sub
    '------------------------------------
    Public Sub ReadExcelUnitsViaSQLite(Idx As Integer, ByRef NameArr(,) As String, ByRef blnSuccess As Boolean)
        'test na pripad formatu MTX
        ' pokud neexistuje desc sloupec ale i pokud je format wide, pak nejsou
        'nazvy  ulozeny a je tedy nacteni nemozne
        NameArr = Nothing
        blnSuccess = False

        If Not G_SQLite Then
            ' nemozno --------------------------------------------------------
            ErrBeep()
            Exit Sub
        End If
        ' Units are read only for the narrow format. Wide sources leave NameArr Nothing and
        ' blnSuccess False.
        If src.FMT(Idx) <> SF_NARROW Then
            ' posila vyjimku u WS
            ErrBeep()
            Exit Sub
        End If


        ' zjisteni, zda je soubor nebo kopie volny k precteni, pri nutnosti vytvorit kopii
        Dim File2Kill As String = ""

        Dim strSource As String = ProvideSourceXLSX(src.Cnn(Idx), File2Kill)
        If strSource = "" Then Exit Sub

        '--------------------------------
        ' vytvoreni pomoci class
        Dim xls = New ExcelImporter() _
            With {.ExcelFile = strSource, .SheetName = src.TTAB(Idx), .TagColumn = src.TCOLT(Idx)}
        xls.UnitColumn = src.UCOLT(Idx)
        ' nacteni vsech tagu
        xls.ImportUnits(blnSuccess)
        ' back read - seznam nactenych sloupcu
        Dim tagNames() As String = xls.tagNames
        Dim tagUnits() As Object = xls.tagUnits
        xls = Nothing  ' destruction

        If File2Kill <> "" Then
            KillFile(File2Kill)
        End If
        If Not (tagNames Is Nothing) Then
            Dim ubnd = tagNames.GetUpperBound(0)
            ReDim NameArr(ubnd, 1)
            For i = 0 To ubnd
                NameArr(i, 0) = tagNames(i)
                ' A missing unit becomes "", so every row has two strings.
                NameArr(i, 1) = IIf(Not tagUnits(i) Is Nothing, tagUnits(i), "").ToString

            Next
            ' Both columns are filled before sorting on column 0.
            SortAndOrderArray(0, NameArr, 0)
            ' The test uses tagNames(0), the unsorted first tag.
            blnSuccess = (tagNames(0) <> "")
        End If
        Exit Sub
    End Sub
    '------------------------------------
    Public Sub ReadExcelTagsViaSQLite(Idx As Integer, ByRef NameArr(,) As String, ByRef blnSuccess As Boolean)
        ' test na potrebu zavolat v pripade formatu MTX
        ' pokud neexistuje desc sloupec ale i pokud je format wide, pak protoze neni mozne
        ' sestavit nazvy sloupcu, ktere chybi v logech, a poprip dopocitat komponenty vektoru,
        ' ktre v logu chybi
        NameArr = Nothing
        blnSuccess = False

        If Not G_SQLite Then
            ' nemozno --------------------------------------------------------
            ErrBeep()
            Exit Sub
        End If
        ' zjisteni, zda je soubor nebo kopie volny k precteni, pri nutnosti vytvorit kopii
        Dim File2Kill As String = ""

        Dim strSource As String = ProvideSourceXLSX(src.Cnn(Idx), File2Kill)
        If strSource = "" Then Exit Sub
        Dim colNames() As String
        Dim tagNames() As String
        Dim tagValues()
        Dim dtm1 As Date
        Dim dtm2 As Date
        CalcImportDates(Idx, Now, dtm1, dtm2)
        ShiftBothDatums(-1, dtm1, dtm2)
        '--------------------------------
        ' vytvoreni pomoci class
        Dim xls = New ExcelImporter() _
            With {.ExcelFile = strSource, .SheetName = src.VTAB(Idx), .TimeColumn = src.DCOL(Idx)}
        If src.FMT(Idx) = SF_NARROW Then ' narrow
            xls.TagColumn = src.TCOL(Idx)
            xls.ValColumn = src.VCOL(Idx)
            ' nacteni vsech tagu
            xls.ProcessValuesNarrow(dtm1, dtm2, blnSuccess, True)
            xls.colNames = New String() {xls.TimeColumn, xls.TagColumn, xls.ValColumn}
        Else
            xls.TagColumn = "TAG"
            xls.ValColumn = "VALUE"
            ' nacteni vsech sloupcu
            xls.ProcessValuesWide(Date.MinValue, Date.MinValue, blnSuccess, True)
            xls.colNames = New String() {xls.TimeColumn}
        End If
        ' back read - seznam nactenych sloupcu
        colNames = xls.colNames
        tagNames = xls.tagNames
        tagValues = xls.tagValues
        xls = Nothing  ' destruction

        If File2Kill <> "" Then
            KillFile(File2Kill)
        End If
        If Not (tagNames Is Nothing) Then
            Dim ubnd = tagNames.GetUpperBound(0)
            ReDim NameArr(ubnd, 1)
            For i = 0 To ubnd
                NameArr(i, 0) = tagNames(i)
                ' In this array the second column holds the tag's value, not its unit.
                NameArr(i, 1) = IIf(Not tagValues(i) Is Nothing, tagValues(i), "").ToString

            Next
            SortAndOrderArray(0, NameArr, 0)
            blnSuccess = (tagNames(0) <> "")
        End If
        Exit Sub
    End Sub
    '------------------------------------
    Public Sub ReadExcelValsViaSQLite(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean, AgrFun As String, ByRef strMVal As String, ByRef blnSuccess As Boolean)
        strMVal = ""
        blnSuccess = False
        If Not G_SQLite Then
            ' nemozno --------------------------------------------------------
            ErrBeep()
            Exit Sub
        End If

        AgrFun = AgrFun.ToUpper
        ' Upper-casing makes the function name case-insensitive. blnLastVal overrides whatever was
        ' passed.
        If blnLastVal Then AgrFun = "LAST"

        Dim tagNames() As String = {}
        Dim tagArrVals(,) As String = New String(-1, -1) {}
        ' SourceCols is passed as Nothing. Row i of tagArrVals belongs to tagNames(i).
        ReadExcelValsViaSQLiteEnBlock(Idx, DTM2, Nothing, tagNames, tagArrVals, blnSuccess)
        If Not blnSuccess Then
            strMVal = ""
            ' On failure the cached array for this source is cleared.
            src.SQLite(Idx) = Nothing
            Exit Sub
        End If
        ' create index for search
        Dim tagDict As New Dictionary(Of String, Integer)
        Dim ubnd = tagArrVals.GetUpperBound(0)
        For i = 0 To ubnd
            ' Two tags that are equal after upper-casing make Add throw. That exception is not
            ' caught here.
            tagDict.Add(tagNames(i).ToUpper, i)
        Next

        Dim intIdx As Integer = -1
        Try
            ' A missing tag throws, so intIdx stays -1. The array is still cached before the
            ' method returns False.
            intIdx = tagDict(strTag.ToUpper)
        Catch ex As Exception
            src.SQLite(Idx) = tagArrVals
        End Try

        If intIdx < 0 Then
            ' tag not found
            blnSuccess = False
            Exit Sub
        Else
            ' The column is chosen by function: 1 count, 2 average, 3 min, 4 max, 5 last, 6
            ' weighted average, 7 span or max gap, 8 gap count. An unknown name leaves strMVal
            ' empty, which means failure.
            Select Case AgrFun
                Case "COUNT" ' pocitej hodnoty
                    strMVal = tagArrVals(intIdx, 1)
                Case "AVG" ' vrat prumer hodnot
                    strMVal = tagArrVals(intIdx, 2)
                Case "MIN" ' vrat minimalni hodnotu
                    strMVal = tagArrVals(intIdx, 3)
                Case "MAX" ' vrat maximalni hodnotu
                    strMVal = tagArrVals(intIdx, 4)
                Case "LAST" ' vrat posledni hodnotu
                    strMVal = tagArrVals(intIdx, 5)
                Case "WAVG"     ' prumer vazeny delkou intervalu platnosti hodnot
                    ' vysledek neni jednoduchy prumer, ale vazeny prumer
                    strMVal = tagArrVals(intIdx, 6)
                Case "SPAN"     ' casovy interval pres ktery se agreguje
                    ' vysledek je jen casovy interval - beze vztahu k hodnotam v tomto intervalu
                    ' interval je vratet ve vterinach
                    strMVal = tagArrVals(intIdx, 7)
                Case "MGAP"     ' maximalni delka intervalu neplatnosti (v + nebo - smyslu)
                    ' hodnota je vystupem z procedury vypocitane naimportovanych hodnot
                    strMVal = tagArrVals(intIdx, 7)
                Case "NGAP"     ' pocet intervalu neplatnosti hodnot
                    ' hodnota je vystupem z procedury vypocitane naimportovanych hodnot
                    strMVal = tagArrVals(intIdx, 8)
                Case "SNAP"     ' filozofie vetsiny fondu - posledni hodnota
                    ' hodnota je vystupem z procedury vypocitane naimportovanych hodnot
                    strMVal = tagArrVals(intIdx, 5)
            End Select
            strMVal = If(strMVal Is Nothing, "", strMVal)
            ' An empty value counts as failure, and the cache is updated only on success.
            blnSuccess = strMVal <> ""
            If blnSuccess Then
                src.SQLite(Idx) = tagArrVals
            End If
        End If
        Exit Sub
    End Sub
    '------------------------------------
    Public Sub ReadExcelValsViaSQLiteEnBlock(Idx As Integer, DTM2 As Date, ByRef SourceCols() As String, ByRef SourceTags() As String, ByRef SourceVals(,) As String, ByRef blnSuccess As Boolean)
        blnSuccess = False
        If Not G_SQLite Then
            ' nemozno --------------------------------------------------------
            ErrBeep()
            Exit Sub
        End If
        ' test na potrebu zavolat v pripade formatu MTX
        ' pokud neexistuje desc sloupec ale i pokud je format wide, pak protoze neni mozne
        ' sestavit nazvy sloupcu, ktere chybi v logech, a poprip dopocitat komponenty vektoru,
        ' ktre v logu chybi
        ' zjisteni, zda je soubor nebo kopie volny k precteni, pri nutnosti vytvorit kopii
        Dim File2Kill As String = ""
        Dim strSource As String = ProvideSourceXLSX(src.Cnn(Idx), File2Kill)
        If strSource = "" Then Exit Sub

        '----------------------------
        Dim dtm1 As Date
        Dim dtmTo As Date
        ' DTM2 anchors the window. dtmBase keeps the unshifted start for stamping the rows.
        CalcImportDates(Idx, DTM2, dtm1, dtmTo)
        Dim dtmBase As Date = dtm1
        ' zaokrouhleni
        If src.STAMP(Idx) = 0 Then
            dtm1 = dtm1.AddMilliseconds(-250) ' spolu s Round Up u Ceiling
            dtmTo = dtmTo.AddMilliseconds(-250) ' spolu s Round Up u Ceiling
        ElseIf src.STAMP(Idx) = 1 Then
            dtm1 = dtm1.AddMilliseconds(-250) ' spolu se Round DOWN u FLOOR
            dtmTo = dtmTo.AddMilliseconds(-250) ' spolu se Round DOWN u FLOOR
        Else ' cas z DB se vraci ve smyslu enumPragueTime
            dtm1 = dtm1.AddMilliseconds(+250) ' spolu se Round NEAR u FLOOR
            dtmTo = dtmTo.AddMilliseconds(+250) ' spolu se Round NEAR u FLOOR
        End If

        '--------------------------------
        ' vytvoreni pomoci class
        Dim xls = New ExcelImporter() _
            With {.ExcelFile = strSource, .SheetName = src.VTAB(Idx), .TimeColumn = src.DCOL(Idx)}

        If src.FMT(Idx) = SF_NARROW Then ' narrow
            xls.TagColumn = src.TCOL(Idx)
            xls.ValColumn = src.VCOL(Idx)
            ' nacteni vsech tagu
            xls.ProcessValuesNarrow(dtm1, dtmTo, blnSuccess, False)
        Else

            xls.TagColumn = "TAG"
            xls.ValColumn = "VALUE"
            ' nacteni vsech sloupcu
            xls.ProcessValuesWide(dtm1, dtmTo, blnSuccess, False)
        End If
        ' back read - seznam nactenych sloupcu
        SourceCols = xls.colNames
        SourceTags = xls.tagNames
        SourceVals = xls.tagImports
        xls = Nothing  ' destruction

        If File2Kill <> "" Then
            KillFile(File2Kill)
        End If
        ' No tags means no usable values, so blnSuccess becomes False.
        If SourceTags Is Nothing OrElse SourceTags.Length = 0 Then SourceVals = Nothing
        blnSuccess = (SourceVals IsNot Nothing)
        If blnSuccess Then
            Dim Rows = SourceVals.GetUpperBound(0)
            Dim Cols = SourceVals.GetUpperBound(1) + 1
            ' Only the last dimension grows, which ReDim Preserve allows. E.g. columns 0..8 become
            ' 0..9.
            ReDim Preserve SourceVals(Rows, Cols)
            For i = 0 To Rows
                ' The new column holds the window start as a current-culture date string. It is
                ' the same for every row.
                SourceVals(i, Cols) = dtmBase.ToString ' Date op.stamp
            Next

            ' The result is cached per source index for later per-tag lookups.
            src.SQLite(Idx) = SourceVals
        Else
            src.SQLite(Idx) = Nothing
        End If
        Exit Sub
    End Sub
End Module
End Namespace
