' Unrelated routines that move tabular data between OLE DB sources, DataSets, DataGridViews, Excel
' workbooks, office documents driven through the UNO automation bridge, and text, XML and HTML
' files. The routines keep no shared module state. ConvertToUrl turns a path into the URL that the
' three document routines pass to the desktop service, and OpenWriterDoc builds its load options
' through MakePropertyValue. SaveAccessValEnBlock reads its connection, column names and timing
' fields from src, TRG and Dtm, and calls helpers that are not defined here. TestCholesky runs
' Cholesky_Decomposition on a fixed 3x3 matrix.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports System.Collections.Generic

Imports Microsoft.Office.Interop
Imports GBHDAAutomation

Namespace Torlafen.Net
Module M99_Dummies
    Public Sub ReadOpcenterValues()

        ' Connection settings passed to LoginSQLServer, which on success is expected to return an
        ' open connection in cnn.
        Dim cnnString As String = "LabDataSource"
        Dim dbName As String = "OpcenterRDnLDB"
        Dim cnnUser As String = "lab_user"
        Dim cnnPwrd As String = "<password>"
        Dim strMsg As String = ""
        Dim strErr As String = ""
        Dim cnn As OleDbConnection = Nothing
        Dim sSelect As String = ""

        ' Everything below depends on cnn, which must be open after the login call returns True.
        If LoginSQLServer(cnnString, dbName, cnnUser, cnnPwrd, cnn, strMsg, sSelect) Then

            ' Create database command.
            Dim dbcmd As OleDbCommand

            ' The command runs a stored procedure, so each parameter's name, OLE DB type and size
            ' must match what the procedure declares.
            dbcmd = cnn.CreateCommand

            ' Create stored procedure command.
            dbcmd.CommandText = "CHP_ResultsIbisRep"
            dbcmd.CommandType = CommandType.StoredProcedure
            dbcmd.Parameters.Add("@herid", OleDbType.Integer).Value = 568
            dbcmd.Parameters.Add("@matrid", OleDbType.VarChar, 20).Value = "ZBP H09"
            dbcmd.Parameters.Add("@par", OleDbType.VarChar, 20).Value = "RC2"
            ' The dates go as 10-character month/day/year strings, so the procedure must convert
            ' them itself.
            dbcmd.Parameters.Add("@dateFrom", OleDbType.VarChar, 10).Value = "7/21/2022"
            dbcmd.Parameters.Add("@dateTo", OleDbType.VarChar, 10).Value = "7/28/2022"

            ' Create data adapter
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(dbcmd)

            ' Populate the DataSet.
            Dim ds As New DataSet()
            ' If the fill fails, the message is captured, a beep sounds and the connection is
            ' closed before leaving, so the copy loop below never sees an empty DataSet.
            Try
                da.Fill(ds)
            Catch ex As Exception
                Dim strMessage = ex.Message
                Beep()
                cnn.Close()
                Exit Sub
            End Try

            ' Only the first result table is read; its row and column counts size the
            ' two-dimensional string array.
            Dim dvw As New DataView(ds.Tables(0))
            Dim rows As Integer = ds.Tables(0).Rows.Count
            Dim columns As Integer = ds.Tables(0).Columns.Count
            Dim row As Integer = -1
            Dim ValRow(,) As String

            ' The first ReDim gives an empty array; the second sizes it to rows x columns with
            ' zero-based bounds, e.g. 4 rows x 3 columns gives ValRow(0..3, 0..2).
            ReDim ValRow(-1, -1)
            ReDim ValRow(0 To rows - 1, 0 To columns - 1)

            ' row starts at -1 and is incremented before use, so the first DataRowView fills row
            ' 0.
            For Each drw As DataRowView In dvw
                Dim col As Integer
                row += 1

                For col = 0 To columns - 1

                    ' Database nulls become empty strings, so every cell in ValRow holds a string.
                    If drw.Row.Item(col).Equals(DBNull.Value) Then
                        ValRow(row, col) = ""
                    Else
                        ValRow(row, col) = drw.Row.Item(col)
                    End If
                Next
            Next

            ' Close the connection.
            Try
                ' Any error while closing is swallowed, so the routine ends quietly once the data
                ' has been read.
                cnn.Close()
            Catch ex As Exception
            End Try
        Else
            ' Login failure is reported only by a beep.
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Each of these five loaders returns False for any argument, without reading the file name.
    ''' </summary>
    Public Function BDT_Load800(ByVal strFileBDT As String) As Boolean
        Return False
    End Function
    Public Function BDT_Load803(ByVal strFileBDT As String) As Boolean
        Return False
    End Function
    Public Function BDT_Load815(ByVal strFileBDT As String) As Boolean
        Return False
    End Function
    Public Function BDT_Load816(ByVal strFileBDT As String) As Boolean
        Return False
    End Function
    Public Function BDT_Load822(ByVal strFileBDT As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Copies a grid into a new workbook: headers go to row 1, and grid row r, column c goes to
    ''' worksheet cell (r+2, c+1), because Excel cells are 1-based and row 1 holds the headers.
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal grdVar As DataGridView)
        ' Create a new Excel workbook.
        Dim xlApp As New Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim missing As Object = Type.Missing

        ' Type.Missing lets the COM call use its default, which creates a workbook from the
        ' default template.
        xlWorkBook = xlApp.Workbooks.Add(missing)

        xlWorkSheet = xlWorkBook.Sheets.Item("sheet1")

        ' These are upper bounds, one less than the grid's row and column counts, for use as
        ' inclusive loop limits.
        Dim myrowcount As Integer = grdVar.RowCount - 1
        Dim mycolcount As Integer = grdVar.ColumnCount - 1

        ' Copy values in the DataGridView to worksheet.
        For myrowcounter As Integer = 0 To myrowcount
            For mycolcounter As Integer = 0 To mycolcount
                Dim collsize As Integer = grdVar.Columns.Count
                For colcounter As Integer = 1 To collsize
                    xlWorkSheet.Cells(1, colcounter).Value = grdVar.Columns.Item(colcounter - 1).HeaderText
                    ' Each cell value is converted with ToString, so a cell whose Value is Nothing
                    ' throws here.
                    xlWorkSheet.Cells(myrowcounter + 2, mycolcounter + 1).Value = grdVar(mycolcounter, myrowcounter).Value.ToString
                Next
            Next
        Next
        ' Save the Spreadsheet
        xlWorkSheet.SaveAs("D:\vbexcel.xlsx")

        ' The workbook is closed and Excel quit before the COM references are released, so the
        ' Excel process can end.
        xlWorkBook.Close()
        xlApp.Quit()

        ReleaseObject(xlApp)
        ReleaseObject(xlWorkBook)
        ReleaseObject(xlWorkSheet)
        MsgBox("You can find the file D:\vbexcel.xlsx")
    End Sub
    ''' <summary>
    ''' Builds a single-table DataSet named "Main" with one untyped column per grid column, named
    ''' after the grid column's Name and not its header text.
    ''' </summary>
    Public Function DatagridviewToDataset(ByVal dgv As DataGridView) As DataSet
        Try
            Dim ds As New DataSet()
            ds.Tables.Add("Main")
            For Each dc As DataGridViewColumn In dgv.Columns
                Dim _dc As New DataColumn(dc.Name)
                ds.Tables("Main").Columns.Add(_dc)
            Next
            Dim colsCount As Integer = dgv.Columns.Count - 1
            ' Rows.Count includes the grid's new-row placeholder when users may add rows, so the
            ' table can get one extra row.
            For r As Integer = 0 To dgv.Rows.Count - 1
                Dim _dr As DataRow = ds.Tables("Main").Rows.Add()
                For Each dc As DataGridViewColumn In dgv.Columns
                    ' Cells are copied by column Index, which matches the DataColumn order because
                    ' the columns were added in the same order as dgv.Columns.
                    _dr(dc.Index) = dgv.Rows(r).Cells(dc.Index).Value
                Next
            Next
            Return ds
        Catch ex As Exception
            ' On any error the user sees a message box and the caller gets Nothing rather than a
            ' partial DataSet.
            MessageBox.Show("Error Converting from DataGridView" & ex.Message, "Error Converting from DataGridView", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    Public Function FileName2URL(ByVal pFileName As String, Optional ByVal pConvertBackslashesToSlashes As Boolean = True) As String

        ' Ersetzt Leerzeichen, Kommata, Prozentzeichen etc. durch äquivalente
        ' ASCII-Codes (%20), der Dateiname wird dadurch erlaubt.
        '
        ' If pConvertBackslashesToSlashes = True, then backslashes will be
        ' converted to slashes.

        On Error Resume Next

        Dim i As Long
        Dim c As String
        Dim l As Integer

        ' Assigning to the function name builds the return value, and On Error Resume Next means
        ' any failing character is skipped while the characters before it are kept.
        FileName2URL = ""

        For i = 1 To Len(pFileName)
            c = Mid(pFileName, i, 1)
            l = Asc(c)

            ' Asc gives the character code, which is matched against the set of codes that must be
            ' percent-encoded.
            Select Case l
                ' Tab, carriage return and line feed get explicit two-digit escapes, because Hex
                ' would give only one digit for these codes.
                Case 9
                    c = "%09"
                Case 13
                    c = "%0d"
                Case 10
                    c = "%0a"
                ' Space, quote and hash, most punctuation from "%" to ")", "+", ",", ";" to "?",
                ' brackets, caret, backquote and every code from 123 up are written as "%" plus
                ' the hex code, e.g. "#" (35) gives "%23".
                Case 32 To 35, 37 To 41, 43, 44, 59 To 63, 91, 93, 94, 96, Is >= 123
                    c = "%" & Hex(l)
                ' Backslash (92) is kept as is when the flag is False.
                Case 92
                    If pConvertBackslashesToSlashes Then
                        c = "/"
                    End If
            End Select

            FileName2URL = FileName2URL & c
        Next i

        ' The prefix is added after the loop, so its own characters are never escaped.
        FileName2URL = "file:///" & FileName2URL

    End Function
    Public Function ConvertToUrl(strFile As String) As String
        strFile = Replace(strFile, "\", "/")
        ' The drive colon becomes "|", an older file URL form for the drive letter; every other
        ' colon in the string changes too.
        strFile = Replace(strFile, ":", "|")
        strFile = Replace(strFile, " ", "%20")
        strFile = "file:///" & strFile
        Return strFile
    End Function
    ''' <summary>
    ''' Creates a spreadsheet through the UNO desktop service, writes text into A1, colours that
    ''' cell and stores the document at the given path.
    ''' </summary>
    Public Sub CreateCalcSheet(strFile As String)
        Dim oServiceManager As Object
        Dim oDeskTop As Object
        ' An array with upper bound -1 has no elements, so no load or store properties are passed.
        Dim aNewDoc((-1)) As Object
        Dim oNewDoc As Object
        Dim oSheet As Object
        Dim oCell As Object
        Dim nRGB As Long
        Dim strUrl As String

        ' Late-bound COM: every member call below is resolved at run time, so a misspelt member
        ' fails only when it runs.
        oServiceManager = CreateObject("com.sun.star.ServiceManager")
        oDeskTop = oServiceManager.createInstance("com.sun.star.frame.Desktop")
        ' The "private:factory/scalc" URL creates a new empty spreadsheet, and "_blank" opens it
        ' in a new frame.
        oNewDoc = oDeskTop.loadComponentFromURL("private:factory/scalc", "_blank", 0, aNewDoc)

        ' Suppose that the spreadsheet document is not empty
        oSheet = oNewDoc.Sheets.getByIndex(0)
        ' Only the first sheet by index is used.
        oCell = oSheet.getCellRangeByName("A1")
        oCell.String = "MyTest"
        'Change the background color of the first cell
        nRGB = RGB(255, 125, 50)
        ' VB's RGB packs red in the low byte, green in the next and blue in the third.
        oCell.CellBackColor = nRGB

        ' storeToURL needs a URL, not a file path.
        strUrl = ConvertToUrl(strFile)
        oNewDoc.storetoURL(strUrl, aNewDoc)
        oNewDoc.Close(False)
    End Sub
    ''' <summary>
    ''' Opens a blank text document and closes it, then loads strFile and stores a copy of it at a
    ''' fixed URL before closing it.
    ''' </summary>
    Public Sub CreateWriterDoc(strFile As String)
        Dim oServiceManager As Object
        Dim oDeskTop As Object
        Dim aNewDoc((-1)) As Object
        Dim oNewDoc As Object

        Dim strUrl As String

        oServiceManager = CreateObject("com.sun.star.ServiceManager")
        oDeskTop = oServiceManager.createInstance("com.sun.star.frame.Desktop")
        ' The blank document only proves that the desktop service can create a text document; it
        ' is closed again at once.
        oNewDoc = oDeskTop.loadComponentFromURL("private:factory/swriter", "_blank", 0, aNewDoc)
        ' Passing True to Close hands ownership to whoever may still be using the document.
        oNewDoc.Close(True)


        strUrl = ConvertToUrl(strFile)

        ' oNewDoc is reused for the document loaded from strFile.
        oNewDoc = oDeskTop.loadComponentFromURL(strUrl, "_blank", 0, aNewDoc)


        ' The copy always goes to the same fixed URL, whatever strFile is, replacing any earlier
        ' copy.
        oNewDoc.storeToURL("file:///c:/dev/ooo/test2.sxw", aNewDoc)

        oNewDoc.Close(True)
        oNewDoc = Nothing

    End Sub


    ''' <summary>
    ''' Loads strFile with three load properties and leaves it open; the document reference is
    ''' dropped when the routine returns.
    ''' </summary>
    Public Sub OpenWriterDoc(strFile As String)
        Dim oServiceManager As Object
        Dim oDeskTop As Object
        ' Upper bound 2 gives three slots, one for each PropertyValue below.
        Dim aNewDoc(2) As Object
        Dim oNewDoc As Object

        Dim strUrl As String

        oServiceManager = CreateObject("com.sun.star.ServiceManager")
        oDeskTop = oServiceManager.createInstance("com.sun.star.frame.Desktop")

        ' Test 1: Open the document in read-only mode with a password.
        aNewDoc(0) = MakePropertyValue("ReadOnly", True)
        aNewDoc(1) = MakePropertyValue("Password", "secret")
        ' Test 2: Open a visible document.
        aNewDoc(2) = MakePropertyValue("Hidden", False)

        strUrl = ConvertToUrl(strFile)

        ' The desktop service receives the property array as the load descriptor, so read-only
        ' mode, the password and visibility all apply to this load.
        oNewDoc = oDeskTop.loadComponentFromURL(strUrl, "_blank", 0, aNewDoc)

    End Sub
    ''' <summary>
    ''' Builds a UNO PropertyValue struct through a new service manager on each call; the name and
    ''' value are untyped, so any value the bridge can marshal is accepted.
    ''' </summary>
    Public Function MakePropertyValue(oName, oValue) As Object
        Dim oServiceManager As Object
        Dim Bridge_GetStruct As Object


        oServiceManager = CreateObject("com.sun.star.ServiceManager")
        ' Bridge_GetStruct creates the named UNO struct type, which the load calls need in place
        ' of a plain .NET object.
        Bridge_GetStruct = oServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        Bridge_GetStruct.Name = oName
        Bridge_GetStruct.Value = oValue
        MakePropertyValue = Bridge_GetStruct

    End Function


    ''' <summary>
    ''' Shows how .NET handles an array whose lower bound is not zero and reports what happened in a
    ''' message box.
    ''' </summary>
    Private Sub TestBase2Array()
        Dim ar As Array
        ' Creates a one-dimensional Int32 array of length 5 with lower bound 2, so its valid
        ' indices are 2 to 6.
        ar = Array.CreateInstance(GetType(System.Int32), New Integer() {5}, New Integer() {2})
        ' A non-zero-based array is not a .NET vector type, so this TryCast yields Nothing and the
        ' Else branch runs.
        Dim ar0 As Integer() = TryCast(ar, Integer())
        Dim strMsg As String
        strMsg = ""
        ' Reached only for a zero-based array.
        If ar0 IsNot Nothing Then 'Array type check
            strMsg &= "Array.CreateInstance() succeded for base 0, Array type :" & ar0.[GetType]().FullName & vbCrLf
            Try 'write value to array
                ar0(0) = 10
                strMsg &= "Write & Read from array [0] - " + ar0(0) & vbCrLf
            Catch e As Exception 'Error in accessing array using ()
                strMsg &= "Not able to access array using ()" & vbCrLf
            End Try
        Else
            ' For this array the message reports lower bound 2 and length 5.
            strMsg &= "Not able cast to Integer().Array Type :" & ar.ToString() & vbCrLf 'Type check failed as base 2
            strMsg &= "Lower bound :" & ar.GetLowerBound(0).ToString() & vbCrLf
            strMsg &= "Length :" & ar.Length.ToString() & vbCrLf
            Try 'write to element at 0
                ' Index 0 is below the lower bound, so SetValue throws before the next line runs
                ' and control passes to the catch.
                ar.SetValue(10, 0)
                strMsg &= "Element at 0: " & ar.GetValue(10, 0).ToString() & vbCrLf
            Catch e As Exception 'Not able to access element at 0.
                ' Index 2 is the first valid slot, so this write succeeds and the message ends
                ' with "Element at 2: 10".
                strMsg &= "Not able to access element at 0. Trying 2nd element" & vbCrLf
                ar.SetValue(10, 2) 'Trying value at Base + 2 (ie.) 2
                strMsg &= "Element at 2: " & ar.GetValue(2).ToString() & vbCrLf
            End Try
        End If
        MessageBox.Show(strMsg)
    End Sub

    ''' <summary>
    ''' Reads one value per server item at each given timestamp; results come back in 1-based arrays
    ''' whose slot 0 is not used.
    ''' </summary>
    Public Sub ReadHDAAtTimestamps(ByRef HDAServer As OPCHDAServer,
                               ByVal TimeStamps() As Date,
                               ByRef ItemValues() As OPCHDAHistory,
                               ByRef Errors() As Integer)
        'DSArenas\GBHDAAutomation.dll is a wrapper for an OPC DA COM object.
        Dim itm As Integer
        Dim NumItems As Integer
        Dim MaxN As Integer
        Dim ServerHandles() As Integer
        Dim Items As Array
        Dim ErrorCodes As Array
        Dim ClientHandles As Array
        Dim ItemProperties As OPCHDAItems
        Dim HDAItems As OPCHDAItems

        ' The item collection is indexed from 1 below, so NumItems is both the count and the last
        ' index.
        ItemProperties = HDAServer.OPCHDAItems
        NumItems = ItemProperties.Count

        ' allocate space for results
        ReDim ItemValues(NumItems)
        ' Both output arrays get NumItems+1 slots so items 1..NumItems map onto indices
        ' 1..NumItems, e.g. 3 items give indices 0..3.
        ReDim Errors(NumItems)

        ' With no items the outputs stay sized but empty, and the routine only beeps.
        If NumItems = 0 Then
            ErrBeep()
            Exit Sub
        End If

        ' allocate space for and initialize ServerHandles array used
        ' as input to SyncRead
        ReDim ServerHandles(NumItems)
        ' ClientHandles is a System.Array with lower bound 0 and length NumItems+1, matching the
        ' 1-based ServerHandles layout.
        ClientHandles = Array.CreateInstance(GetType(Integer), New Integer() {NumItems + 1}, New Integer() {0})
        ' Each item's server handle is also used as its client handle, so results can be matched
        ' back by the same number.
        For itm = 1 To NumItems
            ServerHandles(itm) = ItemProperties.Item(itm).serverhandle
            ClientHandles(itm) = ServerHandles(itm)
        Next itm

        'ReadHDAAtTime
        MaxN = UBound(TimeStamps, 1)
        ' This is the same collection as ItemProperties, fetched again for the read call.
        HDAItems = HDAServer.OPCHDAItems
        Items = New Object() {}
        ErrorCodes = New Object() {}
        ' The upper bound of TimeStamps goes in as the count argument; Items and ErrorCodes start
        ' empty and are filled by the call.
        HDAItems.SyncReadAtTime(MaxN, TimeStamps, NumItems, ClientHandles, Items, ErrorCodes)

        ' copy results to output arguments
        For itm = 1 To NumItems
            ' Error codes are copied for every item; a failing value copy below does not stop
            ' them.
            Errors(itm) = ErrorCodes.GetValue(itm)
            Try
                ' A value that cannot be read or assigned leaves that ItemValues slot Nothing, and
                ' the loop goes on.
                ItemValues(itm) = Items.GetValue(itm)
            Catch ex As Exception
                Dim strMsg = ex.Message
            End Try
        Next itm

    End Sub

    ''' <summary>
    ''' Writes each DataTable to the workbook as its own sheet through OLE DB, with every column
    ''' typed as varchar(255) text.
    ''' </summary>
    Public Sub ExportDatasetToExcel(ds As DataSet, strExcelFile As String)
        Dim cnnString As String
        Dim strExt As String = Path.GetExtension(strExcelFile).ToUpper
        Dim strProvider As String = ""
        Dim strExtProp As String = ""
        ' The provider and Extended Properties are chosen from the upper-cased extension; any
        ' other extension leaves both empty, so opening fails.
        Select Case strExt
            Case ".XLS"
                strProvider = "Microsoft.Jet.OLEDB.4.0"
                strExtProp = "Excel 8.0"
            Case ".XLSX"
                strProvider = "Microsoft.ACE.OLEDB.16.0"
                strExtProp = "Excel 12.0 Xml"
            Case ".XLSM"
                strProvider = "Microsoft.ACE.OLEDB.16.0"
                strExtProp = "Excel 12.0 Macro"
        End Select
        ' HDR=YES makes the first sheet row the column names, which the CREATE TABLE and INSERT
        ' statements below rely on.
        cnnString = String.Format("provider=" & strProvider & "; Data Source='{0}';Extended Properties='" & strExtProp & ";HDR=YES;'", strExcelFile)
        Using con As New OleDbConnection(cnnString)
        con.Open()
        ' The array has one slot more than there are tables; the extra slot stays unused.
        Dim sheets(ds.Tables.Count) As String
        Dim i As Integer = 0

        ' Creates the sheets in the Excel workbook corrosponding to the tables in
        ' the dataset.
        ' Note: the Excel workbook has to be created beforehand.

        For i = 0 To ds.Tables.Count - 1
            ' Sheet names come straight from TableName inside brackets, so a name containing "]"
            ' breaks the statement.
            sheets(i) = "CREATE TABLE [" + ds.Tables(i).TableName + "]("
            Dim j As Integer = 0
            For j = 0 To ds.Tables(i).Columns.Count - 1
                Dim column As DataColumn = ds.Tables(i).Columns(j)
                sheets(i) += " [" + column.ColumnName + "] varchar(255) , "
            Next
            ' Removing the last two characters drops the trailing ", ", e.g. "( [A] varchar(255) ,
            ' [B] varchar(255) , " ends "[B] varchar(255) " before ")" is added.
            sheets(i) = sheets(i).Substring(0, sheets(i).Length - 2)
            sheets(i) += ")"

            ' Each sheet is created before any insert, because the inserts name the sheets as
            ' tables.
            Dim createsheets As New OleDbCommand(sheets(i), con)
            createsheets.ExecuteNonQuery()
        Next

        ' Creates the Insert Command to insert the values into the Sheets for
        ' the Excel workbook

        Dim insertcommands(ds.Tables.Count - 1) As String
        ' One INSERT text per table, e.g. columns A and B give "Insert Into [T] Values (@A , @B
        ' )".
        For i = 0 To ds.Tables.Count - 1
            insertcommands(i) = "Insert Into [" + ds.Tables(i).TableName + "] Values ("
            Dim j As Integer
            For j = 0 To ds.Tables(i).Columns.Count - 1
                insertcommands(i) += "@" + ds.Tables(i).Columns(j).ColumnName + " , "
            Next

            ' Same trim as above, removing the trailing ", ".
            insertcommands(i) = insertcommands(i).Substring(0, insertcommands(i).Length - 2)
            insertcommands(i) += ")"
        Next

        ' Inserts the values into the Excel workbook
        For i = 0 To ds.Tables.Count - 1
            Dim j As Integer
            For j = 0 To ds.Tables(i).Rows.Count - 1
                ' A new command is built for every row, and its parameters are cleared after it
                ' runs.
                Dim insert As New OleDbCommand(insertcommands(i), con)

                Dim cols As Integer
                For cols = 0 To ds.Tables(i).Columns.Count - 1
                    ' OLE DB parameters are matched by position, not by name, so they must be
                    ' added in column order, which this loop keeps; each value is sent as its
                    ' string form.
                    insert.Parameters.AddWithValue("@" + ds.Tables(i).Columns(cols).ColumnName.ToString(), ds.Tables(i).Rows(j)(cols).ToString())
                Next

                ' One round trip per row; a failing insert throws out of the Using, which still
                ' closes the connection.
                insert.ExecuteNonQuery()
                insert.Parameters.Clear()
            Next
        Next
        End Using
    End Sub

    ''' <summary>
    ''' Reads the file twice, once to count lines and once to store them, then writes the elapsed
    ''' time and line count to the debug output.
    ''' </summary>
    Public Sub TextFileLineByLine(ByVal FileToRead As String)
        ' The initial array is replaced by the ReDim below.
        Dim lines() As String = {""}
        Dim strFile As String = FileToRead
        Dim reader As New StreamReader(strFile)
        Dim count As Integer = 0
        Dim sw As New Stopwatch()
        sw.Restart()
        Dim strLine As String
        ' The first pass only counts lines; the text is thrown away.
        Do While Not reader.EndOfStream
            strLine = reader.ReadLine()
            count += 1
        Loop
        reader.Close()
        ' ReDim gives indices 0..count, and the second pass fills 1..count, so a 3-line file
        ' leaves lines(0) Nothing and lines(1..3) filled.
        ReDim lines(count)
        count = 0
        ' A new reader restarts at the beginning of the file.
        reader = New StreamReader(strFile)
        Dim strLine2 As String
        Do While Not reader.EndOfStream
            strLine2 = reader.ReadLine()
            count += 1
            ' count is incremented before the store, so the array is filled from index 1.
            lines(count) = strLine2
        Loop
        sw.Stop()
        reader.Close()
        ' The timing covers both passes, from sw.Restart to sw.Stop.
        Debug.WriteLine(sw.Elapsed.ToString())
        Debug.WriteLine(count)
    End Sub

    ''' <summary>
    ''' Fills the caller's array with table names from the connection's schema; the array must
    ''' already have at least one slot per table, because it is never resized here.
    ''' </summary>
    Public Sub ReadWorkSheetNames(ByVal connectionString As String, ByRef WorkSheetnames() As String)
        Dim cnn As New OleDbConnection(connectionString)
        cnn.Open()
        ' Passing Nothing as restrictions returns every table the provider lists.
        Dim dt As DataTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
        Dim i As Integer = 0
        For Each row As DataRow In dt.Rows
            ' Trim removes "$" at both ends, e.g. the sheet table "Sheet1$" becomes "Sheet1".
            WorkSheetnames(i) = row("TABLE_NAME").ToString().Trim("$"c)
            i += 1
        Next
        ' The connection is closed and disposed only when the loop finishes; an exception above
        ' leaves it open.
        If cnn IsNot Nothing Then
            cnn.Close()
            cnn.Dispose()
        End If
        If dt IsNot Nothing Then dt.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the DataSet as XML; a null DataSet does nothing, and an empty file name falls back to
    ''' a fixed name in the current directory.
    ''' </summary>
    Private Sub WriteXmlToFile(ByVal thisDataSet As DataSet, ByVal filename As String)
        If thisDataSet Is Nothing Then Return
        If String.IsNullOrEmpty(filename) Then filename = "myXmlDoc.xml"
        ' FileMode.Create replaces any existing file.
        Dim stream As New FileStream(filename, FileMode.Create)
        Dim writer As New XmlTextWriter(stream, Encoding.Unicode)
        ' Encoding.Unicode writes UTF-16 with a byte order mark.
        thisDataSet.WriteXml(writer)
        writer.Close()
    End Sub

    ''' <summary>
    ''' Runs each non-empty statement in one transaction and returns the total of affected rows,
    ''' e.g. statements affecting 2, 0 and 5 rows give 7.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As List(Of String), ByVal dbConnection As String) As Integer
        ' A null or empty list returns 0 without opening a connection.
        If sql Is Nothing OrElse sql.Count = 0 Then
            Return 0
        Else
            Dim result As Integer = 0
            Using cnn As New OleDbConnection(dbConnection)
                cnn.Open()
                ' All statements share this transaction, so they take effect together only when
                ' Commit is reached.
                Dim trans As OleDbTransaction = cnn.BeginTransaction()
                ' Setting Connection again is redundant for a command created from cnn, but it is
                ' harmless; every statement must also carry the transaction, or OLE DB rejects it.
                Using cmd As OleDbCommand = cnn.CreateCommand()
                    cmd.Connection = cnn
                    cmd.Transaction = trans
                    For Each strSql As String In sql
                        ' Null or empty entries are skipped and add nothing to the total.
                        If Not String.IsNullOrEmpty(strSql) Then
                            cmd.CommandText = strSql
                            ' If any statement throws, Commit is never reached and disposing the
                            ' connection rolls back the open transaction.
                            result += cmd.ExecuteNonQuery()
                        End If
                    Next
                    ' Committed only after every statement has succeeded.
                    trans.Commit()
                End Using
            End Using
            ' The sum of ExecuteNonQuery results; statements that report -1 lower it.
            Return result
        End If
    End Function

    ''' <summary>
    ''' Copies the first worksheet's rows into an Access table by filling from Excel and updating
    ''' through an adapter on the Access table.
    ''' </summary>
    Public Sub ImportSheet2(ByVal ImportFileName As String, ByVal Month As String)
        Dim cnnAccess As OleDbConnection
        Dim cnnExcel As OleDbConnection
        Dim daAccess As OleDbDataAdapter
        Dim daExcel As OleDbDataAdapter
        Dim ds As DataSet
        Dim cb As OleDbCommandBuilder
        Dim strDbFile As String = "C:\Users\sample.user\Documents\Sample Folder\Sample Database.accdb"

        ' Both connections use the ACE provider; the Excel one adds Extended Properties so the
        ' workbook is read as tables.
        cnnAccess = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDbFile)
        cnnExcel = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ImportFileName & ";Extended Properties='Excel 12.0';")
        cnnAccess.Open()
        cnnExcel.Open()
        Try
            ' "Sheet1$" is how the provider names the sheet called Sheet1.
            daExcel = New OleDbDataAdapter("select * from [Sheet1$]", cnnExcel)
            daAccess = New OleDbDataAdapter("SELECT * FROM January2018", cnnAccess)
            ' Filled rows stay in the Added state, so the later Update sends an INSERT for each
            ' one; with the default True they would be Unchanged and nothing would be written.
            daExcel.AcceptChangesDuringFill = False
            ds = New DataSet()
            ' Fill puts the rows into a table named "Table", the same name Update(DataSet) looks
            ' for below.
            daExcel.Fill(ds)
            ' The command builder derives its INSERT and UPDATE statements from the select on the
            ' Access table, so the sheet's column names must match that table's columns.
            cb = New OleDbCommandBuilder(daAccess)
            cb.GetUpdateCommand()
            daAccess.UpdateCommand = cb.GetUpdateCommand()
            ' Only the "Table" table is pushed, and each Added row becomes an insert.
            daAccess.Update(ds)
        Catch ex As Exception
            ' ErrorToString shows the current VB error text rather than ex.Message.
            MessageBox.Show(ErrorToString())
        End Try
        cnnAccess.Dispose()
        cnnExcel.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a foreign key from table1.column1 (parent) to table2.column2 (child) and turns on
    ''' constraint checking for the whole DataSet.
    ''' </summary>
    Private Sub CreateConstraint(ByVal thisDataSet As DataSet, ByVal table1 As String, ByVal table2 As String, ByVal column1 As String, ByVal column2 As String)
        Dim parentColumn As DataColumn = thisDataSet.Tables(table1).Columns(column1)
        Dim childColumn As DataColumn = thisDataSet.Tables(table2).Columns(column2)
        ' The constraint name is fixed, so a second call on the same child table throws a
        ' duplicate-name error.
        Dim fkConstraint As New ForeignKeyConstraint("SupplierForeignKeyConstraint", parentColumn, childColumn)
        ' Deleting a parent row sets the matching child values to DBNull, and changing a parent
        ' key updates the children to the new value.
        fkConstraint.DeleteRule = Rule.SetNull
        fkConstraint.UpdateRule = Rule.Cascade
        fkConstraint.AcceptRejectRule = AcceptRejectRule.None
        thisDataSet.Tables(table2).Constraints.Add(fkConstraint)
        ' With checking on, existing child values must already match a parent value, or an error
        ' is thrown.
        thisDataSet.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Writes column headers to row 3 and sets number formats on the data cells below them, rows 4
    ''' to Rows.Count+3; the data itself is not written here, so it must already be on the sheet.
    ''' </summary>
    Public Sub PopulateExcel(ByVal QueryTable As DataTable, ByVal SheetName As String _
        , ByVal wsActive As Excel.Worksheet)

        ' count is the 1-based Excel column matching each DataColumn in order.
        Dim count As Integer = 1

        For Each col As DataColumn In QueryTable.Columns
            ' Row 3 is the header row, so a 10-row table gives data rows 4 to 13.
            wsActive.Cells(3, count).Value = col.ColumnName
            ' Contains is case-sensitive, and a column whose name matches several keywords ends
            ' with the last format set, e.g. "ValueRate" ends as "#,##0.0000".
            If col.ColumnName.Contains("Qty") Then
                ' The range is the column's data block, from row 4 to the last data row.
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).NumberFormat = "General"
                ' Assigning the range's Value to itself re-enters each cell, so values stored as
                ' text are converted under the new number format.
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value = _
                    wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value
            End If
            ' Value columns get two decimals with a thousands separator, e.g. 1234.5 is shown as
            ' 1,234.50.
            If col.ColumnName.Contains("Value") Then
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).NumberFormat = "#,##0.00"
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value = _
                    wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value
            End If
            ' Rate and Percentage columns both get four decimals.
            If col.ColumnName.Contains("Rate") Then
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).NumberFormat = "#,##0.0000"
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value = _
                    wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value
            End If
            If col.ColumnName.Contains("Percentage") Then
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).NumberFormat = "#,##0.0000"
                wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value = _
                    wsActive.Range(wsActive.Cells(4, count), wsActive.Cells(QueryTable.Rows.Count + 3, count)).Value
            End If
            ' Header styling is applied to every column, whether or not a format matched.
            wsActive.Cells(3, count).Font.Bold = True
            wsActive.Cells(3, count).Interior.Color = RGB(217, 225, 242)
            count += 1
        Next
        ' AutoFit runs after all headers and formats are set, so the widths reflect the final
        ' display.
        wsActive.Columns.AutoFit()
        wsActive.Rows.AutoFit()

    End Sub

    ''' <summary>
    ''' Fills a new workbook's first sheet from the "Orders" table through an Excel QueryTable, then
    ''' saves it as ExcelFile and quits Excel.
    ''' </summary>
    Public Sub TableToExcel(ByVal cnnString As String, ByVal ExcelFile As String)
        Dim missing As Object = Nothing
        Dim xlApp As New Excel.Application
        Dim xlBooks As Excel.Workbooks = xlApp.Workbooks
        ' missing is Nothing here, so the workbook is created from Excel's default template.
        Dim xlBook As Excel._Workbook = xlBooks.Add(missing)
        Dim xlSheets As Excel.Sheets = xlBook.Worksheets
        Dim xlSheet As Excel._Worksheet = xlSheets(1)
        ' The QueryTable writes its results starting at A1; a ";" is appended to the caller's
        ' connection string.
        Dim qt As Excel._QueryTable = xlSheet.QueryTables.Add(cnnString & ";", xlSheet.Range("A1", missing), "Select * From Orders")
        ' Inserting whole rows shifts anything below the result range down instead of overwriting
        ' it.
        qt.RefreshStyle = Excel.XlCellInsertionMode.xlInsertEntireRows
        ' False makes the refresh synchronous, so the data is on the sheet before SaveAs runs.
        qt.Refresh(False)
        ' The format and other save options are left to Excel's defaults, and the access mode
        ' stays unchanged.
        xlBook.SaveAs(ExcelFile, missing, missing, missing, missing, missing, Excel.XlSaveAsAccessMode.xlNoChange, missing, missing, missing, missing)
        xlBook.Close(False, missing, missing)
        xlApp.Quit()
    End Sub

    ''' <summary>
    ''' Writes one value per variable name at a single timestamp into a table over an OLE DB
    ''' connection, adding a row where none matches the date and name and updating the value column
    ''' where one does.
    ''' </summary>
    Public Sub SaveAccessValEnBlock(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal VarNm() As String, ByVal DTM2 As Date, ByVal VarVal() As Double, ByRef blnSuccess As Boolean)
        blnSuccess = False
        ' blnSuccess is False from the start, so each early exit reports failure.
        If src.Ole(IdxS) Is Nothing Then Exit Sub
        ' A closed connection is opened once; if it is still not open, the routine gives up.
        If Not src.Ole(IdxS).State = ConnectionState.Open Then src.Ole(IdxS).Open()
        If Not src.Ole(IdxS).State = ConnectionState.Open Then Exit Sub

        Dim strStep As String = ""
        Dim strTable As String = TRG.VTAB(IdxT)
        ' dtmBeg is used as the export time when the FMT setting is not 0.
        Dim dtmBeg As Date = GetBegDtm(DTM2)
        Dim objVal As Object = Nothing
        Dim strAdjVal As String = ""
        Dim strValCol As String = ""
        Dim dblVal As Double
        Dim da As New OleDbDataAdapter()
        Dim ds As New DataSet()

        Dtm.start = Now
        CursorWait2Current()
        ' The FMT setting decides both the value column and the date used for matching rows.
        If src.FMT(IdxS) = 0 Then
            strValCol = src.VCOL(IdxS)
        Else
            strValCol = GetSourceValCol(IdxS, DTM2)
        End If

        Dim dtmExport As Date
        Dim strDtm As String
        Dim strSelect As String
        Dim dt As DataTable
        Dim nRows As Integer
        Dim nAdded As Integer
        Dim nUpdated As Integer
        Dim nVars As Integer
        Dim strSpanRead As String
        Dim strSpanUpdate As String

        ' FMT 0 matches on a full date and time; any other setting matches on the start date only.
        If src.FMT(IdxS) = 0 Then
            dtmExport = GetExportDtm(IdxS, DTM2, Date.MinValue)
            strDtm = USDateTimeStr(dtmExport)
        Else
            dtmExport = dtmBeg
            strDtm = USDateStr(dtmBeg)
        End If
        ' The whole table is loaded, and rows are matched in memory with DataTable.Select.
        strSelect = "select * from [" & strTable & "] "
        da.SelectCommand = New OleDbCommand(strSelect)
        da.SelectCommand.Connection = src.Ole(IdxS)
        Try
            ' A failed load restores the cursor, shows the error, closes the connection and leaves
            ' blnSuccess False.
            da.Fill(ds)
        Catch ex As Exception
            CursorDefault2Current()
            MsgBox(ex.Message)
            src.Ole(IdxS).Close()
            Exit Sub
        End Try
        ' The loaded table is given a primary key on the date and name columns, which the command
        ' builder later needs to generate its UPDATE.
        dt = ds.Tables(0)
        CreatePrimaryKey(dt, src.DCOL(IdxS), src.TCOL(IdxS))
        nRows = dt.Rows.Count
        nAdded = 0
        nUpdated = 0
        ' GetUpperBound gives the last index, so the loop covers every name; VarVal must have at
        ' least as many elements.
        nVars = VarNm.GetUpperBound(0)

        Dim iVar As Integer
        Dim strFilter As String
        Dim foundRows() As DataRow
        Dim newRow As DataRow
        ' Each name is handled on its own, so one bad value affects only its own row.
        For iVar = 0 To nVars
            ' Values are stored as Single, so they keep about seven significant digits.
            objVal = CSng(VarVal(iVar))
            ' Values are adjusted unless VTP is "N"; a result that does not parse as a number
            ' leaves the unadjusted value in place.
            If src.VTP(IdxS) <> "N" Then
                strAdjVal = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), strValCol, VarVal(iVar))
                If IsAppDbl(strAdjVal, dblVal) Then objVal = CSng(dblVal)
            End If
            strStep = "Reading (part of) data table"
            ' A missing value is written as DBNull, replacing any value set above.
            If IsValMissing(VarVal(iVar)) Then objVal = DBNull.Value
            ' Single quotes in the name are doubled for the filter, e.g. "Tank'A" becomes
            ' 'Tank''A'; the date sits between "#" delimiters as DataTable.Select requires.
            strFilter = "[" & src.DCOL(IdxS) & "]=#" & strDtm & "# AND [" & src.TCOL(IdxS) & "]='" & Replace(VarNm(iVar), "'", "''") & "' "
            strStep = "Updating value table"
            ' Select returns rows already in the table, including rows added earlier in this loop.
            foundRows = dt.Select(strFilter)
            ' No match means a new row with the date, the name and the value.
            If foundRows.Length = 0 Then
                newRow = ds.Tables(0).NewRow()
                Try
                    newRow(src.DCOL(IdxS)) = dtmExport
                    newRow(src.TCOL(IdxS)) = VarNm(iVar)
                    newRow(strValCol) = objVal
                Catch ex As Exception
                    ' A row whose assignment throws is not added; the update counter below still
                    ' rises when its assignment throws.
                    nAdded = nAdded
                    Continue For
                End Try
                ' The row is added only after all three assignments have succeeded.
                ds.Tables(0).Rows.Add(newRow)
                nAdded += 1
            Else
                Try
                    ' Only the first match is updated, even if the filter matches more than one
                    ' row.
                    foundRows(0)(strValCol) = objVal
                Catch ex As Exception
                    nUpdated = nUpdated
                End Try
                nUpdated += 1
            End If
        Next

        ' strSpanRead covers loading the table and changing rows in memory.
        Dtm.Finish = Now
        strSpanRead = GetTimeSpan(Dtm.start, Dtm.Finish, 0)
        Dtm.start = Now
        ' All pending additions and changes are sent in one Update, using commands derived by the
        ' command builder.
        Try
            Dim cb As New OleDbCommandBuilder(da)
            ' MissingSchemaAction is set only after the Fill above has run.
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey
            cb.GetUpdateCommand()
            da.UpdateCommand = cb.GetUpdateCommand()
            ' An error during the update is reported with the last step text; it does not change
            ' blnSuccess.
            da.Update(ds)
        Catch ex As Exception
            ErrBeep()
            MsgBox(strStep & vbCrLf & ex.Message, MsgBoxStyle.Critical, "SaveAccessValEnBlock")
        End Try
        CursorDefault2Current()
        Dtm.Finish = Now
        strSpanUpdate = GetTimeSpan(Dtm.start, Dtm.Finish, 0)
        ' The connection is closed whether the update succeeded or not.
        src.Ole(IdxS).Close()
        ' Success means the loop added or touched at least one row.
        blnSuccess = nAdded + nUpdated > 0
    End Sub

    ''' <summary>
    ''' Computes a lower-triangular L with L times its transpose equal to matrix, using only
    ''' integers, and prints L beside its transpose.
    ''' </summary>
    Public Sub Cholesky_Decomposition(ByVal matrix(,) As Integer, ByVal n As Integer)
        ' lower starts all zero, so the entries above the diagonal stay 0.
        Dim lower(n - 1, n - 1) As Integer

        ' Rows are filled top to bottom and each row left to right, so every lower(j,k) used below
        ' is already computed.
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To i
                Dim sum As Integer = 0
                ' Diagonal entry: the square root of matrix(j,j) minus the squares of the row's
                ' earlier entries, e.g. row 1 of the test matrix gives sqrt(37 - 6^2) = 1.
                If j = i Then
                    For k As Integer = 0 To j - 1
                        ' Math.Pow returns a Double; CInt rounds it back to an integer.
                        sum += CInt(Math.Pow(lower(j, k), 2))
                    Next
                    ' CInt rounds the square root, so exact results depend on integer inputs such
                    ' as the test matrix.
                    lower(j, j) = CInt(Math.Sqrt(matrix(j, j) - sum))
                Else
                    For k As Integer = 0 To j - 1
                        sum += lower(i, k) * lower(j, k)
                    Next
                    ' Off-diagonal entry: (matrix(i,j) minus the dot product of the earlier
                    ' entries) divided by the diagonal, e.g. lower(2,1) = (-43 - (-8*6)) / 1 = 5.
                    lower(i, j) = CInt((matrix(i, j) - sum) / lower(j, j))
                End If
            Next
        Next

        ' Each printed line shows row i of lower, then row i of its transpose.
        Console.WriteLine("  Lower Triangular" & vbTab & "   Transpose")
        ' For the test matrix the rows of lower are 2 0 0, 6 1 0 and -8 5 3.
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                Console.Write(lower(i, j) & vbTab)
            Next
            Console.Write("")
            ' Reading lower(j, i) gives column i of lower, which is row i of the transpose.
            For j As Integer = 0 To n - 1
                Console.Write(lower(j, i) & vbTab)
            Next
            Console.WriteLine()
        Next
    End Sub

    ''' <summary>
    ''' Runs the decomposition on a symmetric positive-definite 3x3 matrix whose factor has integer
    ''' entries, and always returns 0.
    ''' </summary>
    Public Function TestCholesky() As Integer
        Dim n As Integer = 3
        ' Its factor L is [[2,0,0],[6,1,0],[-8,5,3]], and L times its transpose gives this matrix
        ' back.
        Dim matrix(,) As Integer = {{4, 12, -16}, {12, 37, -43}, {-16, -43, 98}}
        Cholesky_Decomposition(matrix, n)
        Return 0
    End Function

    ''' <summary>
    ''' Converts an XML file to nested HTML tables once, in the constructor, keeps the result, and
    ''' can write it next to the source file.
    ''' </summary>
    Public Class XmlToHtmlClass
        Private _XmlFile As String
        Private _HtmlFile As String

        ''' <summary>
        ''' The file is read and converted before _XmlFile is set, so a failed read throws before
        ''' any field is set.
        ''' </summary>
        Public Sub New(ByVal XmlFile As String)
            Dim strXml As String = File.ReadAllText(XmlFile)
            _HtmlFile = ConvertXmlToHtml(strXml)
            _XmlFile = XmlFile
        End Sub

        ''' <summary>
        ''' Returns the HTML built in the constructor, or the raw XML text when it could not be
        ''' parsed.
        ''' </summary>
        Public ReadOnly Property GetHtml As String
            Get
                Return _HtmlFile
            End Get
        End Property

        ''' <summary>
        ''' Writes the HTML next to the XML with the extension replaced, e.g. "C:\d\a.xml" gives
        ''' "C:\d\a.html".
        ''' </summary>
        Public Sub SaveHtml()
            Dim strDir As String = Path.GetDirectoryName(_XmlFile)
            Dim strName As String = Path.GetFileNameWithoutExtension(_XmlFile)
            ' WriteAllText overwrites any existing file.
            File.WriteAllText(Path.Combine(strDir, strName) & ".html", _HtmlFile)
        End Sub

        ''' <summary>
        ''' Each direct child of the root becomes a table row: the first cell holds the element name
        ''' followed by name=value for each attribute, and the second holds its text or a nested
        ''' table.
        ''' </summary>
        Protected Function ConvertXmlToHtml(ByVal xml As String) As String
            ' The opening tags are written before parsing, but a parse failure returns the raw
            ' input, so they never reach the caller.
            Dim sb As New StringBuilder("<html><body><table align='center' border='1' class='xmlTable'>" & vbCrLf)
            Try
                ' The recursive call parses the child's own XML text, so that child becomes the
                ' root of the nested table.
                Dim doc As XDocument = XDocument.Parse(xml)
                Dim root As XElement = doc.Root
                ' Only direct children are visited here; deeper levels are handled by recursion.
                For Each el As XElement In root.Elements()
                    ' A leaf element's Value is its text, placed as it is in the second cell.
                    If Not el.HasElements Then
                        Dim strName As String = ""
                        sb.Append("<tr>")
                        strName = el.Name.ToString()
                        ' Each attribute is added on its own line after the element name, e.g.
                        ' <item id="3"> gives "item", a new line, then "id=3".
                        If el.HasAttributes Then
                            Dim elAttrs As IEnumerable(Of XAttribute) = el.Attributes()
                            For Each attr As XAttribute In elAttrs
                                strName = strName & Environment.NewLine & attr.Name.ToString() & "=" & attr.Value
                            Next
                        End If
                        ' Names and values are inserted without HTML escaping.
                        sb.Append("<td>" & strName & "</td>")
                        sb.Append("<td>" & el.Value & "</td>")
                        sb.Append("</tr>")
                    Else
                        ' Same name and attribute cell as for a leaf element.
                        Dim strName As String = ""
                        sb.Append("<tr>")
                        strName = el.Name.ToString()
                        If el.HasAttributes Then
                            Dim elAttrs As IEnumerable(Of XAttribute) = el.Attributes()
                            For Each attr As XAttribute In elAttrs
                                strName = strName & Environment.NewLine & attr.Name.ToString() & "=" & attr.Value
                            Next
                        End If
                        sb.Append("<td>" & strName & "</td>")
                        ' The child is rendered recursively, so each nesting level adds one nested
                        ' table inside the second cell.
                        sb.Append("<td>" & ConvertXmlToHtml(el.ToString()) & "</td>")
                        sb.Append("</tr>")
                    End If
                Next
                sb.Append("</table>")
                sb.Append("</body></html>")
            Catch ex As Exception
                ' Any parse or conversion error returns the input XML unchanged in place of HTML.
                Return xml
            End Try
            Return sb.ToString()
        End Function
    End Class

End Module
End Namespace
