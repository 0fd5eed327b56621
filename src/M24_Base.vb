' Shared helpers for the application's Access and Oracle databases and for formatting. Date and
' time values are turned into fixed text layouts. SQL runs through IsNonQueryExecuted, which runs
' every statement in one transaction. The check-and-create routines (AreHistoriesCreated,
' AreSourcesCreated, AreFchsCreated and the others) build file paths from WRK and PathTo. Each
' calls IsAccessTableCreated per table, which hands back a fresh connection through its ByRef
' argument, then widens or adds columns through the AlterTab_ helpers. Their failures are gathered
' into one message shown by ShowError, and the cached state in VDB, FCH and FDB records what was
' found or opened.
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Namespace Torlafen.Net
Partial Module M24_Base
    Public Sub CloseFCH()
        PruneFchVariables()
    End Sub

    ''' <summary>
    ''' Fills strMachineName with the WindowsIdentity name of the current process token and returns
    ''' the environment user name in upper case, so the two values can differ in form.
    ''' </summary>
    Public Function WhoAmI(ByRef strMachineName As String) As String
        Dim hAccessToken As System.IntPtr = LogonUser()
        Dim winId As WindowsIdentity = New WindowsIdentity(hAccessToken)
        strMachineName = winId.Name
        WhoAmI = Environment.UserName.ToUpper
    End Function

    Private Function LogonUser() As System.IntPtr
        LogonUser = WindowsIdentity.GetCurrent().Token
    End Function

    Public Function GetRightDesc(intRank As Integer) As String
        ' Delegates to the string overload, so 5 yields "5 (High)" and an unlisted rank such as 2
        ' yields "2 (Unknown rights)".
        GetRightDesc = GetRightDesc(intRank.ToString)
    End Function

    Public Function GetRightDesc(strRank As String) As String
        Dim strRankDesc As String = "Unknown rights"
        Select Case strRank
            Case "1" : strRankDesc = "Lowest"
            Case "3" : strRankDesc = "Low"
            Case "5" : strRankDesc = "High"
            Case "7" : strRankDesc = "Highest"
        End Select
        GetRightDesc = strRank & " (" & strRankDesc & ")"
    End Function

    Public Function USDateStr(ByVal Datum As DateTime) As String
        ' Month and day are not zero-padded and the year is cut to its last two digits after
        ' padding to four, e.g. 7 March 2024 gives "3/7/24" and year 987 gives "87".
        USDateStr = Datum.Month.ToString & "/" & Datum.Day.ToString & "/" & Datum.Year.ToString("0000").Substring(2)
    End Function

    Public Function USDateTimeStr(ByVal Datum As DateTime) As String
        USDateTimeStr = USDateStr(Datum) & " " & Format(Datum, "HH:mm:ss")
    End Function

    Public Function IsoDateStr(ByVal Datum As DateTime) As String
        IsoDateStr = Format(Datum, "yyyy-MM-dd")
    End Function

    Public Function IsoDateTimeStr(ByVal Datum As DateTime) As String
        IsoDateTimeStr = IsoDateStr(Datum) & " " & Format(Datum, "HH:mm:ss")
    End Function

    Public Function GetIP21TimeFormat(Datum As DateTime) As String
        Dim T As String
        ' Month abbreviations come from this Select rather than a "MMM" format, so they stay in
        ' English whatever the current culture is.
        Select Case Month(Datum)
            Case 1 : T = "JAN"
            Case 2 : T = "FEB"
            Case 3 : T = "MAR"
            Case 4 : T = "APR"
            Case 5 : T = "MAY"
            Case 6 : T = "JUN"
            Case 7 : T = "JUL"
            Case 8 : T = "AUG"
            Case 9 : T = "SEP"
            Case 10 : T = "OCT"
            Case 11 : T = "NOV"
            Case 12 : T = "DEC"
        End Select
        Dim S As String = Format(Datum, "dd") & "-" & T & "-" & Format(Datum, "yy")
        ' Seconds are always written as "00.0", so 7 March 2024 14:05:33 becomes "07-MAR-24
        ' 14:05:00.0".
        GetIP21TimeFormat = S & " " & Format(Datum, "HH:mm:00.0")
    End Function
    Public Function INServerTimeStr(Datum As DateTime, Optional Delim As String = "|") As String
        Dim strDate As String
        ' Each part is padded separately and joined with literal slashes, e.g. 7 March 2024
        ' 14:05:33 gives "2024/03/07|14:05:33" with the default delimiter.
        strDate = Format(Datum.Year, "0000") & "/" & Format(Datum.Month, "00") & "/" & Format(Datum.Day, "00")

        Dim strTime As String
        strTime = Format(Hour(Datum), "00") & ":" & Format(Minute(Datum), "00") & ":" & Format(Second(Datum), "00")

        INServerTimeStr = strDate & Delim & strTime

    End Function

    Public Sub ExecuteSQL(ByRef cnn As OleDbConnection, strSQL As String)
        On Error GoTo ErrBack
        ' A single statement is wrapped in a one-item list so the list-based executor and its
        ' transaction handling can be reused.
        Dim lSQL As New List(Of String)(New String() {strSQL})
        Dim bAny As Boolean = IsNonQueryExecuted(cnn, lSQL)

        Exit Sub
ErrBack:
        ' When Resume_AfterError returns True, execution resumes after the failing line, which
        ' reaches Exit Sub; the failing SQL is appended to the error text.
        If Resume_AfterError(Err.Number, Err.Description & vbNewLine & strSQL, "") Then Resume Next
    End Sub

    Public Function IsNonQueryExecuted(ByRef cnn As OleDb.OleDbConnection, sql As List(Of String)) As Boolean
        ' Returns True if at least one row is affected by execution
        ' Multithreading: One SQL Query at a time to avoid crush
        If sql Is Nothing Then Return False
        If sql.Count = 0 Then Return False
        Dim iRows As Integer = 0
        Dim bSuccess As Boolean = False
        ' An already open connection is reused and a freshly opened one is left open on return; a
        ' failed Open returns False before any transaction exists.
        If cnn.State <> ConnectionState.Open Then
            Try
                cnn.Open()
            Catch ex As Exception
                Return False
            End Try
        End If
        Dim oleDbTrans As OleDb.OleDbTransaction
        ' All statements share this one transaction and it is committed after the loop even when
        ' some statements failed, so the ones that succeeded are kept.
        oleDbTrans = cnn.BeginTransaction
        Using oleDbCmd As OleDb.OleDbCommand = cnn.CreateCommand
            With oleDbCmd
                .Connection = cnn
                .Transaction = oleDbTrans
                For Each strSql As String In sql
                    ' Null or empty entries in the list are skipped without counting as rows.
                    If Not String.IsNullOrEmpty(strSql) Then
                        .CommandText = strSql
                        Try
                            ' Affected-row counts are summed across statements, e.g. three
                            ' statements affecting 0, 2 and 0 rows give 2 and a True result.
                            iRows += .ExecuteNonQuery
                            bSuccess = True
                        Catch ex As ExternalException
                            With ex
                                ' The codes listed here, including the bare one, are swallowed
                                ' silently; any other ExternalException code is reported through
                                ' ShowErrorNET and the loop goes on with the next statement.
                                Select Case .ErrorCode
                                    Case -2147467259
                                    Case -2147217900 'SQL92 syntax error (-2147217900);
                                    Case -2147217887 'Data type mismatch (-2147217887);
                                    Case -2147217873 'PK violation, attempt to insert duplicate keys (-2147217873);
                                    Case Else : ShowErrorNET("IsNonQueryExecuted", ex, "")
                                End Select
                            End With
                        Catch ex As Exception
                            ShowErrorNET("IsNonQueryExecuted", ex, "")
                        End Try
                    End If
                Next
            End With
            oleDbTrans.Commit()
        End Using
        Return iRows > 0
    End Function

    Public Function IsNonQueryExecuted(ByRef cnnOra As OracleConnection, sql As List(Of String)) As Boolean
        ' Returns True if at least one row is affected by execution
        ' Multithreading: One SQL Query at a time to avoid crush
        If sql Is Nothing Then Return False
        If sql.Count = 0 Then Return False
        Dim iRows As Integer = 0
        Dim bSuccess As Boolean = False
        ' Same flow as the OleDb overload: reuse or open the connection, run every non-empty
        ' statement in one transaction, commit, and return whether any rows were affected.
        If cnnOra.State <> ConnectionState.Open Then
            Try
                cnnOra.Open()
            Catch ex As Exception
                Return False
            End Try
        End If
        Dim oraTrans As OracleTransaction
        oraTrans = cnnOra.BeginTransaction
        Using oraCmd As OracleCommand = cnnOra.CreateCommand
            With oraCmd
                .Connection = cnnOra
                .Transaction = oraTrans
                For Each strSql As String In sql
                    If Not String.IsNullOrEmpty(strSql) Then
                        .CommandText = strSql
                        Try
                            iRows += .ExecuteNonQuery
                            bSuccess = True
                        Catch ex As ExternalException
                            With ex
                                ' OracleException is matched here through its ExternalException
                                ' base, and the same code list decides between silent skipping and
                                ' ShowErrorNET.
                                Select Case .ErrorCode
                                    Case -2147467259
                                    Case -2147217900 'SQL92 syntax error (-2147217900);
                                    Case -2147217887 'Data type mismatch (-2147217887);
                                    Case -2147217873 'PK violation, attempt to insert duplicate keys (-2147217873);
                                    Case Else : ShowErrorNET("IsNonQueryExecuted", ex, "")
                                End Select
                            End With
                        Catch ex As Exception
                            ShowErrorNET("IsNonQueryExecuted", ex, "")
                        End Try
                    End If
                Next
            End With
            oraTrans.Commit()
        End Using
        Return iRows > 0
    End Function

    Public Function AreHistoriesCreated(ByRef cnn As OleDbConnection, ByRef FullName As String) As Boolean
        ' FullName is returned to the caller even when the check fails, so the caller always
        ' learns which database was examined.
        FullName = WRK.Path & WRK.JustName & ".ACCDB"
        Dim lsMess As String = ""
        Dim Tables() As String = New String() {"HIST", "HIST2", "HIST3", "HIST4", "HIST5"}

        For I As Integer = 0 To UBound(Tables)
            Dim strTable As String = Tables(I)
            ' IsAccessTableCreated also creates a missing table, so a False here means an error
            ' occurred, not merely an absent table.
            If Not IsAccessTableCreated(FullName, strTable, cnn) Then
                If Not lsMess = "" Then lsMess &= vbNewLine
                lsMess &= Msg(1834, -1) & " - " & strTable
            Else
                If strTable = "HIST2" Then
                    ' Only an existing HIST2 table gets its MTAG column widened to 64.
                    ResizeAccessCol(cnn, strTable, "MTAG", 64)
                End If

            End If
        Next
        ' Missing tables are reported together in one newline-separated message; the function's
        ' default False is returned in that case.
        If Not lsMess = "" Then
            ShowError(lsMess, WRK.JustName & ".ACCDB")
        Else
            AreHistoriesCreated = True
        End If

    End Function

    Public Function IsVariPresent() As Boolean
        Dim strVMDB As String = WRK.Path & WRK.JustName & "@V.ACCDB"
        IsVariPresent = FilePresent(strVMDB)
    End Function

    Public Function IsVariOpen() As Boolean
        IsVariOpen = True
        Dim strVMDB2 As String = WRK.Path & WRK.JustName & "@V.MDB"
        Dim strVMDB As String = WRK.Path & WRK.JustName & "@V.ACCDB"

        Dim bDBS As Boolean = FilePresent(strVMDB)
        Dim bDBS2 As Boolean = FilePresent(strVMDB2)

        ' An old-format MDB is converted to ACCDB only when the ACCDB is absent; if conversion
        ' fails bDBS stays False and the next test returns False.
        If Not bDBS And bDBS2 Then
            bDBS = IsVariConverted(strVMDB2, strVMDB)
        End If
        If Not bDBS = IsVariOpen Then
            IsVariOpen = False
            Exit Function
        End If

        Try
            ' VDB.Present is set before the connection attempt and is not cleared on the False
            ' branches below.
            VDB.Present = True
            ' A connection is opened only when none exists or its connection string is empty, so
            ' repeated calls keep the existing VDB.Dbs.
            If IsNothing(VDB.Dbs) OrElse VDB.Dbs.ConnectionString = "" Then
                VDB.Dbs = GetOleDbConnection("MDB", strVMDB, "", "", "", Nothing)
                If VDB.Dbs.ConnectionString = "" Then
                    IsVariOpen = False
                    Exit Function
                End If
            End If
        Catch ex As Exception
            IsVariOpen = False
            Exit Function
        End Try

        IsVariOpen = True

    End Function

    Public Function IsFchOpen() As Boolean
        ' With Resume Next in force, a failing line is skipped and execution continues with the
        ' following line.
        On Error Resume Next

        Dim strFCHMDB As String

        Dim strConnectionString As String = ""
        If FCH.Dbs IsNot Nothing Then strConnectionString = FCH.Dbs.ConnectionString
        ' A missing or empty FCH connection triggers a lookup of RFCH.ACCDB in the data folder; if
        ' that file is absent the function returns False without touching FCH.Open.
        If FCH.Dbs Is Nothing OrElse strConnectionString = "" Then
            strFCHMDB = PathTo.Data & "RFCH.ACCDB"
            If Not FilePresent(strFCHMDB) Then Return False
            FCH.Dbs = GetOleDbConnection("MDB", strFCHMDB, "", "", "", Nothing)
            If FCH.Dbs IsNot Nothing Then
                strConnectionString = FCH.Dbs.ConnectionString
                ' This branch returns whether the new connection has a connection string and does
                ' not set FCH.Open.
                Return strConnectionString <> ""
            End If
        End If
        FCH.Open = True
        Return FCH.Open

    End Function

    Public Function AreSourcesCreated(ByRef cnn As OleDbConnection) As Boolean
        ' 16 Feb 2017, make Targets Column V width larger accordingly

        Dim iColSize As Integer
        Dim idefvColSize As Integer
        Dim idefColSize As Integer
        Dim strMess As String = ""

        Dim strFile As String = PathTo.Conf & "DSOURCES.ACCDB"
        If FilePresent(strFile) Then
            cnn = GetOleDbConnection("MDB", strFile, "", "", "", Nothing)
            ' Fast path: when the file exists and SOURCES already has UCOLU, only the column
            ' widths are compared with their defaults.
            If DoesColumnExist(cnn, "SOURCES", "UCOLU") Then
                iColSize = GetColSize(cnn, "SOURCES", "UCOLU")
                idefColSize = GetDefColSize("SOURCES", "UCOLU")
                Dim uColFine As Boolean = iColSize >= idefColSize
                '--------------------------------------------------
                iColSize = GetColSize(cnn, "SOURCES", "VTAB")
                idefvColSize = GetDefColSize("SOURCES", "VTAB")
                Dim vColFine As Boolean = iColSize >= idefvColSize
                If Not vColFine Then
                    ' VTAB, TTAB and UTAB in SOURCES and VTAB in TARGETS are kept at the same
                    ' default width, so all four are widened together.
                    ResizeAccessCol(cnn, "SOURCES", "VTAB", idefvColSize)
                    ResizeAccessCol(cnn, "SOURCES", "TTAB", idefvColSize)
                    ResizeAccessCol(cnn, "SOURCES", "UTAB", idefvColSize)
                    ResizeAccessCol(cnn, "TARGETS", "VTAB", idefvColSize)
                    vColFine = True
                End If
                ' After the VTAB fix vColFine is True, so the fast path returns True whenever
                ' UCOLU is at least its default width; otherwise the full check below runs.
                If uColFine And vColFine Then Return True
            End If
        End If

        ' Slow path: the table is created if missing, which also reassigns cnn, and a STAMP SHORT
        ' column is added with no size.
        If Not IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "SOURCES", cnn) Then strMess = Msg(1834, -1) & " - SOURCES"
        If Not IsAccessColumnAdded(PathTo.Conf & "DSOURCES.ACCDB", "SOURCES", "STAMP", "SHORT", 0) Then ErrBeep()

        iColSize = GetColSize(cnn, "SOURCES", "QVAL")
        ' Fixed minimum widths of 12 for QVAL and 32 for USR and SRV are enforced; narrower
        ' columns are widened, wider ones left alone.
        If iColSize < 12 Then ResizeAccessCol(cnn, "SOURCES", "QVAL", 12)
        iColSize = GetColSize(cnn, "SOURCES", "USR")
        If iColSize < 32 Then ResizeAccessCol(cnn, "SOURCES", "USR", 32)
        iColSize = GetColSize(cnn, "SOURCES", "SRV")
        If iColSize < 32 Then ResizeAccessCol(cnn, "SOURCES", "SRV", 32)

        iColSize = GetColSize(cnn, "SOURCES", "UCOLU")
        ' The default sizes are only fetched in the fast path, so when the file or UCOLU was
        ' missing they remain 0 and these two width checks never resize.
        If iColSize < idefColSize Then ResizeAccessCol(cnn, "SOURCES", "UCOLU", idefColSize)
        iColSize = GetColSize(cnn, "SOURCES", "VTAB")
        If iColSize < idefvColSize Then
            ResizeAccessCol(cnn, "SOURCES", "VTAB", idefvColSize)
            ResizeAccessCol(cnn, "SOURCES", "TTAB", idefvColSize)
            ResizeAccessCol(cnn, "SOURCES", "UTAB", idefvColSize)
        End If
        cnn.Close()

        iColSize = GetColSize(cnn, "TARGETS", "VTAB")
        If iColSize < idefvColSize Then ResizeAccessCol(cnn, "TARGETS", "VTAB", idefvColSize)

        If Not IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "TARGETS", cnn) Then
            If Not strMess = "" Then strMess &= vbNewLine
            strMess &= Msg(1834, -1) & " - TARGETS"
        End If
        ' TARGETS gets M and RE as five-character text columns; a failed add only beeps and does
        ' not change the result.
        If Not IsAccessColumnAdded(PathTo.Conf & "DSOURCES.ACCDB", "TARGETS", "M", "TEXT", 5) Then ErrBeep()
        If Not IsAccessColumnAdded(PathTo.Conf & "DSOURCES.ACCDB", "TARGETS", "RE", "TEXT", 5) Then ErrBeep()

        ' Only missing tables make the function return False; column problems do not.
        If Not strMess = "" Then
            ShowError(strMess, "DSOURCES.ACCDB")
            Return False
        End If
        Return True

    End Function

    Public Sub CreateSourceTables(cnn As OleDbConnection, FileACCDB As String, ByRef strMess As String, Optional ByRef Tables() As String = Nothing)
        '----------------------------------------------------------------------------------------
        'Scope:         Create Production TABLES() in Dsources.accdb (when not present)
        '----------------------------------------------------------------------------------------
        Dim bResult As Boolean

        ' The Tables argument is always overwritten with the fixed list, so callers passing it
        ' ByRef receive the names that were checked.
        Tables = New String() {"SOURCES", "TARGETS"}
        strMess = ""
        For I As Integer = 0 To UBound(Tables)
            Dim strTable As String = Tables(I)
            bResult = IsAccessTableCreated(FileACCDB, strTable, cnn)
            If Not bResult Then
                ' Each failed table appends Msg text plus the table name to strMess; an empty
                ' strMess on return means every table exists.
                strMess &= Msg(1834, -1) & " - " & strTable
            End If
        Next
    End Sub

    Public Function AreStrapsCreated(ByRef cnn As OleDbConnection) As Boolean
        Dim strMess As String = ""
        ' The straps database is checked in the data folder, and any missing tables are reported
        ' in one error box.
        CreateStrapTables(cnn, PathTo.Data & "STRAPS.ACCDB", strMess)
        If Not strMess = "" Then
            ShowError(strMess, "STRAPS.ACCDB")
            Return False
        End If
        Return True
    End Function

    Public Sub CreateStrapTables(cnn As OleDbConnection, FileACCDB As String, ByRef strMess As String, Optional ByRef Tables() As String = Nothing)
        '----------------------------------------------------------------------------------------
        'Scope:         Create Strap TABLES() in FileACCDB strap accdb (when not present)
        '----------------------------------------------------------------------------------------
        Dim bResult As Boolean
        ' Eight strap tables are checked or created in the given file, each reassigning cnn
        ' through IsAccessTableCreated.
        Tables = New String() {"TANK", "TANK2", "DENS", "DENS2", "VISC", "VISC2", "AUX", "AUX2"}
        strMess = ""
        For I As Integer = 0 To UBound(Tables)
            Dim strTable As String = Tables(I)
            bResult = IsAccessTableCreated(FileACCDB, strTable, cnn)
            If Not bResult Then
                strMess &= Msg(1834, -1) & " - " & strTable
            End If
        Next
    End Sub

    Public Function AreFchsCreated(ByRef cnn As OleDbConnection) As Boolean
        FDB.FullName = PathTo.Data & "RFCH.ACCDB"
        ' FDB.Checked caches a successful check, so later calls only open a connection and skip
        ' table creation.
        If FDB.Checked Then
            cnn = GetOleDbConnection("MDB", FDB.FullName, "", "", "", Nothing)
            Return True
        End If
        Dim strMess As String = ""
        CreateFchTables(cnn, FDB.FullName, strMess)
        If Not strMess = "" Then
            ShowError(strMess, "RFCH.ACCDB")
            Return False
        End If
        ' Older RFCH files lack the KV210 column, so it is added as DOUBLE before the check is
        ' marked done.
        If Not DoesColumnExist(cnn, "PETRO", "KV210") Then
            If Not IsAccessColumnAdded(FDB.FullName, "PETRO", "KV210", "DOUBLE", 0) Then ErrBeep()
        End If
        FDB.Checked = True
        Return True

    End Function

    Public Sub CreateFchTables(cnn As OleDbConnection, FileACCDB As String, ByRef strMess As String, Optional ByRef Tables() As String = Nothing)
        ' "RFCH.ACCDB"
        Dim bResult As Boolean
        ' Nine tables are checked or created in RFCH.ACCDB; the list order is the order of
        ' creation.
        Tables = New String() {"CHEMCOMP", "CHEMELEM", "ELEM", "MIX", "CRIT", "VAPORCP", "FHEAT", "PETRO", "ALIAS"}
        strMess = ""
        For I As Integer = 0 To UBound(Tables)
            Dim strTable As String = Tables(I)
            bResult = IsAccessTableCreated(FileACCDB, strTable, cnn)
            If Not bResult Then
                strMess &= Msg(1834, -1) & " - " & strTable
            End If
        Next
    End Sub

    Public Function AreVariantsCreated(ByRef cnn As OleDbConnection, Optional UseTemp As Boolean = True) As Boolean
        Dim strMess As String = ""
        ' VDB.Present stays False when either table check fails and is only set from the file's
        ' presence on success.
        VDB.Present = False

        ' Variant Database
        Dim vDBName As String = WRK.Path & WRK.JustName & "@V.ACCDB"

        ' Check existence of [Variants] table
        If Not IsAccessTableCreated(vDBName, "VARIANTS", cnn) Then
            strMess = Msg(1834, -1) & " - VARIANTS"
        End If
        ' IsAccessTableCreated assigns a new connection to cnn, so the first one is disposed
        ' before the second call replaces it.
        cnn.Dispose()
        ' Check existence of [Variants2] table
        If Not IsAccessTableCreated(vDBName, "VARIANTS2", cnn) Then
            If Not strMess = "" Then strMess &= vbNewLine
            strMess &= Msg(1834, -1) & " - VARIANTS2"
        End If

        If Not strMess = "" Then
            ShowError(strMess, vDBName)
            Return False
        End If

        VDB.Present = FilePresent(vDBName)
        Return True

    End Function

    Public Function AreWiqCreated(WiqMDB As String, ByRef Dtb As OleDbConnection, Optional UseTemp As Boolean = True) As Boolean
        Dim strMess As String = ""
        ' Check existence of [Inputs] table
        If Not IsAccessTableCreated(WiqMDB, "INPUTS", Dtb) Then strMess = Msg(1834, -1) & " - INPUTS"
        ' Check existence of [Outputs] table
        Dtb.Dispose()
        ' The OUTPUTS check runs after disposing the connection from the INPUTS check, which is
        ' replaced through the ByRef argument.
        If Not IsAccessTableCreated(WiqMDB, "OUTPUTS", Dtb) Then
            If Not strMess = "" Then strMess &= vbNewLine
            strMess &= Msg(1834, -1) & " - OUTPUTS"
        End If

        If Not strMess = "" Then
            ShowError(strMess, WiqMDB)
            Return False
        End If
        ' On success the result still depends on the file existing on disk after the checks.
        Return FilePresent(WiqMDB)
    End Function

    Public Function IsAccessColumnAdded(FileACCDB As String, strTab As String, strCol As String, strType As String, intSize As Integer) As Boolean
        On Error GoTo ErrBack
        CursorWait2Current()
        Dim cnn As OleDb.OleDbConnection
        ' Each call opens and closes its own connection to the file rather than using a caller's
        ' connection.
        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        ' Statement failures are caught inside IsNonQueryExecuted, so only errors raised outside
        ' SQL execution lead to the False result.
        AlterTab_AddCol(cnn, strTab, strCol, strType, intSize)
        cnn.Close()
        cnn.Dispose()
        CursorDefault2Current()
        Return True

ErrBack:
        ' Resume Next after a handled error continues after the failing line and can still reach
        ' Return True.
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        cnn.Dispose()
        CursorDefault2Current()
        Return False
    End Function

    Public Function IsAccessColumnResized(FileACCDB As String, strTab As String, strCol As String, strType As String, intSize As Integer) As Boolean

        On Error GoTo ErrBack
        Dim cnn As OleDb.OleDbConnection = Nothing
        ' The temporary column name doubles the original and appends 1, e.g. "VTAB" becomes
        ' "VTABVTAB1".
        CursorWait2Current() : Dim strColTemp As String = strCol & strCol & 1
        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        ' The resize runs in six steps: add a temporary column with the new type and size, copy
        ' the data into it, drop the original, re-add it with the new definition, copy the data
        ' back, and drop the temporary column.
        AlterTab_AddCol(cnn, strTab, strColTemp, strType, intSize)
        cnn.Close()
        cnn.Dispose()

        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        ' The data must reach the temporary column before the original is dropped, otherwise every
        ' value in that column would be lost.
        AlterTab_CopyCol(cnn, strTab, strCol, strColTemp)
        cnn.Close()
        cnn.Dispose()

        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        AlterTab_DropCol(cnn, strTab, strCol)
        cnn.Close()
        cnn.Dispose()

        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        AlterTab_AddCol(cnn, strTab, strCol, strType, intSize)
        cnn.Close()
        cnn.Dispose()

        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        AlterTab_CopyCol(cnn, strTab, strColTemp, strCol)
        cnn.Close()

        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        AlterTab_DropCol(cnn, strTab, strColTemp)
        cnn.Close()
        cnn.Dispose()
        CursorDefault2Current()
        Return True

ErrBack:
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        cnn.Dispose()
        CursorDefault2Current()
        Return False
    End Function

    Public Function IsAccessTableCreated(FileACCDB As String, strTab As String, ByRef cnn As OleDbConnection, Optional UseTemp As Boolean = True) As Boolean

        On Error GoTo ErrBack
        Dim strTable As String = ""
        StoreCursor()
        CursorWait2Current()
        Dim bResult As Boolean = FilePresent(FileACCDB)
        If Not bResult Then
            ' When the database file is missing, a template file named by GetTempTabAccess can be
            ' copied from the configuration folder to create it.
            strTable = GetTempTabAccess(strTab)
            ' IMAG tables are never created here; the function beeps and returns False.
            If strTab = "IMAG" Then
                ErrBeep()
                RestoreCursor()
                Return False
            End If
            If Not strTable = "" And UseTemp Then
                ApplyTempTabAccess(PathTo.Conf & strTable & ".ACCDB", FileACCDB)
            End If
        End If
        ' The connection goes back to the caller through the ByRef cnn, which is why callers
        ' dispose their previous one before calling again.
        cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)

        bResult = FilePresent(FileACCDB)
        ' If the file still does not exist or lacks the table, the table is built from its column
        ' and index definitions and the connection is reopened.
        If Not bResult OrElse Not DoesTableExist(cnn, strTab, True) Then
            Dim strCols As String = GetAccessTableCols(strTab)     ' Columns
            Dim strIdxs As String = GetAccessTableIdxCols(strTab)  ' Indexes
            CreateAccessTable(FileACCDB, strTab, strCols, strIdxs)
            cnn.Dispose()
            cnn = GetOleDbConnection("MDB", FileACCDB, "", "", "", Nothing)
        End If
        CursorDefault2Current()
        RestoreCursor()
        ' True means the table exists or was created without error, not that it existed
        ' beforehand.
        Return True

ErrBack:
        CursorDefault2Current()
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        RestoreCursor()
        Return False
    End Function

    Public Sub AlterTab_AddCol(Dbs As OleDb.OleDbConnection, Tb As String, Fd As String, strType As String, intSize As Integer)

        Dim sSql As String = "ALTER TABLE [" & Tb & "] ADD COLUMN [" & Fd & "] " & strType
        ' A size of zero or less omits the parentheses, e.g. ("TARGETS","M","TEXT",5) gives "ALTER
        ' TABLE [TARGETS] ADD COLUMN [M] TEXT(5) " while ("SOURCES","STAMP","SHORT",0) ends in
        ' "SHORT".
        If intSize > 0 Then sSql &= "(" & intSize & ") "
        ExecuteSQL(Dbs, sSql)

    End Sub

    Public Sub AlterTab_DropCol(Dbs As OleDb.OleDbConnection, Tb As String, Fd As String)
        ' Table and column names are only bracketed and inserted directly into the statement text.
        Dim sSql As String = "ALTER TABLE [" & Tb & "] DROP COLUMN [" & Fd & "] "
        ExecuteSQL(Dbs, sSql)
    End Sub

    Public Sub AlterTab_CopyCol(Dbs As OleDb.OleDbConnection, Tb As String, strCol As String, strCol2 As String)
        ' SUPPOSE THAT COL2 IS FILLED UP AND ITS SIZE HAS BEEN EXTENDED FROM 64 --> 128
        ' IF [STAB]="COMP" AND [CTAB]="TOTAL"
        ' THEN SET [CVAL]=[CVAL2]
        Dim sSql As String = "UPDATE [" & Tb & "] SET [" & strCol2 & "]=[" & strCol & "] "
        ' With no WHERE clause, every row's strCol value is copied into strCol2, so the target
        ' column must be wide enough for the source values.
        ExecuteSQL(Dbs, sSql)
    End Sub

End Module
End Namespace
