' Reads one value for a tag at a requested time from an import source, with one reader per source
' kind: Excel workbooks, DBF tables, text files, SQL-style and PI or PHD servers, and the history
' database. Most readers first clear their ByRef result and success flag, then derive the period
' ending at the requested time, mostly through GetBegDtm. They return either the latest reading in
' that period or the aggregate named by AgrFun. For Excel, ReadExcelVal chooses a SQLite route or
' an OleDb route; the OleDb route first filters the whole sheet in memory (MergedTable, then
' FilteredTable, cached per source in src.ds, src.dsf and src.rf) and falls back to a SQL query.
Namespace Torlafen.Net
Partial Module M54_Import

  ''' <summary>
  ''' Entry point for Excel sources. When G_Bits is not 32 it takes the SQLite route, which needs
  ''' G_EPPlus. Otherwise it uses OleDb through ReadExcelViaFilter. Any route that ends without
  ''' success and reaches the end of the method falls back to ReadExcelViaSQL.
  ''' </summary>
  Public Sub ReadExcelVal(Idx As Integer,
                          ByVal strTag As String,
                          ByVal DTM2 As Date,
                          ByVal blnLastVal As Boolean,
                          ByVal AgrFun As String,
                          ByRef strMVal As String,
                          ByRef blnSuccess As Boolean)

    Dim DTM1 As Date
    Dim blnXLSX As Boolean
    Dim blnSQLite As Boolean
    Dim txtErr As String
    Dim arrfun() As String, arrfunIdx() As Integer
    Dim OKArr As Boolean
    Dim ArrN As Integer

    strMVal = ""
    blnSuccess = False

    ' The SQLite route takes the period from the requested time itself.
    Dim DTMR As Date = DTM2
    ' DTM2 is passed both as input and as output, so from here on it holds the adjusted end of the
    ' period, and DTM1 holds its start.
    CalcImportDates(Idx, DTM2, DTM1, DTM2)

    blnSQLite = False
    If G_Bits <> 32 Then
      If Not G_EPPlus Then
        txtErr = Msg(1157, -1) & " " & src.ID(Idx) & ": " & vbCrLf
        txtErr = txtErr & Msg(406, -1) & " '" & src.Cnn(Idx) & "'."
        Exit Sub
      End If
      blnSQLite = True
    End If

    If blnSQLite Then

      ' A genuine .xls workbook is converted to .xlsx before any data is read from it on this
      ' route.
      blnXLSX = IsRealXls(src.Cnn(Idx))
      If blnXLSX Then ConvertFormatToXlsx(src.Cnn(Idx))

      ReDim arrfun(9)
      arrfun(0) = "COUNT"
      arrfun(1) = "AVG"
      arrfun(2) = "MIN"
      arrfun(3) = "MAX"
      arrfun(4) = "LAST"
      arrfun(5) = "WAVG"
      arrfun(6) = "SPAN"
      arrfun(7) = "VGAP"
      arrfun(8) = "NGAP"
      arrfun(9) = "SNAP"

      ' Maps each aggregate name to a column of the per-source value array. For example, "AVG" is
      ' at position 1 in arrfun and reads column 2, while "SNAP" (position 9) reads column 5, the
      ' same column as "LAST".
      ReDim arrfunIdx(arrfun.Length - 1)
      arrfunIdx(0) = 1
      arrfunIdx(1) = 2
      arrfunIdx(2) = 3
      arrfunIdx(3) = 4
      arrfunIdx(4) = 5
      arrfunIdx(5) = 6
      arrfunIdx(6) = 7
      arrfunIdx(7) = 8
      arrfunIdx(8) = 9
      arrfunIdx(9) = 5

      ' When the value array for this source already covers DTMR, the answer is looked up in it
      ' without touching the file.
      OKArr = IsValueArrayReady(Idx, DTMR)
      If OKArr Then
        ArrN = GetArrayIdx(0, strTag, src.SQLite(Idx), 0)
        If ArrN > -1 Then
          Dim iVal = GetVectorIdx(0, AgrFun, arrfun)
          If iVal > -1 Then
            ' The row is the tag's row in src.SQLite(Idx), and the column comes from the mapping
            ' above.
            strMVal = src.SQLite(Idx)(ArrN, arrfunIdx(iVal))
            blnSuccess = True
            Exit Sub
          End If
        End If
        ' An unknown tag or aggregate name ends the call unsuccessfully here, which also skips the
        ' SQL fallback at the end.
        Exit Sub
      End If

      ' The stale array is dropped before ReadExcelValsViaSQLite reads the file again for DTMR.
      src.SQLite(Idx) = Nothing
      Dim t0 As Date = Now()

      Call ReadExcelValsViaSQLite(Idx, strTag, DTMR, blnLastVal, AgrFun, strMVal, blnSuccess)

      ViewElapsedTime($"ReadExcelValsSQLite {src.ID(Idx)} ", t0)

    Else

      ' On the OleDb route the workbook connection must already be open for this source, or the
      ' read fails.
      If Not IsExcelOpen(Idx) Then Exit Sub

      ' Both bounds are moved by ShiftBothDatums before DTM2 is handed to the filter or SQL
      ' reader.
      Call ShiftBothDatums(-1, DTM1, DTM2)

      ' "SNAP" skips the in-memory filter and goes straight to ReadExcelViaSQL.
      If AgrFun <> "SNAP" Then
        Dim txfFile As String, xfbFile As String
        Dim checkDestFile As Boolean
        Dim lockedDestFile As Boolean
        With src.Ole(Idx)
          txfFile = .DataSource
          ' The side copy's name repeats the extension: "data.xls" becomes "data.xls.xls".
          xfbFile = txfFile & System.IO.Path.GetExtension(txfFile)
          checkDestFile = False
          lockedDestFile = False
          ' A file is checked for use only when the connection is not open; a busy file is copied,
          ' and a True result from APIFileCopy means the copy can be read.
          If .State <> ConnectionState.Open Then checkDestFile = FileInUse(txfFile)
          If checkDestFile Then
            lockedDestFile = APIFileCopy(txfFile, xfbFile, 0)
            If Not lockedDestFile Then SaveDebug("ReadExcelVal: File """ & txfFile & """ locked, can't read")
          End If
          If checkDestFile AndAlso lockedDestFile Then
            src.Ole(Idx).Close()
            ' The read is redirected to the copy so that the busy original is left alone.
            src.Ole(Idx) = GetOleDbConnection("XLS", xfbFile, "", "", "", Nothing)
          End If
          Call ReadExcelViaFilter(Idx, strTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
          ' After reading the copy, the connection is pointed back at the original and the copy is
          ' deleted. The method then returns without the SQL fallback, whatever the filter read
          ' gave.
          If checkDestFile AndAlso lockedDestFile Then
            src.Ole(Idx).Close()
            src.Ole(Idx) = GetOleDbConnection("XLS", txfFile, "", "", "", Nothing)
            Call KillFile(xfbFile)
            Exit Sub
          End If
        End With
      End If

    End If

    If blnSuccess Then Exit Sub

    Call ReadExcelViaSQL(Idx, strTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)

  End Sub

  Public Sub ReadExcelViaSQL(Idx As Integer,
                             ByVal strTag As String,
                             ByVal DTM2 As Date,
                             ByVal blnLastVal As Boolean,
                             ByVal AgrFun As String,
                             ByRef strMVal As String,
                             ByRef blnSuccess As Boolean)

    Dim strSQL As String
    strMVal = ""
    blnSuccess = False

    ' Narrow sheets (one row per tag, date and value) and other layouts need different SQL, so
    ' each gets its own builder; RetrieveStrValue sets blnSuccess.
    If src.FMT(Idx) = SF_NARROW Then
      strSQL = GetXlsCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
    Else
      strSQL = GetXlsSpecificMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
    End If

    strMVal = RetrieveStrValue(src.Ole(Idx), strSQL, False, blnSuccess)

  End Sub

  ''' <summary>
  ''' Loads the whole sheet into memory once per source and then filters rows for the period. It
  ''' returns the latest row's value when blnLastVal is set, and otherwise the DataTable.Compute
  ''' aggregate named by AgrFun.
  ''' </summary>
  Public Sub ReadExcelViaFilter(Idx As Integer,
                                ByVal strTag As String,
                                ByVal DTM2 As Date,
                                ByVal blnLastVal As Boolean,
                                ByVal AgrFun As String,
                                ByRef strMVal As String,
                                ByRef blnSuccess As Boolean)

    Dim t2 As DataTable
    Dim RowCnt As Integer, valVal As Object
    strMVal = ""
    blnSuccess = False

    Dim dt1 As DataTable = Nothing       ' receiving table for merged results
    Dim lngSeconds As Long = 0L          ' merging time
    Dim strMessage As String = ""        ' error message maybe

    ' Note: merging is done for more column chunks at a time
    ' due to self imposed OleDb restriction on 255 columns in a query 

    Call MergedTable(Idx, dt1, lngSeconds, strMessage)

    ' MergedTable leaves dt1 as Nothing when the file is busy or cannot be opened or read.
    If IsNothing(dt1) Then Exit Sub

    Dim ds1 As New DataSet
    ' A DataTable can belong to only one DataSet, so a table that already has one keeps it instead
    ' of being added to a new one.
    If IsNothing(dt1.DataSet) Then
      ds1.Tables.Add(dt1)
    Else
      ds1 = dt1.DataSet
    End If

    ' Storing the set in src.ds lets MergedTable return it directly on later calls, without
    ' reading the sheet again.
    If Not IsNothing(ds1) Then src.ds(Idx) = ds1 Else Exit Sub

    t2 = Nothing
    Call FilteredTable(Idx, strTag, DTM2, blnLastVal, AgrFun, t2)

    RowCnt = t2.Rows.Count
    If RowCnt = 0 Then Exit Sub

    valVal = ""
    If blnLastVal Then
      Dim dtv As DataView
      dtv = t2.DefaultView
      If src.FMT(Idx) = SF_NARROW Then
        ' After an ascending sort on the date column, the last row of the view is the latest
        ' reading inside the window.
        dtv.Sort = "[" & src.DCOL(Idx) & "] ASC"
        valVal = dtv.Item(RowCnt - 1)(src.VCOL(Idx))
      Else
        dtv.Sort = "[" & src.DCOL(Idx) & "] ASC"
        valVal = dtv.Item(RowCnt - 1)(strTag)
      End If
    Else
      If src.FMT(Idx) = SF_NARROW Then
        ' The expression is built as the aggregate name applied to the column; with AgrFun "AVG"
        ' and value column "Value" it reads "AVG([Value])". AgrFun must therefore be a name that
        ' Compute accepts.
        valVal = t2.Compute(AgrFun & "([" & src.VCOL(Idx) & "])", "")
      Else
        valVal = t2.Compute(AgrFun & "([" & strTag & "])", "")
      End If
    End If

    Try
      ' If Compute found only nulls it returns DBNull, whose text is empty, so success below is
      ' False.
      Dim theType As System.Type = valVal.GetType()
      strMVal = valVal.ToString
      If (theType Is GetType(System.DateTime)) OrElse (theType Is GetType(String)) Then
        'not a numeric type - nothing to replace
      Else
        ' For numeric results, whatever GetDelim returns is replaced by a period; with "," this
        ' turns "12,5" into "12.5".
        strMVal = strMVal.Replace(GetDelim(), ".")
      End If
    Catch ex As Exception
      'not a numeric type - nothing to replace
    End Try

    blnSuccess = Not strMVal = ""

  End Sub

  ''' <summary>
  ''' Returns the whole sheet of the source as one table. It reuses src.ds(Idx) when that is set,
  ''' and otherwise reads the sheet through OleDb in column chunks that MergeTablesByIndex joins.
  ''' The wait cursor is restored on every exit from the read path.
  ''' </summary>
  Public Sub MergedTable(Idx As Integer,
                         ByRef dtMerged As DataTable,
                         ByRef Seconds As Long,
                         ByRef Message As String)

    dtMerged = Nothing
    Seconds = 0L
    Message = ""

    If Not IsNothing(src.ds(Idx)) Then
      dtMerged = src.ds(Idx).Tables(0)
    Else
      CursorWait2Current()

      Dim connection As OleDb.OleDbConnection = src.Ole(Idx)
      If connection.State <> ConnectionState.Open Then
        ' check to find if the file is in use
        Dim inUse = FileInUse(connection.DataSource)
        ' A closed connection to a file that is in use is not opened; dtMerged stays Nothing and
        ' Message stays empty.
        If inUse Then
          CursorDefault2Current()
          Exit Sub
        End If
        Try
          Call connection.Open()
        Catch ex As Exception
          Message = ex.Message
          CursorDefault2Current()
          Exit Sub
        End Try
      End If

      ' scan the Excel tab in chunks of columns ( max 255 per table )
      ' and create a table for each chunk

      Dim tableIdx As Integer = -1  ' current scanned table
      Dim colCount As Integer = 0   ' current scanned table column count
      Dim colName As String = "A"     ' 1st column of next scan
      ' The first range covers columns A through column 255, so the first query is "SELECT * FROM
      ' [Tab$A:IU]".
      Dim colNameAA As String = ConvertColNumberToLetter(255)
      Dim arrTabs(-1) As DataTable


      ' PlusChar is given the tab name and "$", since OleDb sheet ranges are written as
      ' [Tab$A:IU].
      Dim tabName = PlusChar(src.VTAB(Idx), "$")

      While True 'for each 255 columns chunk in the same tab

        Dim strSQL As String = "SELECT * FROM [" &
                                tabName &
                                colName & ":" &
                                colNameAA & "] "

        Dim oleAdapter As New OleDb.OleDbDataAdapter(strSQL, connection)
        Dim ds As New DataSet

        Try
          ' A failing query ends the read with the driver's message, and no partial merge is
          ' returned.
          Call oleAdapter.Fill(ds)
        Catch ex As Exception
          Message = ex.Message
          CursorDefault2Current()
          Exit Sub
        End Try

        Dim dt = ds.Tables(0)

        colCount = dt.Columns.Count

        If colCount > 0 Then

          tableIdx = tableIdx + 1

          ReDim Preserve arrTabs(tableIdx)
          arrTabs(tableIdx) = dt

          ' end of scanned sheet ?
          If colCount < 255 Then
            ' A chunk narrower than 255 columns means the sheet has no more columns to read.
            Exit While
          Else '   another 255 to scan?
            ' The next chunk starts at column 256 when tableIdx is 0, then at 511, and so on.
            colName = ConvertColNumberToLetter(((255 * (tableIdx + 1)) + 1))
            colNameAA = ConvertColNumberToLetter(((255 * (tableIdx + 2)) + 1))
          End If

        End If

      End While

      Call MergeTablesByIndex(arrTabs, dtMerged)

      CursorDefault2Current()
    End If

  End Sub

  ''' <summary>
  ''' Builds a DataTable.Select filter for the tag and period and returns the matching rows in t2. A
  ''' latest-value read takes (DTM1, DTM2], and an aggregate takes [DTM1, DTM2). The last filter
  ''' text and its result are kept per source, so repeating a call reuses the result.
  ''' </summary>
  Public Sub FilteredTable(Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date, ByVal blnLastVal As Boolean, ByVal AgrFun As String, ByRef t2 As DataTable)

    Dim DTM1 As Date, BegDtm As String, EndDtm As String
    Dim strFilter As String
    Dim strTagEsc As String

    DTM1 = GetBegDtm(DTM2)

    ' Select parses #...# date literals with invariant, month-first rules, so the bounds are
    ' written in US order.
    BegDtm = USDateTimeStr(DTM1) 'cannot use InternalDateStr
    EndDtm = USDateTimeStr(DTM2)

    ' Single quotes are doubled for the quoted literal, so the tag A'B becomes 'A''B'.
    strTagEsc = Replace(strTag, "'", "''")

    t2 = Nothing
    strFilter = ""
    If blnLastVal Then
      ' Only narrow sheets need a tag condition, because in other layouts the tag is a column
      ' name.
      If src.FMT(Idx) = SF_NARROW Then
        strFilter = "[" & src.TCOL(Idx) & "]='" & strTagEsc & "' AND [" & src.DCOL(Idx) & "]>#" & BegDtm & "# AND [" & src.DCOL(Idx) & "]<=#" & EndDtm & "# "
      Else
        strFilter = "[" & src.DCOL(Idx) & "]>#" & BegDtm & "# AND [" & src.DCOL(Idx) & "]<=#" & EndDtm & "# "
      End If
    Else
      If src.FMT(Idx) = SF_NARROW Then
        strFilter = "[" & src.TCOL(Idx) & "]='" & strTagEsc & "' AND [" & src.DCOL(Idx) & "]>=#" & BegDtm & "# AND [" & src.DCOL(Idx) & "]<#" & EndDtm & "# "
      Else
        strFilter = "[" & src.DCOL(Idx) & "]>=#" & BegDtm & "# AND [" & src.DCOL(Idx) & "]<#" & EndDtm & "# "
      End If
    End If

    ' Reuse depends only on the filter text, so a new src.ds for the same filter still returns the
    ' earlier rows.
    If src.rf(Idx) = strFilter Then
      t2 = src.dsf(Idx).Tables(0)
    Else
      Dim dtr() As DataRow = src.ds(Idx).Tables(0).Select(strFilter)
      Dim RowCnt As Integer = dtr.Length
      Dim dsf As New DataSet
      ' Clone copies only the schema, and ImportRow then copies each selected row into the empty
      ' table.
      dsf = src.ds(Idx).Clone()
      t2 = dsf.Tables(0)
      For i = 0 To RowCnt - 1
        t2.ImportRow(dtr(i))
      Next
      src.rf(Idx) = strFilter
      src.dsf(Idx) = dsf
    End If

  End Sub

  ''' <summary>
  ''' Reads from a DBF source. Narrow sources use the connection string as it stands, while other
  ''' layouts build a per-period file path. With blnWholeRow set, IsQuaberoRowProcessed fills both
  ''' strMVal and the vntMVal array from one query.
  ''' </summary>
  Public Sub ReadDBFVal(Idx As Integer,
                        ByVal strTag As String,
                        ByVal DTM2 As Date,
                        ByVal blnLastVal As Boolean,
                        ByVal blnWholeRow As Boolean,
                        ByVal AgrFun As String,
                        ByRef strMVal As String,
                        ByRef vntMVal() As String,
                        ByRef blnSuccess As Boolean)

    Dim DTM1 As Date, filTab As String, cnString As String
    Dim strSQL As String
    strMVal = ""
    vntMVal = Nothing
    blnSuccess = False

    DTM1 = GetBegDtm(DTM2)

    If src.FMT(Idx) = SF_NARROW Then
      cnString = src.Cnn(Idx)
    Else
      ' Mid is one-based, so this takes the second character of VTAB; for "XA" it is "A".
      filTab = Mid(src.VTAB(Idx), 2, 1)
      cnString = GetPathDbf(filTab, src.Cnn(Idx), DTM1)
    End If
    If Not IsDbfOpen(Idx, cnString) Then Exit Sub

    If src.FMT(Idx) = SF_NARROW Then
      strSQL = GetDbfCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
    Else
      strSQL = GetDbfChemplantMValSQL(Idx, strTag, DTM2, blnWholeRow)
      If blnWholeRow Then
        If IsQuaberoRowProcessed(src.Ole(Idx),
                                   strSQL,
                                   blnLastVal,
                                   AgrFun,
                                   strMVal,
                                   vntMVal) Then
          blnSuccess = True
        End If
        ' A whole-row read never falls through to the single-value query below.
        Exit Sub
      End If
    End If

    strMVal = RetrieveStrValue(src.Ole(Idx), strSQL, False, blnSuccess)

  End Sub

  Public Sub ReadTXTValOld(Idx As Integer,
                           ByVal strTag As String,
                           ByVal DTM2 As Date,
                           ByVal blnLastVal As Boolean,
                           ByVal AgrFun As String,
                           ByRef strMVal As String,
                           ByRef blnSuccess As Boolean)

    Dim strSQL As String
    strMVal = ""
    blnSuccess = False

    ' Only narrow text sources are supported; other layouts beep and return unsuccessfully.
    If Not IsTextOpen(Idx) Then Exit Sub
    If src.FMT(Idx) = SF_NARROW Then
      strSQL = GetTxtCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
    Else
      ErrBeep()
      Exit Sub
    End If
    strMVal = RetrieveStrValue(src.Ole(Idx), strSQL, False, blnSuccess)

  End Sub

  Public Sub ReadINServerVal(Idx As Integer,
                             ByVal strTag As String,
                             ByVal DTM2 As Date,
                             ByVal blnLastVal As Boolean,
                             ByVal AgrFun As String,
                             ByRef strMVal As String,
                             ByRef blnSuccess As Boolean)

    Dim strSQL As String
    strMVal = ""
    blnSuccess = False

    ' Only narrow sources are read; other layouts beep three times and return unsuccessfully.
    If Not IsSQLServerOpen(Idx, "", "") Then Exit Sub
    If src.FMT(Idx) = SF_NARROW Then
      strSQL = GetINServerCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
    Else
      ErrBeep() : ErrBeep() : ErrBeep()
      Exit Sub
    End If
    strMVal = RetrieveStrValue(src.Ole(Idx), strSQL, False, blnSuccess)

  End Sub

  ''' <summary>
  ''' Reads from a PI server: an aggregate over the period, or a snapshot when blnLastVal is set.
  ''' Any runtime error jumps to L0 and returns with the outputs as they are at that point.
  ''' </summary>
  Public Sub ReadPIServerVal(Idx As Integer,
                             ByVal strTag As String,
                             ByVal DTM2 As Date,
                             ByVal blnLastVal As Boolean,
                             ByVal AgrFun As String,
                             ByRef strMVal As String,
                             ByRef blnSuccess As Boolean)

    Dim PITVal As PIVAL

    On Error GoTo L0
    ' This check runs before the outputs are cleared, so on this exit strMVal and blnSuccess keep
    ' the caller's values.
    If CFG.PISDK <> 0 Then Exit Sub

    Dim DTM1 As Date
    Dim j As Integer
    Dim PTNo As Integer
    Dim p(5) As Integer
    strMVal = ""
    blnSuccess = False

    If src.FMT(Idx) <> SF_NARROW Then
      ErrBeep()
      Exit Sub
    End If

    strTag = Trim(strTag)
    If strTag = "" Then Exit Sub

    If Not IsValidPIServer(Nothing, Idx, "", "RCN7") Then Exit Sub

    PTNo = GetPointNumber(strTag)
    ' A point number of 0 means the tag could not be resolved, and nothing is read.
    If PTNo = 0 Then Exit Sub

    DTM1 = GetBegDtm(DTM2)

    If Not blnLastVal Then
      ' MakePITime expects the parts in the order month, day, year, hour, minute, second.
      p(0) = Month(DTM1) : p(1) = DTM1.Day : p(2) = Year(DTM1)
      p(3) = Hour(DTM1) : p(4) = Minute(DTM1) : p(5) = Second(DTM1)
      PITVal.Timevalue1 = MakePITime(p)

      p(0) = Month(DTM2) : p(1) = DTM2.Day : p(2) = Year(DTM2)
      p(3) = Hour(DTM2) : p(4) = Minute(DTM2) : p(5) = Second(DTM2)
      PITVal.Timevalue2 = MakePITime(p)

      ' A non-zero result from GetSummary is a failure; the tag and point number are logged to
      ' help trace it.
      j = GetSummary(AgrFun, PTNo, PITVal)
      If j <> 0 Then
        SaveDebug("[ Tag name: '" & strTag & "'" & "; point number: " & PTNo & " ]")
        Exit Sub
      End If
      ' A summary with no good data counts as no value.
      If PITVal.PercGood = 0 Then Exit Sub
    Else
      p(0) = Month(DTM2) : p(1) = DTM2.Day : p(2) = Year(DTM2)
      p(3) = Hour(DTM2) : p(4) = Minute(DTM2) : p(5) = Second(DTM2)
      j = GetSnapshot(PTNo, PITVal)
      If j <> 0 Then
        SaveDebug("[ Tag name: '" & strTag & "'" & "; point number: " & PTNo & " ]")
        Exit Sub
      End If
      ' A non-zero snapshot status counts as no value.
      If PITVal.Status Then Exit Sub
    End If

    ' Str always writes a period as the decimal separator and puts a space before positive
    ' numbers, which Trim removes.
    strMVal = Trim(Str(PITVal.Value))
    blnSuccess = True

L0:
  End Sub

  Public Sub ReadPHDServerVal(Idx As Integer,
                              ByVal strTag As String,
                              ByVal DTM2 As Date,
                              ByVal blnLastVal As Boolean,
                              ByVal AgrFun As String,
                              ByRef strMVal As String,
                              ByRef blnSuccess As Boolean)

    On Error GoTo L0
    strMVal = ""
    blnSuccess = False

    If src.FMT(Idx) = SF_NARROW Then
      If Not blnLastVal Then
        If Not IsPHDValueRead(Idx, strTag, DTM2, AgrFun, strMVal) Then Exit Sub
      Else
        ' In latest-value mode AgrFun is replaced by "LAST".
        If Not IsPHDValueRead(Idx, strTag, DTM2, "LAST", strMVal) Then Exit Sub
      End If
    Else
      ErrBeep() : ErrBeep() : ErrBeep()
      Exit Sub
    End If

    blnSuccess = Not strMVal = ""

L0:
  End Sub

#Region "History2"

  ''' <summary>
  ''' Reads from the history database. The SQL builder is chosen by blnLastVal over the period
  ''' ending at Datum2, and Retrieve4StrValues_JET fills the type, value, unit and error text.
  ''' </summary>
  Public Function IsHistValueRead_Tag4(ByVal TheTag As String,
                                    ByVal Datum2 As Date,
                                    ByVal blnLastVal As Boolean,
                                    ByVal ValCol As String,
                                    ByRef strVType As String,
                                    ByRef strMVal As String,
                                    ByRef strMUnit As String,
                                    ByRef strErr As String) As Boolean

    Dim DTM1 As Date

    Dim strSQL As String
    strVType = ""
    strMVal = ""
    strMUnit = ""
    Dim blnSuccess As Boolean = False

    If Not IsHistOpen() Then Return False

    DTM1 = GetBegDtm(Datum2)

    If Not blnLastVal Then
      strSQL = GetHist2ValueTagSQL(TheTag, DTM1, Datum2, ValCol)
    Else
      strSQL = GetHist2LValueTagSQL(TheTag, DTM1, Datum2, ValCol)
    End If

    Retrieve4StrValues_JET(HDB.Ole, strSQL, False, strVType, strMVal, strMUnit, strErr, blnSuccess, False)

    ' The result is the flag Retrieve4StrValues_JET leaves in blnSuccess, not a test of strMVal.
    Return blnSuccess

  End Function

  ''' <summary>
  ''' Same read by query type and ids instead of a tag name, with one SQL builder that takes
  ''' blnLastVal itself. strMType is not cleared here, so on the early exit it keeps the caller's
  ''' value, and the function returns False.
  ''' </summary>
  Public Function IsHistValueRead_Var4(ByVal QTP As String,
                                        ByVal QID As Integer,
                                        ByVal CID As Integer,
                                        ByVal Datum2 As Date,
                                        ByVal blnLastVal As Boolean,
                                        ByVal AgrFun As String,
                                        ByVal ValCol As String,
                                        ByRef strMType As String,
                                        ByRef strMVal As String,
                                        ByRef strMUnit As String,
                                        ByRef strErr As String) As Boolean

    Dim DTM1 As Date
    Dim strSQL As String
    strMVal = ""
    strMUnit = ""
    Dim blnSuccess As Boolean = False

    If Not IsHistOpen() Then Exit Function

    DTM1 = GetBegDtm(Datum2)

    strSQL = GetHist2ValueVarSQL(QTP, QID, CID, DTM1, blnLastVal, ValCol)

    Retrieve4StrValues_JET(HDB.Ole, strSQL, False, strMType, strMVal, strMUnit, strErr, blnSuccess, False)

    Return blnSuccess

  End Function

#End Region

  ''' <summary>
  ''' Reads from a text source loaded into TSRC(IdxS) for the period. With no time column it takes
  ''' the tag's value from the matching row. Otherwise it averages the numeric values in the window,
  ''' or, when blnLastVal is set, returns the latest valid reading.
  ''' </summary>
  Public Sub ReadTXTVal(IdxS As Integer,
                        ByVal TheTag As String,
                        ByVal DTM2 As Date,
                        ByVal blnLastVal As Boolean,
                        ByVal AgrFun As String,
                        ByRef strMVal As String,
                        ByRef blnSuccess As Boolean)

    strMVal = ""
    blnSuccess = False

    Dim i As Integer
    Dim DTM1 As Date
    Dim iDtmCol As Integer, iTagCol As Integer, iValCol As Integer
    Dim strDtmCol As String = Nothing, strTagCol As String = Nothing, strValCol As String = Nothing

    Try
      ' UBound throws on an unset TSRC, which is then created with a single entry.
      i = UBound(TSRC, 1)
    Catch ex As Exception
      ReDim TSRC(0)
    End Try

    DTM1 = GetBegDtm(DTM2)
    ReadTxtArray(IdxS, src.VTAB(IdxS), DTM1)
    If Not FilePresent(TSRC(IdxS).File) Then Exit Sub

    TxtFileColumns(IdxS, iDtmCol, strDtmCol, iTagCol, strTagCol, iValCol, strValCol)
    ' A column index of 0 means that column was not found in the file.
    If iTagCol = 0 OrElse iValCol = 0 Then Exit Sub

    If strDtmCol = "" Then
      ' no time column - value of the tag found in the first column
      i = GetVectorIdx(1, TheTag, TSRC(IdxS).FirstCol)
      ' Only a match past position 1 is used, because row 1 holds the column headers.
      If i > 1 Then
        strMVal = Trim(OdstranBileZnaky(TSRC(IdxS).Data(i, iValCol)))
        blnSuccess = True
      End If
      Exit Sub
    End If

    Dim nRows As Integer = UBound(TSRC(IdxS).Row, 1)
    Dim strRowTag As String
    Dim dtmLast As Date
    Dim dtmRow As Date
    Dim dblVal As Double
    Dim strVal As String
    Dim nVal As Integer
    Dim arrDtm() As String, arrVal() As String
    Dim arrIdx() As Integer = Nothing
    Dim nOK As Integer
    Dim dblNum As Double

    Select Case blnLastVal
      Case False
        ReDim arrDtm(0)
        ReDim arrVal(0)
        nVal = -1
        Dim dblSum As Double
        Dim dtmVal As Date
        For i = 2 To nRows
          ' Row tags are upper-cased before comparing, so TheTag must already be upper case to
          ' match.
          strRowTag = TSRC(IdxS).Data(i, iTagCol).ToUpper()
          If strRowTag = TheTag Then
            dtmVal = GetWinDateTime(TSRC(IdxS).Data(i, iDtmCol), False)
            nVal = nVal + 1
            ReDim Preserve arrDtm(nVal)
            ReDim Preserve arrVal(nVal)
            arrDtm(nVal) = IsoDateTimeStr(dtmVal)
            arrVal(nVal) = Trim(OdstranBileZnaky(TSRC(IdxS).Data(i, iValCol)))
          End If
        Next
        If nVal < 0 Then Exit Sub

        ' SortVector returns the sorted order in arrIdx, and the loop below uses it to rebuild
        ' both arrays from copies.
        SortVector(0, arrDtm, arrIdx)
        Dim arrDtm0() As String = arrDtm.Clone(), arrVal0() As String = arrVal.Clone()
        For i = 0 To nVal
          nRows = arrIdx(i)
          arrDtm(i) = arrDtm0(nRows) : arrVal(i) = arrVal0(nRows)
        Next

        nOK = -1
        ' STAMP 0 keeps [DTM1, DTM2) and STAMP 2 keeps (DTM1, DTM2]; with any other STAMP, nOK
        ' stays -1 and no value is returned.
        If src.STAMP(IdxS) = 0 Then
          For i = 0 To nVal
            If CDate(arrDtm(i)) >= DTM1 AndAlso CDate(arrDtm(i)) < DTM2 Then
              nOK = nOK + 1
              ' Values in the window are packed to the front; because nOK never passes i, no
              ' unread entry is overwritten.
              arrVal(nOK) = arrVal(i)
            End If
          Next
        ElseIf src.STAMP(IdxS) = 2 Then
          For i = 0 To nVal
            If CDate(arrDtm(i)) > DTM1 AndAlso CDate(arrDtm(i)) <= DTM2 Then
              nOK = nOK + 1
              arrVal(nOK) = arrVal(i)
            End If
          Next
        End If
        If nOK < 0 Then Exit Sub

        ReDim Preserve arrVal(nOK)
        nOK = 0
        dblSum = 0
        For i = 0 To UBound(arrVal, 1)
          ' Entries that are not numbers are left out of both the sum and the count; for "1", "x"
          ' and "3", the sum is 4 over 2 values, giving "2".
          If IsAppDbl(arrVal(i), dblNum) Then
            nOK = nOK + 1
            dblSum = dblSum + dblNum
          End If
        Next
        If nOK = 0 Then Exit Sub

        strMVal = Trim(Str(dblSum / nOK))
        blnSuccess = Not strMVal = ""

      Case True
        ' The last reading of the step's window, kept as above: STAMP 0 [DTM1, DTM2), else
        ' (DTM1, DTM2]. Rows may come in any time order; because of <= a later row with an equal
        ' time wins. Non-numbers and missing values are skipped.
        dtmLast = Date.MinValue
        For i = 2 To nRows
          strRowTag = TSRC(IdxS).Data(i, iTagCol).ToUpper()
          If strRowTag = TheTag Then
            dtmRow = GetWinDateTime(TSRC(IdxS).Data(i, iDtmCol), False)
            If dtmLast <= dtmRow AndAlso If(src.STAMP(IdxS) = 0, dtmRow >= DTM1 AndAlso dtmRow < DTM2, dtmRow > DTM1 AndAlso dtmRow <= DTM2) Then
              strVal = Trim(OdstranBileZnaky(TSRC(IdxS).Data(i, iValCol)))
              If IsAppDbl(strVal, dblVal) AndAlso Not IsValMissing(dblVal) Then
                strMVal = strVal
                dtmLast = dtmRow
                blnSuccess = True
              End If
            End If
          End If
        Next
    End Select

  End Sub

End Module
End Namespace
