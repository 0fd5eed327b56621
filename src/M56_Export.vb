Option Strict Off
Option Explicit On

Namespace Torlafen.Net
''' <summary>Time stamp kinds of a target's rows: src.FMT 0 is one row per tag and time, 1 a wide table.</summary>
Public Enum ETimeFlag
    TYPE0 = 0
    TYPE1 = 1
End Enum

''' <summary>Where a value is stamped in its interval (src.STAMP): end, middle or start.</summary>
Public Enum ETimeStamp
    TYPE0 = 0
    TYPE1 = 1
    TYPE2 = 2
End Enum

''' <summary>Row counts of the export tag tables that GetExportTags builds.</summary>
Public Enum ExpTyp
    Export = 5
End Enum

''' <summary>
''' The export side of the data jobs, the mirror of M54_Import: reconciled values go to the target that BDT.ExpTarget
''' names. A target is a TARGETS row of DSOURCES.ACCDB beside the SOURCES row of the same ID, which gives its connection.
''' </summary>
Module M56_Export

    ''' <summary>Position of a target in TRG by its ID (1-based, 0 when absent).</summary>
    Public Function GetTargetIdx(ByVal TrgID As String) As Integer
        If Trim(TrgID & "") = "" Then Return 0
        If TRG.n = 0 Then ReadTargets("")
        Return Math.Max(0, GetVectorIdx(1, TrgID, TRG.ID))
    End Function

    ''' <summary>The worksheet of an Excel target as the Excel provider names it ("Sheet$").</summary>
    Public Function GetTargetSheet(ByVal IdxT As Integer) As String
        Return PlusChar(TRG.VTAB(IdxT), "$")
    End Function

    ''' <summary>
    ''' The time stamp written for a balance interval ending at DTM2: its end, middle or start as the target's source row
    ''' stamps (src.STAMP 0, 1, 2). DTM1 receives the start of the interval.
    ''' </summary>
    Public Function GetExportDtm(ByVal IdxS As Integer, ByVal DTM2 As Date, Optional ByRef DTM1 As Date = Nothing) As Date
        DTM1 = GetBegDtm(DTM2)
        Select Case src.STAMP(IdxS)
            Case ETimeStamp.TYPE1 : Return GetMidDtm(DTM2)
            Case ETimeStamp.TYPE2 : Return DTM1
            Case Else : Return DTM2
        End Select
    End Function

    ''' <summary>The first kind of variable the task has for the export screens, "" when it has none.</summary>
    Public Function GetAnyForExport() As String
        Dim VarType As String = GetAnyForImport()
        If VarType <> "" Then Return VarType
        If BDT.RNode.n > 0 And BDT.Reac.n > 0 Then Return "RE"
        If BDT.Exch.n > 0 Then Return "Q"
        Return ""
    End Function

    ''' <summary>
    ''' The variables that go to the export target, one per column: rows 0 to 5 are the variable ID, description, unit,
    ''' value, target tag and value type (Mode 0); Mode 1 puts the tag in row 0 and the ID in row 1, Mode 2 swaps the tag
    ''' and the ID. nVar is the last row. One empty cell when nothing is exported.
    ''' </summary>
    Public Function GetExportTags(ByVal nVar As Integer, Optional ByVal Mode As Integer = 0) As String(,)
        Dim VarID() As String = New String(0) {}, VarDesc() As String = Nothing, ValueTP() As String = Nothing
        Dim VarUT() As String = Nothing, TagID() As String = Nothing, TagUt() As String = Nothing
        Dim QTP() As String = Nothing, QIDX() As String = Nothing, QIDX2() As String = Nothing
        Dim VarVal() As Double = Nothing, MinQ As Double
        Dim Result(,) As String = New String(0, 0) {}
        If BDT.ExpTarget = "" Then Return Result
        If RetrieveVarParams(VarID, VarDesc, VarVal, ValueTP, VarUT, MinQ, TagID, TagUt, QTP, QIDX, QIDX2) <> 0 Then Return Result
        Dim Cols As New List(Of Integer)
        For i As Integer = 0 To UBound(VarID)
            If Trim(VarID(i) & "") <> "" Then Cols.Add(i)
        Next i
        If Cols.Count = 0 Then Return Result
        nVar = Math.Max(nVar, 5)
        ReDim Result(nVar, Cols.Count - 1)
        For k As Integer = 0 To Cols.Count - 1
            Dim i As Integer = Cols(k)
            Dim Row() As String = {VarID(i), VarDesc(i), VarUT(i), Trim(Str(VarVal(i))), VarID(i), ValueTP(i)}
            Row(0) = GetVarID(QTP(i), CInt(Val(QIDX(i))), CInt(Val(QIDX2(i))))
            Select Case Mode
                Case 1 : Row = {Row(4), Row(0), Row(2), Row(3), Row(1), Row(5)}
                Case 2 : Row = {Row(4), Row(1), Row(2), Row(3), Row(0), Row(5)}
            End Select
            For r As Integer = 0 To 5
                Result(r, k) = Row(r)
            Next r
        Next k
        Return Result
    End Function

    ''' <summary>
    ''' Checks that target IdxT, on the connection of source row IdxS, can take values for DTM2: the connection opens and
    ''' the target table, sheet or file exists. Mess tells why not.
    ''' </summary>
    Public Function IsTargetOK_Values(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal DTM2 As Date, ByRef Mess As String) As Boolean
        Dim Mess2 As String = ""
        Dim strTab As String = TRG.VTAB(IdxT)
        Mess = ""
        If IdxS < 1 Or IdxT < 1 Then Mess = Msg(1922, -1) : Return False
        Try
            Select Case src.src(IdxS)
                Case SourceTP.Oracle
                    If Not IsValidOracle(Nothing, IdxS, Mess, Mess2) Then Return False
                    If src.FMT(IdxS) <> ETimeFlag.TYPE0 Then strTab = strTab & "_" & Format(GetBegDtm(DTM2), "yyyy")
                    If G_OraClient Then
                        If Not OraTabPresent(src.Ole(IdxS), strTab) Then Mess = Msg(960, -1) & strTab & "'" : Return False
                    Else
                        If Not OraTabPresent(src.Ora(IdxS), strTab) Then Mess = Msg(960, -1) & strTab & "'" : Return False
                    End If
                Case SourceTP.SQLServer, SourceTP.INServer
                    If src.Ole(IdxS) Is Nothing Then
                        If Not IsValidSQLServer(Nothing, IdxS, Mess, Mess2) Then Return False
                    End If
                    If Not SqlTabPresent(src.Ole(IdxS), strTab) Then Mess = Msg(1428, -1) & strTab & "'" : Return False
                Case SourceTP.Access
                    If Not FilePresent(src.Cnn(IdxS)) Then Mess = Msg(978, -1) & " '" & src.Cnn(IdxS) & "' " & Msg(488, -1) : Return False
                    If src.Ole(IdxS) Is Nothing Then
                        If Not IsAccessOpen(IdxS) Then Mess = Msg(406, -1) & " / " & src.Cnn(IdxS) : Return False
                    End If
                    If Not MdbTabPresent(src.Ole(IdxS), strTab) Then Mess = Msg(1427, -1) & strTab & "'" : Return False
                Case SourceTP.Excel
                    If Not FilePresent(src.Cnn(IdxS)) Then Mess = Msg(1283, -1) & " '" & src.Cnn(IdxS) & "' " & Msg(488, -1) : Return False
                    ' Outside a 32-bit process the workbook is written through EPPlus, which adds a missing sheet.
                    If G_Bits = 32 Then
                        If src.Ole(IdxS) Is Nothing AndAlso Not IsExcelOpen(IdxS) Then Mess = Msg(406, -1) & " - " & src.Cnn(IdxS) : Return False
                        If Not XlsSheetPresent(src.Ole(IdxS), GetTargetSheet(IdxT)) Then Mess = Msg(1284, -1) & strTab & "'" : Return False
                    End If
                Case SourceTP.DBF
                    If Not FilePresent(src.Cnn(IdxS) & strTab & ".DBF") Then Mess = Msg(978, -1) & " '" & src.Cnn(IdxS) & strTab & ".DBF' " & Msg(488, -1) : Return False
                    If src.Ole(IdxS) Is Nothing AndAlso Not IsDbfOpen(IdxS, src.Cnn(IdxS)) Then Mess = Msg(406, -1) & " / " & src.Cnn(IdxS) : Return False
                Case SourceTP.PIServer
                    If Not IsValidPIServerSDK(IdxS, Mess) Then Return False
                Case SourceTP.PHDServer
                    If Not IsValidPHDServer(Nothing, IdxS, Mess) Then Return False
                Case SourceTP.OPCServer
                    If Not IsValidOPCServer(Nothing, IdxS, Mess) Then Return False
                Case SourceTP.IP21Server
                    If Not IsValidIP21Server(Nothing, IdxS, Mess) Then Return False
                Case SourceTP.MySQLServer
                    If src.Ole(IdxS) Is Nothing AndAlso Not IsValidMySQLServer(Nothing, IdxS, Mess) Then Return False
                    If Not MySqlTabPresent(src.Ole(IdxS), strTab, "") Then Mess = Msg(1428, -1) & strTab & "'" : Return False
                Case Else
                    ' Text, LIMS and Ovation sources take no values.
                    Mess = Msg(1157, -1) & " " & src.ID(IdxS)
                    Return False
            End Select
        Catch ex As Exception
            Mess = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes one value of tag VarNm for the interval ending at DTM2 into target IdxT (source row IdxS): the row is
    ''' updated when the target has it and inserted when not; a missing value removes it.
    ''' </summary>
    Public Function IsValueExported(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal VarNm As String, ByVal DTM2 As Date,
                                    ByVal VarVal As Double, Optional ByVal ShowErr As Boolean = False) As Boolean
        Dim blnSuccess As Boolean = False
        VarNm = Trim(VarNm & "")
        If VarNm = "" Then Return False
        Try
            Select Case src.src(IdxS)
                Case SourceTP.Oracle
                    If G_OraClient Then
                        blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateOracleValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                     ExecuteDML(src.Ole(IdxS), GetInsertOracleValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                    Else
                        blnSuccess = ExecuteDML(src.Ora(IdxS), GetUpdateOracleValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                     ExecuteDML(src.Ora(IdxS), GetInsertOracleValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                    End If
                Case SourceTP.SQLServer
                    blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateSQLServerValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                 ExecuteDML(src.Ole(IdxS), GetInsertSQLServerValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                Case SourceTP.INServer
                    blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateINServerValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                Case SourceTP.Access
                    blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateAccessValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                 ExecuteDML(src.Ole(IdxS), GetInsertAccessValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                Case SourceTP.Excel
                    If G_Bits <> 32 Then
                        SaveExcelValsEnBlockSQLite(IdxS, IdxT, New String() {VarNm}, DTM2, New Double() {VarVal}, blnSuccess)
                    Else
                        blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateExcelValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                     ExecuteDML(src.Ole(IdxS), GetInsertExcelValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                    End If
                Case SourceTP.DBF
                    blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateDbfValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                 ExecuteDML(src.Ole(IdxS), GetInsertDbfValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                Case SourceTP.PIServer
                    SavePIServerValSDK(IdxS, IdxT, VarNm, DTM2, VarVal, blnSuccess)
                Case SourceTP.PHDServer
                    SavePHDServerVal2(IdxS, IdxT, VarNm, DTM2, VarVal, blnSuccess)
                Case SourceTP.OPCServer
                    SaveOPCVal(IdxS, IdxT, VarNm, DTM2, VarVal, blnSuccess)
                Case SourceTP.IP21Server
                    blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateIP21TrendValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                 ExecuteDML(src.Ole(IdxS), GetInsertIntoIP21TrendValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
                Case SourceTP.MySQLServer
                    blnSuccess = ExecuteDML(src.Ole(IdxS), GetUpdateMySQLServerValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr) OrElse
                                 ExecuteDML(src.Ole(IdxS), GetInsertMySQLServerValSQL(IdxS, IdxT, DTM2, VarNm, VarVal), ShowErr)
            End Select
        Catch ex As Exception
            SaveDebug("IsValueExported: " & VarNm & ": " & ex.Message)
            blnSuccess = False
        End Try
        Return blnSuccess
    End Function

    ''' <summary>Ends a run of writes to a source or target: its connection is closed so the data is on file.</summary>
    Public Sub SaveAfterExport(ByVal Idx As Integer)
        If Idx < 1 Or Idx > src.n Then Exit Sub
        If src.Ole IsNot Nothing AndAlso src.Ole(Idx) IsNot Nothing Then
            If src.Ole(Idx).State = ConnectionState.Open Then src.Ole(Idx).Close()
            src.Ole(Idx) = Nothing
        End If
        If src.Ora IsNot Nothing AndAlso src.Ora(Idx) IsNot Nothing Then
            If src.Ora(Idx).State = ConnectionState.Open Then src.Ora(Idx).Close()
            src.Ora(Idx) = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The values to export: tag names of the target and values in the target's units for the variables RetrieveVarParams
    ''' lists, without those the task leaves out of the export. Returns "" or the reason nothing can be exported.
    ''' </summary>
    Private Function GetExportValues(ByRef IdxS As Integer, ByRef IdxT As Integer, ByRef DTM2 As Date,
                                     ByRef Names As List(Of String), ByRef Values As List(Of Double), ByRef Units As List(Of String),
                                     ByRef Descs As List(Of String)) As String
        Dim VarID() As String = New String(0) {}, VarDesc() As String = Nothing, ValueTP() As String = Nothing
        Dim VarUT() As String = Nothing, TagID() As String = Nothing, TagUt() As String = Nothing
        Dim QTP() As String = Nothing, QIDX() As String = Nothing, QIDX2() As String = Nothing
        Dim VarVal() As Double = Nothing, MinQ As Double, blnOK As Boolean

        Names = New List(Of String) : Values = New List(Of Double) : Units = New List(Of String) : Descs = New List(Of String)
        If src.n = 0 Then ReadSources("", "")
        If TRG.n = 0 Then ReadTargets("")
        IdxS = GetSourceIdx(BDT.ExpTarget)
        IdxT = GetTargetIdx(BDT.ExpTarget)
        If IdxS < 1 Or IdxT < 1 Then Return Msg(1922, -1) & " " & BDT.ExpTarget
        DTM2 = GetWinDateTime(BDT.BalTime2, blnOK)
        If Not blnOK Then Return Msg(2087, -1) & " " & Msg(1206, -1)
        If RetrieveVarParams(VarID, VarDesc, VarVal, ValueTP, VarUT, MinQ, TagID, TagUt, QTP, QIDX, QIDX2) <> 0 Then Return Msg(235, -1)
        For i As Integer = 0 To UBound(VarID)
            If Trim(VarID(i) & "") = "" Then Continue For
            Dim dblVal As Double = VarVal(i)
            Dim Idx As Integer = CInt(Val(QIDX(i))), Idx2 As Integer = CInt(Val(QIDX2(i)))
            If IsOutOfExport(ValueTP(i), QTP(i), dblVal) Then Continue For
            If IsOutOfExportC(ValueTP(i), QTP(i), Idx, Idx2) Then Continue For
            Names.Add(VarID(i))
            Values.Add(ElimValueNN(ValueTP(i), QTP(i), dblVal, Idx, Idx2))
            Units.Add(VarUT(i))
            Descs.Add(VarDesc(i))
        Next i
        Return ""
    End Function

    ''' <summary>
    ''' Exports the reconciled values of the balance interval BDT.BalTime2 to the target BDT.ExpTarget. The outcome goes to
    ''' the log RF.LOG, which is shown at the end when ViewLog is set and something failed.
    ''' </summary>
    Public Sub RunExport(ByVal Frm As Form, Optional ByVal ViewLog As Boolean = False)
        Dim IdxS As Integer, IdxT As Integer, DTM2 As Date, Mess As String = ""
        Dim Names As List(Of String) = Nothing, Values As List(Of Double) = Nothing
        Dim Units As List(Of String) = Nothing, Descs As List(Of String) = Nothing
        Dim nOK As Integer = 0, nErr As Integer = 0

        If BDT.ExpTarget = "" Then Exit Sub
        CursorWait2Current()
        AppendToFile(RF.LOG, GetAppDateTime(Now, True) & ": " & Msg(1622, -1) & " " & BDT.ExpTarget & " ...")
        Mess = GetExportValues(IdxS, IdxT, DTM2, Names, Values, Units, Descs)
        If Mess = "" AndAlso Not IsTargetOK_Values(IdxS, IdxT, DTM2, Mess) Then
            If Mess = "" Then Mess = Msg(1157, -1) & " " & src.ID(IdxS)
        End If
        If Mess <> "" Then
            AppendToFile(RF.LOG, Space(10) & Mess)
            nErr = 1
        ElseIf Names.Count > 0 Then
            If src.src(IdxS) = SourceTP.Excel AndAlso G_Bits <> 32 Then
                Dim blnOK As Boolean
                SaveExcelValsEnBlockSQLite(IdxS, IdxT, Names.ToArray(), DTM2, Values.ToArray(), blnOK)
                If blnOK Then nOK = Names.Count Else nErr = Names.Count : AppendToFile(RF.LOG, Space(10) & Msg(1284, -1) & TRG.VTAB(IdxT) & "'")
            Else
                For i As Integer = 0 To Names.Count - 1
                    GUI_ProgressBar(Frm, i + 1, Names.Count)
                    If IsValueExported(IdxS, IdxT, Names(i), DTM2, Values(i), False) Then
                        nOK += 1
                    Else
                        nErr += 1
                        AppendToFile(RF.LOG, Space(10) & Msg(1001, -1) & " '" & Names(i) & "': " & Msg(1507, -1))
                    End If
                Next i
            End If
            SaveAfterExport(IdxS)
        End If
        AppendToFile(RF.LOG, Space(10) & BDT.ExpTarget & ": " & nOK & " / " & (nOK + nErr))
        CursorDefault2Current()
        If ViewLog AndAlso nErr > 0 AndAlso Not TSK.AutoMode Then BrowseText(RF.LOG)
    End Sub

    ''' <summary>
    ''' Shows what an export would write without writing it: the target rows (time stamp, tag, value, unit, description)
    ''' go to the workbook EXPORT in the user's print folder. StatusOk tells whether the workbook was written.
    ''' </summary>
    Public Sub RunExportPreview(ByVal Frm As Form, ByRef StatusOk As Boolean)
        Dim IdxS As Integer, IdxT As Integer, DTM2 As Date, Mess As String
        Dim Names As List(Of String) = Nothing, Values As List(Of Double) = Nothing
        Dim Units As List(Of String) = Nothing, Descs As List(Of String) = Nothing

        StatusOk = False
        Mess = GetExportValues(IdxS, IdxT, DTM2, Names, Values, Units, Descs)
        If Mess <> "" Then ShowError(Mess, "Export-Preview") : Exit Sub
        If Names.Count = 0 Then ShowInfo(Msg(235, -1) & " !", "Export-Preview") : Exit Sub

        Dim strStamp As String = GetAppDateTime(GetExportDtm(IdxS, DTM2), True)
        Dim Arr2D(5, Names.Count - 1) As String
        For i As Integer = 0 To Names.Count - 1
            Arr2D(0, i) = strStamp
            Arr2D(1, i) = Names(i)
            Arr2D(2, i) = If(IsValMissing(Values(i)), "", Trim(Str(Values(i))))
            Arr2D(3, i) = Units(i)
            Arr2D(4, i) = Descs(i)
            Arr2D(5, i) = TRG.VTAB(IdxT)
        Next i
        Dim Headers() As String = {"", Msg(2086, -1), Msg(953, -1), Msg(1626, -1), Msg(721, -1), Msg(124, -1), Msg(1622, -1)}
        Dim Formats(6) As String
        Dim strTitle As String = Msg(1622, -1) & " " & BDT.ExpTarget & ": " & GetBalInterval2(BDT.BalTime2)
        PrepareExcelPath(G_ExpFile)
        KillFile(G_Exc.PathXLS & G_Exc.NameXLS)
        SaveExcelSheets(Nothing, New String() {strTitle}, New String() {UCase(BDT.ExpTarget)}, New String()() {Headers},
                        New String()() {Formats}, New String()(,) {Arr2D}, 7)
        StatusOk = FilePresent(G_Exc.PathXLS & G_Exc.NameXLS)
    End Sub

End Module
End Namespace
