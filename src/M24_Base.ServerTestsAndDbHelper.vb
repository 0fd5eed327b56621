' Provides helpers for database connectivity checks, schema inspection and parameter building,
' plus a DbHelper class that wraps OleDb queries. The connectivity helpers read per-index
' connection settings from the shared src arrays (Cnn, USR, PSW, SRV, Ole, Ora) and record failure
' times in src.OleFailed and src.OraFailed, which the ...FailedRecently functions then compare
' with the clock. ColumnProperties produces the column name, type and size arrays that
' AddParameter takes one column at a time to build typed OleDb parameters. DbHelper methods log
' any exception through SaveDebug and return an empty or partial result instead of throwing.
Namespace Torlafen.Net
Partial Module M24_Base

  ''' <summary>
  ''' Returns an n×2 array of the table's VarChar/VarWChar columns as {name, defined size}, or an
  ''' empty (-1,-1) array when there are none. Table names are matched case-insensitively and only
  ''' catalog entries of type TABLE are checked. For columns ID (autoincrement integer), Name
  ''' varchar(50), Age integer and Note varwchar(255), the result is {{"Name","50"},{"Note","255"}}
  ''' and strTableCounter becomes {{"ID","0"}}.
  ''' </summary>
  Public Function GetAccessTableTextCols(ByVal dbPath As String, ByVal dbTable As String, Optional ByRef strTableCounter As String(,) = Nothing) As String(,)
    Dim strInto As String = ""
    ' Files ending in .mdb use the Jet 4.0 provider, and every other path uses ACE 12.0.
    Dim new_cnnStr As String = If(dbPath.ToLower.EndsWith(".mdb"), "Provider=Microsoft.Jet.OLEDB.4.0", "Provider=Microsoft.ACE.OLEDB.12.0")
    Dim hdrCol As Integer = -1
    Dim hdrTyp() As String = {}
    Dim hdrDef() As String = {}
    Dim hdrVal(,) As String = New String(-1, -1) {}
    ' The caller's strTableCounter is cleared first, so it stays Nothing unless an autoincrement
    ' column is found.
    strTableCounter = Nothing

    Dim ocn As ADODB.Connection = New ADODB.Connection()
    ' Open sits before the Try, so if it fails the exception reaches the caller and the Finally
    ' block does not run.
    ocn.Open(String.Format("{0};Data Source={1}", new_cnnStr, dbPath))

    Dim ctlg As ADOX.Catalog = Nothing
    Try
    ctlg = New ADOX.Catalog()
    ctlg.ActiveConnection = ocn

    For Each tbl As ADOX.Table In ctlg.Tables
      If String.Equals(tbl.Type, "TABLE", StringComparison.OrdinalIgnoreCase) Then
        If tbl.Name.ToLower <> dbTable.ToLower Then Continue For
        ' iIX counts every column, not just text columns, so the stored counter index is the
        ' column's ordinal position within the table.
        Dim iIX As Integer = -1
        For Each clm As ADOX.Column In tbl.Columns
          iIX += 1
          Select Case clm.Type
            Case ADOX.DataTypeEnum.adVarChar, ADOX.DataTypeEnum.adVarWChar
              hdrCol += 1
              ReDim Preserve hdrTyp(hdrCol)
              ReDim Preserve hdrDef(hdrCol)
              hdrTyp(hdrCol) = clm.Name
              hdrDef(hdrCol) = clm.DefinedSize.ToString
            Case ADOX.DataTypeEnum.adInteger
              Try
                ' Any error while reading the Autoincrement property is swallowed and the column
                ' is skipped. If several such columns exist, the ReDim keeps only the last one.
                Dim isAutoNumber As Object = clm.Properties("Autoincrement").Value
                If isAutoNumber IsNot Nothing Then
                  If CBool(isAutoNumber) = True Then
                    ReDim strTableCounter(0, 1)
                    strTableCounter(0, 0) = clm.Name
                    strTableCounter(0, 1) = iIX.ToString
                  End If
                End If
              Catch

              End Try
          End Select
        Next
      End If
    Next

    If hdrCol > -1 Then
      ReDim hdrVal(hdrCol, 1)
      For zz As Integer = 0 To hdrCol
        hdrVal(zz, 0) = hdrTyp(zz)
        hdrVal(zz, 1) = hdrDef(zz)
      Next
    End If

    Finally
      ' Runs even on error: the catalog is released first, then the connection is closed and
      ' released.
      If ctlg IsNot Nothing Then ReleaseAllComObjects(ctlg)
      ocn.Close()
      ReleaseAllComObjects(ocn)
    End Try

    Return hdrVal
  End Function


  ''' <summary>
  ''' True while the stored failure time is still in the future, that is, within the minute after a
  ''' failed attempt.
  ''' </summary>
  Public Function OleFailedRecently(ByVal Idx As Integer) As Boolean
    Return src.OleFailed(Idx) > Now
  End Function
  ''' <summary>
  ''' A Nothing connection marks a failure one minute ahead, which blocks retries for that minute.
  ''' Otherwise the time is pushed a month back, so OleFailedRecently returns False at once.
  ''' </summary>
  Public Sub SetOleFailedTime(ByVal Idx As Integer)
    If src.Ole(Idx) Is Nothing Then
      src.OleFailed(Idx) = Now.AddMinutes(1)
    Else
      src.OleFailed(Idx) = Now.AddMonths(-1)
    End If
  End Sub
  Public Function OraFailedRecently(ByVal Idx As Integer) As Boolean
    Return src.OraFailed(Idx) > Now
  End Function
  Public Sub SetOraFailedTime(ByVal Idx As Integer)
    If src.Ora(Idx) Is Nothing Then
      src.OraFailed(Idx) = Now.AddMinutes(1)
    Else
      src.OraFailed(Idx) = Now.AddMonths(-1)
    End If
  End Sub


  ''' <summary>
  ''' A Timeout below 1 skips the test and reports success. The result is True only when ReadScalar
  ''' leaves ErrMess empty.
  ''' </summary>
  Public Function OraQuickTest(ByVal Idx As Integer, Optional ByVal Timeout As Integer = 5, Optional ByRef ErrMess As String = "") As Boolean
    ErrMess = ""
    If Timeout < 1 Then Return True
    Dim strCS_try As String = src.Cnn(Idx)
    ' src.Cnn is split on "/": the first part is the database name and the second is the data
    ' source. When the second part is non-empty, the managed Oracle client is used; otherwise the
    ' OleDb "ORA" connect string is used.
    Dim DbName As String = GetStringPart(strCS_try, "/"c, 0)
    Dim strDataSource As String = GetStringPart(strCS_try, "/"c, 1)
    Dim myConnString As String = ""
    If strDataSource <> "" Then
      myConnString = GetOracleConnectionString(src.USR(Idx), src.PSW(Idx), DbName, strDataSource)
    Else
      myConnString = GetConnectString("ORA", src.Cnn(Idx), "", src.USR(Idx), src.PSW(Idx), "True", "")
    End If
    myConnString &= String.Format("Connect Timeout={0};", Timeout)
    Dim strSql As String = "SELECT 1 FROM DUAL"
    Dim strScal As String = ""
    Dim idbg As Integer = CFG.Debug
    ' Debug output is turned off during the probe query and restored afterwards.
    CFG.Debug = 0
    If strDataSource <> "" Then
      Dim conn As Oracle.ManagedDataAccess.Client.OracleConnection = New Oracle.ManagedDataAccess.Client.OracleConnection(myConnString)
      ReadScalar(conn, strSql, strScal, ErrMess)
    Else
      Dim conn As New OleDb.OleDbConnection(myConnString)
      ReadScalar(conn, strSql, strScal, ErrMess)
    End If
    CFG.Debug = idbg
    If ErrMess <> "" Then
      SaveDebug("OraQuickTest: " & ErrMess)
      ' The full message is logged first, then ErrMess is cut to the text before its first period
      ' so callers see a short reason.
      ErrMess = GetStringPart(ErrMess, "."c, 0)
    End If
    Return ErrMess = ""
  End Function
  ''' <summary>
  ''' Opens the server named by src.SRV(Idx) and the database in src.Cnn(Idx) with Windows
  ''' integrated authentication. Success is judged only by whether Open succeeds.
  ''' </summary>
  Public Function SqlQuickTest(ByVal Idx As Integer, Optional ByVal Timeout As Integer = 5, Optional ByRef InnerExc As String = "") As Boolean
    InnerExc = ""
    If Timeout < 1 Then Return True
    Dim myConnString As String = String.Format("Server={0};Database={1};Trusted_Connection=True;Connect Timeout={2};", src.SRV(Idx), src.Cnn(Idx), Timeout)
    Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(myConnString)
    Try
      conn.Open()
      SaveDebug("SqlQuickTest: Success")
      Return True
    Catch ex As Exception
      SaveDebug("SqlQuickTest: " & ex.Message)
      InnerExc = GetStringPart(ex.Message, "."c, 0)
      Return False
    Finally
      ' The Finally block runs after either Return, so the connection is always closed.
      conn.Close()
      conn = Nothing
    End Try
  End Function


  ''' <summary>
  ''' Fills oVal with the instances that SqlDataSourceEnumerator finds on the network. The bounds
  ''' equal the row and column counts, so the last row and last column of oVal, and the last slot of
  ''' oHdr, stay Nothing.
  ''' </summary>
  Public Sub TestAllSqlServers(ByRef oVal(,) As Object, Optional ByRef oHdr() As Object = Nothing)
    Dim fi_List As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
    Dim oT As DataTable = fi_List.GetDataSources()
    Dim irw As Integer = oT.Rows.Count
    Dim icl As Integer = oT.Columns.Count

    ReDim oVal(irw - 0, icl), oHdr(icl)
    Dim irw_ As Integer = 0
    For Each oRow As DataRow In oT.Rows
      Dim icl_ As Integer = 0
      For Each oClm As DataColumn In oT.Columns
        ' Headers are captured only while processing the first row, so with no servers found oHdr
        ' stays all Nothing.
        If irw_ = 0 Then oHdr(icl_) = oClm.ColumnName
        oVal(irw_, icl_) = oRow(oClm)
        icl_ += 1
      Next
      irw_ += 1
    Next
  End Sub


  ''' <summary>
  ''' When the table is absent, the connection is closed and released here, blnSuccess becomes True
  ''' and the function returns False. The caller must not use oldConn after a False result.
  ''' </summary>
  Public Function IsSourceAccess(ByVal oldConn As OleDb.OleDbConnection, myTable As String, ByRef blnSuccess As Boolean) As Boolean
    blnSuccess = False
    ' --- Access tabulky existuji? ---
    If Not MdbTabPresent(oldConn, myTable) Then
      blnSuccess = True
      oldConn.Close()
      ReleaseAllComObjects(oldConn)
      Return False
    End If

    Return True
  End Function
  ''' <summary>
  ''' Mirrors IsSourceAccess for the target connection: a missing table closes and releases newConn
  ''' and returns False with blnSuccess True.
  ''' </summary>
  Public Function IsTargetAccess(ByVal newConn As OleDb.OleDbConnection, myTable As String, ByRef blnSuccess As Boolean) As Boolean
    blnSuccess = False
    ' --- AccessTabulky existuji? ---
    If Not MdbTabPresent(newConn, myTable) Then
      blnSuccess = True
      newConn.Close()
      ReleaseAllComObjects(newConn)
      Return False
    End If

    Return True
  End Function
  ''' <summary>
  ''' Allocates four parallel arrays indexed by column position. Value is filled with "?", the OleDb
  ''' positional parameter marker. DefSize is set only for System.String columns, from the character
  ''' count returned through GetDefColType, and stays 0 for all other types.
  ''' </summary>
  Public Sub ColumnProperties(ByVal dt As DataTable, myTable As String, ByRef Column() As String, ByRef Value() As String, ByRef Type() As String, ByRef DefSize() As Integer)
    Dim nCol As Integer = dt.Columns.Count - 1
    ReDim Column(nCol), Value(nCol), Type(nCol), DefSize(nCol)

    Dim DefCharCnt As Integer
    Dim DefColType As String = ""
    For i As Integer = 0 To nCol
      Column(i) = dt.Columns(i).ToString
      Value(i) = "?"
      Type(i) = dt.Columns(i).DataType.FullName
      DefColType = GetDefColType(myTable, Column(i), DefCharCnt)
      Select Case Type(i)
        Case "System.String" : DefSize(i) = DefCharCnt
      End Select
    Next
  End Sub
  ''' <summary>
  ''' Byte arrays become uppercase hex with no separators, so {&amp;H0A, &amp;HFF} gives "0AFF".
  ''' DBNull gives "", and any other value goes through CStr.
  ''' </summary>
  Public Function VratOpravduString(ByVal oVal As Object) As String
    If TypeOf oVal Is Byte() Then
      Dim Bytes As Byte() = DirectCast(oVal, Byte())
      Return BitConverter.ToString(Bytes).Replace("-", "")
    ElseIf IsDBNull(oVal) Then
      Return ""
    Else
      Return CStr(oVal)
    End If
  End Function

  ''' <summary>
  ''' Maps the .NET type name from ColumnProperties to an OleDbType and adds a parameter named after
  ''' the column. Type names not listed here add no parameter at all.
  ''' </summary>
  Public Sub AddParameter(ByVal Cmd As OleDb.OleDbCommand, ByVal Column As String, ByVal ColType As String, ByVal TextSize As Integer, ByVal oVal As Object)
    If Not IsDBNull(oVal) Then
      Select Case ColType
        Case "System.DateTime" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Date).Value = CDate(oVal)
        Case "System.String"
          Dim strVal As String = VratOpravduString(oVal)
          Cmd.Parameters.Add(Column, OleDb.OleDbType.VarWChar, TextSize).Value = strVal
        Case "System.Boolean" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Boolean).Value = CBool(oVal)
        Case "System.Int16" : Cmd.Parameters.Add(Column, OleDb.OleDbType.SmallInt).Value = CShort(oVal)
        Case "System.Integer" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Integer).Value = CInt(oVal)
        Case "System.Int32" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Integer).Value = CInt(oVal)
        Case "System.Int64" : Cmd.Parameters.Add(Column, OleDb.OleDbType.BigInt).Value = CLng(oVal)
        Case "System.Double" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Double).Value = CDbl(oVal)
        Case "System.Decimal" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Decimal).Value = CDec(oVal)
        Case "System.Single" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Single).Value = CSng(oVal)
        Case "System.Byte" : Cmd.Parameters.Add(Column, OleDb.OleDbType.UnsignedTinyInt).Value = CByte(oVal)
        Case Else
      End Select
    Else
      Select Case ColType
        Case "System.DateTime" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Date).Value = DBNull.Value
        ' A null string is stored as "" rather than DBNull. Every other listed type gets
        ' DBNull.Value.
        Case "System.String" : Cmd.Parameters.Add(Column, OleDb.OleDbType.VarWChar, TextSize).Value = ""
        Case "System.Boolean" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Boolean).Value = DBNull.Value
        Case "System.Int16" : Cmd.Parameters.Add(Column, OleDb.OleDbType.SmallInt).Value = DBNull.Value
        Case "System.Integer" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Integer).Value = DBNull.Value
        Case "System.Int32" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Integer).Value = DBNull.Value
        Case "System.Int64" : Cmd.Parameters.Add(Column, OleDb.OleDbType.BigInt).Value = DBNull.Value
        Case "System.Double" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Double).Value = DBNull.Value
        Case "System.Decimal" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Decimal).Value = DBNull.Value
        Case "System.Single" : Cmd.Parameters.Add(Column, OleDb.OleDbType.Single).Value = DBNull.Value
        Case "System.Byte" : Cmd.Parameters.Add(Column, OleDb.OleDbType.UnsignedTinyInt).Value = DBNull.Value
        Case Else
      End Select
    End If
  End Sub


End Module



Public NotInheritable Class DbHelper
  ''' <summary>
  ''' The private constructor prevents instances, so the class is used only through its shared
  ''' methods.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Returns the first column of the first row, trimmed. A null or DBNull result, blank SQL and any
  ''' exception all give String.Empty, so callers cannot tell an error from an empty value.
  ''' </summary>
  Public Shared Function ExecuteScalarString(ByVal connString As String, ByVal sql As String) As String
    If String.IsNullOrWhiteSpace(sql) Then Return String.Empty
    Try
      Using conn As New OleDb.OleDbConnection(connString)
        Using cmd As New OleDb.OleDbCommand(sql, conn)
          conn.Open()
          Dim obj As Object = cmd.ExecuteScalar()
          If obj Is Nothing OrElse IsDBNull(obj) Then Return String.Empty
          Return Convert.ToString(obj).Trim()
        End Using
      End Using
    Catch ex As Exception
      SafeLog("ExecuteScalarString error: " & ex.Message & " SQL: " & sql)
      Return String.Empty
    End Try
  End Function

  Public Shared Function ExecuteReaderToArray(ByVal connString As String, ByVal sql As String, ByRef rowCount As Integer) As Object(,)
    rowCount = 0
    ' Blank SQL returns an empty (-1,-1) array and leaves rowCount at 0.
    If String.IsNullOrWhiteSpace(sql) Then Return New Object(-1, -1) {}

    Dim rows As New List(Of Object())()
    Try
      Using conn As New OleDb.OleDbConnection(connString)
        Using cmd As New OleDb.OleDbCommand(sql, conn)
          conn.Open()
          Using rdr As OleDb.OleDbDataReader = cmd.ExecuteReader()
            While rdr.Read()
              Dim vals(rdr.FieldCount - 1) As Object
              rdr.GetValues(vals)   ' copy all columns
              rows.Add(vals)
            End While
          End Using
        End Using
      End Using
    Catch ex As Exception
      ' Because the exception is only logged, rows read before a failure are still copied out and
      ' returned.
      SafeLog("ExecuteReaderToArray error: " & ex.Message & " SQL: " & sql)
    End Try

    If rows.Count = 0 Then
      rowCount = 0
      Return New Object(-1, -1) {}
    End If

    ' The column count comes from the first row. Every row from one reader has the same
    ' FieldCount, so all rows share this width.
    Dim cols As Integer = If(rows(0) IsNot Nothing, rows(0).Length, 0)
    Dim arr(rows.Count - 1, cols - 1) As Object
    For i As Integer = 0 To rows.Count - 1
      Dim r() As Object = rows(i)
      For j As Integer = 0 To cols - 1
        arr(i, j) = r(j)
      Next
    Next

    rowCount = rows.Count
    Return arr
  End Function

  Public Shared Function ExecuteDataTable(ByVal connString As String, ByVal sql As String) As DataTable
    Dim dt As New DataTable()
    ' Fill opens and closes the connection itself. On error the logged table is returned, empty or
    ' partly filled.
    If String.IsNullOrWhiteSpace(sql) Then Return dt

    Try
      Using conn As New OleDb.OleDbConnection(connString)
        Using cmd As New OleDb.OleDbCommand(sql, conn)
          Using da As New OleDb.OleDbDataAdapter(cmd)
            da.Fill(dt)
          End Using
        End Using
      End Using
    Catch ex As Exception
      SafeLog("ExecuteDataTable error: " & ex.Message & " SQL: " & sql)
    End Try

    Return dt
  End Function

  Public Shared Function ExecuteDataSet(ByVal connectionString As String, ByVal storedProc As String, ByVal params() As OleDb.OleDbParameter) As DataSet
    Dim ds As New DataSet()
    If String.IsNullOrWhiteSpace(storedProc) Then Return ds

    Try
      Using conn As New OleDb.OleDbConnection(connectionString)
        Using cmd As New OleDb.OleDbCommand(storedProc, conn)
          Dim sqlLower As String = (If(storedProc, String.Empty)).TrimStart()
          Try
            ' Text that starts with SELECT or contains a space is run as text, and a single word
            ' is run as a stored procedure. For example, "usp_List" becomes StoredProcedure, while
            ' "EXEC usp_List 1" becomes Text.
            If sqlLower.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) OrElse sqlLower.IndexOf(" "c) > -1 Then
              cmd.CommandType = CommandType.Text
            Else
              cmd.CommandType = CommandType.StoredProcedure
            End If
          Catch
            cmd.CommandType = CommandType.StoredProcedure
          End Try

          ' If AddRange throws, the collection is cleared and the parameters are added one by one.
          If (params IsNot Nothing) AndAlso (params.Length > 0) Then
            Try
              cmd.Parameters.AddRange(params)
            Catch ex As Exception
              ' some providers require Parameter.Value or specific types; clear & add manually
              cmd.Parameters.Clear()
              For Each p As OleDb.OleDbParameter In params
                cmd.Parameters.Add(p)
              Next
            End Try
          End If
          Using da As New OleDb.OleDbDataAdapter(cmd)
            da.Fill(ds)
          End Using
        End Using
      End Using
    Catch ex As Exception
      SafeLog("ExecuteDataSet error: " & ex.Message & " SP/SQL: " & storedProc)
    End Try

    Return ds
  End Function

  ''' <summary>
  ''' Returns True once ExecuteNonQuery completes, and the affected-row count is discarded. On
  ''' failure the exception text goes to errorMessage, and blank SQL gives "Empty SQL".
  ''' </summary>
  Public Shared Function RunNonQuery(ByVal connString As String, ByVal sql As String, ByRef errorMessage As String) As Boolean
    errorMessage = String.Empty
    If String.IsNullOrWhiteSpace(sql) Then
      errorMessage = "Empty SQL"
      Return False
    End If

    Try
      Using conn As New OleDb.OleDbConnection(connString)
        Using cmd As New OleDb.OleDbCommand(sql, conn)
          conn.Open()
          cmd.ExecuteNonQuery()
          Return True
        End Using
      End Using
    Catch ex As Exception
      errorMessage = ex.Message
      SafeLog("RunNonQuery error: " & ex.Message & " SQL: " & sql)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Logging failures are swallowed so that a DbHelper error path can never throw from its own
  ''' logging.
  ''' </summary>
  Private Shared Sub SafeLog(ByVal text As String)
    Try
      SaveDebug(text)
    Catch
      ' swallow logging errors - do not rethrow
    End Try
  End Sub

End Class


End Namespace
