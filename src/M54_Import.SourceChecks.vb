' Checks import inputs and whether data sources are ready before an import runs, writing the
' reasons for any failure to the RF.LOG file. The two import tests check the sources configuration
' database and the requested source list. AreSourcesAvailable and IsAnySourceAvailable pass each
' source ID to IsSourceAvailable. That function turns the ID into an index into the shared src
' arrays and passes it to IsSourceOK_Values, which checks the connection, file, table or sheet for
' the period holding the given date, according to the source type. IsSourceOK_Tags makes a similar
' check for each type and also builds the query, and for DBF the folder, that a caller uses to
' list a source's tags. Several branches read the connection slots src.Ole and src.Ora and, after
' a validate call, use them for the table test.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.IO

Namespace Torlafen.Net
Partial Module M54_Import


    ''' <summary>
    ''' Returns True unless a whole-source import (SrcIdx 0) is asked for and DSOURCES.ACCDB is
    ''' missing from the configuration folder. In that case the missing-file message and a blank
    ''' separator line go to the log, Mess is cleared and the default False is returned.
    ''' </summary>
    Function IsImportTestOK(ByVal SrcIdx As Integer,
                            ByVal intMakeup As Integer, ByRef Mess As String) As Boolean

        If SrcIdx = 0 Then
            If Not FilePresent(PathTo.Conf & "DSOURCES.ACCDB") Then
                Mess = Msg(1322) & ": 'DSOURCES.ACCDB' "
                AppendToFile(RF.LOG, Mess)
                AppendToFile(RF.LOG, "")
                Mess = ""
                Exit Function
            End If
        End If

        IsImportTestOK = True

    End Function

    ''' <summary>
    ''' Checks the requested source ID list before an import. A blank first ID or ErrNum 5 logs two
    ''' messages and returns False, with Mess left holding the second one. Past that test UsedSrcID
    ''' is reset to one empty element. With SrcIdx 0, AnalyzeSourceList fills UsedSrcID and Msgg
    ''' from SrcID, and any problem it reports makes the result False. With any other SrcIdx the
    ''' function returns True and UsedSrcID holds that single empty entry.
    ''' </summary>
    Function IsImportTest2OK(ByVal SrcIdx As Integer,
                             ByVal ErrNum As Integer, ByRef SrcID() As String, ByRef UsedSrcID() As String, ByRef Mess As String) As Boolean
        Dim idx As Integer
        Dim Msgg() As String

        ' Or evaluates both sides, so SrcID must have at least one element even when ErrNum is 5.
        If Trim(SrcID(0)) = "" Or ErrNum = 5 Then
            Mess = Msg(310)
            AppendToFile(RF.LOG, Mess)
            Mess = Msg(1507)
            AppendToFile(RF.LOG, Mess)
            Exit Function
        End If


        ReDim UsedSrcID(0)

        ' The test below treats an empty Msgg(0) as no problems, so Msgg must start as one empty
        ' element.
        ReDim Msgg(0)

        If SrcIdx = 0 Then
            AnalyzeSourceList(SrcID, UsedSrcID, Msgg)
            If Msgg(0) <> "" Then

                Mess = Msg(1324) & ":"
                AppendToFile(RF.LOG, Mess)

                ' Each problem goes on its own log line, indented ten spaces and prefixed by
                ' message 719. Mess ends up empty, so this failure returns no text to the caller.
                For idx = 0 To UBound(Msgg)
                    AppendToFile(RF.LOG, Space(10) & Msg(719) & " " & Msgg(idx))
                    Mess = ""
                Next
                AppendToFile(RF.LOG, "")
                Exit Function
            End If
        End If

        IsImportTest2OK = True

    End Function

    ''' <summary>
    ''' Checks every listed source and returns True only when none of them failed. It does not stop
    ''' at the first failure, so each unavailable source gets its own log entry. DTM2 defaults to
    ''' today; otherwise it comes from strDTM2 parsed by GetWinDateTime with True.
    ''' </summary>
    Function AreSourcesAvailable(ByVal SrcID() As String, ByVal strDTM2 As String) As Boolean

        Dim K As Integer
        Dim DTM2 As Date
        Dim Mess As String = ""
        Dim Mess2 As String = ""
        Dim blnError As Boolean

        DTM2 = Date.Today
        If strDTM2 <> "" Then
            DTM2 = GetWinDateTime(strDTM2, True)
        End If

        For K = 0 To UBound(SrcID)
            ' A lone "?" counts as a failure and logs message 1922, while a "?" among other IDs is
            ' skipped. Example: {"?"} returns False, and {"?", "A1"} depends only on A1.
            If SrcID(K) = "?" And UBound(SrcID) = 0 Then
                blnError = True
                Mess = Msg(1922)
            ElseIf SrcID(K) <> "?" Then
                If Not IsSourceAvailable(SrcID(K), DTM2, Mess, Mess2) Then
                    blnError = True
                End If
            End If
            ' The reason goes to the log the check shows (RF.LOG).
            If Mess <> "" Then
                AppendToFile(RF.LOG, Mess)
            End If
            If Mess2 <> "" Then
                ' Mess2 goes to SaveDebug, with a line break added, rather than to the log.
                SaveDebug(Mess2 & vbCrLf)
            End If
            ' Both messages are cleared so that text from one source is not logged again for the
            ' next.
            Mess = ""
            Mess2 = ""
        Next K

        Return Not blnError

    End Function

    ''' <summary>
    ''' Returns True at the first source that passes IsSourceAvailable. It returns False when none
    ''' passes, including when every entry is "?". The string literals passed for the ByRef message
    ''' arguments mean failure text is thrown away, so nothing is logged here. Unlike
    ''' AreSourcesAvailable, strDTM2 is parsed with False.
    ''' </summary>
    Function IsAnySourceAvailable(ByVal SrcID() As String, ByVal strDTM2 As String) As Boolean

        Dim DTM2 As Date
        Dim K As Integer

        IsAnySourceAvailable = False

        DTM2 = Date.Today
        If strDTM2 <> "" Then
            DTM2 = GetWinDateTime(strDTM2, False)
        End If

        For K = 0 To UBound(SrcID)
            If SrcID(K) <> "?" Then
                If IsSourceAvailable(SrcID(K), DTM2, "", "") Then
                    Return True
                End If
            End If
        Next K

    End Function

    ''' <summary>
    ''' Looks up the source's index in src.ID with GetVectorIdx and runs the value check with
    ''' LatestVal False. Only an index above 0 counts as found, so an unmatched ID gets message 1922
    ''' followed by the ID. A failed value check falls through to the default False.
    ''' </summary>
    Function IsSourceAvailable(ByVal SrcID As String,
                               ByVal DTM2 As Date, ByRef Mess As String, ByRef Mess2 As String) As Boolean

        Dim IdxID As Integer

        IdxID = GetVectorIdx(1, SrcID, src.ID)
        If IdxID > 0 Then
            If IsSourceOK_Values(IdxID, DTM2, Mess, Mess2, False) Then
                Return True
            End If
        Else
            Mess = Msg(1922) & " " & SrcID
        End If

    End Function

    ''' <summary>
    ''' Checks that a source can supply values for the period starting at GetBegDtm(DTM2), and
    ''' returns True when no branch set ErrMsg. Mess receives the text for the user, and for some
    ''' types Mess2 receives a copy for debugging. LatestVal only affects text sources, where the
    ''' check stops once the file is found.
    ''' </summary>
    Function IsSourceOK_Values(ByVal Idx As Integer,
                            ByVal DTM2 As Date,
                            ByRef Mess As String,
                            ByRef Mess2 As String,
                            Optional ByVal LatestVal As Boolean = False) As Boolean

        Dim errIdx As Boolean = True
        Dim TT As String = ""
        Dim objTAB As String = ""
        Dim MDBX As String = ""
        Dim PATHX As String = ""
        Dim DTM1 As Date = GetBegDtm(DTM2)
        Dim ErrMsg As Boolean = False

        IsSourceOK_Values = False

        Mess = ""

        ' An incompatible source is flagged, but the type checks still run. Their messages may
        ' overwrite this one, yet ErrMsg stays True, so the result is False except on the
        ' LatestVal early return of a text source.
        If Not IsSourceCompatible(Idx) Then
            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1794) & "."
            ErrMsg = True
        End If

        Try
            ' Source types not listed here leave the result to the compatibility test alone.
            Select Case src.src(Idx)
                ' The Oracle branch uses the function name as its running flag. A connection
                ' already held in src.Ole (when G_OraClient is set) or in src.Ora counts as valid;
                ' without one, IsValidOracle is tried. Exit Function here returns the current
                ' flag, which is False.
                Case SourceTP.Oracle
                    IsSourceOK_Values = True
                    If G_OraClient Then
                        If src.Ole(Idx) Is Nothing Then
                            IsSourceOK_Values = False
                        End If
                    Else
                        If src.Ora(Idx) Is Nothing Then
                            IsSourceOK_Values = False
                        End If
                    End If
                    If Not IsSourceOK_Values Then
                        IsSourceOK_Values = IsValidOracle(Nothing, Idx, Mess, Mess2)
                    End If
                    If Not IsSourceOK_Values Then
                        ErrMsg = True
                        IsSourceOK_Values = False
                        Exit Function
                    End If
                    ' Narrow format uses the value table name as it is; other formats keep one
                    ' table per year. Example: VTAB DATA with DTM1 in 2024 gives DATA_2024.
                    If src.FMT(Idx) = SF_NARROW Then
                        objTAB = src.VTAB(Idx)
                    Else
                        objTAB = src.VTAB(Idx) & "_" & VB.Format(DTM1, "yyyy")
                    End If
                    ' The table test uses the same connection slot checked above, chosen by
                    ' G_OraClient.
                    If G_OraClient Then
                        IsSourceOK_Values = OraTabPresent(src.Ole(Idx), objTAB)
                    Else
                        IsSourceOK_Values = OraTabPresent(src.Ora(Idx), objTAB)
                    End If
                    If Not IsSourceOK_Values Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(960) & objTAB & "'."
                        Mess2 = Mess
                        ErrMsg = True
                        IsSourceOK_Values = False
                        Exit Function
                    End If
                ' Validation and the table test run only when no connection is held, so with
                ' src.Ole already set this branch flags nothing. The table test reads src.Ole
                ' right after IsValidSQLServer succeeds.
                Case SourceTP.SQLServer
                    objTAB = src.VTAB(Idx)
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsValidSQLServer(Nothing, Idx, Mess, Mess2) Then
                            ErrMsg = True
                        Else
                            If Not SqlTabPresent(src.Ole(Idx), objTAB) Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1428) & objTAB & "'"
                                Mess2 = Mess
                                ErrMsg = True
                            End If
                        End If
                    End If
                ' The database file must exist before IsAccessOpen is tried, and the table test
                ' then reads src.Ole. As with SQL Server, nothing past the file test runs when a
                ' connection is already held.
                Case SourceTP.Access
                    objTAB = src.VTAB(Idx)
                    If Not FilePresent(src.Cnn(Idx)) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(978) & " '" & src.Cnn(Idx) & "' " & Msg(488)
                        ErrMsg = True
                    Else
                        If src.Ole(Idx) Is Nothing Then
                            If Not IsAccessOpen(Idx) Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(406) & " / " & src.Cnn(Idx)
                                ErrMsg = True
                            Else
                                If Not MdbTabPresent(src.Ole(Idx), objTAB) Then
                                    Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1427) & objTAB & "'"
                                    ErrMsg = True
                                End If
                            End If
                        End If
                    End If

                Case SourceTP.Excel
                    If Not FilePresent(src.Cnn(Idx)) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1283) & " '" & src.Cnn(Idx) & "' " & Msg(488)
                        ErrMsg = True
                    Else
                        ' errIdx is never changed from True, so the test below takes the EPPlus
                        ' path exactly when xbits is set, that is, when G_Bits is not 32. That
                        ' path needs G_EPPlus; without it the branch fails, and Exit Select skips
                        ' the rest.
                        Dim xbits As Boolean = False
                        If G_Bits <> 32 Then
                            If Not G_EPPlus Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & ": " & vbCrLf &
                                Msg(406) & " '" & src.Cnn(Idx) & "'."
                                ErrMsg = True
                                Exit Select
                            End If
                            xbits = True
                        End If
                        If xbits = errIdx Then
                            ' On the EPPlus path an old-format workbook is converted first, then
                            ' IsEPPlusSheet checks that the value sheet exists. Exit Select keeps
                            ' the OLE checks below from running.
                            If IsRealXls(src.Cnn(Idx)) Then
                                ConvertFormatToXlsx(src.Cnn(Idx))
                            End If
                            objTAB = src.VTAB(Idx)
                            Dim xEPP As Boolean = IsEPPlusSheet(src.Cnn(Idx), objTAB, True, False)
                            If Not xEPP Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1284) & objTAB & "'"
                                ErrMsg = True
                            End If
                            Exit Select
                        End If
                        ' In 32-bit mode the check goes through OLE, with the sheet name passed
                        ' through PlusChar with "$". The open and sheet tests run only when no
                        ' connection is held.
                        objTAB = PlusChar(src.VTAB(Idx), "$")
                        If src.Ole(Idx) Is Nothing Then
                            Dim xOpen As Boolean = IsExcelOpen(Idx)
                            If Not xOpen Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(406) & " - " & src.Cnn(Idx)
                                ErrMsg = True
                            Else
                                Dim xSheet As Boolean = XlsSheetPresent(src.Ole(Idx), objTAB)
                                If Not xSheet Then
                                    Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1284) & objTAB & "'"
                                    ErrMsg = True
                                End If
                            End If
                        End If

                    End If
                Case SourceTP.DBF
                    ' Narrow DBF sources use one file named after the value table, joined straight
                    ' onto src.Cnn, so src.Cnn must end with a path separator. Other formats take
                    ' the second character of VTAB as a code. With DTM1, that code gives the dated
                    ' file name through GetNameDbf and its folder through GetPathDbf. Example:
                    ' VTAB XH1 gives code H.
                    If src.FMT(Idx) = SF_NARROW Then
                        MDBX = src.Cnn(Idx) & src.VTAB(Idx) & ".DBF"
                    Else
                        TT = Mid(src.VTAB(Idx), 2, 1)
                        MDBX = GetNameDbf(TT, DTM1)
                        PATHX = GetPathDbf(TT, src.Cnn(Idx), DTM1)
                        MDBX = PATHX & MDBX
                    End If

                    If Not FilePresent(MDBX) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(978) & " '" & MDBX & "' " & Msg(488)
                        ErrMsg = True
                    End If
                Case SourceTP.Text
                    'Addedd Rev.12.2 
                    If Not TxtFilePresent(Idx, src.VTAB(Idx), DTM1, MDBX) Then
                        Mess = Mess & vbCrLf & Msg(1157) & " " & src.ID(Idx) & "; " & Msg(946) & " '" & MDBX & "' " & Msg(488)
                        ErrMsg = True
                        Return False
                    End If
                    ' With LatestVal, finding the file is enough: the header is not read, and True
                    ' is returned even if the compatibility test above failed.
                    If LatestVal Then
                        Return True
                    End If
                    'Read fields definition (header)
                    If Not IsTxtCompatible(src.FMT(Idx), src.VCOL(Idx), MDBX, src.TStep(Idx)) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1794) & "."
                        ErrMsg = True
                        Return False
                    End If
                    ' Clearing Mess also drops an earlier compatibility message, while ErrMsg
                    ' still decides the final result.
                    Mess = ""

                ' Follows the SQL Server pattern: checks run only when src.Ole is empty. The debug
                ' message argument is a literal, so its text is thrown away.
                Case SourceTP.INServer
                    objTAB = src.VTAB(Idx)
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsValidINServer(Nothing, Idx, Mess, "") Then
                            ErrMsg = True
                        Else
                            If Not SqlTabPresent(src.Ole(Idx), objTAB) Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1428) & objTAB & "'"
                                ErrMsg = True
                            End If
                        End If
                    End If

                Case SourceTP.PIServer
                    ' CFG.PISDK 0 selects the validation that is passed RCN7, and any other value
                    ' selects the SDK check. The PI, PHD, OPC, IP21, LIMS and OPH branches only
                    ' validate the server and test no table.
                    If CFG.PISDK = 0 Then
                        If Not IsValidPIServer(Nothing, Idx, Mess, "RCN7") Then
                            ErrMsg = True
                        End If
                    Else
                        If Not IsValidPIServerSDK(Idx, Mess) Then
                            ErrMsg = True
                        End If
                    End If
                Case SourceTP.PHDServer
                    If Not IsValidPHDServer(Nothing, Idx, Mess) Then
                        ErrMsg = True
                    End If
                Case SourceTP.OPCServer
                    If Not IsValidOPCServer(Nothing, Idx, Mess) Then
                        ErrMsg = True
                    End If
                Case SourceTP.IP21Server
                    If Not IsValidIP21Server(Nothing, Idx, Mess) Then
                        ErrMsg = True
                    End If
                Case SourceTP.LIMSServer
                    If Not IsValidLIMSServer(Nothing, Idx, Mess) Then
                        ErrMsg = True
                    End If
                Case SourceTP.OPHServer
                    If Not IsValidOPHServer(Nothing, Idx, Mess) Then
                        ErrMsg = True
                    End If

                ' As with SQL Server, checks run only when no connection is held. The table test
                ' calls MySqlTabPresent with an empty third argument.
                Case SourceTP.MySQLServer
                    objTAB = src.VTAB(Idx)
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsValidMySQLServer(Nothing, Idx, Mess) Then
                            ErrMsg = True
                        Else
                            If Not MySqlTabPresent(src.Ole(Idx), objTAB, "") Then
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1428) & objTAB & "'"
                                ErrMsg = True
                            End If
                        End If
                    End If

            End Select

        Catch ex As Exception
            ' The exception text replaces Mess, so the caller sees why the check stopped.
            Mess = ex.Message
        End Try

        Return Not ErrMsg

    End Function

    ''' <summary>
    ''' Confirms that a source can be read for tag names and builds in strSQL the query that lists
    ''' them, returning True when the type's checks pass. When TCOLT is set, the tags come from the
    ''' tag table TTAB; otherwise the distinct values of TCOL in the value table are used. Only DBF
    ''' sources set strPath, to the folder that holds the file. On failure Mess holds the reason.
    ''' </summary>
    Function IsSourceOK_Tags(ByVal Idx As Integer,
                            ByVal DTM2 As Date,
                            ByRef strSQL As String,
                            ByRef strPath As String,
                            ByRef Mess As String) As Boolean

        Dim TT As String = ""
        Dim objTAB As String = ""
        Dim MDBX As String = ""
        Dim CurrVal As String = ""
        Dim DTM1 As Date = GetBegDtm(DTM2)

        strSQL = ""
        Mess = ""

        Try
            Select Case src.src(Idx)
                Case SourceTP.Oracle
                    ' Ora -> row=value,time
                    IsSourceOK_Tags = True
                    ' A connection already held counts as valid; otherwise IsValidOracle is tried.
                    ' On failure both connection slots are set to Nothing before returning False.
                    If G_OraClient Then
                        If src.Ole(Idx) Is Nothing Then
                            IsSourceOK_Tags = False
                        End If
                    Else
                        If src.Ora(Idx) Is Nothing Then
                            IsSourceOK_Tags = False
                        End If
                    End If
                    If Not IsSourceOK_Tags Then
                        IsSourceOK_Tags = IsValidOracle(Nothing, Idx, "", Mess)
                    End If
                    If Not IsSourceOK_Tags Then
                        src.Ole(Idx) = Nothing : src.Ora(Idx) = Nothing
                        Return False
                    End If
                    ' Oracle table names are prefixed by src.SRV and a dot. Example: SRV PLANT,
                    ' TTAB TAGS and TCOLT NAME give SELECT NAME FROM PLANT.TAGS ORDER BY NAME.
                    ' Without a tag column, the yearly value table name is used, as in
                    ' IsSourceOK_Values.
                    If src.TCOLT(Idx) <> "" Then
                        objTAB = src.TTAB(Idx)
                        strSQL = "SELECT " & src.TCOLT(Idx) & " FROM " _
                                & src.SRV(Idx) & "." & src.TTAB(Idx) _
                                & " ORDER BY " & src.TCOLT(Idx) & " "
                    Else
                        If src.FMT(Idx) = SF_NARROW Then
                            objTAB = src.VTAB(Idx)
                        Else
                            objTAB = src.VTAB(Idx) & "_" & VB.Format(DTM1, "yyyy")
                        End If
                        strSQL = "SELECT DISTINCT " & src.TCOL(Idx) _
                                & " FROM " & src.SRV(Idx) & "." & objTAB _
                                & " ORDER BY " & src.TCOL(Idx) & " "
                    End If
                    ' objTAB is the tag table when TCOLT is set and the value table otherwise, so
                    ' that is the table whose presence is tested.
                    If G_OraClient Then
                        IsSourceOK_Tags = OraTabPresent(src.Ole(Idx), objTAB)
                    Else
                        IsSourceOK_Tags = OraTabPresent(src.Ora(Idx), objTAB)
                    End If
                    If Not IsSourceOK_Tags Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(960) & objTAB & "'."
                        Return False
                    End If
                Case SourceTP.SQLServer
                    ' This branch never sets the function name, so each Exit Function returns
                    ' False and only the final Return True gives success. Table and column names
                    ' are wrapped in square brackets. Validation runs only when src.Ole is empty.
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsValidSQLServer(Nothing, Idx, "", Mess) Then
                            src.Ole(Idx) = Nothing
                            Exit Function
                        End If
                    End If
                    If src.TCOLT(Idx) <> "" Then
                        objTAB = src.TTAB(Idx)
                        strSQL = "SELECT [" & src.TCOLT(Idx) & "] FROM [" & src.TTAB(Idx) _
                                & "] ORDER BY [" & src.TCOLT(Idx) & "] "
                    Else
                        objTAB = src.VTAB(Idx)
                        strSQL = "SELECT DISTINCT [" & src.TCOL(Idx) & "] FROM [" & objTAB _
                                & "] ORDER BY [" & src.TCOL(Idx) & "] "
                    End If
                    If Not SqlTabPresent(src.Ole(Idx), objTAB) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1428) & objTAB & "'"
                        Exit Function
                    End If
                Case SourceTP.Access
                    If Not FilePresent(src.Cnn(Idx)) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(978) & " '" & src.Cnn(Idx) & "' " & Msg(488)
                        ' Return Nothing in a Boolean function yields False, the same as the Exit
                        ' Function paths elsewhere.
                        Return Nothing
                    End If
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsAccessOpen(Idx) Then
                            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(406) & " - " & src.Cnn(Idx)
                            Return Nothing
                        End If
                    End If
                    ' If the tag table is missing, its message is recorded here. That text is kept
                    ' and joined to the value-table message if both tables are missing.
                    If src.TCOLT(Idx) <> "" Then
                        If MdbTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                            strSQL = "SELECT DISTINCT [" & src.TCOLT(Idx) & "] FROM [" & src.TTAB(Idx) _
                                    & "] ORDER BY [" & src.TCOLT(Idx) & "] "
                        Else
                            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1427) & src.TTAB(Idx) & "'"
                        End If
                    End If
                    ' With no tag-table query built, the value table is tried; the source fails
                    ' when that table is missing as well.
                    If strSQL = "" Then
                        If MdbTabPresent(src.Ole(Idx), src.VTAB(Idx)) Then
                            strSQL = "SELECT DISTINCT [" & src.TCOL(Idx) & "] FROM [" & src.VTAB(Idx) _
                                    & "] ORDER BY [" & src.TCOL(Idx) & "] "
                        Else
                            If Mess <> "" Then Mess = Mess & vbCrLf
                            Mess = Mess & Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1427) & src.VTAB(Idx) & "'"
                            Exit Function
                        End If
                    End If
                Case SourceTP.Excel
                    If Not FilePresent(src.Cnn(Idx)) Then
                        Mess = Msg(719) & " " & src.ID(Idx) & ": " & vbCrLf &
                        Msg(487) & " '" & src.Cnn(Idx) & "' " & Msg(488)
                        Exit Function
                    End If
                    ' Outside 32-bit mode the source is accepted once EPPlus is available,
                    ' returning True with strSQL empty. The OLE query below is built only in
                    ' 32-bit mode.
                    If G_Bits <> 32 Then
                        If Not G_EPPlus Then
                            Mess = Msg(719) & " " & src.ID(Idx) & ": " & vbCrLf &
                                Msg(406) & " '" & src.Cnn(Idx) & "'."
                            Exit Function
                        End If
                        Return True
                    End If
                    If src.Ole(Idx) Is Nothing Then
                        'rev.12.1 2025/11/25
                        If Not IsExcelOpen(Idx) Then
                            Mess = Msg(719) & " " & src.ID(Idx) & ": " & vbCrLf &
                           Msg(406) & " '" & src.Cnn(Idx) & "'."
                            ' G_ExcelErr follows the open failure message on its own line.
                            Mess = Mess & vbCrLf & G_ExcelErr
                            Exit Function
                        End If
                    End If
                    If Not src.Ole(Idx) Is Nothing Then
                    End If
                    ' Narrow sheets give a tag list: from the tag sheet when TTAB is not blank,
                    ' otherwise the distinct TCOL values of the value sheet. This choice tests
                    ' TTAB rather than TCOLT. Other formats fetch only the first row of the value
                    ' sheet, with every column.
                    If src.FMT(Idx) = SF_NARROW Then
                        If Trim(src.TTAB(Idx)) <> "" Then
                            objTAB = PlusChar(src.TTAB(Idx), "$")
                            strSQL = "SELECT [" & src.TCOLT(Idx) & "] FROM [" & objTAB _
                                    & "] ORDER BY [" & src.TCOLT(Idx) & "] "
                        Else
                            objTAB = PlusChar(src.VTAB(Idx), "$")
                            strSQL = "SELECT DISTINCT [" & src.TCOL(Idx) & "] FROM [" & objTAB _
                                    & "] ORDER BY [" & src.TCOL(Idx) & "] "
                        End If
                    Else
                        objTAB = PlusChar(src.VTAB(Idx), "$")
                        strSQL = "SELECT TOP 1 * FROM [" & objTAB & "] "
                    End If
                Case SourceTP.DBF
                    ' strPath starts as the source folder. For dated files it is replaced by the
                    ' GetPathDbf folder, so the caller gets the folder of the file that MDBX
                    ' checks. The query names the table without the .DBF extension.
                    strPath = src.Cnn(Idx)
                    If src.TCOLT(Idx) <> "" Then
                        strSQL = "SELECT [" & src.TCOLT(Idx) & "] FROM [" & src.TTAB(Idx) _
                                & "] ORDER BY [" & src.TCOLT(Idx) & "] "
                        MDBX = Path.Combine(src.Cnn(Idx), src.TTAB(Idx) & ".DBF")
                    Else
                        strSQL = "SELECT DISTINCT " & src.TCOL(Idx) & " FROM [" & src.VTAB(Idx) _
                                & "] ORDER BY [" & src.TCOL(Idx) & "] "
                        If src.FMT(Idx) = SF_NARROW Then
                            MDBX = Path.Combine(src.Cnn(Idx), src.VTAB(Idx) & ".DBF")
                        Else
                            ' The second character of VTAB selects the dated file and folder, as
                            ' in IsSourceOK_Values.
                            TT = Mid(src.VTAB(Idx), 2, 1)
                            CurrVal = GetSourceValCol(Idx, DTM2)
                            MDBX = GetNameDbf(TT, DTM1)
                            strPath = GetPathDbf(TT, src.Cnn(Idx), DTM1)
                            MDBX = Path.Combine(strPath, MDBX)
                        End If
                    End If
                    If Not FilePresent(MDBX) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(978) & " '" & MDBX & "' " & Msg(488)
                        Exit Function
                    End If

                Case SourceTP.Text
                    Dim apath As String = ""
                    ' A missing dated text file fails narrow sources at once. Other formats still
                    ' pass if FilePresent accepts VTAB followed by eight characters with a .TXT or
                    ' .CSV extension. Otherwise the failure message shows VTAB*.* as the searched
                    ' name.
                    If Not TxtFilePresent(Idx, src.VTAB(Idx), DTM1, MDBX) Then
                        If src.FMT(Idx) = SF_NARROW Then
                            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(946) & " '" & MDBX & "' " & Msg(488)
                            Exit Function
                        End If
                        'Addedd Rev.12.2
                        MDBX = src.Cnn(Idx) & src.VTAB(Idx) & "????????.TXT"
                        apath = src.Cnn(Idx) & src.VTAB(Idx) & "????????.CSV"

                        If Not FilePresent(MDBX) Then
                            If Not FilePresent(apath) Then
                                MDBX = src.Cnn(Idx) & src.VTAB(Idx) & "*.*"
                                Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(946) & " '" & MDBX & "' " & Msg(488)
                                Exit Function
                            End If
                        End If
                    End If
                    'Rev.12.3 03/01/26
                    strSQL = "SELECT DISTINCT [" & src.TCOL(Idx) & "] FROM [" & src.VTAB(Idx) _
                            & ".TXT] ORDER BY [" & src.TCOL(Idx) & "] "

                ' On validation failure, src.Obj for this source is set to Nothing and False is
                ' returned. Query building and the table test otherwise match SQL Server.
                Case SourceTP.INServer
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsValidINServer(Nothing, Idx, "", Mess) Then
                            src.Obj(Idx) = Nothing
                            Return False
                        End If
                    End If
                    If src.TCOLT(Idx) <> "" Then
                        objTAB = src.TTAB(Idx)
                        strSQL = "SELECT [" & src.TCOLT(Idx) & "] FROM [" & src.TTAB(Idx) _
                                & "] ORDER BY [" & src.TCOLT(Idx) & "] "
                    Else
                        objTAB = src.VTAB(Idx)
                        strSQL = "SELECT DISTINCT [" & src.TCOL(Idx) & "] FROM [" & objTAB _
                                & "] ORDER BY [" & src.TCOL(Idx) & "] "
                    End If
                    If Not SqlTabPresent(src.Ole(Idx), objTAB) Then
                        Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1428) & objTAB & "'"
                        Exit Function
                    End If

                ' These server branches only validate the connection. All of them leave strSQL
                ' empty except IP21, which lists names from All_Tags.
                Case SourceTP.PIServer
                    'rev.12.1 31/07/2025
                    If CFG.PISDK = 0 Then
                        If Not IsValidPIServer(Nothing, Idx, Mess, "RCN7") Then
                            Exit Function
                        End If
                    Else
                        If Not IsValidPIServerSDK(Idx, Mess) Then
                            Exit Function
                        End If
                    End If
                Case SourceTP.PHDServer
                    If Not IsValidPHDServer(Nothing, Idx, Mess) Then
                        Exit Function
                    End If
                Case SourceTP.OPCServer
                    If Not IsValidOPCServer(Nothing, Idx, Mess) Then
                        Exit Function
                    End If
                Case SourceTP.IP21Server
                    If Not IsValidIP21Server(Nothing, Idx, Mess) Then
                        Exit Function
                    End If
                    strSQL = "SELECT name FROM All_Tags ORDER BY name; "
                Case SourceTP.LIMSServer
                    If Not IsValidLIMSServer(Nothing, Idx, Mess) Then
                        Exit Function
                    End If
                Case SourceTP.OPHServer
                    ' OPH is validated with a literal message argument, so a failure returns False
                    ' with Mess empty.
                    If Not IsValidOPHServer(Nothing, Idx, "") Then
                        Exit Function
                    End If

                Case SourceTP.MySQLServer
                    If src.Ole(Idx) Is Nothing Then
                        If Not IsValidMySQLServer(Nothing, Idx, Mess) Then
                            Exit Function
                        End If
                    End If
                    ' With a tag column set, the query still selects TCOL, now from the tag table.
                    If src.TCOLT(Idx) <> "" Then
                        objTAB = src.TTAB(Idx)
                    Else
                        objTAB = src.VTAB(Idx)
                    End If
                    strSQL = "SELECT DISTINCT " & src.TCOL(Idx) & " FROM " & objTAB _
                                        & " ORDER BY " & src.TCOL(Idx) & " "

                    ' MySQL names are not bracketed. The table counts as missing only when both
                    ' MySqlTabPresent and DoesTableExist2 fail to find it.
                    If Not MySqlTabPresent(src.Ole(Idx), objTAB, "") Then
                        If Not DoesTableExist2(src.Ole(Idx), objTAB) Then
                            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1428) & objTAB & "'"
                            Exit Function
                        End If
                    End If

            End Select

            ' Reached by every branch that did not exit early, including source types not listed
            ' in the Select.
            Return True

        Catch ex As Exception
            ' Any exception during the checks returns False, with the exception text in Mess.
            Mess = ex.Message
            Return False
        End Try

    End Function

End Module
End Namespace
