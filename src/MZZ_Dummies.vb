' Test and helper routines that time value reads for a source index, move tabular data between
' grids, DataSets, Excel files and office documents, read historical values at timestamps and
' write a block of values into an Access table. The timing subs set BDT.BalStep from the requested
' window, call ReadExcelValsViaSQLite, IsValueImported or ReadSQLServerVals, and report through
' ViewElapsedTime. ReadSQLServerVals fetches every tag's aggregates for one time in a single block
' read and keeps that array in src.SQLite(Idx) only when the requested value was found.
' TestCteniSQLServeru clears that slot before and after its read so its reported row count
' reflects only that call. The office routines drive the suite by late binding through its UNO
' service manager and share ConvertToUrl and MakePropertyValue.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Torlafen.Net
Namespace Torlafen.Net
Module MZZ_Dummies

  'Dá se říct, že na odzkoušení pracovní verze
  Public Sub TestCacheExcelu()

    '-----------------------------------------------------------------------------------------------------
    'procedura slouží k testu načitání z cachí
    '-----------------------------------------------------------------------------------------------------

    'kontrola načtení zdrojů
    If src.n = 0 Then ReadSources("", "")

    ' The same two sources are each read twice with identical tag and ten-minute window, then
    ' CloseOneSrcCaches(29) runs and both are read again, so the elapsed times printed by each
    ' call can be compared across repeats and after the close.
    Call UseExcelImporter(29, Tag:="F1", Date1:="2015-01-01 00:00:00", Date2:="2015-01-01 00:10:00")
    Call UseExcelImporter(27, Tag:="F1", Date1:="2015-01-01 00:00:00", Date2:="2015-01-01 00:10:00")
    Call UseExcelImporter(29, Tag:="F1", Date1:="2015-01-01 00:00:00", Date2:="2015-01-01 00:10:00")
    Call UseExcelImporter(27, Tag:="F1", Date1:="2015-01-01 00:00:00", Date2:="2015-01-01 00:10:00")
    Call CloseOneSrcCaches(29)
    Call UseExcelImporter(29, Tag:="F1", Date1:="2015-01-01 00:00:00", Date2:="2015-01-01 00:10:00")
    Call UseExcelImporter(27, Tag:="F1", Date1:="2015-01-01 00:00:00", Date2:="2015-01-01 00:10:00")

  End Sub
  ''' <summary>
  ''' Times two identical AVG reads of tag F1 for source index 27, the second labelled Read Cache so
  ''' its time can be set against the first.
  ''' </summary>
  Public Sub TestCteniExcelu()

    'SrcIndex(platí pro většinu procedur,tak je to takhle i tady,kvuli srozumitelnosti)
    Dim SrcIndex As Integer
    Dim Tag As String
    Dim Beg As String
    Dim Date2 As String
    Dim Recalc As Boolean
    Dim CalcRange As Boolean
    'Promenne pro zjisteni a vypis casu
    Dim Dtm0 As DateTime
    'Důležitá proměnná,pokud se čte ze sqlite,má hodnotu true
    Dim iSQLITE As Boolean
    'Soucet hodnot
    Dim sum As String
    'reader
    Dim Reader As SQLiteReader

    'kontrola načtení zdrojů
    If src.n = 0 Then ReadSources("", "")

    sum = ""
    'Důležitá proměnná,občas můžete vidět v kodu a takhle se používá
    iSQLITE = False

    ' Zdroj Breno
    SrcIndex = 27
    Tag = "F1"
    Beg = "2015-01-01 00:00:00"
    Date2 = "2015-01-01 00:10:00"

    'Jiné nastavení proměnných podle promněnných
    'Ve smyslu,že se hledají jen hodnoty,a nepřepočítávají se žádná pole
    Recalc = False
    CalcRange = True
    ' BalStep becomes the window length in minutes: from 00:00:00 to 00:10:00 DateDiff gives 10.
    BDT.BalStep = CInt(DateDiff(Microsoft.VisualBasic.DateInterval.Minute, CDate(Beg), CDate(Date2)))
    Dtm0 = Now
    ' Only Date2, the end of the window, is passed; the window length reaches the reader through
    ' BDT.BalStep set just above, so the two must be set in this order.
    ReadExcelValsViaSQLite(SrcIndex, Tag, Date2, False, "AVG", sum, iSQLITE)
    Debug.Print(sum)
    ViewElapsedTime(String.Format("ReadExcelValsViaSQLite {0} ", src.ID(SrcIndex)), Dtm0)

    Dtm0 = Now
    Dim ExcelImporter2 As ExcelImporter
    ExcelImporter2 = New ExcelImporter
    ExcelImporter2.PametovyIndex = Nothing
    ' Same arguments as the first read, so any difference in the printed time comes from state
    ' left by that first call.
    ReadExcelValsViaSQLite(SrcIndex, Tag, Date2, False, "AVG", sum, iSQLITE)
    Debug.Print(sum)
    ViewElapsedTime(String.Format("Read Cache {0} ", src.ID(SrcIndex)), Dtm0)

    Dim blnSuccess As Boolean = False

  End Sub
  ''' <summary>
  ''' Times one AVG read of Tag for source SrcIdx: BalStep is set to the Date1 to Date2 span in
  ''' minutes, only Date2 goes to the reader, and the result and elapsed time are printed. Both
  ''' dates must be strings CDate can parse, or the conversion throws.
  ''' </summary>
  Public Sub UseExcelImporter(ByVal SrcIdx As Integer, ByVal Tag As String, ByVal Date1 As String, ByVal Date2 As String)

    Dim Dtm0 As DateTime
    Dim iSQLITE As Boolean
    Dim sumh As String

    iSQLITE = False
    sumh = ""

    BDT.BalStep = CInt(DateDiff(Microsoft.VisualBasic.DateInterval.Minute, CDate(Date1), CDate(Date2)))
    Dtm0 = Now
    ReadExcelValsViaSQLite(SrcIdx, Tag, Date2, False, "AVG", sumh, iSQLITE)
    Debug.Print(sumh)
    ViewElapsedTime(String.Format("ReadExcelValsViaSQLite {0} ", src.ID(SrcIdx)), Dtm0)

  End Sub
  ''' <summary>
  ''' Times repeated IsValueImported calls for one tag at DTM2, then one block read through
  ''' ReadSQLServerVals, reporting the upper bound of the cached array as the tag count.
  ''' </summary>
  Public Sub TestCteniSQLServeru(SrcIdx As Integer, TagName As String, DTM2 As Date)

    '-----------------------------------------------------------------------------------------------------
    'procedura slouží k testu načitání z cachí
    '-----------------------------------------------------------------------------------------------------
    Dim strMVal As String
    Dim blnSuccess As Boolean
    Dim Dtm0 As DateTime

    Dim run As Integer
    Dim runs As Integer
    Dim bs0 As Integer

    'kontrola načtení zdrojů
    If src.n = 0 Then ReadSources("", "")
    If TRG.n = 0 Then ReadTargets("")

    'zrychleni testu
    bs0 = BDT.BalStep

    Select Case SrcIdx
      Case 110
        runs = 663
        BDT.BalStep = 120
      Case 73
        runs = 1182
        BDT.BalStep = 180
    End Select
    ' With runs set to 0 here, the loop below executes exactly once whichever case matched above,
    ' and the report says 1x.
    runs = 0

    Dtm0 = Now

    Dtm0 = Now
    strMVal = ""
    For run = 0 To runs
      IsValueImported(SrcIdx, TagName, DTM2, False, False, "AVG", strMVal, Nothing)
    Next run
    ViewElapsedTime(String.Format("IsValueImported {0}  {1}x", src.ID(SrcIdx), runs + 1), Dtm0)

    Dtm0 = Now
    strMVal = ""
    blnSuccess = False
    ' The slot is emptied first, so after the call it is non-Nothing only if this read succeeded,
    ' which the upper-bound check below relies on.
    src.SQLite(SrcIdx) = Nothing
    ReadSQLServerVals(SrcIdx, TagName, DTM2, False, "AVG", strMVal, blnSuccess)
    BDT.BalStep = bs0
    Dim i_ubnd As Integer = 0
    If src.SQLite(SrcIdx) IsNot Nothing Then
      i_ubnd = src.SQLite(SrcIdx).GetUpperBound(0)
    End If
    ViewElapsedTime(String.Format("ReadSQLServerVals {0} {1} tagu", src.ID(SrcIdx), i_ubnd), Dtm0)

    ' The block is dropped again so the test leaves no cached array for this source.
    src.SQLite(SrcIdx) = Nothing

  End Sub

  ''' <summary>
  ''' Writes a single tag value at DTM2 by wrapping name and value in one-element arrays for
  ''' SaveSQLServerValsEnBlock, with target index 0.
  ''' </summary>
  Public Sub TestZapisuSQLServeru(IdxS As Integer, TagName As String, DTM2 As Date, TagValue As Double)

    Dim blnSuccess As Boolean = False
    Dim IdxT As Integer = 0
    Call SaveSQLServerValsEnBlock(IdxS, IdxT, New String() {TagName}, DTM2, New Double() {TagValue}, blnSuccess)

  End Sub
  ''' <summary>
  ''' Looks up one aggregate of strTag at DTM2 from a block read of all tags of source Idx. Rows of
  ''' VarVal are tags and columns 1 to 5 hold COUNT, AVG, MIN, MAX and LAST as strings; blnLastVal
  ''' forces LAST. Success needs a non-empty value, and only then is the whole block kept in
  ''' src.SQLite(Idx); a failed block read clears that slot.
  ''' </summary>
  Public Sub ReadSQLServerVals(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date, ByVal blnLastVal As Boolean, AgrFun As String, ByRef strMVal As String, ByRef blnSuccess As Boolean)

    Dim dic As System.Collections.Generic.Dictionary(Of String, Integer)
    Dim i_ubnd As Integer
    Dim i_Tag As Integer

    strMVal = ""
    blnSuccess = False

    ' Start empty; ReadSQLServerValsEnBlock is given them to fill, and VarVal's first dimension is
    ' read afterwards as the row count.
    Dim VarNm(-1) As String
    Dim VarVal(-1, -1) As String

    Call ReadSQLServerValsEnBlock(Idx, DTM2, Nothing, VarNm, VarVal, blnSuccess)

    If Not blnSuccess Then
      strMVal = ""
      src.SQLite(Idx) = Nothing
      Exit Sub
    End If

    ' Names are stored upper-cased; Dictionary.Add throws on a repeated key, so two tags differing
    ' only in case make this sub raise an exception. VarNm must have at least as many entries as
    ' VarVal has rows.
    dic = New System.Collections.Generic.Dictionary(Of String, Integer)

    i_ubnd = VarVal.GetUpperBound(0)

    For i As Integer = 0 To i_ubnd
      dic.Add(VarNm(i).ToUpper, i)
    Next

    ' Upper-casing lets "avg" match; any name other than the five cases leaves strMVal empty and
    ' so reports failure.
    AgrFun = AgrFun.ToUpper
    If blnLastVal Then AgrFun = "LAST"

    ' A negative position is treated as not found: the sub returns with blnSuccess False and
    ' src.SQLite(Idx) unchanged.
    i_Tag = GetItemPosition(0, strTag, VarNm)
    If i_Tag < 0 Then
      blnSuccess = False
      Exit Sub
    End If

    Select Case AgrFun
      Case "COUNT"
        strMVal = VarVal(i_Tag, 1)
      Case "AVG"
        strMVal = VarVal(i_Tag, 2)
      Case "MIN"
        strMVal = VarVal(i_Tag, 3)
      Case "MAX"
        strMVal = VarVal(i_Tag, 4)
      Case "LAST"
        strMVal = VarVal(i_Tag, 5)
    End Select

    ' A Nothing cell is turned into an empty string so the comparison below counts it as missing.
    If strMVal Is Nothing Then strMVal = ""

    blnSuccess = (strMVal <> "")

    ' Caching only on success means src.SQLite(Idx) holds either the last block that yielded a
    ' value or whatever it held before an unsuccessful lookup.
    If blnSuccess Then
      src.SQLite(Idx) = VarVal
    End If

  End Sub

  Function BDT_Load800(ByVal strFileBDT As String) As Boolean

  End Function
  Function BDT_Load803(ByVal strFileBDT As String) As Boolean

  End Function
  Function BDT_Load815(ByVal strFileBDT As String) As Boolean

  End Function
  Function BDT_Load816(ByVal strFileBDT As String) As Boolean

  End Function
  Function BDT_Load822(ByVal strFileBDT As String) As Boolean

  End Function

  ''' <summary>
  ''' Copies a grid into a new interop workbook: header texts go to sheet row 1 and grid cell (c, r)
  ''' to sheet row r + 2, column c + 1, so cell (0, 0) lands in Cells(2, 1). The workbook is saved,
  ''' closed and the application quit before the COM references are passed to ReleaseObject.
  ''' </summary>
  Private Sub cmdExcel_Click(ByVal grdVar As DataGridView)
    Dim oXlApp As Microsoft.Office.Interop.Excel.Application
    Dim oXlBooks As Microsoft.Office.Interop.Excel.Workbook
    Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
    ' Missing.Value stands for an omitted optional COM argument to Workbooks.Add.
    Dim oMissing As Object = System.Reflection.Missing.Value

    oXlApp = New Microsoft.Office.Interop.Excel.Application()
    oXlBooks = oXlApp.Workbooks.Add(oMissing)
    oSheet = oXlBooks.Sheets("sheet1")

    Dim c As Integer, r As Integer, k As Integer
    For r = 0 To grdVar.RowCount - 1
      For c = 0 To grdVar.ColumnCount - 1
        For k = 1 To grdVar.Columns.Count
          oSheet.Cells(1, k).Value = grdVar.Columns(k - 1).HeaderText
          oSheet.Cells(r + 2, c + 1).Value = Convert.ToString(grdVar(c, r).Value)
        Next
      Next
    Next

    oSheet.SaveAs("D:\vbexcel.xlsx")
    oXlBooks.Close()
    oXlApp.Quit()

    ReleaseObject(oXlApp)
    ReleaseObject(oXlBooks)
    ReleaseObject(oSheet)

    MsgBox("You can find the file D:\vbexcel.xlsx")
  End Sub
  ''' <summary>
  ''' Builds a DataSet with one table named Main whose columns take the grid column names and whose
  ''' rows copy each cell value by column index. Any exception is shown in a message box and Nothing
  ''' is returned, so callers must test the result for Nothing.
  ''' </summary>
  Public Function DatagridviewToDataset(ByVal dgv As DataGridView) As DataSet
    Try
      Dim tempDs As New DataSet
      tempDs.Tables.Add("Main")

      For Each column As DataGridViewColumn In dgv.Columns
        Dim tempDc As New DataColumn(column.Name)
        tempDs.Tables("Main").Columns.Add(tempDc)
      Next

      For k As Integer = 0 To dgv.Rows.Count - 1
        Dim tempDr As DataRow = tempDs.Tables("Main").Rows.Add
        For Each column As DataGridViewColumn In dgv.Columns
          tempDr(column.Index) = dgv.Rows.Item(k).Cells(column.Index).Value
        Next
      Next
      Return tempDs
    Catch ex As Exception
      MessageBox.Show("Error Converting from DataGridView" + If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ex.Message), "Error Converting from DataGridView", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return Nothing
    End Try

  End Function


  Public Function FileName2URL(pFileName As String, Optional pConvertBackslashesToSlashes As Boolean = True) As String

    ' Errors in any step are ignored and processing continues with the next statement.
    On Error Resume Next
    Dim oChar As String, sFileUrl As String
    Dim lPosition As Long, lAsc As Integer

    sFileUrl = ""
    For lPosition = 1 To Len(pFileName)
      oChar = Mid(pFileName, lPosition, 1)
      lAsc = Asc(oChar)
      Select Case lAsc
        Case 9
          oChar = "%09"
        Case 13
          oChar = "%0d"
        Case 10
          oChar = "%0a"
        Case 32 To 35, 37 To 41, 43, 44, 59 To 63, 91, 93, 94, 96, Is >= 123
          oChar = "%" & Hex(lAsc)
        Case 92
          If pConvertBackslashesToSlashes Then
            oChar = "/"
          End If
      End Select
      sFileUrl = sFileUrl & oChar
    Next

    'add protocol
    FileName2URL = "file:///" & sFileUrl

  End Function

  Public Function ConvertToUrl(strFile As String) As String
    strFile = Replace(strFile, "\", "/")
    strFile = Replace(strFile, ":", "|")
    strFile = Replace(strFile, " ", "%20")
    strFile = "file:///" + strFile
    Return strFile
  End Function

  ''' <summary>
  ''' Opens a blank spreadsheet through the suite's desktop, writes text with a coloured background
  ''' into A1, stores it to strFile converted by ConvertToUrl and closes the document.
  ''' </summary>
  Public Sub CreateCalcSheet(strFile As String)

    Dim oServiceManager As Object
    Dim oDesktop As Object
    Dim oLoadProperties() As Object
    Dim oDocument As Object
    Dim oSheet As Object
    Dim oCell As Object
    Dim oCellColor As Long
    Dim sUrl As String

    ' CreateObject needs the suite's COM bridge registered; every call on the returned objects is
    ' late-bound, which Option Strict Off permits.
    oServiceManager = CreateObject("com.sun.star.ServiceManager")
    oDesktop = oServiceManager.createInstance("com.sun.star.frame.Desktop")

    'Initialize property values
    ReDim oLoadProperties(-1)

    'load a new spreadsheet
    oDocument = oDesktop.loadComponentFromURL("private:factory/scalc", "_blank", 0, oLoadProperties)

    'get first sheet from collection
    oSheet = oDocument.Sheets.getByIndex(0)

    'get a cell from a sheet
    oCell = oSheet.getCellRangeByName("A1")

    'put some string into a cell
    oCell.String = "MyTest"

    'change background of the cell
    oCellColor = RGB(255, 125, 50)
    ' RGB packs red + 256 * green + 65536 * blue, here 255 + 125 * 256 + 50 * 65536 = 3309055.
    oCell.CellBackColor = oCellColor

    sUrl = ConvertToUrl(strFile)
    oDocument.storetoURL(sUrl, oLoadProperties)
    oDocument.Close(False)

  End Sub

  ''' <summary>
  ''' Opens and closes a blank text document, then loads strFile through its converted URL and
  ''' stores a copy to a fixed path before closing it.
  ''' </summary>
  Public Sub CreateWriterDoc(strFile As String)

    Dim oServiceManager As Object
    Dim oDesktop As Object
    Dim oLoadProperties() As Object

    oServiceManager = CreateObject("com.sun.star.ServiceManager")
    oDesktop = oServiceManager.createInstance("com.sun.star.frame.Desktop")

    'Initialize property values
    ReDim oLoadProperties(-1)
    Dim oDocument As Object = oDesktop.loadComponentFromURL("private:factory/swriter", "_blank", 0, oLoadProperties)
    Dim s As String = ConvertToUrl(strFile)
    oDocument.Close(True)
    oDocument = oDesktop.loadComponentFromURL(s, "_blank", 0, oLoadProperties)
    oDocument.storeToURL("file:///c:/dev/ooo/test2.sxw", oLoadProperties)
    oDocument.Close(True)
    oDocument = Nothing

  End Sub

  ''' <summary>
  ''' Opens strFile visible and read-only with a password property; the loaded component is kept
  ''' only in a local, so the document stays open after the sub returns.
  ''' </summary>
  Public Sub OpenWriterDoc(strFile As String)
    Dim oStarDesktop As Object
    Dim oServiceManager As Object
    Dim oDesktop As Object
    Dim oLoadProperties(2) As Object

    oServiceManager = CreateObject("com.sun.star.ServiceManager")
    oDesktop = oServiceManager.createInstance("com.sun.star.frame.Desktop")

    oLoadProperties(0) = MakePropertyValue("ReadOnly", True)
    oLoadProperties(1) = MakePropertyValue("Password", "secret")
    oLoadProperties(2) = MakePropertyValue("Hidden", False)

    Dim s As String = ConvertToUrl(strFile)
    oStarDesktop = oDesktop.loadComponentFromURL(s, "_blank", 0, oLoadProperties)

  End Sub

  ''' <summary>
  ''' Builds a PropertyValue struct through the bridge of a newly created service manager and sets
  ''' its Name and Value, creating a new manager on every call.
  ''' </summary>
  Public Function MakePropertyValue(ByVal oName As Object, ByVal oValue As Object) As Object

    Dim oServiceManager As Object
    oServiceManager = CreateObject("com.sun.star.ServiceManager")
    MakePropertyValue = oServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
    MakePropertyValue.Name = oName
    MakePropertyValue.Value = oValue

  End Function
  ''' <summary>
  ''' Reads every item of the server's item collection at the given timestamps with one
  ''' SyncReadAtTime call. Outputs are 1-based: ItemValues, Errors and the handle arrays get Count +
  ''' 1 slots and item i uses slot i. With no items it beeps and returns after resizing both outputs
  ''' to a single element.
  ''' </summary>
  Public Sub ReadHDAAtTimestamps(ByRef HDAServer As GBHDAAutomation.OPCHDAServer, _
                                ByVal TimeStamps() As Date, _
                                ByRef ItemValues() As GBHDAAutomation.OPCHDAHistory, _
                                ByRef Errors() As Integer)
    'berte , fakt velmi jednoduchy , neresi moc chybove stavy
    Dim n As Integer
    Dim i As Integer
    Dim Count As Integer
    Dim ClientHandles() As Integer
    With HDAServer.OPCHDAItems
      Count = .Count
      ReDim ItemValues(Count)
      ReDim Errors(Count)
      If Count = 0 Then
        ErrBeep()
        Exit Sub
      End If
      ReDim ClientHandles(Count)
      ' A zero-based Integer Array of Count + 1 elements is built with Array.CreateInstance so it
      ' can be passed as an untyped Array to SyncReadAtTime.
      Dim [Handles] As Array = Array.CreateInstance(GetType(Integer), New Integer() {Count + 1}, New Integer() {0})
      For i = 1 To Count
        ClientHandles(i) = .Item(i).ServerHandle
        [Handles](i) = ClientHandles(i)
      Next

      n = UBound(TimeStamps)
      With HDAServer.OPCHDAItems
        Dim ptrs As Array = New Object() {}
        Dim ErrorCodes As Array = New Object() {}
        ' ptrs and ErrorCodes start empty and are read afterwards at indices 1 to Count, so the
        ' call is relied on to replace them.
        .SyncReadAtTime(n, TimeStamps, Count, [Handles], ptrs, ErrorCodes)
        For i = 1 To Count
          Errors(i) = CInt(ErrorCodes.GetValue(i))
          Try
            ' A value that cannot be cast to OPCHDAHistory is skipped, leaving that slot Nothing
            ' while its error code is still stored.
            ItemValues(i) = CType(ptrs.GetValue(i), GBHDAAutomation.OPCHDAHistory)
          Catch ex As Exception
            Dim Str = ex.Message
          End Try
        Next
      End With

    End With

  End Sub

  ''' <summary>
  ''' Writes each DataTable of ds as a sheet through OLE DB: provider and Extended Properties follow
  ''' the file extension, a CREATE TABLE with every column as varchar(255) runs per table, then each
  ''' row is inserted with positional parameters holding each cell's ToString. Other extensions
  ''' leave the provider string empty.
  ''' </summary>
  Public Sub ExportDatasetToExcel(ByVal ds As System.Data.DataSet, ByVal strExcelFile As String)
    Dim strProvider As String = ""
    Dim strExcelVersion As String = ""
    Select Case System.IO.Path.GetExtension(strExcelFile).ToUpper()
      Case ".XLS"
        strProvider = "Microsoft.Jet.OLEDB.4.0"
        strExcelVersion = "Excel 8.0"
      Case ".XLSX"
        strProvider = "Microsoft.ACE.OLEDB.16.0"
        strExcelVersion = "Excel 12.0 Xml"
      Case ".XLSM"
        strProvider = "Microsoft.ACE.OLEDB.16.0"
        strExcelVersion = "Excel 12.0 Macro"
    End Select

    Dim conn As New System.Data.OleDb.OleDbConnection(String.Format("provider=" & strProvider & "; Data Source='{0}';Extended Properties='" & strExcelVersion & ";HDR=YES;'", strExcelFile))
    conn.Open() 'Excel file is expected to create automatically.     
    Dim str(ds.Tables.Count) As String
    Dim i As Integer = 0
    For i = 0 To ds.Tables.Count - 1
      str(i) = "CREATE TABLE [" & ds.Tables(i).TableName & "]("
      Dim j As Integer = 0
      For j = 0 To ds.Tables(i).Columns.Count - 1
        Dim col As System.Data.DataColumn = ds.Tables(i).Columns(j)
        str(i) &= " [" & col.ColumnName & "] varchar(255) , "
      Next
      ' Dropping the last two characters removes the trailing comma and space: "CREATE TABLE [T](
      ' [A] varchar(255) , " becomes "CREATE TABLE [T]( [A] varchar(255) )".
      str(i) = str(i).Substring(0, str(i).Length - 2)
      str(i) &= ")"
      Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(str(i), conn)
      'command to execute create table statement 
      cmd.ExecuteNonQuery()
    Next

    Dim strInsert(ds.Tables.Count - 1) As String
    For i = 0 To ds.Tables.Count - 1
      strInsert(i) = "Insert Into [" & ds.Tables(i).TableName & "] Values ("
      For j As Integer = 0 To ds.Tables(i).Columns.Count - 1
        strInsert(i) &= "? , "
      Next
      ' Same trim: two columns give "Values (? , ? , " which becomes "Values (? , ? )".
      strInsert(i) = strInsert(i).Substring(0, strInsert(i).Length - 2)
      strInsert(i) &= ")"
    Next
    For i = 0 To ds.Tables.Count - 1
      For j As Integer = 0 To ds.Tables(i).Rows.Count - 1
        Dim cmd As New OleDb.OleDbCommand(strInsert(i), conn)
        For k As Integer = 0 To ds.Tables(i).Columns.Count - 1
          ' OLE DB binds ? placeholders by position, so parameters must be added in column order;
          ' a null cell is DBNull and its ToString yields an empty string.
          cmd.Parameters.AddWithValue("@" & ds.Tables(i).Columns(k).ColumnName.ToString(), ds.Tables(i).Rows(j).Item(k).ToString())
        Next
        'command to insert record into created table.
        cmd.ExecuteNonQuery()
        cmd.Parameters.Clear()
      Next
    Next
    conn.Close()
    conn.Dispose()
  End Sub

  ''' <summary>
  ''' Fills WorkSheetnames with the schema's table names, trimming $ from both ends so Sheet1$
  ''' becomes Sheet1. The array is not resized here, so the caller must size it to at least the
  ''' number of tables.
  ''' </summary>
  Public Sub ReadWorkSheetNames(ByVal connectionString As String, ByRef WorkSheetnames() As String)
    Dim con As New OleDb.OleDbConnection(connectionString)
    con.Open()
    Dim dt As DataTable = con.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, Nothing)
    Dim cnt As Integer = 0
    For Each dr As DataRow In dt.Rows
      WorkSheetnames(cnt) = dr("TABLE_NAME").ToString().Trim("$"c)
      cnt = cnt + 1
    Next
    If con IsNot Nothing Then
      con.Close()
      con.Dispose()
    End If
    If dt IsNot Nothing Then
      dt.Dispose()
    End If
  End Sub

  'Ulozeni=zapis hodnot do cachí Access v režimu jedna-hodina-hodnot
  ' promenná VarNm z předešleho importu zůstala aktuální
  Public Sub SaveAccessValsEnBlock(IdxS As Integer, IdxT As Integer,
         VarNm() As String, DTM2 As Date, VarVal() As Double, ByRef blnSuccess As Boolean)

    ' Writes VarVal(i) for each name VarNm(i) into the target table at the reference time of DTM2:
    ' the whole table is filled into a DataSet, a matching row is updated or a new one appended,
    ' then the adapter writes the changes. Starting False makes every early exit report failure.
    blnSuccess = False

    'test uspesneho pripojeni DB
    If src.Ole(IdxS) Is Nothing Then Exit Sub
    ' A closed connection is opened once; if it is still not open the sub returns with failure.
    If src.Ole(IdxS).State <> ConnectionState.Open Then src.Ole(IdxS).Open()

    If src.Ole(IdxS).State <> ConnectionState.Open Then Exit Sub

    Dim strMsg As String = ""

    Dim TabName As String = TRG.VTAB(IdxT)
    Dim BegDtm As Date = GetBegDtm(DTM2)

    Dim oPar As Object = Nothing
    Dim strVal As String = ""
    Dim SrcValCol As String = "" 'sloupec hodnot promennych
    Dim dblVal As Double = 0  'datove uloziste, do nejz se ulozi prevedena promenna

    Dim oda As New OleDb.OleDbDataAdapter
    Dim ds As New DataSet

    Dtm.start = Now
    CursorWait2Current()

    ' With FMT 0 the value column is the fixed VCOL; otherwise GetSourceValCol picks it from DTM2.
    If src.FMT(IdxS) = 0 Then
      SrcValCol = src.VCOL(IdxS)
    Else
      SrcValCol = GetSourceValCol(IdxS, DTM2)
    End If

    'sestaveni cestr: promenna-mistoCtení-datum
    Dim REFDTM As DateTime = Nothing 'referencni časová značka - na začátku intervalu +1
    ' For FMT 0 rows are keyed by the full export date-time, otherwise by the interval start date
    ' only, formatted as US text for the # literal in the row filter.
    Dim strREFDTM As String 'Jako string:

    'nadefinuje si referenci času, ale jen pro svoji potřebu, nepožívá ji pro datv hodnot
    If src.FMT(IdxS) = 0 Then
      ' SEČTA
      REFDTM = GetExportDtm(IdxS, DTM2, Nothing)
      strREFDTM = USDateTimeStr(REFDTM)
    Else
      REFDTM = BegDtm
      strREFDTM = USDateStr(BegDtm)
    End If

    'nastavení dat,které tam chci ukládat
    Dim cmdstr As String = "select * from [" & TabName & "] "

    'inicializace příkazu
    oda.SelectCommand = New System.Data.OleDb.OleDbCommand(cmdstr)
    ' The whole table is selected, so each lookup below filters in memory over every existing row.
    oda.SelectCommand.Connection = src.Ole(IdxS)

    Try
      ' A fill failure restores the cursor, shows the message and closes the connection, returning
      ' with blnSuccess still False.
      oda.Fill(ds)
    Catch ex As Exception
      CursorDefault2Current()
      MsgBox(ex.Message)
      src.Ole(IdxS).Close()
      Exit Sub
    End Try

    Dim tblSource As DataTable = ds.Tables(0)
    CreatePrimaryKey(tblSource, src.DCOL(IdxS), src.TCOL(IdxS))

    Dim nRows As Integer = tblSource.Rows.Count
    Dim intAppended As Integer = 0
    Dim intUpdated As Integer = 0
    Dim intUbnd As Integer = VarNm.GetUpperBound(0)
    Dim i As Integer

    For i = 0 To intUbnd

      'vzít jednu hodnotu proměnné v čase
      oPar = CSng(VarVal(i))

      'provést příp. převod jednotek a získat fyzikální hodnotu faktoru
      If src.VTP(IdxS) <> "N" Then
        'asi někde po cestě reconu vznikla chyba v tom,že se před uložením do databáze neprovedl převod fyzikálních hodnot na prvotní,které se ukládají
        'převod je opačný,než jaký se používá na načítání hodnot
        strVal = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), SrcValCol, VarVal(i))

        ' When the converted string does not parse as a double, oPar keeps the unconverted
        ' single-precision value.
        If IsAppDbl(strVal, dblVal) Then
          oPar = CSng(dblVal)
        End If

      End If

      strMsg = "Reading (part of) data table"
      ' A missing value is stored as DBNull, overriding any converted value.
      If IsValMissing(VarVal(i)) Then oPar = System.DBNull.Value

      strMsg = "Updating value table"
      ' Single quotes are doubled so a name like O'X becomes 'O''X' inside the filter expression.
      Dim strFilter As String = "[" & src.DCOL(IdxS) & "]=#" & strREFDTM & "# AND " & "[" & src.TCOL(IdxS) & "]='" & VarNm(i).Replace("'", "''") & "' "

      Dim rows() As DataRow = tblSource.Select(strFilter)

      ' No match appends a new row; otherwise only the first matching row's value column changes.
      ' A column assignment that throws skips that name without adding a row.
      If rows.Length = 0 Then
        Dim dr As DataRow = ds.Tables(0).NewRow
        Try
          dr(src.DCOL(IdxS)) = REFDTM
          dr(src.TCOL(IdxS)) = VarNm(i)
          dr(SrcValCol) = oPar
        Catch ex As Exception
          intAppended = intAppended
          Continue For
        End Try
        ds.Tables(0).Rows.Add(dr)
        intAppended += 1
      Else
        Try
          rows(0)(SrcValCol) = oPar
        Catch ex As Exception
          intUpdated = intUpdated
        End Try
        intUpdated += 1
      End If

    Next

    Dtm.Finish = Now
    ' Dtm.start is reset so the second span measures only the database update.
    Dim t1 As String = GetTimeSpan(Dtm.start, Dtm.Finish, 0)
    Dtm.start = Now

    'nyni se vsechny zmenene tabulky aktualizuji
    Try
      'command builder
      Dim cbl As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(oda)
      'so called MissingSchemaAction.AddWithKey had to be set
      oda.MissingSchemaAction = MissingSchemaAction.AddWithKey
      ' With AddWithKey set, the builder derives the update command from the select; Update then
      ' sends appended rows through the builder's insert command and changed rows through the
      ' update command. Any error beeps and is shown with the last step message.
      cbl.GetUpdateCommand()
      oda.UpdateCommand = cbl.GetUpdateCommand

      oda.Update(ds)

    Catch ex As Exception
      ErrBeep()
      MsgBox(strMsg & vbNewLine & ex.Message, MsgBoxStyle.Critical, "SaveAccessValsEnBlock")
    End Try

    'zjistení času a vypsání
    CursorDefault2Current()
    Dtm.Finish = Now
    ' blnSuccess below is taken from the merge counts, so it can be True even when the update
    ' above raised an error.
    Dim t2 As String = GetTimeSpan(Dtm.start, Dtm.Finish, 0)

    'uzavreni spojeni
    src.Ole(IdxS).Close()

    'navrat zmenene mnoziny
    blnSuccess = (intAppended + intUpdated) > 0

  End Sub

End Module
End Namespace
