' Checks whether tables, worksheets, columns and archive text files exist in configured data
' sources, tests logins to several kinds of data server, and reads column lists. Per-source
' settings come from parallel arrays on src indexed by the source number (Cnn, SRV, USR, PSW, Obj,
' Ole, ID, FMT). The IsValid functions wrap a login or open helper, build a message in Mess and
' clear slot 4 of the form's message bar. Several of them judge success only by whether Mess is
' blank. The Login functions open a connection as a test, close it again, and hand back the closed
' object. DoesTableExist and ReadTableNames open an OleDb connection on demand and close it
' afterwards only where CloseNonExcel allows; the column readers return a comma list plus arrays
' of names and type names.
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.Common
Imports System.Data.OleDb

Namespace Torlafen.Net
Module M28_Base3

    ''' <summary>
    ''' Delegates to DoesTableExist, which returns False for a Nothing connection and may close it
    ''' afterwards.
    ''' </summary>
    Public Function OraTabPresent(ByRef cnn As OleDbConnection, strTab As String) As Boolean
        Return DoesTableExist(cnn, strTab)
    End Function

    ''' <summary>
    ''' Looks the table up in Oracle's all_tables dictionary view. The connection is opened if
    ''' needed and left open.
    ''' </summary>
    Public Function OraTabPresent(ByVal cnn As OracleConnection, ByVal tableName As String) As Boolean
        If cnn Is Nothing Then Return False

        ' Ensure the connection is open
        Try
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If
        Catch ex As Exception
            ' A connection that cannot be opened gives False instead of an exception. Errors from
            ' the query itself are not caught here and reach the caller.
            Return False
        End Try

        ' all_tables lists tables from every owner the session can see, so a table of that name
        ' under any visible owner counts as present.
        Dim strSQL As String = "
            SELECT owner 
            FROM all_tables 
            WHERE table_name = :tbl"

        Using cmd As New OracleCommand(strSQL, cnn)
            ' Unquoted Oracle identifiers are stored in upper case in the dictionary, so "orders"
            ' is searched as "ORDERS". A name created with quotes in mixed case would not match.
            cmd.Parameters.Add(":tbl", tableName.ToUpper())

            Using reader As OracleDataReader = cmd.ExecuteReader()
                ' One returned row is enough; owner is selected but never read.
                If reader.Read() Then
                    Return True
                End If
            End Using
        End Using

        Return False
    End Function
    ' If tabl exists, return True
    Public Function SqlTabPresent(cnn As OleDbConnection,
                                  strTab As String) As Boolean

        ' Same test as MdbTabPresent: a Nothing connection gives False, otherwise DoesTableExist
        ' decides and may close the connection.
        If cnn Is Nothing Then Return False
        Return DoesTableExist(cnn, strTab)
    End Function
    Public Function MdbTabPresent(ByRef cnn As OleDbConnection,
                                  strTab As String) As Boolean
        If cnn Is Nothing Then Return False
        Return DoesTableExist(cnn, strTab)
    End Function

    ' Ověroení existence textového souboru s archivními daty
    ' IdxS.... index zdroje
    Public Function TxtFilePresent(ByVal IdxS As Integer,
                                   VTAB As String,
                                   DTM1 As Date,
                                   ByRef strFile As String) As Boolean
        ' The archive file name is src.Cnn(IdxS), used directly as a path prefix, plus VTAB, plus
        ' an optional eight-digit yyyyMMdd stamp of DTM1, plus the extension.
        Dim strYMD As String
        strYMD = Format(DTM1, "yyyyMMdd")
        ' FMT 0 means one undated file per table. Any other value adds the date stamp, e.g. prefix
        ' & "T1" & stamp & ".TXT".
        If src.FMT(IdxS) = 0 Then
            strFile = src.Cnn(IdxS) & VTAB & ".TXT"
        Else
            strFile = src.Cnn(IdxS) & VTAB & strYMD & ".TXT"
        End If
        ' With no .TXT file the same name is tried with .CSV. The .TXT name is never retried.
        If Not FilePresent(strFile) Then
            If src.FMT(IdxS) = 0 Then
                strFile = src.Cnn(IdxS) & VTAB & ".CSV"
            Else
                strFile = src.Cnn(IdxS) & VTAB & strYMD & ".CSV"
            End If
        End If
        ' strFile is handed back either way, so after a False result it holds the .CSV candidate
        ' that was last checked.
        Return FilePresent(strFile)
    End Function
    ''' <summary>
    ''' The sheet name is passed on unchanged, so the caller must give it in the form the provider
    ''' lists sheets.
    ''' </summary>
    Public Function XlsSheetPresent(dtbXls As OleDbConnection,
                                    strSheet As String) As Boolean
        If dtbXls Is Nothing Then Return False
        Return DoesTableExist(dtbXls, strSheet)
    End Function
    Public Function MySqlTabPresent(dtbSql As OleDbConnection,
                                    strTab As String,
                           Optional ByRef strTabFound As String = "") As Boolean
        Dim strSel As String
        Dim blnPres As Boolean
        If dtbSql Is Nothing Then Return False
        ' Opened here if closed, and not closed again by this function.
        If dtbSql.State = ConnectionState.Closed Then dtbSql.Open()
        ' Single quotes are doubled to keep the literal intact. Because this is a LIKE pattern,
        ' '%' and '_' in strTab still act as MySQL wildcards.
        strSel = "show tables like '" & Replace(strTab, "'", "''") & "' "   ' returns shtable_1
        ' The presence flag comes from blnPres as set by RetrieveStrValue; strTabFound receives
        ' the text value it returns, i.e. the matched table name.
        strTabFound = RetrieveStrValue(dtbSql, strSel, False, blnPres)
        Return blnPres
    End Function
    Public Function IsValidOracle(Frm As System.Windows.Forms.Form, Idx As Integer,
                                  ByRef Mess As String, ByRef Mess2 As String) As Boolean
        ' Shows a wait message in bar slot 4 while IsOracleOpen runs, then clears it.
        If Frm IsNot Nothing Then MessBar(Frm, Msg(862, -1), 4)
        If Not IsOracleOpen(Idx, Mess, Mess2) Then
            ErrBeep()
        End If
        MessBar(Frm, "", 4)
        ' The result depends on Mess, not on IsOracleOpen's return value; a True from it with a
        ' non-blank Mess still gives False.
        Return (Trim(Mess) = "")
    End Function
    Public Function IsValidSQLServer(Frm As System.Windows.Forms.Form, Idx As Integer,
                                     ByRef Mess As String, ByRef Mess2 As String) As Boolean
        If Frm IsNot Nothing Then MessBar(Frm, Msg(883, -1), 4)
        If Not IsSQLServerOpen(Idx, Mess, Mess2) Then
            ErrBeep()
        End If
        MessBar(Frm, "", 4)
        Return (Trim(Mess) = "")
    End Function
    Public Function IsValidINServer(Frm As System.Windows.Forms.Form, Idx As Integer,
                                    ByRef Mess As String, ByRef Mess2 As String) As Boolean
        ' This source type is checked exactly like a SQL Server source.
        Return IsValidSQLServer(Frm, Idx, Mess, Mess2)
    End Function
    Public Function IsValidPIServer(Frm As System.Windows.Forms.Form,
                                    Idx As Integer,
                                    ByRef Mess As String,
                           Optional ProcName As String = "RCN7") As Boolean
        ' On a runtime error control jumps to Bye. There Err.Number is non-zero, so Mess takes the
        ' error description and the function returns its default False.
        On Error GoTo Bye
        Dim RetVal As Integer
        Dim LoginVal As Integer
        Dim ReturnCode As Integer
        Dim NrUserG As Integer
        Dim ProcNam As String = "IsValidPIServer"
        If Frm IsNot Nothing Then MessBar(Frm, Msg(862, -1), 4)

        '  First - connect to PI API
        '-994     File not found: piapi32.dll
        '-999     Ical Alias (configured in the Alias Files) not found.
        '-997     Adapter not found
        '-996     Initialization error
        '-995     Dependent library file not found.
        '-9997    Data file upgrade failed.
        '-10004   Directory Information Corrupted
        '0        Success
        RetVal = 0
        ' Once a PI API connection has succeeded, src.PICnn stays True and later calls skip
        ' ConnectPIServer, with RetVal left at 0.
        If Not src.PICnn Then
            RetVal = ConnectPIServer(Trim((ProcName & vbNullString)))
        End If
        Select Case RetVal
            ' This code is reported as the bare text "-999" in Mess.
            Case -999 : Mess = "-999" : IsValidPIServer = False
            Case -994 : GoTo TooBic
            Case 0
                src.PICnn = True
                LoginVal = 0
                ' A blank user name skips LoginPIServer, so LoginVal stays 0 and the flow goes
                ' straight to setting the default server.
                If Not src.USR(Idx) = "" Then LoginVal = LoginPIServer(src.USR(Idx), src.PSW(Idx), NrUserG)
                Select Case LoginVal
                    Case -999 : Mess = Msg(1418, -1)
                    Case 0
                        ' Second -  Set the default PI server
                        ReturnCode = SetPIServer(src.SRV(Idx))
                        ' Only this branch returns True; every other branch leaves the function's
                        ' default False.
                        If ReturnCode = 0 Then
                            IsValidPIServer = True
                        Else
                            Mess = "SetPIServer: " & Msg(1419, -1) & ReturnCode
                        End If
                    Case Else : Mess = "LoginPIServer: " & Msg(1419, -1) & LoginVal
                End Select
            ' RetVal -1 from ConnectPIServer is reported with its own message.
            Case -1 : Mess = Msg(1547, -1)
            Case Else : Mess = "ConnectPIServer: " & Msg(1419, -1) & RetVal
        End Select


Bye:
        ' A non-blank Mess without a runtime error is also written to the debug log with the
        ' procedure name.
        If Err.Number <> 0 Then
            Mess = Err.Description
            ErrBeep()
        ElseIf Mess <> "" Then
            ErrBeep()
            SaveDebug(Mess & ": " & ProcNam)
        End If
        Exit Function       ' End of current procedure

' Reached only for RetVal -994; it sets the message and rejoins the common exit at Bye.
TooBic:
        Mess = Msg(1548, -1)
        GoTo Bye
    End Function

    Public Function IsValidPHDServer(Frm As System.Windows.Forms.Form, Idx As Integer,
                           ByRef Mess As String) As Boolean
        On Error GoTo PHDrr

        Dim str1 As String
        Dim I As Integer
        I = Idx
        ' On failure the helper's own text in Mess is prefixed with two fixed messages and the
        ' source ID, separated by " ... ".
        If Not LoginPHDServer(src.USR(I), src.SRV(I), src.PSW(I), src.Obj(I), Mess) Then
            str1 = Msg(2108, -1) & " "
            Mess = str1 & Msg(719, -1) & " " & src.ID(I) & " ... " & Mess
        End If
        MessBar(Frm, "", 4)
        ' Success means Mess is blank after trimming; on the error path the function returns its
        ' default False.
        IsValidPHDServer = (Trim(Mess) = "")
        Exit Function
PHDrr:
        ' After the beep the function ends and returns its default False.
        ErrBeep()
    End Function
    Public Function IsValidOPCServer(Frm As Form, Idx As Integer,
                            ByRef Mess As String) As Boolean
        On Error GoTo OPCrr
        Dim str1 As String
        Dim FlgIsLogin As Boolean = False
        Dim server As GBHDAAutomation.OPCHDAServer = Nothing
        Dim I As Integer
        I = Idx
        ' An existing src.Obj entry for this source counts as a live login, and no connection
        ' attempt is made. The first test guards against src.Obj itself being Nothing.
        If (src.Obj IsNot Nothing) AndAlso (Not src.Obj(I) Is Nothing) Then
            FlgIsLogin = True
        Else
            FlgIsLogin = LoginOPCServer(src.Cnn(I), src.SRV(I), src.Obj(I), Mess)
            If Not FlgIsLogin Then
                str1 = Msg(2245, -1) & " "
                Mess = str1 & Msg(719, -1) & " " & src.ID(I) & " ... " & Mess
            Else
                ' After a fresh login, the source index Idx is stored as the shared handle of the
                ' M80_OPCHDA module.
                M80_OPCHDA.OPC.ServerHandle = Idx
            End If
        End If

        MessBar(Frm, "", 4)
        Return FlgIsLogin
' Reached only through On Error; the earlier Return skips it. After the beep the result is the
' default False.
OPCrr:
        ErrBeep()
    End Function

    Public Function IsValidIP21Server(Frm As System.Windows.Forms.Form, Idx As Integer,
                               ByRef Mess As String) As Boolean
        Dim str1 As String
        Dim I As Integer
        Dim ErrDesc As String = ""
        Dim blnLogOk As Boolean = False
        I = Idx
        Try
            ' A non-Nothing src.Obj(I) counts as already logged in, while a fresh test login
            ' stores its connection in src.Ole(I).
            If src.Obj(I) IsNot Nothing Then
                blnLogOk = True
            Else
                ' LoginIP21Server uses only the server and password; src.USR is not passed.
                blnLogOk = LoginIP21Server(src.SRV(I), src.PSW(I), src.Ole(I), Mess)
                If Not blnLogOk Then
                    str1 = Msg(2257, -1) & " "
                    Mess = str1 & Msg(719, -1) & " " & src.ID(I) & " ... " & Mess
                End If
            End If
        Catch ex As Exception
            ' An exception replaces Mess with its text; blnLogOk stays False.
            ErrDesc = ex.Message
            Mess = ErrDesc
            ErrBeep()
        End Try
        MessBar(Frm, "", 4)
        Return blnLogOk
    End Function
    Public Function IsValidLIMSServer(Frm As System.Windows.Forms.Form, Idx As Integer,
                               ByRef Mess As String) As Boolean
        On Error GoTo LIMSrr
        Dim str1 As String
        Dim I As Integer

        I = Idx
        ' An existing object skips the login. The result then depends only on the Mess value the
        ' caller passed in.
        If src.Obj(I) IsNot Nothing Then GoTo Bye
        If Not LoginLIMSServer(src.Cnn(I), src.SRV(I), src.Obj(I), Mess) Then
            str1 = Msg(2258, -1) & " "
            Mess = str1 & Msg(719, -1) & " " & src.ID(I) & " ... " & Mess
        End If

Bye:    MessBar(Frm, "", 4)
        ' Both paths that reach Bye decide the result by a blank Mess.
        IsValidLIMSServer = (Trim(Mess) = "")
        Exit Function
LIMSrr:
        ErrBeep()
    End Function
    Public Function IsValidMySQLServer(Frm As System.Windows.Forms.Form, Idx As Integer,
                               ByRef Mess As String) As Boolean
        Dim str1 As String = ""
        Dim I As Integer
        If Frm IsNot Nothing Then MessBar(Frm, Msg(883, -1), 4)
        I = Idx
        ' The argument order follows LoginMySQLServer's signature: USR as user, Cnn as database,
        ' PSW, SRV as server, and Ole receives the tested connection.
        If Not LoginMySQLServer(src.USR(I), src.Cnn(I), src.PSW(I), src.SRV(I), src.Ole(I), Mess) Then
            str1 = Msg(1525, -1) & " "
            Mess = str1 & Msg(719, -1) & " " & src.ID(I) & " ... " & Mess
        End If
        MessBar(Frm, "", 4)
        IsValidMySQLServer = (Trim(Mess) = "")
    End Function


    ''' <summary>
    ''' Tests an Oracle login through OleDb. On success cnn is handed back closed; CnnStr is set
    ''' only on failure.
    ''' </summary>
    Public Function LoginOracle(strUser As String,
                                strTNS As String,
                                strPass As String,
                                ByRef cnn As OleDbConnection,
                                ByRef ErrDesc As String,
                                ByRef CnnStr As String) As Boolean

        StoreCursor()
        ErrDesc = ""
        strUser = Trim(strUser & vbNullString)
        strTNS = Trim(strTNS & vbNullString)
        ' Je zde naplnene User i TNS ?
        If strUser = "" Then Return False
        If strTNS = "" Then Return False
        CursorWait2Current()

        Try
            'this test was meaningless, just to test connection
            cnn = GetOleDbConnection("ORA", strTNS, "", strUser, strPass, Nothing)
            If cnn.State <> ConnectionState.Open Then cnn.Open()
        Catch ex As Exception
            ErrDesc = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
            ' Before the connect string is rebuilt for the caller to show, the password is
            ' replaced by the same number of asterisks, e.g. "abc" becomes "***".
            strPass = New String("*"c, strPass.Length)
            CnnStr = GetConnectString("ORA", strTNS, "", strUser, strPass, "True", "")
            cnn = Nothing
        Finally
            ' The connection is closed but not discarded, so the caller gets a closed but
            ' configured object.
            If Not IsNothing(cnn) Then
                If cnn.State = ConnectionState.Open Then cnn.Close()
            End If
        End Try
        RestoreCursor()
        ' Both conditions are needed: a blank ErrDesc alone would also hold on paths where cnn was
        ' never created.
        Return (ErrDesc = "") AndAlso Not (IsNothing(cnn))
    End Function
    Public Function LoginOracle(strUser As String,
                             strTNS As String,
                             strPass As String,
                             ByRef cnn As OracleConnection,
                             ByRef ErrDesc As String,
                             ByRef CnnStr As String) As Boolean

        ErrDesc = ""
        strUser = Trim(strUser & vbNullString)
        strTNS = Trim(strTNS & vbNullString)
        ' Je zde naplnene User i TNS ?
        If strUser = "" Then Return False
        If strTNS = "" Then Return False
        ' Login is attempted only when GetStringPart, with separator "/" and index 1, yields a
        ' non-empty part of strTNS.
        Dim CnnNam As String = GetStringPart(strTNS, "/"c, 1)
        If CnnNam = "" Then Return False

        StoreCursor()
        CursorWait2Current()
        Try
            'this test was meaningless, just to test connection

            cnn = GetOracleConnection(strTNS, strUser, strPass, CnnStr)

            If cnn.State <> ConnectionState.Open Then cnn.Open()
        Catch ex As Exception
            ErrDesc = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
            cnn = Nothing
        Finally
            ' On success the caller receives the OracleConnection closed, ready to be opened
            ' again.
            If Not cnn Is Nothing Then
                If cnn.State = ConnectionState.Open Then cnn.Close()
            End If
        End Try
        RestoreCursor()
        Return (ErrDesc = "") AndAlso Not (cnn Is Nothing)
    End Function

    Public Function LoginSQLServer(strUser As String,
                               strBase As String,
                               strPass As String,
                               strServer As String,
                               ByRef SqlOleDb As OleDbConnection,
                               ByRef ErrDesc As String,
                               ByRef CnnStr As String) As Boolean

        StoreCursor()
        CursorWait2Current()

        ' All outputs are reset first, so on success CnnStr stays blank and SqlOleDb is set only
        ' after a successful open.
        SqlOleDb = Nothing
        ErrDesc = ""
        CnnStr = ""
        Try
            Dim cs As String = GetConnectString("SQL",
                                                 strServer,
                                                 strBase,
                                                 strUser,
                                                 strPass,
                                                 "True",
                                                 "")

            ' Opening a throwaway OleDb connection built by GetConnectString for the "SQL" type is
            ' the whole credential test.
            Dim testdb As New OleDbConnection(cs)
            If testdb.State <> ConnectionState.Open Then testdb.Open()
            ' Assigned only after Open succeeded, so any failure leaves SqlOleDb as Nothing.
            SqlOleDb = testdb
            testdb.Close()
        Catch ex As Exception
            ErrDesc = ex.Message
            ' The masked copy of the password is used only to build the connect string reported
            ' back on failure.
            strPass = New String("*"c, strPass.Length)
            CnnStr = GetConnectString("SQL",
                                                 strServer,
                                                 strBase,
                                                 strUser,
                                                 strPass,
                                                 "True",
                                                 "")
        Finally
            If Not IsNothing(SqlOleDb) Then
                If SqlOleDb.State = ConnectionState.Open Then SqlOleDb.Close()
            End If
        End Try
        RestoreCursor()
        ' True needs no error text and a tested connection object.
        Return (ErrDesc = "") AndAlso Not (IsNothing(SqlOleDb))
    End Function
    ' LoginSQLServer

    Public Function LoginPHDServer(strUser As String,
                                   strServer As String,
                                   strPass As String,
                                   ByRef PHDObject As Object,
                                   ByRef ErrDesc As String) As Boolean

        Dim blnOk As Boolean

        StoreCursor()
        ErrDesc = ""
        ' Je zde naplnen Server ? (User a Pass jsou nepovinne)
        strServer = Trim(strServer)
        ' Only the server is required; user and password may be blank.
        If strServer = "" Then Return False

        CursorWait2Current()

        ' The PHD object is created first. If that fails, the function beeps, restores the cursor
        ' and returns False before any host is set.
        blnOk = ZalozPhdObjekt(PHDObject, ErrDesc)
        If Not blnOk Then
            ErrBeep()
            RestoreCursor()
            Return False
        End If

        ' Set the host
        blnOk = NastavHost(PHDObject, strServer, ErrDesc)

        ' Is the User entered ?
        If strUser = "" And strPass = "" Then
            ' No login without user and password
        Else
            ' Login is attempted when either the user or the password is non-empty. Skipping it
            ' when both are blank still lets the function succeed.
            blnOk = LoginPhd(PHDObject, strServer, strUser, strPass, ErrDesc)  ' 0 - Login success
            '   1     Missing or bad user name or password or unavailable pointserver
        End If

        RestoreCursor()
        ' Only ErrDesc decides the result; the Boolean values from NastavHost and LoginPhd are not
        ' consulted.
        Return (ErrDesc = "")
    End Function
    Public Function LoginOPCServer(strMachine As String,
                                   strServer As String,
                                   ByRef OPCObject As Object,
                                   ByRef ErrDesc As String) As Boolean
        ' Module M80_OPCHDA
        '   OPC name:             GBHDA.OPCHDA.2
        '   ServerHandle:         0

        ErrDesc = ""
        ' Je zde naplnen Server ? (User a Pass jsou nepovinne)
        strServer = (strServer & vbNullString).Trim()
        If strServer = "" Then Return False

        StoreCursor()
        CursorWait2Current()
        Try
            ' The handle from ConnectOPCHDA and the server object are kept in the shared OPC
            ' state; OPCObject just receives a reference to that object.
            OPC.ServerHandle = ConnectOPCHDA(strServer, strMachine)
            ' If ConnectOPCHDA throws, this line is skipped and OPCObject keeps its previous
            ' value.
            OPCObject = OPC.HDAServer
        Catch ex As Exception
            ErrDesc = ex.Message
        Finally

        End Try
        RestoreCursor()
        ' Success needs an empty ErrDesc and a handle of 0 or more.
        Return (ErrDesc = "") AndAlso OPC.ServerHandle > -1
    End Function

    Public Function LoginIP21Server(strServer As String,
                                    strPass As String,
                                    ByRef Cnn As OleDbConnection,
                                    ByRef ErrDesc As String) As Boolean

        ' InStep connection testing

        StoreCursor()
        CursorWait2Current()

        ErrDesc = ""

        Try
            Dim cs As String = GetConnectString("IP21",
                                                 strServer, "", "", "", "True", "")
            ' The connection is opened and closed as a test, so the caller receives it closed.
            Dim testdb As New OleDbConnection(cs)
            ' Cnn is assigned before Open, so a failed open must reset it in the Catch for the
            ' Nothing result to signal failure.
            Cnn = testdb
            testdb.Open()
            testdb.Close()
        Catch ex As Exception
            ' Failure is signalled by Cnn being Nothing; ErrDesc carries the reason.
            Cnn = Nothing
            ErrDesc = ex.Message
        Finally
            RestoreCursor()
        End Try
        ' Success is judged only by the connection object, not by ErrDesc.
        Return (Cnn IsNot Nothing)

    End Function
    Public Function LoginLIMSServer(strMachine As String,
                                    strServer As String,
                                    ByRef OPCObject As Object,
                                    ByRef ErrDesc As String) As Boolean
        Dim Ret As Boolean

        ErrDesc = ""
        ' Je zde naplnen Server ? (User a Pass jsou nepovinne)
        strServer = Trim(strServer)
        ' Ret is never assigned, so a blank server returns False.
        If strServer = "" Then Return Ret

        On Error GoTo LIMSrr     ' Cur Osef, jen sem skoc kvuli Beep  
        StoreCursor()
        CursorWait2Current()
        ' No connection is attempted here: after the cursor change the result is True unless that
        ' code raised an error. The original cursor is restored only on the error path.
        Return Err.Number = 0
LIMSrr: ErrDesc = Err.Description
        ErrBeep()
        RestoreCursor()
    End Function

    Public Function LoginMySQLServer(strUser As String,
                                     strBase As String,
                                     strPass As String,
                                     strServer As String,
                              ByRef SqlOleDb As OleDbConnection,
                              ByRef ErrDesc As String) As Boolean

        StoreCursor()
        CursorWait2Current()
        ErrDesc = ""

        Try
        Catch ex As Exception
            Beep()
        End Try

        Try
            Dim cs As String = GetConnectString("MSQL",
                                                 strServer,
                                                 strBase,
                                                 strUser,
                                                 strPass,
                                                 "True",
                                                 "")

            Dim testdb As New OleDbConnection(cs)
            ' Same open-then-close test as LoginIP21Server, using a connect string built for the
            ' "MSQL" type. A caller gets either the closed tested connection or Nothing.
            SqlOleDb = testdb
            testdb.Open()
            testdb.Close()
        Catch ex As Exception
            ' Resetting to Nothing is what makes the return value False.
            SqlOleDb = Nothing
            ErrDesc = ex.Message
        Finally
            RestoreCursor()
        End Try
        ' ErrDesc is not checked; the connection reference alone decides.
        Return Not IsNothing(SqlOleDb)
    End Function

    ''' <summary>
    ''' Asks the provider's "Tables" schema for the name. With blnClose True, the connection is
    ''' closed afterwards only when CloseNonExcel returns True for its connection string.
    ''' </summary>
    Public Function DoesTableExist(ByRef cnn As OleDbConnection,
                                   tblName As String,
                                   Optional blnClose As Boolean = True) As Boolean
        If cnn Is Nothing Then Return False

        Dim strE As String = ""
        Dim tblSchema As DataTable = Nothing
        Try
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            ' Remiark  For excel, each sheet is consider a table so you need to add the $ after the table name.
            Dim vRes(3) As String
            ' The four restriction slots are catalog, schema, table name and table type; only the
            ' table name is filled, so a table of that name in any schema or of any type matches.
            vRes(2) = tblName
            ' A name that matches nothing returns an empty table rather than throwing, which gives
            ' False.
            tblSchema = cnn.GetSchema("Tables", vRes)

            If IsNothing(tblSchema) OrElse tblSchema.Rows.Count = 0 Then
                DoesTableExist = False
            Else
                DoesTableExist = True
            End If
        Catch ex As Exception
            ' Errors are swallowed and the function returns its default False.
            strE = ex.Message
        Finally
            tblSchema = Nothing
        End Try
        Try
            If blnClose Then
                ' Errors while closing are ignored, so a failed close cannot change the result.
                If CloseNonExcel(cnn.ConnectionString) Then cnn.Close()
            End If
        Catch
        End Try
    End Function
    Public Function DoesTableExist2(ByRef cnn As OleDbConnection,
                                   tblName As String) As Boolean
        ' Unlike DoesTableExist, the list from ReadTableNames holds only entries of type TABLE, so
        ' views are not found here.
        Dim vTables(-1) As String
        ReadTableNames(cnn, vTables)
        ' GetVectorIdx is searched from position 0, and any index above -1 counts as found.
        Dim Idx As Integer = GetVectorIdx(0, tblName, vTables)
        Return Idx > -1
    End Function
    'Read the "Tables" (rows) into a DataTable
    Public Sub ReadTableNames(
                   ByRef cnn As OleDbConnection,
                   ByRef TableVect() As String)        ' Selected database

        ' The vector starts as one empty slot, so a Nothing connection, no tables or any error all
        ' leave a single Nothing entry rather than an empty array.
        ReDim TableVect(0 To 0)
        If cnn Is Nothing Then Exit Sub
        Dim schemaTable As DataTable = Nothing
        Try
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            ' The fourth restriction, "TABLE", limits the result to real tables and excludes views
            ' and system tables.
            schemaTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,
                  New Object() {Nothing, Nothing, Nothing, "TABLE"})
            If schemaTable.Rows.Count - 1 > -1 Then
                ReDim TableVect(0 To schemaTable.Rows.Count - 1)
                'Iterate each row, pull out the third column (table_name)
                'And collect it into the vector
                For i As Integer = 0 To schemaTable.Rows.Count - 1
                    ' Column 2 of the Tables schema rowset is TABLE_NAME, after catalog and
                    ' schema.
                    TableVect(i) = schemaTable.Rows(i)(2).ToString()
                Next
            End If
        Catch
        Finally
            schemaTable = Nothing
            ' Runs even after a swallowed error. cnn was checked for Nothing above, so reading its
            ' connection string here cannot fail for that reason.
            If CloseNonExcel(cnn.ConnectionString) Then cnn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Maps an OleDbType code to a type name; any code not listed throws ArgumentException, e.g.
    ''' OleDbType.Guid.
    ''' </summary>
    Public Function ConvertToJetDataType(oleDbDataType As Integer) As String
        Dim Mess As String

        ' Text data <==> String
        ' From DB MSAccess <==> Jet Type
        '   Text   : TEXT, MEMO
        '   Number : BYTE, INTEGER, LONG, SINGLE, DOUBLE
        '   Date   : DATE, DATETIME
        '   Currency Money: CURRENCY
        '   Yes/No : YESNO
        'Number	: Decimal
        'Yes/No	: Bit
        'Date/Time	: DBTimeStamp
        'Currency	: Numeric
        'Text	Memo	: Long VarChar
        'Text	: VarChar
        'Autonumber	: Integer(Auto increment)
        'OLE Object	: Image
        'Password Field	0-9	Autonumber	Memo	Text

        'Text
        'Number
        '   Integer
        '   SmallInt
        '   Single
        '   Date/Time
        '   Currency
        '   Yes/No
        '
        Select Case CType(oleDbDataType, OleDbType)
            Case OleDbType.LongVarChar
                Return "Varchar"
            ' A 64-bit BigInt is reported with the same name as a 32-bit Integer.
            Case OleDbType.BigInt
                Return "Integer"
            Case OleDbType.Binary, OleDbType.LongVarBinary
                Return "Binary"
            Case OleDbType.Boolean
                Return "bit"
            Case OleDbType.Char
                Return "Char"
            Case OleDbType.Currency
                Return "Decimal"
            Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp
                Return "DateTime"
            Case OleDbType.Decimal, OleDbType.Numeric
                Return "Decimal"
            Case OleDbType.Double
                Return "Double"
            Case OleDbType.Integer
                Return "Integer"
            Case OleDbType.Single
                Return "Single"
            Case OleDbType.SmallInt
                Return "Smallint"   ' Jet SMALLINT is a single byte unless the source is SQL Server, ORACLE or SQL where this type is 2 byte with signed value
            ' TinyInt and SmallInt both map to "Smallint", while the unsigned one-byte type maps
            ' to "byte".
            Case OleDbType.TinyInt
                Return "Smallint"   ' Jet SMALLINT is a single byte unless the source is SQL Server, ORACLE or SQL where this type is 2 byte with signed value
            Case OleDbType.UnsignedTinyInt
                Return "byte"       ' Jet TINYINT is single byte signed value
            Case OleDbType.VarBinary
                Return "Varbinary"
            Case OleDbType.VarChar
                Return "Varchar"
            Case OleDbType.WChar
                Return "WChar"
            Case Else :
                ' Throw an exception in this case as I don't know
                ' what type of data you're wanting to store
                ' Add additional types here if needed
                Mess = "The data type {0} is not handled by Jet. Did you retrieve this from Jet?"
                ' The message names the enum member, e.g. "BSTR". ReadColumnNames catches this, so
                ' one unmapped column stops its loop.
                Throw New ArgumentException(String.Format(Mess, CType(oleDbDataType, OleDbType)))
        End Select
    End Function
    ''' <summary>
    ''' Returns True when the column name is among the columns of a one-row query on the table. Any
    ''' error, including a missing table or a Nothing connection, gives the default False; the
    ''' connection is left open.
    ''' </summary>
    Public Function DoesColumnExist(ByRef cnn As OleDbConnection,
                                    tblName As String,
                                     colName As String) As Boolean
        ' Doesn't check for Odbc - like Access does
        Dim ds As New DataTable()
        Dim strE As String
        Try
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            ' The table name is inserted as written, so names needing brackets must already carry
            ' them. TOP 1 is Jet and SQL Server syntax.
            Dim strSql As String = "Select TOP 1 * from " + tblName
            Dim da As New OleDbDataAdapter(strSql, cnn)
            ' Fill builds the result's columns even when the table has no rows, so an empty table
            ' can still be checked.
            da.Fill(ds)
            Dim cix As Integer = ds.Columns.IndexOf(colName)
            If cix = -1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' The message is kept only locally; the function then ends and returns its default
            ' False.
            strE = ex.Message
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills ColNames with COLUMN_NAME values and ColTypes with names from ConvertToJetDataType. A
    ''' failure leaves the arrays as far as they got, with the rest Nothing.
    ''' </summary>
    Public Sub ReadColumnNames(
                        ByRef cnn As OleDbConnection,
                        tblName As String,
                        ByRef ColNames() As String,
               Optional ByRef ColTypes() As String = Nothing)

        ReDim ColNames(0 To 0)
        ReDim ColTypes(0 To 0)
        Dim schemaTable As DataTable
        Dim strE As String = ""
        ' cnn.ConnectionString is read outside the Try, so a Nothing connection throws to the
        ' caller.
        Dim blnExcel As Boolean = IsItExcelSource(cnn.ConnectionString)
        ' The shared error text is cleared first so it reflects only this call.
        G_ExcelErr = ""
        Try
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            'For other than Excel such a call would have nno reaction
            If blnExcel Then tblName = PlusChar(tblName, "$")

            ' Restrictions are catalog, schema, table and column; only the table name is set.
            schemaTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns,
                                              New Object() {Nothing, Nothing, tblName, Nothing})
            If schemaTable.Rows.Count - 1 > -1 Then
                ReDim ColNames(0 To schemaTable.Rows.Count - 1)
                ReDim ColTypes(0 To schemaTable.Rows.Count - 1)
                For i As Integer = 0 To schemaTable.Rows.Count - 1
                    ' Column 3 of the Columns schema rowset is COLUMN_NAME.
                    ColNames(i) = schemaTable.Rows(i)(3).ToString()
                    ' Column 11 is DATA_TYPE, the OleDbType code, e.g. 130 (WChar) gives "WChar".
                    Dim oleDbDataType = schemaTable.Rows(i)(11)
                    ColTypes(i) = ConvertToJetDataType(Convert.ToInt32(oleDbDataType))
                Next
            End If

        Catch ex As Exception
            strE = ex.Message
        Finally
            schemaTable = Nothing
            ' Excel connections stay open after the read; every other connection is closed.
            If Not blnExcel Then cnn.Close()
        End Try
        If strE <> "" Then
            If blnExcel Then
                ' Errors are published in G_ExcelErr only for Excel sources and are silently
                ' dropped for others.
                G_ExcelErr = strE
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same schema read as the overload above, but returns only names in the first column of a
    ''' two-dimensional array. For Excel it also shows errors in a message box.
    ''' </summary>
    Public Sub ReadColumnNames(
                ByRef cnn As OleDbConnection,
                tblName As String,
                ByRef NameArr(,) As String)

        ReDim NameArr(0 To 0, 0 To 0)
        Dim schemaTable As DataTable
        Dim strE As String = ""
        Dim blnExcel As Boolean = IsItExcelSource(cnn.ConnectionString)
        G_ExcelErr = ""
        Try
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            'For other than Excel such a call would have nno reaction
            If blnExcel Then tblName = PlusChar(tblName, "$")

            schemaTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns,
                                              New Object() {Nothing, Nothing, tblName, Nothing})
            If schemaTable.Rows.Count - 1 > -1 Then
                ' The second dimension is always 0 to 0, so the array has one column per row.
                ReDim NameArr(0 To schemaTable.Rows.Count - 1, 0 To 0)
                For i As Integer = 0 To schemaTable.Rows.Count - 1
                    NameArr(i, 0) = schemaTable.Rows(i)(3).ToString()
                Next
            End If

        Catch ex As Exception
            strE = ex.Message
        Finally
            schemaTable = Nothing
            If Not blnExcel Then cnn.Close()
        End Try
        If strE <> "" Then
            If blnExcel Then
                G_ExcelErr = strE
                ' The caption "ReadFieldNames" is the only place this message appears.
                MsgBox(strE, MsgBoxStyle.Critical, "ReadFieldNames")
            End If
        End If
    End Sub ' Function ReadColumnNames
    ''' <summary>
    ''' Runs a query limited to one row with ROWNUM only to get the result's column schema. There is
    ''' no error handling, so any failure, or a table with no columns, throws to the caller.
    ''' </summary>
    Public Function GetOraTableColumns(OwnName As String,
                                       TabName As String,
                               Cnn As OleDbConnection,
                     Optional ByRef Cols() As String = Nothing,
                     Optional ByRef Types() As String = Nothing) As String
        ' Owner and table are joined as OWNER.TABLE, e.g. "HR" and "EMP" give "(SELECT * From
        ' HR.EMP)".
        Dim strSql As String = "Select * FROM " &
             "(SELECT * From " & OwnName & "." & TabName & ") WHERE ROWNUM <= 1 "
        Dim cmd As OleDbCommand = New OleDbCommand(strSql, Cnn)
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        da = New OleDbDataAdapter(cmd)
        ds = New DataSet()
        ' Fill creates the columns even when the table is empty.
        da.Fill(ds)

        Dim info As DataTable = ds.Tables(0)
        Dim ColCnt As Integer = info.Columns.Count
        ' The returned list keeps the names' original case, while Cols holds them upper-cased;
        ' e.g. "Id,Name" with Cols {"ID","NAME"}.
        Dim sCols As String = info.Columns(0).ColumnName
        ReDim Cols(0 To ColCnt - 1)
        ReDim Types(0 To ColCnt - 1)
        Cols(0) = info.Columns(0).ColumnName.ToUpper()
        Types(0) = info.Columns(0).DataType.Name
        Dim c As Integer
        For c = 1 To ColCnt - 1
            sCols = sCols & "," & info.Columns(c).ColumnName
            Cols(c) = info.Columns(c).ColumnName.ToUpper()
            Types(c) = info.Columns(c).DataType.Name
        Next
        Return sCols
    End Function
    ''' <summary>
    ''' Same as the OleDb overload, but through OracleCommand and OracleDataAdapter. Types therefore
    ''' hold the .NET type names that driver chooses.
    ''' </summary>
    Public Function GetOraTableColumns(OwnName As String,
                                       TabName As String,
                               cnnOra As OracleConnection,
                     Optional ByRef Cols() As String = Nothing,
                     Optional ByRef Types() As String = Nothing) As String
        Dim strSql As String = "Select * FROM " &
             "(SELECT * From " & OwnName & "." & TabName & ") WHERE ROWNUM <= 1 "
        Dim cmd As OracleCommand = New OracleCommand(strSql, cnnOra)
        Dim da As OracleDataAdapter
        Dim ds As DataSet
        da = New OracleDataAdapter(cmd)
        ds = New DataSet()
        da.Fill(ds)

        Dim info As DataTable = ds.Tables(0)
        Dim ColCnt As Integer = info.Columns.Count
        Dim sCols As String = info.Columns(0).ColumnName
        ReDim Cols(0 To ColCnt - 1)
        ReDim Types(0 To ColCnt - 1)
        Cols(0) = info.Columns(0).ColumnName.ToUpper()
        Types(0) = info.Columns(0).DataType.Name
        Dim c As Integer
        For c = 1 To ColCnt - 1
            sCols = sCols & "," & info.Columns(c).ColumnName
            Cols(c) = info.Columns(c).ColumnName.ToUpper()
            Types(c) = info.Columns(c).DataType.Name
        Next
        Return sCols
    End Function
    ''' <summary>
    ''' With a non-empty owner the table becomes OWNER.TABLE, e.g. "dbo" and "T" give "SELECT top 1
    ''' * FROM dbo.T ". Errors are not caught.
    ''' </summary>
    Public Function GetSQLTableColumns(OwnName As String,
                                       TabName As String,
                               Cnn As OleDbConnection,
                     Optional ByRef Cols() As String = Nothing,
                     Optional ByRef Types() As String = Nothing) As String
        ' An empty owner leaves the bare name, which is how the Access and dBase variants call
        ' this.
        If OwnName <> "" Then TabName = OwnName & "." & TabName
        Dim strSql As String = "SELECT top 1 * " &
             "FROM " & TabName & " "
        Dim cmd As OleDbCommand = New OleDbCommand(strSql, Cnn)
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        da = New OleDbDataAdapter(cmd)
        ds = New DataSet()
        da.Fill(ds)

        Dim info As DataTable = ds.Tables(0)
        Dim ColCnt As Integer = info.Columns.Count
        Dim sCols As String = info.Columns(0).ColumnName
        ReDim Cols(0 To ColCnt - 1)
        ReDim Types(0 To ColCnt - 1)
        Cols(0) = info.Columns(0).ColumnName.ToUpper()
        Types(0) = info.Columns(0).DataType.Name
        Dim c As Integer
        For c = 1 To ColCnt - 1
            sCols = sCols & "," & info.Columns(c).ColumnName
            Cols(c) = info.Columns(c).ColumnName.ToUpper()
            Types(c) = info.Columns(c).DataType.Name
        Next

        Return sCols
    End Function
    ''' <summary>
    ''' Access tables need no owner prefix, so this reuses the SQL Server reader.
    ''' </summary>
    Public Function GetAccessTableColumns(TabName As String,
                               Cnn As OleDbConnection,
                     Optional ByRef Cols() As String = Nothing,
                     Optional ByRef Types() As String = Nothing) As String
        Return GetSQLTableColumns("", TabName, Cnn, Cols, Types)
    End Function
    ''' <summary>
    ''' The sheet name gets its trailing "$" from PlusChar and is bracketed, since sheet names may
    ''' contain spaces.
    ''' </summary>
    Public Function GetExcelTableColumns(SheetName As String,
                               Cnn As OleDbConnection,
                     Optional ByRef Cols() As String = Nothing,
                     Optional ByRef Types() As String = Nothing) As String
        ' Not valided 
        SheetName = PlusChar(SheetName, "$")
        ' Types come from the provider's guess for each sheet column, returned as .NET type names
        ' such as "Double" or "String".
        Dim strSql As String = "SELECT top 1 * " &
             "FROM [" & SheetName & "] "
        Dim cmd As OleDbCommand = New OleDbCommand(strSql, Cnn)
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        da = New OleDbDataAdapter(cmd)
        ds = New DataSet()
        da.Fill(ds)

        Dim info As DataTable = ds.Tables(0)
        Dim ColCnt As Integer = info.Columns.Count
        Dim sCols As String = info.Columns(0).ColumnName
        ReDim Cols(0 To ColCnt - 1)
        ReDim Types(0 To ColCnt - 1)
        Cols(0) = info.Columns(0).ColumnName.ToUpper()
        Types(0) = info.Columns(0).DataType.Name
        Dim c As Integer
        For c = 1 To ColCnt - 1
            sCols = sCols & "," & info.Columns(c).ColumnName
            Cols(c) = info.Columns(c).ColumnName.ToUpper()
            Types(c) = info.Columns(c).DataType.Name
        Next

        Return sCols
    End Function
    Public Function GetDbfTableColumns(TabName As String,
                               Cnn As OleDbConnection,
                     Optional ByRef Cols() As String = Nothing,
                     Optional ByRef Types() As String = Nothing) As String
        ' Ten jeden soubor je "table"
        Return GetSQLTableColumns("", TabName, Cnn, Cols, Types)
    End Function
    ''' <summary>
    ''' Looks for VPath &amp; VTAB with .TXT, then .CSV, and reads the header line of whichever
    ''' exists. VPath is concatenated directly, so it must already end with a path separator.
    ''' </summary>
    Public Function GetTxtFileColumns(VTAB As String,
                                   VPath As String,
                                  ByRef strFile As String,
                                  ByRef SrcAccessible As Boolean,
                        Optional ByRef Cols() As String = Nothing,
                        Optional ByRef Types() As String = Nothing) As String
        Dim sCols As String
        ' All outputs are reset first, so a missing file returns "" with Nothing arrays.
        strFile = (VPath & VTAB) & ".TXT"
        SrcAccessible = False
        Cols = Nothing
        Types = Nothing
        If Not FilePresent(strFile) Then
            strFile = VPath & VTAB & ".CSV"
        End If
        If Not FilePresent(strFile) Then
            ' With neither file found, strFile gets a ".*" wildcard name for reporting, and
            ' SrcAccessible stays False.
            strFile = VPath & VTAB & ".*"
            sCols = ""
        Else
            SrcAccessible = True
            ReadHeaderLine(strFile, Cols, Types)
            ' Nothing arrays from ReadHeaderLine give "" rather than an exception.
            sCols = If(Cols IsNot Nothing, String.Join(",", Cols), "")

        End If
        Return sCols

    End Function
    ''' <summary>
    ''' Takes the newest matching text file from GetLatestTextFileEver instead of fixed names and
    ''' reads its header line.
    ''' </summary>
    Public Function GetTxtFileColumnsCpt(VTab As String,
                                   VPath As String,
                               ByRef strFile As String,
                               ByRef SrcAccessible As Boolean,
                        Optional ByRef Cols() As String = Nothing,
                        Optional ByRef Types() As String = Nothing) As String
        SrcAccessible = False
        Cols = Nothing
        Types = Nothing
        Dim DtmFile As Date
        ' DtmFile receives the chosen file's date and stays at the default Date value when no file
        ' was found.
        strFile = GetLatestTextFileEver(VPath, VTab, DtmFile)
        ' Comparing with Nothing tests for the default Date value, which means no file was found;
        ' strFile then holds whatever GetLatestTextFileEver returned.
        If DtmFile = Nothing Then
            Return ""
        Else
            SrcAccessible = True
            ReadHeaderLine(strFile, Cols, Types)
            Return If(Cols IsNot Nothing, String.Join(",", Cols), "")
        End If

    End Function


End Module
End Namespace
