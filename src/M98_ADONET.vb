' Builds connection strings for OLE DB, ODBC-through-OLE-DB and Oracle managed sources, and runs
' SQL against OleDbConnection or OracleConnection, returning DataSets, scalar strings, single rows
' or 2D string arrays. Most helpers come in pairs, one overload per connection type, with the same
' logic. Many of them open the connection when it is not open and afterwards close it only when
' CloseNonExcel allows, so connections to Excel workbooks stay open between reads. Column values
' are turned into trimmed strings by GetReaderString. The Access helpers at the end read column
' types and sizes either from the OLE DB schema or by parsing a column-definition text.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types

Namespace Torlafen.Net
Module M98_ADONET
    ''' <summary>
    ''' Provider names that GetConnectString puts into the Provider= key; several types share one
    ''' provider string.
    ''' </summary>
    Public Const G_Provider_ORA As String = "MSDAORA.1"
    Public Const G_Provider_SQL As String = "SQLOLEDB"
    Public Const G_Provider_MDB As String = "Microsoft.Jet.OLEDB.4.0"
    Public Const G_Provider_ACCDB As String = "Microsoft.ACE.OLEDB.16.0"
    Public Const G_Provider_XML As String = "Microsoft.Jet.OLEDB.4.0"
    Public Const G_Provider_XLS As String = "Microsoft.Jet.OLEDB.4.0"
    Public Const G_Provider_XLSX As String = "Microsoft.ACE.OLEDB.16.0"
    Public Const G_Provider_IP21 As String = "{AspenTech SQLplus}"

    ''' <summary>
    ''' The MSQL case picks one of these two, depending on whether a data source was given.
    ''' </summary>
    Public Const G_Provider_MSQL_ODBC As String = ".NET Framework Data Provider for ODBC"
    Public Const G_Provider_MSQL As String = ".NET Framework Data Provider for OLE DB"
    Public G_ExcelErr As String
    ''' <summary>
    ''' Wraps the SQL text and error messages written to the debug log.
    ''' </summary>
    Public Const SQuote As String = "'"

    ''' <summary>
    ''' strConnectType is matched case-insensitively through UCase$, and an unrecognized type
    ''' returns an empty string. The parameters change meaning by type: for SQL strOwnerID becomes
    ''' the Database, for MSQL it becomes the Data Source or the DSN, and strSecurity and
    ''' strProperties are used only by ORA.
    ''' </summary>
    Public Function GetConnectString(strConnectType As String, strDataSource As String, strOwnerID As String,
                                     strUserID As String, strPassword As String, Optional strSecurity As String = "True", Optional strProperties As String = "") As String
        Dim ConnectString As String = ""

        Select Case UCase$(strConnectType)
            Case "ORA" ' Oracle
                ConnectString = $"Provider={G_Provider_ORA};Data Source={strDataSource};User ID={strUserID};Password={strPassword};Persist Security Info={strSecurity};Extended Properties={strProperties}"
            Case "SQL" 'SQLServer
                ConnectString = $"Provider={G_Provider_SQL};Server={strDataSource};Database={strOwnerID};User ID={strUserID};Password={strPassword};"
            Case "MSQL" ' Mysql
                ' A non-empty strDataSource only selects the OLE DB form; its value is not written
                ' into the string, and strOwnerID is used as the Data Source in both forms.
                If strDataSource <> "" Then
                    ConnectString = $"Provider={G_Provider_MSQL};Data Source={strOwnerID};User ID={strUserID};Password={strPassword};"
                Else
                    ConnectString = $"Provider={G_Provider_MSQL_ODBC};DSN={strOwnerID};UID={strUserID};Password={strPassword};Persist Security Info=True"
                End If
            Case "MDB", "ACCDB" ' Access
                Dim Provider As String = ""
                ' Provider is passed by reference and is used as AccessProviderAndEngine leaves
                ' it, so MDB and ACCDB share this one path.
                AccessProviderAndEngine(strDataSource, Provider, "", "")
                ConnectString = $"Provider={Provider};Data Source={strDataSource}"
            Case "XML"
                ConnectString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={strDataSource}"
            Case "XLS" ' Excel
                ' Uppercasing the extension lets ".xls" and ".XLS" both match below.
                Dim strExt As String = Path.GetExtension(strDataSource).ToUpper
                ' 2025.10.11: per legacy XLS dismissal, we give priority to ACE, XLSX and XLS briefly depend from ACE on conversion.
                ConnectString = $"Provider={G_Provider_XLSX};Data Source={strDataSource};Extended Properties=""Excel 12.0 Xml;HDR=Yes;IMEX=1;"""
                ' For a .XLS file the ACE string set above is kept unless IsRealXls is still true
                ' after ConvertFormatToXlsx. IsRealXls is checked a second time because the
                ' conversion may change the file's state. Example: a real XLS that tests false
                ' after conversion keeps the ACE Excel 12.0 string, and only one still true falls
                ' back to Jet with Excel 8.0.
                If strExt = ".XLS" Then
                    Dim blnRealXls As Boolean = IsRealXls(strDataSource)
                    If blnRealXls Then ConvertFormatToXlsx(strDataSource)
                    blnRealXls = IsRealXls(strDataSource)
                    If blnRealXls Then
                        ConnectString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={strDataSource};Extended Properties=""Excel 8.0;HDR=Yes"""
                    End If
                End If

            Case "PHD"
                ' PHD gets only a Data Source key, with no provider.
                ConnectString = $"Data Source={strDataSource}"
            Case "DBF"
                ConnectString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={strDataSource};Extended Properties=dBASE IV;User ID=Admin;Password="
            Case "TXT"
                ' The text driver treats the first line as headers and splits fields on commas.
                ConnectString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={strDataSource};Extended Properties=""text;HDR=Yes;FMT=Delimited(,)"";"
            Case "IP21" ' Aspentech IP21 - valid only with machines with license
                ' OLE DB reaches the SQLplus ODBC driver through the ODBC provider.
                ConnectString = $"Provider=MSDASQL;Driver={G_Provider_IP21};Host={strDataSource};TIBCO=Y;"
        End Select
        Return ConnectString
    End Function
    ''' <summary>
    ''' An empty folder path returns an empty string. A non-empty password adds the Jet
    ''' database-password key, and otherwise the string has no password key.
    ''' </summary>
    Public Function GetDbfConnectionString(sFolderPath As String, sPassword As String) As String
        Dim sCon As String ' 2023.05.31: Connection String
        If sFolderPath = "" Then Return ""
        If sPassword <> "" Then
            sCon = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={sFolderPath};Extended Properties=dbase IV;Jet OLEDB:Database Password={sPassword};"
        Else
            sCon = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={sFolderPath};Extended Properties=dbase IV;"
        End If
        Return sCon
    End Function
    ''' <summary>
    ''' Returns an unopened connection built from GetConnectString with Persist Security Info "True"
    ''' and no extended properties. ConnStr receives the same string, so for an unknown type the
    ''' caller gets an empty string and a connection with no connection string.
    ''' </summary>
    Public Function GetOleDbConnection(strConnectType As String,
                                       strDataSource As String, Optional strOwnerID As String = "", Optional strUserID As String = "",
                                       Optional strPassword As String = "", Optional ByRef ConnStr As String = Nothing) As OleDbConnection
        Dim ConnectString As String = GetConnectString(strConnectType, strDataSource, strOwnerID, strUserID, strPassword, "True", "")
        Dim cnn As OleDbConnection = New OleDbConnection(ConnectString)
        ConnStr = ConnectString
        Return cnn
    End Function
    Public Function GetOracleConnection(strDataSource As String,
                                        strUserID As String, strPassword As String, Optional ByRef ConnStr As String = Nothing) As OracleConnection
        ' strDataSource is read as two parts separated by '/': part 0 is the host and part 1 is
        ' the service.
        Dim strSourceID As String = GetStringPart(strDataSource, "/"c, 0)
        Dim strOracleService As String = GetStringPart(strDataSource, "/"c, 1)
        Dim ConnectString As String = GetOracleConnectionString(strUserID, strPassword, strSourceID, strOracleService)
        Dim cnn As OracleConnection = New OracleConnection(ConnectString)
        ConnStr = ConnectString
        Return cnn
    End Function
    Public Function GetOracleConnection(strUserID As String, strPassword As String, strSourceID As String, strServiceID As String, Optional ByRef ConnStr As String = Nothing) As OracleConnection
        Dim ConnectString As String = GetOracleConnectionString(strUserID, strPassword, strSourceID, strServiceID)
        Dim cnn As OracleConnection = New OracleConnection(ConnectString)
        ConnStr = ConnectString
        Return cnn
    End Function
    Public Function GetOracleConnectionString(strUserID As String, strPassword As String, strSourceID As String, strServiceID As String) As String
        ' Gives the host:port/service form, with the port fixed at 1521. Example: host "dbhost"
        ' and service "ORCL" give "Data Source=dbhost:1521/ORCL".
        Return "User ID=" & strUserID & ";Password=" & strPassword & ";Data Source=" & strSourceID & ":1521/" & strServiceID & ";"
    End Function
    ''' <summary>
    ''' Fills a new DataSet with every result table of strSQL. A connection to an Excel workbook is
    ''' left open after the call; other connections are closed.
    ''' </summary>
    Public Function GetDataset(ByRef cnn As OleDbConnection, strSQL As String) As DataSet
        Dim strErr As String
        ' Appending "" turns Nothing into an empty string, so Trim cannot throw on a null
        ' argument.
        strSQL = (strSQL & "").Trim
        If strSQL = "" Or cnn Is Nothing Then Return Nothing
        If cnn.State <> ConnectionState.Open Then cnn.Open()
        Dim cmd = New OleDbCommand(strSQL, cnn)
        Dim adp = New OleDbDataAdapter(cmd)
        Dim ds = New DataSet
        Try
            adp.Fill(ds)
        Catch ex As Exception
            strErr = ex.ToString
            Return Nothing
        Finally
            ' A failed Fill returns Nothing, as do empty SQL and no connection. Open is outside
            ' the Try, so an open failure still throws.
            If CloseNonExcel(cnn.ConnectionString) Then cnn.Close()
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Oracle counterpart of the OleDb overload. Here the Catch does not return, so a failed Fill
    ''' still returns the DataSet with whatever Fill added, which may be no tables. Only null SQL,
    ''' empty SQL or a null connection return Nothing.
    ''' </summary>
    Public Function GetDataset(ByRef cnnOra As OracleConnection, strSQL As String) As DataSet
        Dim strErr As String
        strSQL = (strSQL & "").Trim
        If strSQL = "" Or cnnOra Is Nothing Then Return Nothing
        If cnnOra.State <> ConnectionState.Open Then cnnOra.Open()
        Dim cmd = New OracleCommand(strSQL, cnnOra)
        Dim adp = New OracleDataAdapter(cmd)
        Dim ds = New DataSet
        Try
            adp.Fill(ds)
        Catch ex As Exception
            strErr = ex.ToString
        Finally
            If CloseNonExcel(cnnOra.ConnectionString) Then cnnOra.Close()
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Picks a conversion by the column's .NET type name. A DBNull in a string column makes
    ''' GetString throw, and the Catch turns it into "". A bad column index also yields "" rather
    ''' than an exception.
    ''' </summary>
    Public Function GetReaderString(ByRef myReader As OleDbDataReader, intCol As Integer) As String
        Dim strVal As String = ""
        Try
            Dim dbType As Type = myReader.GetFieldType(intCol)
            Dim strType As String = dbType.FullName
            Select Case strType
                Case "System.String"
                    strVal = myReader.GetString(intCol) & ""
                Case "System.Decimal", "System.Double"
                    If Not myReader.GetValue(intCol).Equals(DBNull.Value) Then
                        ' Str writes numbers with a period whatever the culture and puts a leading
                        ' space before non-negative values; the final Trim removes it. Example:
                        ' 3.5 becomes " 3.5" and then "3.5".
                        strVal = Str(myReader.GetValue(intCol))
                    Else
                        strVal = ""
                    End If
                Case Else
                    ' Other types, such as dates and integers, use ToString and so follow the
                    ' current culture.
                    If Not myReader.GetValue(intCol).Equals(DBNull.Value) Then
                        strVal = myReader.GetValue(intCol).ToString()
                    Else
                        strVal = ""
                    End If
            End Select
        Catch
            strVal = ""
        End Try
        Return strVal.Trim
    End Function
    ''' <summary>
    ''' Oracle counterpart with the same type dispatch, null handling and trimming.
    ''' </summary>
    Public Function GetReaderString(ByRef myReader As OracleDataReader, intCol As Integer) As String
        Dim strVal As String = ""
        Try
            Dim dbType As Type = myReader.GetFieldType(intCol)
            Dim strType As String = dbType.FullName
            Select Case strType
                Case "System.String"
                    strVal = myReader.GetString(intCol) & ""
                Case "System.Decimal", "System.Double"
                    If Not myReader.GetValue(intCol).Equals(DBNull.Value) Then
                        strVal = Str(myReader.GetValue(intCol))
                    Else
                        strVal = ""
                    End If
                Case Else
                    If Not myReader.GetValue(intCol).Equals(DBNull.Value) Then
                        strVal = myReader.GetValue(intCol).ToString()
                    Else
                        strVal = ""
                    End If
            End Select
        Catch
            strVal = ""
        End Try
        Return strVal.Trim
    End Function
    ''' <summary>
    ''' Runs one statement through IsNonQueryExecuted as a one-element list. The cursor is stored
    ''' and set to wait first, and RestoreCursor in Finally brings it back on every path. An
    ''' exception gives False, and with ShowErr a message quoting the SQL, or a different message
    ''' when the SQL is empty.
    ''' </summary>
    Public Function ExecuteDML(cnn As OleDbConnection, strDML As String, Optional ShowErr As Boolean = True) As Boolean
        StoreCursor()
        CursorWait2Current()
        Dim blnOut As Boolean = False
        Dim ErrDes As String = ""
        Try
            Dim vstrSql As New List(Of String)({strDML})
            blnOut = IsNonQueryExecuted(cnn, vstrSql)
        Catch ex As Exception
            ErrDes = ex.Message
            If ShowErr Then
                ' The default cursor is set before the error dialog so the dialog does not show
                ' the wait cursor; Finally then restores the stored one.
                CursorDefault2Current()
                If strDML <> "" Then
                    ShowErrorVBW("ExecuteDML", Msg(363, 0) & vbNewLine & strDML)
                Else
                    ShowErrorVBW("ExecuteDML", Msg(364, -1))
                End If
            End If
        Finally
            RestoreCursor()
        End Try
        ' ErrDes is set only in the Catch, so this returns False only when an exception was
        ' caught.
        If ErrDes <> "" Then Return False
        Return blnOut
    End Function
    ''' <summary>
    ''' Oracle counterpart with the same cursor handling and error reporting.
    ''' </summary>
    Public Function ExecuteDML(cnnOra As OracleConnection, strDML As String, Optional ShowErr As Boolean = True) As Boolean
        StoreCursor()
        CursorWait2Current()
        Dim blnOut As Boolean = False
        Dim ErrDes As String = ""
        Try
            Dim vstrSql As New List(Of String)({strDML})
            blnOut = IsNonQueryExecuted(cnnOra, vstrSql)
        Catch ex As Exception
            ErrDes = ex.Message
            If ShowErr Then
                CursorDefault2Current()
                If strDML <> "" Then
                    ShowErrorVBW("ExecuteDML", Msg(363, 0) & vbNewLine & strDML)
                Else
                    ShowErrorVBW("ExecuteDML", Msg(364, -1))
                End If
            End If
        Finally
            RestoreCursor()
        End Try
        If ErrDes <> "" Then Return False
        Return blnOut
    End Function
    ''' <summary> Close connection if it's not an Excel Workbook </summary>
    Public Function CloseNonExcel(ConnString As String) As Boolean
        ' Callers close a connection only when this returns True, so a workbook connection stays
        ' open for later reads.
        Dim itsExcel As Boolean = IsItExcelSource(ConnString)
        Return Not itsExcel
    End Function
    ''' <summary> Check connection string to check is the connection is to an excel </summary>
    Public Function IsItExcelSource(ConnString As String) As Boolean
        ' Searches the uppercased string for an Excel extension directly followed by ';'. Example:
        ' "...Data Source=C:\A.xlsx;Extended..." contains ".XLSX;" and counts as Excel, while
        ' ".XLS;" does not match inside ".XLSX;". A path at the end of the string with no ';'
        ' after it is not recognized, and a match at position 0 is ignored.
        Dim itsExcel As Boolean = True
        ConnString = ConnString.ToUpper
        If ConnString.IndexOf(".XLS;") > 0 Then
        ElseIf ConnString.IndexOf(".XLSX;") > 0 Then
        ElseIf ConnString.IndexOf(".XLSB;") > 0 Then
        ElseIf ConnString.IndexOf(".XLSM;") > 0 Then
        Else
            itsExcel = False
        End If
        Return itsExcel
    End Function
    '***************************************************************************
    ' Subroutine Name :   ReadScalar
    ' Purpose of Sub :    Extract a single value from a SELECT
    ' Called Function :
    '***************************************************************************
    Public Sub ReadScalar(ByRef cnn As OleDbConnection, strSQL As String, ByRef strScalarVal As String, Optional ByRef ErrMess As String = "")
        Dim oleCm As OleDbCommand
        Dim Message As String

        ' Both outputs are cleared first, so a null connection or an error leaves strScalarVal as
        ' "".
        strScalarVal = ""
        ErrMess = ""
        If cnn Is Nothing Then Exit Sub
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
            oleCm = cnn.CreateCommand()
            oleCm.CommandText = strSQL
            ' ExecuteScalar gives the first column of the first row, or Nothing when there are no
            ' rows; both Nothing and DBNull leave the empty string.
            Dim oleVal As Object = oleCm.ExecuteScalar
            If Not IsNothing(oleVal) Then
                If Not IsDBNull(oleVal) Then
                    strScalarVal = oleVal.ToString
                    Dim myType As Type = oleVal.GetType()
                    If myType.FullName <> "System.String" Then
                        ' Only non-string values, such as numbers, have the separator returned by
                        ' GetDelim replaced by a period, so string columns are returned unchanged.
                        strScalarVal = strScalarVal.Replace(GetDelim(), ".")
                    End If
                End If
            End If
        Catch ex As Exception
            Message = ex.Message
            ' Write your error message
            SaveDebug("ReadScalar:" & vbNewLine &
                        "SQL " & SQuote & strSQL & SQuote & vbNewLine &
                        "Error: " & SQuote & Message & SQuote)
            ErrMess = Message
            ' When CFG.Debug is 0 and there is an inner exception, its message replaces the outer
            ' one in ErrMess; the log always gets the outer message.
            If CFG.Debug = 0 Then
                If Not ex.InnerException Is Nothing Then
                    ErrMess = ex.InnerException.Message
                End If
            End If
        Finally
            ' Close the connection when you are done with it.
            If Not IsNothing(cnn) Then
                If CloseNonExcel(cnn.ConnectionString) Then
                    cnn.Close()
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Oracle counterpart with the same clearing, separator replacement and error rules.
    ''' </summary>
    Public Sub ReadScalar(ByRef cnn As OracleConnection, strSQL As String, ByRef strScalarVal As String, Optional ByRef ErrMess As String = "")
        Dim oraCm As OracleCommand
        Dim Message As String
        strScalarVal = ""
        ErrMess = ""
        If cnn Is Nothing Then Exit Sub
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
            oraCm = cnn.CreateCommand()
            oraCm.CommandText = strSQL
            Dim oraVal As Object = oraCm.ExecuteScalar
            If Not IsNothing(oraVal) Then
                If Not IsDBNull(oraVal) Then
                    strScalarVal = oraVal.ToString
                    Dim myType As Type = oraVal.GetType()
                    If myType.FullName <> "System.String" Then
                        strScalarVal = strScalarVal.Replace(GetDelim(), ".")
                    End If
                End If
            End If
        Catch ex As Exception
            Message = ex.Message
            ' Write your error message
            SaveDebug("ReadScalar:" & vbNewLine &
                        "SQL " & SQuote & strSQL & SQuote & vbNewLine &
                        "Error: " & SQuote & Message & SQuote)
            ErrMess = Message
            If CFG.Debug = 0 Then
                If Not ex.InnerException Is Nothing Then
                    ErrMess = ex.InnerException.Message
                End If
            End If
        Finally
            ' Close the connection when you are done with it.
            If Not IsNothing(cnn) Then
                If CloseNonExcel(cnn.ConnectionString) Then
                    cnn.Close()
                End If
            End If
        End Try
    End Sub
    ''' <summary>  Extract a single row from a SELECT </summary>
    Public Sub ReadSingleRow(ByRef cnn As OleDbConnection, strSQL As String, ByRef Vect() As String, Optional ByRef Success As Boolean = False)
        Dim myReader As OleDbDataReader = Nothing
        ' 22.07.2020 - VBW 6.0: Init return vector 
        ReDim Vect(0)
        ' A failed query or one with no rows leaves a single empty element and Success False.
        Vect(0) = "" : Success = False
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
            Dim cmd = cnn.CreateCommand()
            cmd.CommandText = strSQL
            ' SingleRow lets the provider stop after the first row, and only that row is read.
            myReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
            If myReader.HasRows Then
                ' The vector is resized to the column count, and Success becomes True once a
                ' column value is stored.
                ReDim Vect(myReader.FieldCount - 1)
                If myReader.Read Then
                    For intCol As Integer = 0 To Vect.GetUpperBound(0)
                        Vect(intCol) = GetReaderString(myReader, intCol)
                        Success = True
                    Next
                End If
            End If

        Catch ex As Exception
            ' Write your error message
            Dim ErrMess As String = ex.ToString
            Dim strError As String = "ReadSingleRow: " & vbNewLine
            strError &= "SQL " & SQuote & strSQL & SQuote & vbNewLine
            strError &= "Error " & SQuote & ErrMess & SQuote
            SaveDebug(strError)
        End Try
        Try
            ' Closing has its own Try, so a null connection or a close error is ignored here too.
            If CloseNonExcel(cnn.ConnectionString) Then cnn.Close()
        Catch
        End Try
    End Sub
    ''' <summary>  Extract a single row from a SELECT </summary>
    Public Sub ReadSingleRow(cnn As OracleConnection, strSQL As String, ByRef Vect() As String, Optional ByRef Success As Boolean = False)
        Dim myReader As OracleDataReader = Nothing
        ' 22.07.2020 - VBW 6.0: Init return vector 
        ReDim Vect(0)
        Vect(0) = "" : Success = False
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
            Dim cmd = cnn.CreateCommand()
            cmd.CommandText = strSQL
            ' A first execution only writes each column's name and size to the console from the
            ' schema table. The reader is disposed by Using before the command is run again for
            ' the row.
            Using rdr As OracleDataReader = cmd.ExecuteReader
                Dim myTable As DataTable = rdr.GetSchemaTable
                For Each myField As DataRow In myTable.Rows()
                    Console.WriteLine(String.Format("{0} - {1}", myField("ColumnName"), myField("ColumnSize")))
                Next
            End Using

            myReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
            If myReader.HasRows Then
                ReDim Vect(myReader.FieldCount - 1)
                If myReader.Read Then
                    For intCol As Integer = 0 To Vect.GetUpperBound(0)
                        Vect(intCol) = GetReaderString(myReader, intCol)
                        Success = True
                    Next
                End If
            End If

        Catch ex As Exception
            ' Write your error message
            Dim ErrMess As String = ex.ToString
            Dim strError As String = "ReadSingleRow: " & vbNewLine
            strError &= "SQL " & SQuote & strSQL & SQuote & vbNewLine
            strError &= "Error " & SQuote & ErrMess & SQuote
            SaveDebug(strError)
        End Try
        Try
            ' Unlike the OleDb overload, this closes the connection with no Excel check.
            cnn.Close()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Fills Arr2D as (row, column). A null connection sets Arr2D to Nothing, and no rows or an
    ''' error give a 1x1 array holding "". With blnClose False the connection stays open for further
    ''' reads.
    ''' </summary>
    Public Sub ReadArray(ByRef cnn As OleDbConnection, strSQL As String, ByRef Arr2D(,) As String, Optional blnClose As Boolean = True)
        ' Extract a 2D array of strings from a SELECT
        If cnn Is Nothing Then
            Arr2D = Nothing
            Exit Sub
        End If
        Dim cmd As OleDbCommand
        Dim myReader As OleDbDataReader = Nothing
        ReDim Arr2D(0, 0)
        Arr2D(0, 0) = ""
        Dim ErrMess As String = ""
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
            cmd = cnn.CreateCommand()
            cmd.CommandText = strSQL
            myReader = cmd.ExecuteReader()
            If myReader.HasRows Then
                Dim ColNum As New Integer
                ' Rows are gathered as (column, row) because ReDim Preserve can only grow the last
                ' dimension. The array gets one more row slot for each row read.
                Dim VectOut(myReader.FieldCount - 1, 0) As String
                ColNum = -1
                While myReader.Read
                    ColNum += 1
                    ReDim Preserve VectOut(VectOut.GetUpperBound(0), ColNum)
                    For ii As Integer = 0 To VectOut.GetUpperBound(0)
                        VectOut(ii, ColNum) = GetReaderString(myReader, ii)
                    Next
                End While
                ' Se colnum < 0 allora è vuota
                If ColNum >= 0 Then
                    ' RowCount holds the last column index. Example: 3 rows of 2 columns end with
                    ' VectOut(1, 2), ColNum 2 and RowCount 1, and are transposed into Arr2D(2, 1).
                    Dim RowCount As Integer = VectOut.GetUpperBound(0)
                    ReDim Arr2D(ColNum, RowCount)
                    For jj As Integer = 0 To ColNum
                        For ii As Integer = 0 To RowCount
                            Arr2D(jj, ii) = VectOut(ii, jj)
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            ' Write your error message
            ErrMess = ex.Message
        End Try
        Try
            ' The reader is closed before the connection, each in its own Try so a failure in one
            ' does not stop the other.
            If myReader IsNot Nothing Then myReader.Close()
        Catch ex As Exception
        End Try
        Try
            If blnClose AndAlso CloseNonExcel(cnn.ConnectionString) Then cnn.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Oracle counterpart of the OleDb overload. Here the reader is opened with CloseConnection,
    ''' and the final close honours blnClose but makes no Excel check.
    ''' </summary>
    Public Sub ReadArray(cnn As OracleConnection, strSQL As String, ByRef Arr2D(,) As String, Optional blnClose As Boolean = True)
        ' Extract a 2D array of strings from a SELECT
        If cnn Is Nothing Then
            Arr2D = Nothing
            Exit Sub
        End If
        Dim cmd As OracleCommand
        Dim myReader As OracleDataReader = Nothing
        ReDim Arr2D(0, 0)
        Arr2D(0, 0) = ""
        Dim ErrMess As String = ""
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
            cmd = cnn.CreateCommand()
            cmd.CommandText = strSQL
            myReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            If myReader.HasRows Then
                Dim ColNum As New Integer
                Dim VectOut(myReader.FieldCount - 1, 0) As String
                ColNum = -1
                While myReader.Read
                    ColNum += 1
                    ReDim Preserve VectOut(VectOut.GetUpperBound(0), ColNum)
                    For ii As Integer = 0 To VectOut.GetUpperBound(0)
                        VectOut(ii, ColNum) = GetReaderString(myReader, ii)
                    Next
                End While
                ' Se colnum < 0 allora è vuota
                If ColNum >= 0 Then
                    Dim RowCount As Integer = VectOut.GetUpperBound(0)
                    ReDim Arr2D(ColNum, RowCount)
                    For jj As Integer = 0 To ColNum
                        For ii As Integer = 0 To RowCount
                            Arr2D(jj, ii) = VectOut(ii, jj)
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            ' Write your error message
            ErrMess = ex.ToString
        End Try
        Try
            If blnClose Then cnn.Close()
        Catch ex As Exception
            ErrMess = ex.ToString
        End Try
    End Sub
    Public Sub MakeDsClone(ByRef inClone As DataSet, ByVal matchStr As String, ByRef outClone As DataSet)
        ' Clone copies the table structure but not the rows, so outClone starts empty.
        outClone = inClone.Clone
        Dim sDv As DataView = inClone.Tables(0).DefaultView
        ' The filter uses DataView RowFilter syntax, such as "Code = 'A1'", and stays on inClone's
        ' first-table DefaultView after the call. Only rows of the first table are copied.
        sDv.RowFilter = matchStr
        Dim sDt As New DataTable
        sDt = sDv.ToTable()
        Dim rows As Integer = sDv.Count - 1
        For intCol As Integer = 0 To rows
            outClone.Tables(0).ImportRow(sDv(intCol).Row)
        Next
    End Sub

    ''' <summary>
    ''' Changes a column to TEXT of the given size with Access DDL; the brackets allow table and
    ''' column names with spaces.
    ''' </summary>
    Public Sub ResizeAccessCol(con As OleDbConnection, TabName As String, ColName As String, ColSize As Integer)
        On Error GoTo ErrHand
        If con.State <> ConnectionState.Open Then con.Open()
        Dim SQL As String = $"ALTER TABLE [{TabName}] ALTER COLUMN [{ColName}] TEXT({ColSize})"
        Dim LocCmd As New OleDbCommand(SQL, con)
        LocCmd.ExecuteNonQuery()
        con.Close()
        Exit Sub
' Resume Next continues after the failing line, so a failed ALTER still reaches Close and Exit
' Sub. The message is built but not reported.
ErrHand:
        Dim ErrMess As String = ""
        If Err.Number Then
            ErrMess = "ResizeAccessCol: " & Err.Description & "; operation not complete"
            Resume Next
        End If
    End Sub
    ''' <summary>
    ''' Reads the column's schema row using table and column restrictions and returns
    ''' CHARACTER_MAXIMUM_LENGTH. It returns -1 when the schema table is missing or has no rows.
    ''' </summary>
    Public Function GetColSize(con As OleDbConnection, TabName As String, ColName As String) As Integer
        GetColSize = -1
        Dim Value As Integer
        On Error GoTo ErrHand
        Dim tbl As DataTable
        If con.State <> ConnectionState.Open Then con.Open()
        tbl = con.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, TabName, ColName})
        con.Close()
        If tbl Is Nothing Then Exit Function
        If tbl.Rows.Count = 0 Then
            Exit Function
        Else
            ' For a column without a character length, such as a number, CInt of DBNull raises an
            ' error; Resume Next then skips the assignment and the function returns 0.
            Value = CInt(tbl.Rows(0)("CHARACTER_MAXIMUM_LENGTH"))
        End If
' A successful read also falls through this label; Err.Number is 0 there, so execution goes
' straight on to the return.
ErrHand:
        Dim ErrMess As String = ""
        If Err.Number Then
            ErrMess = "GetColSize: " & Err.Description & "; operation not complete"
            Resume Next
        End If
        GetColSize = Value
    End Function
    ''' <summary>
    ''' Finds the size of a TEXT column in the definition text from GetAccessTableCols, which is
    ''' uppercased and split on commas. Entries are scanned from index 1, and the first one with a
    ''' TEXT( size sets the result; no match returns 0.
    ''' </summary>
    Public Function GetDefColSize(TabName As String, ColName As String) As Integer
        Dim Value As Integer
        Dim k As Integer
        Dim StrVect As String = GetAccessTableCols(TabName)
        Dim CampoCerc As String
        Dim ColSize As String
        Dim ArrDir() As String
        Call LineDemount(UCase(StrVect), ArrDir, ",", "")
        k = UBound(ArrDir)

        ColName = UCase(ColName)
        For i As Integer = 1 To k
            ' The entry must begin with the column name followed by a space. Example: "CODE"
            ' matches "CODE TEXT(10)" but not "CODE2 TEXT(10)", and "NAME TEXT(50)" gives 50.
            If InStr(ArrDir(i), ColName & " ") = 1 Then
                CampoCerc = ArrDir(i)
                ColSize = GetSubstring(CampoCerc, "TEXT(", ")", 0, 0)
                If ColSize <> "" Then
                    Value = CInt(Val(ColSize))
                    Exit For
                End If
            End If
        Next

        GetDefColSize = Value
    End Function
    ''' <summary>
    ''' Returns the type word that follows the column name in the definition text, or "" when no
    ''' entry matches. TextSize is set only for TEXT columns; other matches keep the scan going, so
    ''' a later matching entry can replace the result.
    ''' </summary>
    Public Function GetDefColType(TabName As String, ColName As String, Optional ByRef TextSize As Integer = 0) As String
        TextSize = 0
        Dim i As Integer
        Dim strRecord As String = ""

        Dim StrVect As String = GetAccessTableCols(TabName)
        Dim arrDirect(-1) As String
        LineDemount(UCase(StrVect), arrDirect, ",", "")
        Dim KK As Integer = UBound(arrDirect)

        ColName = UCase(ColName)
        For i = 1 To KK
            If InStr(arrDirect(i), ColName & " ") = 1 Then
                ' Wrapping the entry in '|' and '(' gives GetSubstring both delimiters even when
                ' the entry has no parenthesis. Example: "NAME TEXT(50)" yields "NAME TEXT", and
                ' "AGE INTEGER" yields "AGE INTEGER".
                strRecord = GetSubstring("|"c & arrDirect(i) & "("c, "|"c, "("c, 0, 0).Trim
                ' Dropping the column name leaves the type word. Example: "NAME TEXT" becomes
                ' "TEXT", with TextSize 50 taken from "TEXT(50)".
                strRecord = strRecord.Substring(ColName.Length).Trim
                Select Case strRecord
                    Case "TEXT"
                        Dim strSize As String = GetSubstring(arrDirect(i), "TEXT(", ")", 0, 0)
                        TextSize = CInt(Val(strSize))
                        Exit For
                    Case Else
                        ' Nothing to be done
                End Select
            End If
        Next

        GetDefColType = strRecord
    End Function
End Module
End Namespace
