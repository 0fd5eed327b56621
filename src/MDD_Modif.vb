' Keeps a per-variable log of value-type changes in the history tables and runs the error-manager
' session that opens a task, makes a gross-error pass and lets the user edit types. HIST holds one
' row per task variable, and HIST5 holds log records tied to that row by IDX = COUNT. In HIST5,
' NUM 0 marks a variable's original record, a positive NUM marks an active change stored by
' StoreTypeChanges, and a negative NUM marks a change restored by UpdateHist5. The routines share
' globals: HDB (connection, task index, last SQL text and dataset), SQL.HServer (empty means the
' local Access file, otherwise SQL Server), WRK, BDT, ParAC and the dialog buffers CRTF, SEL and
' G_BrowLines. HDB.TaskIdx must hold the current task before the queries filtered with GetWhatTask
' are built.
Namespace Torlafen.Net
Module MDD_Modif
    ''' <summary>
    ''' Seeds HIST5 with one record per HIST variable of the current task, holding its present unit,
    ''' value type, value and error. DTM and USR fill both the change and restore stamps, and num
    ''' goes to NUM. Nothing is written when the task already has both HIST rows and NUM 0 HIST5
    ''' records. Any run-time error ends in ShowErrorVBW.
    ''' </summary>
    Public Sub SaveHist5Rec(DTM As System.DateTime, USR As String, Comm As String, num As Integer)
        On Error GoTo L0

        If Not IsHistCreated() Then Exit Sub
        If Not IsHistOpen() Then Exit Sub

        ' The task index stored here is what HasHist0Data, HasHist5Data and GetWhereTask filter on
        ' below.
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)

        Dim TaskHadHist0 As Boolean
        Dim TaskHadHist2 As Boolean
        Dim TaskHadHist5 As Boolean
        TaskHadHist0 = HasHist0Data(HDB.TaskIdx)
        TaskHadHist2 = HasHist2Data()
        TaskHadHist5 = HasHist5Data("")
        ' Both the variable rows and the original records exist, so the history is already seeded.
        If TaskHadHist0 And TaskHadHist5 Then Exit Sub

        Dim intX As Integer
        Dim DSQL As String
        Dim SQLWhere As String
        Dim vnr As Integer

        ' With no HIST rows yet, SaveHistRec is run to write them. BDT.Solved is forced True
        ' around the call and then put back, so the task's own status is unchanged afterwards.
        If Not TaskHadHist0 Then
            Dim SavStatusOK As Boolean
            SavStatusOK = BDT.Solved
            BDT.Solved = True
            SaveHistRec(False)
            BDT.Solved = SavStatusOK

            ' Read again, because the rows can only be used if SaveHistRec actually wrote them; if
            ' it did not, the sub leaves without touching HIST5.
            TaskHadHist0 = HasHist0Data(HDB.TaskIdx)
        End If
        If Not TaskHadHist0 Then Exit Sub

        SQLWhere = GetWhereTask("", HDB.TaskIdx)

        ' The HIST2 rows of this task index are deleted only when HasHist2Data reported none.
        If Not TaskHadHist2 Then
            DSQL = GetDeleteHistNTaskSQL(HDB.TaskIdx, HTab("HIST2"))
            If Not ExecuteDML(HDB.Ole, DSQL, True) Then
            End If
        End If

        Dim RETyp As String
        Dim n As Integer
        Dim RETxt As String
        Dim ID As Integer
        Dim VarUnits As String
        Dim VarValue As Double
        Dim VarError As Double
        Dim VarVTP As String
        Dim vrVal As String
        Dim vrErr As String
        Dim IsOK As Boolean
        Dim v As Long

        ' This column order fixes the vnt indices used in the loop: 0 is the HIST counter that
        ' becomes HIST5.IDX, 1 the variable type, 2 its number, 3 its name, 4 the sub-number and 5
        ' the sub-name.
        DSQL = "SELECT COUNT,QTP,QID,QNM,CID,CNM FROM " & HTab("HIST") & " "
        If SQLWhere <> "" Then DSQL = DSQL & SQLWhere & " "
        HDB.Sql = DSQL

        HDB.Dst = GetHistSnap(HDB.Sql, vnr)

        Dim vnt(,) As String = New String(-1, -1) {}
        ReadAllCols(HDB.Dst, vnt)
        IsOK = vnt(0, 0) <> ""
        With HDB.Dst
            For i As Integer = 0 To UBound(vnt)
                ' Rows whose counter reads as 0 or less, including an empty cell, are skipped.
                intX = Val(vnt(i, 0))
                RETyp = ""
                n = 0
                RETxt = ""
                ID = 0
                VarUnits = ""
                If intX > 0 Then
                    RETyp = vnt(i, 1)
                    n = Val(vnt(i, 2))
                    RETxt = vnt(i, 3)
                    ID = Val(vnt(i, 4))
                    VarUnits = vnt(i, 5)
                    VarValue = GetVarValue(RETyp, n, ID, True)
                    ' A variable with a sub-number takes the unit of its base type (number 0); any
                    ' other variable takes the unit of its own number.
                    If ID = 0 Then
                        VarUnits = GetVarUnit(RETyp, n)
                    Else
                        VarUnits = GetVarUnit(RETyp, 0)
                    End If
                    VarError = GetVarError(RETyp, n, ID)
                    VarVTP = GetValType(RETyp, n, ID)
                    ' Str always writes '.' as the decimal separator and a leading space for
                    ' non-negative numbers, which Trim removes, so 12.5 becomes "12.5".
                    vrVal = Trim(Str(VarValue))
                    vrErr = Trim(Str(VarError))
                    DSQL = GetInsertHist5SQL(intX, DTM, USR, VarUnits, VarVTP, vrVal, vrErr, Comm, DTM, USR, num)
                    ' No record is written for a sub-numbered variable when BDT.C.n is 1, nor for
                    ' one whose value type comes back empty.
                    If (ID <> 0) And (BDT.C.n = 1) Then
                        v = v
                    Else
                        If (VarVTP <> "") Then
                            If Not ExecuteDML(HDB.Ole, DSQL, False) Then
                            End If
                        End If
                    End If
                End If
            Next
        End With

        ' With local Access storage, the history file is closed again after the writes.
        If SQL.HServer = "" Then CloseHistory(True)

        Exit Sub
L0:
        ShowErrorVBW("SaveHistRec2", "")
    End Sub


    ''' <summary>
    ''' Builds the INSERT text for one HIST5 record. The values follow the order IDX, DTM, USR,
    ''' unit, type, value, error, comment, DTM2, USR2, NUM, which has to match the column list
    ''' returned by GetHist5Cols.
    ''' </summary>
    Public Function GetInsertHist5SQL(Idx As Integer, DTM As Date,
            USR As String, QUT As String, MTP As String,
            MVal As String, MErr As String, Comm As String,
            DTM2 As Date,
            USR2 As String, num As Integer) As String

        Dim PostDTM As String = GetHistDateTimeStr(DTM)
        Dim PostDTM2 As String = "NULL"
        ' Any date in the year 2000 or earlier leaves DTM2 as SQL NULL. This includes the default
        ' Date passed as Nothing, which falls in year 1.
        If Year(DTM2) > 2000 Then PostDTM2 = GetHistDateTimeStr(DTM2)
        Dim QVal As String
        Dim QErr As String
        Dim val38 As Double
        QVal = "NULL"
        ' The value becomes NULL when MVal does not parse or parses to the missing-value marker.
        ' The error becomes NULL only when MErr does not parse.
        If IsAppDbl(MVal, val38) Then
            If Not IsValMissing(val38) Then QVal = Str(val38)
        End If
        QErr = "NULL"
        If IsAppDbl(MErr, val38) Then
            QErr = Str(val38)
        End If
        Dim SqlCols As String = GetHist5Cols()
        ' Text fields are quoted with embedded apostrophes doubled, so it's becomes 'it''s'.
        ' Numbers, dates and NULLs go in unquoted.
        Dim sVals As String = Idx & "," & PostDTM & ",'" & Replace(USR, "'", "''") & "','" & Replace(QUT, "'", "''") & "','" & Replace(MTP, "'", "''") & "'," & QVal & "," & QErr & ",'" & Replace(Comm, "'", "''") & "'," & PostDTM2 & ",'" & Replace(USR2, "'", "''") & "'," & num & ""
        Dim sDML As String = "INSERT INTO " & HTab("HIST5") & " (" & SqlCols & ") " & _
                "VALUES(" & sVals & ")"
        Return sDML
    End Function

    ''' <summary>
    ''' Counts the HIST rows matching GetWhereTask for the given index. An empty or unreadable count
    ''' reads as 0 and gives False.
    ''' </summary>
    Public Function HasHist0Data(TaskIdx As Integer) As Boolean

        If Not IsHistOpen() Then Return False

        Dim Wht As String
        Dim SQLWhere As String = ""
        Dim bMissing As Boolean
        HDB.Sql = "SELECT Count(*) FROM " & HTab("HIST") & " "
        SQLWhere = GetWhereTask("", TaskIdx)
        If SQLWhere <> "" Then HDB.Sql = HDB.Sql & SQLWhere & " "
        Dim vnr As Integer
        vnr = Val(RetrieveStrValue(HDB.Ole, HDB.Sql, False, bMissing))

        HasHist0Data = (vnr > 0)
    End Function

    Public Function HasHist5Data(Optional USR As String = "") As Boolean
        Dim Wht As String
        Dim vnr As Integer
        Dim SubWhere As String
        Dim bMissing As Boolean

        If Not IsHistCreated() Then Return False
        If Not IsHistOpen() Then Return False

        ' Local storage creates HIST5 and its index on first use. On SQL Server a missing table is
        ' only reported, and the check answers False.
        If SQL.HServer = "" Then
            If Not MdbTabPresent(HDB.Ole, "HIST5") Then
                CreateAccessTable(HDB.Ole, "HIST5")
                CreateAccessTableIdx(HDB.Ole, "HIST5")
            End If
        Else
            If Not SqlTabPresent(HDB.Ole, HTab("HIST5")) Then
                ErrBeep()
                Dim sMess As String = _
                    Msg(1428, -1) & " """ & HTab("HIST5") & """ !"
                ShowError(sMess, "")
                Return False
            End If
        End If

        ' Wht is placed directly before the optional user filter and the NUM condition, with
        ' nothing joining them here.
        Wht = GetWhatTask("H", HDB.TaskIdx)
        SubWhere = ""
        If USR <> "" Then SubWhere = "USR='" & Replace(USR, "'", "''") & "' AND "
        ' Only NUM 0 records are counted, that is, original records joined to the task's HIST rows
        ' through H5.IDX = H.COUNT.
        HDB.Sql = "SELECT Count(*) FROM " & HTab("HIST5") & " H5," & HTab("HIST") & " H WHERE " & Wht & SubWhere & "NUM = 0 AND H5.IDX = H.COUNT "
        vnr = Val(RetrieveStrValue(HDB.Ole, HDB.Sql, False, bMissing))
        HasHist5Data = (vnr > 0)
    End Function

    ''' <summary>
    ''' Repeats the comment dialog until a non-empty text is confirmed or the user cancels.
    ''' Cancelling shows a notice and returns False with Comment empty. An empty confirmed text
    ''' shows a warning and asks again.
    ''' </summary>
    Public Function IsCommentCreated(VarDesc As String, ByRef Comment As String) As Boolean
        Comment = ""
        Dim sRadka As String
        Dim IsOK As Boolean
        Dim Canceled As Boolean
        Do
            IsOK = IsRowDescOK(VarDesc, Canceled, "")
            If IsOK Then Exit Do
            If Canceled Then
                sRadka = Msg(422, -1)
                MsgBox(sRadka, vbInformation + vbOKOnly, Msg(127, -1))
                IsCommentCreated = False
                Exit Function
            End If
            sRadka = Msg(1611, -1) & " !" & vbCrLf & Msg(2160, -1) & " ..."
            MsgBox(sRadka, vbExclamation + vbOKOnly, Msg(127, -1))
            ErrBeep()
        Loop
        ' The dialog leaves its text in the shared CRTF.NameZ, which is copied out here.
        Comment = CRTF.NameZ
        IsCommentCreated = CRTF.NameZ <> ""
    End Function

    ''' <summary>
    ''' Prepares the shared CRTF buffer that frmName reads: type code, a 60-character limit, and
    ''' captions carrying the task and VarDesc. It preloads the text with Comment and shows the
    ''' dialog modally. Canceled is True for any result other than OK, and the function is True only
    ''' for OK with a non-empty text.
    ''' </summary>
    Public Function IsRowDescOK(VarDesc As String, ByRef Canceled As Boolean,
                        Optional Comment As String = "") As Boolean
        CRTF.VarTP = "HD"
        CRTF.MaxLen = 60
        ReDim CRTF.Capt(4)
        CRTF.Capt(4) = ""
        CRTF.Capt(0) = GetTaskCapt(False, True) & " [" & VarDesc & "]"
        CRTF.Capt(1) = Msg(127, -1) & ".  " & Msg(2160, -1) & " :"
        CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)

        CRTF.NameZ = Comment

        'Formuláø pro vstup textù
        CRTF.VarTP = UCase(CRTF.VarTP)
        Dim DResult As DialogResult = frmName.ShowDialog()
        Canceled = (DResult <> DialogResult.OK)
        IsRowDescOK = (DResult = DialogResult.OK) AndAlso
            (CRTF.NameZ <> "")
    End Function

    ''' <summary>
    ''' Appends one positive-NUM HIST5 record for a variable, holding its current unit, type, value
    ''' and error, after asking the user for a comment. blnChangesStored stays False when the user
    ''' cancels or the insert fails.
    ''' </summary>
    Public Sub StoreTypeChanges(QTP As String, QID As Integer,
            CID As Integer, ByRef blnChangesStored As Boolean)

        blnChangesStored = False

        Dim Comm As String = ""
        Dim intX As Integer

        intX = GetHistVarCounter(QTP, QID, CID)
        Dim VarUnits As String
        Dim VarValue As Double
        Dim VarError As Double
        Dim VarVTP As String
        Dim vrVal As String
        Dim vrErr As String
        Dim DSQL As String

        VarValue = GetVarValue(QTP, QID, CID, True)
        If CID = 0 Then
            VarUnits = GetVarUnit(QTP, QID)
        Else
            VarUnits = GetVarUnit(QTP, 0)
        End If
        VarError = GetVarError(QTP, QID, CID)
        VarVTP = GetValType(QTP, QID, CID)
        vrVal = Trim(Str(VarValue))
        vrErr = Trim(Str(VarError))

        'Zji¹tìní poøadového èísla záznamu
        DSQL = "select max(abs(num)) from " & HTab("HIST5") & " "
        Dim sMx As String
        Dim bMissing As Boolean
        ' The maximum is taken over the whole table and over absolute values, so restored
        ' (negative) numbers count too. With NUM values 0, 3 and -5 present, the new record gets
        ' 6; an empty result reads as 0 and gives 1.
        sMx = RetrieveStrValue(HDB.Ole, DSQL, False, bMissing)
        Dim MxNum As Integer = Val(sMx)
        Dim CName As String
        ' The comment dialog is labelled with the description of the sub-number when there is one,
        ' otherwise with that of the variable number.
        If CID = 0 Then
            CName = GetVarTypeDesc(QTP, QID)
        Else
            CName = GetVarTypeDesc(QTP, CID)
        End If

        If Not IsCommentCreated(CName, Comm) Then
            Exit Sub
        End If
        ' Passing Nothing as DTM2 leaves the restore stamp NULL, which marks the change as active.
        DSQL = GetInsertHist5SQL(intX, Now,
                USR.ID, VarUnits, VarVTP, vrVal, vrErr, Comm,
                Nothing, "", (MxNum + 1))

        blnChangesStored = ExecuteDML(HDB.Ole, DSQL, False)
        If Not blnChangesStored Then ErrBeep()
    End Sub

    ''' <summary>
    ''' Lists the current task's active type changes (NUM &gt; 0), oldest first, after
    ''' ClearTypeChanges has restored and dropped those whose type no longer matches the task.
    ''' Returns True when at least one row remains. The columns are 0 display type, 1 display name,
    ''' 2 DTM, 3 USR, 4 COMM, 5 MTP, 6 MVAL, 7 MERR, 8 QTP, 9 QID and 10 CID.
    ''' </summary>
    Public Function HasTaskTypeChanges(ByRef TpChanges(,) As String) As Boolean

        TpChanges = New String(0, 0) {}

        If Not IsHistOpen() Then Return False

        Dim cs1QTP As String
        Dim cs1QID As String
        ' Both SQL dialects apply the same mapping. Type C shows as C<S> and type RE as R<N>, and
        ' for those two the name is CNM<QNM>, so CNM "A" with QNM "B" gives "A<B>". Other types
        ' keep QTP and QNM.
        If SQL.HServer = "" Then
            cs1QTP = "IIF(H.QTP='C','C<S>',IIF(H.QTP='RE','R<N>',H.QTP))"
            cs1QID = "IIF(H.QTP='C',H.CNM+'<'+H.QNM+'>',IIF(H.QTP='RE',H.CNM+'<'+H.QNM+'>',H.QNM))"
        Else
            cs1QTP = "(CASE WHEN H.QTP='C' THEN 'C<S>' ELSE (CASE WHEN H.QTP='RE' THEN 'R<N>' ELSE H.QTP END) END)"
            cs1QID = "(CASE WHEN H.QTP='C' THEN H.CNM+'<'+H.QNM+'>' ELSE (CASE WHEN H.QTP='RE' THEN H.CNM+'<'+H.QNM+'>' ELSE H.QNM END) END)"
        End If

        Dim Wht As String
        Dim SQL1 As String
        Dim SQLWhere As String
        Dim SQLOrder As String

        Wht = GetWhatTask("H", HDB.TaskIdx)
        SQL1 = "SELECT " & cs1QTP & " as VARTP," & cs1QID & " as VARID,H5.DTM,H5.USR,H5.COMM,H5.MTP,H5.MVAL,H5.MERR,H.QTP,H.QID,H.CID FROM " & HTab("HIST5") & " H5," & HTab("HIST") & " H "
        SQLWhere = "WHERE " & Wht & "H5.NUM > 0 AND H5.IDX = H.COUNT "
        SQLOrder = "ORDER BY H5.DTM "

        HDB.Sql = SQL1 & SQLWhere & SQLOrder
        Dim vnr As Integer

        HDB.Dst = GetHistSnap(HDB.Sql, vnr)

        ReadAllCols(HDB.Dst, TpChanges)
        ' ClearTypeChanges reads column positions 5 to 10 of this select, so this column order
        ' must stay as it is.
        ClearTypeChanges("reconuser", TpChanges)
        HasTaskTypeChanges = TpChanges.Length > 0 AndAlso
                TpChanges(0, 0) <> ""
    End Function

    ''' <summary>
    ''' Drops from TpChanges every change whose stored type differs from the variable's current type
    ''' in the loaded task, restoring that change in HIST5 first. Kept rows are moved up in place,
    ''' which works because the write index never passes the read index.
    ''' </summary>
    Public Sub ClearTypeChanges(UsrID As String, ByRef TpChanges(,) As String)
        If Not IsArrayOK(TpChanges) Then Exit Sub

        If TpChanges(0, 0) = "" Then Exit Sub

        Dim iRows As Integer = UBound(TpChanges, 1)
        Dim iCols As Integer = UBound(TpChanges, 2)


        Dim iNewRow As Integer = -1

        ' The task must be loaded so that GetValType, GetVarValue and GetVarError return its
        ' current state. If loading fails, the array is left as it was.
        If Not Task_Load() Then
            ErrBeep()
            Exit Sub
        End If

        For iRow As Integer = 0 To iRows
            Dim sTP As String = TpChanges(iRow, 5)
            Dim sCH_QTP As String = TpChanges(iRow, 8)
            Dim sCH_QID As String = TpChanges(iRow, 9)
            Dim sCH_CID As String = TpChanges(iRow, 10)

            Dim iCH_QID As Integer = Val(sCH_QID)
            Dim iCH_CID As Integer = Val(sCH_CID)

            Dim RETYP_Curr As String = GetValType(sCH_QTP, iCH_QID, iCH_CID)
            Dim CurrVar_Value As Double = GetVarValue(sCH_QTP, iCH_QID, iCH_CID, True)
            Dim CurrVar_Error As Double = GetVarError(sCH_QTP, iCH_QID, iCH_CID)
            Dim Curr_ValStr As String = Trim(Str(CurrVar_Value))
            Dim Curr_ErrStr As String = Trim(Str(CurrVar_Error))

            Dim Hist_ValStr As String = TpChanges(iRow, 6)
            Dim Hist_ErrStr As String = TpChanges(iRow, 7)

            ' Stored and current value and error are compared as text, with the current ones
            ' formatted by Trim(Str()).
            If sTP <> RETYP_Curr Then
                'Actual type changed:
                UpdateHist5(UsrID, sCH_QTP, iCH_QID, iCH_CID)

                If (Hist_ValStr <> Curr_ValStr) _
                  Or (Hist_ErrStr <> Curr_ErrStr) Then
                    'Now restore the original values:
                    UpdateHist5orig(UsrID, sCH_QTP, iCH_QID, iCH_CID, Curr_ValStr, Curr_ErrStr)
                End If
            Else
                iNewRow = iNewRow + 1
                For iCol As Integer = 0 To iCols
                    TpChanges(iNewRow, iCol) = TpChanges(iRow, iCol)
                Next

            End If
        Next

        ' When no row is kept, one empty row is left, so (0,0) is "" and callers treat the list as
        ' empty. Otherwise the array is cut to iNewRow + 1 rows.
        If iNewRow < 0 Then
            ReDim TpChanges(0, iCols)
        ElseIf iNewRow < iRows Then
            RedimPreserveStr2(TpChanges, iNewRow, iCols)
        End If
    End Sub
    ''' <summary>
    ''' Reads every HIST5 record, original records included, of each current-task variable that has
    ''' an active or restored change, sorted by variable and date. Returns True when a row came
    ''' back. The columns are 0 QTP, 1 display name, 2 USR, 3 DTM, 4 MTP, 5 formatted error, 6 USR2
    ''' and 7 DTM2, which ShowTypeHistory lays out in that order.
    ''' </summary>
    Public Function TaskTypeChanged(ByRef TpHistory(,) As String) As Boolean

        TpHistory = New String(0, 0) {}

        If Not IsHistOpen() Then Return False

        Dim Wht As String
        Dim SQL1 As String
        Dim SQLWhere As String
        Dim SQLOrder As String

        Dim cs2QTP As String
        Dim cs2QID As String
        Dim cs4MTP As String

        ' Without a working task name, the name is derived from ParAC.Task before the task index
        ' is looked up.
        If WRK.JustName = "" Then
            Dim x As Integer = 0
            AnalyzeTaskName(ParAC.Task, WRK.Path, WRK.JustName, x)
            HDB.TaskIdx = 0
        End If
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, "", "", False)
        Wht = GetWhatTask("H", HDB.TaskIdx)
        SQL1 = "SELECT H5.Idx FROM " & HTab("HIST5") & " H5," & HTab("HIST") & " H "
        ' This is used as a subquery: NUM <> 0 picks the IDX values of variables with at least one
        ' active or restored change.
        SQLWhere = "WHERE " & Wht & "H5.NUM <> 0 AND H5.IDX = H.COUNT "
        SQLOrder = "ORDER BY H5.DTM "
        Dim SQLX As String = SQL1 & SQLWhere

        If SQL.HServer = "" Then
            cs2QID = "IIF(H.QTP='C',H.CNM+'<'+H.QNM+'>',IIF(H.QTP='RE',H.CNM+'<'+H.QNM+'>',H.QNM))"
            ' The error is shown empty for type N. A leading minus becomes a trailing percent
            ' sign, so "-2.5" shows as "2.5%"; other values stay as stored. On SQL Server at most
            ' 16 characters after the minus are kept.
            cs4MTP = "IIF(H5.MTP='N','',IIF(mid(H5.MERR,1,1)='-',mid(H5.MERR,2)+'%',H5.MERR))"
        Else
            cs2QID = "(CASE WHEN H.QTP='C' THEN H.CNM+'<'+H.QNM+'>' ELSE (CASE WHEN H.QTP='RE' THEN H.CNM+'<'+H.QNM+'>' ELSE H.QNM END) END)"
            cs4MTP = "(CASE WHEN H5.MTP='N' THEN '' ELSE (CASE WHEN substring(CAST(H5.merr AS NVARCHAR(MAX)),1,1)='-' THEN substring(CAST(H5.merr AS NVARCHAR(MAX)),2,16)+'%' ELSE CAST(H5.merr AS NVARCHAR(MAX)) END) END)"
        End If
        SQL1 = "SELECT H.QTP as VARTP," & cs2QID & " as VARID,H5.USR,H5.DTM,H5.MTP," & cs4MTP & " as MERR,H5.USR2,H5.DTM2 FROM " & HTab("HIST5") & " H5," & HTab("HIST") & " H "
        SQLWhere = "WHERE H5.IDX = H.COUNT AND H5.IDX in(" & SQLX & ") "
        SQLOrder = "ORDER BY H.CNM+H.QNM,H5.DTM "


        HDB.Sql = SQL1 & SQLWhere & SQLOrder
        Dim vnr As Integer

        HDB.Dst = GetHistSnap(HDB.Sql, vnr)

        ReadAllCols(HDB.Dst, TpHistory)
        Dim AboutTpChanges As Boolean
        AboutTpChanges = TpHistory.Length > 0 AndAlso
               TpHistory(0, 0) <> ""

        TaskTypeChanged = AboutTpChanges
    End Function

    ''' <summary>
    ''' Reads the original (NUM 0) record of one variable. Returns False, with the outputs left at
    ''' "", 0 and 0, when the history is closed or no such record exists. A value or error that does
    ''' not parse, such as NULL, stays 0.
    ''' </summary>
    Public Function IsOrigTypeRead(QTP As String, QID As Integer,
            CID As Integer, ByRef OrigTP As String, ByRef OrigVal As Double,
            ByRef OrigErr As Double) As Boolean

        OrigTP = ""
        OrigVal = 0
        OrigErr = 0
        If Not IsHistOpen() Then Return False

        Dim intX As Integer
        intX = GetHistVarCounter(QTP, QID, CID)

        Dim val38 As Double
        Dim SQL1 As String
        Dim SQLWhere As String
        SQL1 = "SELECT H5.MTP,H5.MVAL,H5.MERR FROM " & HTab("HIST5") & " H5 "
        SQLWhere = "WHERE H5.NUM = 0 AND H5.IDX = " & intX & " "
        HDB.Sql = SQL1 & SQLWhere
        Dim vnr As Integer
        HDB.Dst = GetHistSnap(HDB.Sql, vnr)
        Dim vnt(,) As String = New String(-1, -1) {}
        ReadAllCols(HDB.Dst, vnt)
        If vnt(0, 0) = "" Then Return False

        OrigTP = vnt(0, 0)
        If IsAppDbl(vnt(0, 1), val38) Then OrigVal = val38
        If IsAppDbl(vnt(0, 2), val38) Then OrigErr = val38

        Return True
    End Function

    ''' <summary>
    ''' Restores the newest active N-type change of a variable by negating its NUM and stamping DTM2
    ''' and USR2 with the current time and UsrID; the record itself is kept. NUM 7 becomes -7, so 7
    ''' stays taken for StoreTypeChanges, which uses the maximum of abs(NUM).
    ''' </summary>
    Public Sub UpdateHist5(UsrID As String, QTP As String, QID As Integer, CID As Integer)
        Dim intX As Integer
        Dim CurrDTM As String
        Dim NumS As String
        Dim SQL_UPD As String
        Dim Vnr As Integer
        Dim SQL1 As String

        intX = GetHistVarCounter(QTP, QID, CID)
        CurrDTM = GetHistDateTimeStr(Now())
        ' Picks the highest-numbered N record of the variable. A result that is not positive, or
        ' no rows, means there is nothing to reset.
        SQL1 = "select max(num) as MaxNum " &
               "from " & HTab("HIST5") & " " &
               "where Mtp = 'N' and Idx = " & intX & " "
        Dim bMissing As Boolean
        NumS = RetrieveStrValue(HDB.Ole, SQL1, False, bMissing)
        Vnr = Val(NumS)
        If Vnr <= 0 Then Exit Sub

        SQL_UPD = "UPDATE " & HTab("HIST5") & " " &
              "SET DTM2=" & CurrDTM & ",USR2='" & Replace(UsrID, "'", "''") & "',NUM=-NUM,COMM=COMM " &
              "WHERE " &
                "Num=" & Vnr & " AND Mtp='N' AND Idx=" & intX & " "
        If ExecuteDML(HDB.Ole, SQL_UPD, False) Then
        End If

    End Sub

    ''' <summary>
    ''' Writes MVal and MErr into the original (NUM 0, type M) record of a variable and stamps the
    ''' restore fields. Both strings go into the SQL unquoted, so they must be numeric literals with
    ''' a '.' decimal point, as Trim(Str()) produces, or NULL.
    ''' </summary>
    Public Sub UpdateHist5orig(UsrID As String, QTP As String, QID As Integer, CID As Integer, MVal As String, MErr As String)
        Dim intX As Long
        Dim SQL2 As String
        Dim CurrDTM As String

        If CID > 0 Then
            'Skip non-blank sub-number
            QTP = GetSubstring("[" & QTP, "[", "<", 0, 0)
        End If

        intX = GetHistVarCounter(QTP, QID, CID)
        CurrDTM = GetHistDateTimeStr(Now())

        SQL2 = "UPDATE " & HTab("HIST5") & " " &
            "SET DTM2=" & CurrDTM & ",USR2='" & Replace(UsrID, "'", "''") & "',MVAL=" & MVal & ",MERR=" & MErr & " " &
            "WHERE Num= 0 AND Mtp='M' AND Idx=" & intX & " "
        If Not ExecuteDML(HDB.Ole, SQL2, False) Then ErrBeep()
    End Sub

    ''' <summary>
    ''' Answers only for SQL Server storage, giving False for local storage or an empty table name.
    ''' When no connection is held, it opens one through IsValidSQLServer and gives False if that
    ''' fails.
    ''' </summary>
    Public Function IsThereHistTab(ByVal RecHistX As String) As Boolean
        Dim GetHistTab As Boolean
        Dim i As Integer
        Dim err38 As String = ""
        If SQL.HServer = "" Then
            IsThereHistTab = False
            Exit Function
        End If
        If RecHistX = "" Then
            IsThereHistTab = False
            Exit Function
        End If

        i = GetVectorIdx(1, SQL.HServer, src.ID)
        If src.Ole(i) Is Nothing Then
            If Not IsValidSQLServer(Nothing, i, "", err38) Then
                IsThereHistTab = False
                Exit Function
            End If
        End If
        GetHistTab = SqlTabPresent(src.Ole(i), RecHistX)
        IsThereHistTab = GetHistTab
    End Function

    Public Sub TasksWithHistory(SqlID As String, ByRef Task(,) As String)
        If SqlID = "" Then Exit Sub
        ' Sets SQL.HServer and HDB.Ole for the chosen server. If it holds no history or HIST5 is
        ' missing, SQL.HServer is cleared and Task is left unchanged, as it is when no task is listed.
        HDB.Accessible = True
        Dim sErr As String = ""
        If IsHistStorageDefined("SQL", SqlID, sErr) Then
            SQL.HServer = SqlID
            HDB.Ole = HDB.Server.Ole(1)
        Else
            HDB.Accessible = False
        End If

        Dim DetiTab As String
        DetiTab = HTab("HIST5")
        If Not HDB.Accessible OrElse Not SqlTabPresent(HDB.Server.Ole(1), DetiTab) Then
            ErrBeep()
            SQL.HServer = ""
            Exit Sub
        End If

        HDB.Sql = GetTaskListSQL()

        ' Task is overwritten only when the list has rows. Its columns are TASKNM, TASKDSC and
        ' BDT, sorted by name.
        HDB.Dst = GetHistSnap(HDB.Sql, 0)
        If GetLength(HDB.Dst) > 0 Then ReadAllCols(HDB.Dst, Task)
    End Sub

    Public Function GetTaskListSQL() As String
        Dim SQL1 As String
        SQL1 = "SELECT TASKNM, TASKDSC, BDT FROM " & _
                HTab("HIST1") & " ORDER BY TASKNM asc "
        Return SQL1
    End Function

    ''' <summary>
    ''' Lays out the type-change history from TaskTypeChanged as fixed-width text in the shared
    ''' G_BrowLines and shows it in frmBrow when blnToBrowse is True. Rows 0-1 hold captions, 3-4
    ''' the title and underline, 6 the header, 7 the rule, and data starts at 8. ColHead and
    ''' vntHist5 return the headers and the matrix as edited for display. G_BrowLines is released at
    ''' the end.
    ''' </summary>
    Public Sub ShowTypeHistory(Optional AppendMess As String = "",
                            Optional blnToBrowse As Boolean = True,
                            Optional ByRef ColHead() As String = Nothing,
                            Optional ByRef vntHist5(,) As String = Nothing)
        ColHead = Nothing
        vntHist5 = Nothing

        G_BrowFile = ""
        ReDim G_BrowLines(9)
        G_BrowLines(0) = GetAppCapt(True)
        G_BrowLines(1) = GetTaskCapt(True, False)

        Dim S1 As String
        S1 = PutSpaces(UCase("History of type-changes"))
        G_BrowLines(3) = S1
        S1 = New String("="c, Len(S1))
        G_BrowLines(4) = S1

        Dim j As Integer

        Dim ColWds() As Integer
        Dim ix As Integer

        Dim J1 As Integer
        Dim vnr As Integer
        Dim i As Integer
        Dim J2 As Integer

        Dim n As Integer
        Dim iBrow As Integer
        Dim iFirstLen As Integer

        Dim Hist5_Matrix(,) As String

        Dim AboutTpChanges As Boolean
        AboutTpChanges = TaskTypeChanged(Hist5_Matrix)
        Dim StrAtSql As String = ""
        ' In browse mode, the RestoredBy header and every restored-by cell get a "| " prefix. This
        ' marks a divider that is copied into the rule line at j = 1.
        If blnToBrowse Then StrAtSql = "| "
        ColHead = {"", "Variable", "ChangedBy", "ChangedAt", "Type", "Error",
                    StrAtSql & "RestoredBy", "RestoredAt"}
        J1 = UBound(Hist5_Matrix, 1)
        vnr = UBound(Hist5_Matrix, 2)

        For j = 0 To J1
            ' With no changes, the header is written without width fitting, rows 8 and 9 carry the
            ' messages, and the loop ends after this pass.
            If Not AboutTpChanges Then
                S1 = JoinStrings(" ", ColHead)
                G_BrowLines(6) = S1
                S1 = New String("-"c, Len(S1))
                G_BrowLines(8) = S1
                G_BrowLines(8) = Msg(1174, -1)
                G_BrowLines(9) = Msg(422, -1)
                iBrow = 9
                Exit For
            End If
            If j = 0 Then
                ' Each width is the longer of the header and the longest cell, plus one space.
                ' Column i starts at 1 plus the widths of columns 0 to i-1, so widths 4 and 10 put
                ' column 1 at position 5 and column 2 at 15.
                MeasureLength(Hist5_Matrix, ColWds, False)
                For i = 0 To vnr
                    ColWds(i) = GetMax({Len(ColHead(i)), ColWds(i)}) + 1
                Next
                ix = GetVectSum(0, ColWds, 0)
                S1 = Space(ix) : Mid(S1, 1) = ColHead(0)
                J2 = 1
                For i = 1 To vnr
                    J2 = J2 + ColWds(i - 1)
                    Mid(S1, J2) = ColHead(i)
                Next
                G_BrowLines(6) = RTrim(S1)
                S1 = New String("-"c, Len(S1) - 1)
                G_BrowLines(7) = S1
                iBrow = 7
            ElseIf j = 1 AndAlso blnToBrowse Then
                n = InStr(G_BrowLines(6), "|")
                Mid(G_BrowLines(7), n, 1) = "|"
            End If
            iBrow = iBrow + 1
            ReDim Preserve G_BrowLines(iBrow)

            S1 = Space(ix)
            Mid(S1, 1) = Hist5_Matrix(j, 0)
            ' An original record shows no change date or restore date. For other records the
            ' stored type is shown as a transition: N as M->N and M as N->M.
            If Hist5_Matrix(j, 2) = "original" Then
                Hist5_Matrix(j, 3) = ""
                Hist5_Matrix(j, 7) = ""
            Else
                Dim sTP As String = Hist5_Matrix(j, 4)
                If sTP = ValTP.n Then
                    Hist5_Matrix(j, 4) = ValTP.M & "->" & ValTP.n
                ElseIf sTP = ValTP.M Then
                    Hist5_Matrix(j, 4) = ValTP.n & "->" & ValTP.M
                End If
            End If
            J2 = 1

            Hist5_Matrix(j, 6) = StrAtSql & Hist5_Matrix(j, 6)
            For i = 1 To vnr
                J2 = J2 + ColWds(i - 1)
                Mid(S1, J2) = Hist5_Matrix(j, i)
            Next
            G_BrowLines(iBrow) = Trim(S1)
        Next j
        If AppendMess <> "" Then
            ' The extra message goes two rows below the last line, leaving one blank row.
            ReDim Preserve G_BrowLines(iBrow + 2)
            G_BrowLines(iBrow + 2) = AppendMess
        End If

        ' vntHist5 receives the matrix with the display edits above, so column 4 holds transitions
        ' and, in browse mode, column 6 carries the "| " prefix.
        CopyMatr(Hist5_Matrix, vntHist5) 'For returning the result

        If blnToBrowse Then
            Dim frm As New frmBrow
            Dim DResult As DialogResult = frm.ShowDialog()
        End If
        ReDim G_BrowLines(0)
        G_BrowLines = Nothing
    End Sub

    ''' <summary>
    ''' Builds a two-column list of variables that have been set to type N. Column 0 is the type
    ''' transition and name. Column 1 says whether N is current (no restore date) or only in history
    ''' (restored). A variable found in both groups is kept once, as current.
    ''' </summary>
    Public Sub NTypesInHistory(ByRef Arr2D(,) As String)

        Dim vntHist5(,) As String = Nothing

        Arr2D = New String(0, 1) {}

        ' Called without browsing, so column 6 (restored-by) has no "| " prefix and compares
        ' directly with "original".
        ShowTypeHistory("", False, Nothing, vntHist5)
        If Not IsArrayOK(vntHist5) Then Exit Sub

        If vntHist5(0, 0) = "" Then Exit Sub

        Dim Cnt As Integer = UBound(vntHist5, 1)
        Arr2D = New String(Cnt, 1) {}

        Dim I As Integer
        Dim J As Integer
        Dim iX2() As String
        Dim Arr2D_SanNUM_NExists(,) As String
        Dim Arr2D_SanNUM_NOnlyByHistory(,) As String
        Arr2D_SanNUM_NExists = New String(Cnt, 1) {}
        Arr2D_SanNUM_NOnlyByHistory = New String(Cnt, 1) {}

        Dim Tx1 As String

        'I = index for all data
        J = -1
        Dim J2 As Integer = -1
        Dim J3 As Integer = -1
        For I = 0 To Cnt
            If vntHist5(I, 6) <> "original" Then
                J = J + 1
                Arr2D(J, 0) = vntHist5(I, 0) & " " & vntHist5(I, 1)
                If vntHist5(I, 7) <> "" Then
                    Arr2D(J, 1) = "M / N / M (N set in history)"

                    J3 = J3 + 1
                    Arr2D_SanNUM_NOnlyByHistory(J3, 0) = Arr2D(J, 0)
                    Arr2D_SanNUM_NOnlyByHistory(J3, 1) = Arr2D(J, 1)
                Else
                    Arr2D(J, 1) = "M / N      (N set currently)"

                    J2 = J2 + 1
                    Arr2D_SanNUM_NExists(J2, 0) = Arr2D(J, 0)
                    Arr2D_SanNUM_NExists(J2, 1) = Arr2D(J, 1)

                End If
            End If

        Next
        ' If either group is empty, the combined Arr2D filled in the loop is already the answer
        ' and is only trimmed to J + 1 rows at L0.
        If J3 < 0 Then GoTo L0
        If J2 < 0 Then GoTo L0
        RedimPreserveStr2(Arr2D_SanNUM_NOnlyByHistory, J3, 1)
        RedimPreserveStr2(Arr2D_SanNUM_NExists, J2, 1)

        For I = J3 To 0 Step -1
            'Remove row from Array1 already present in Array2
            Dim K As Integer = GetArrayIdx(0, Arr2D_SanNUM_NOnlyByHistory(I, 0),
                                           Arr2D_SanNUM_NExists, 0)
            If K > -1 Then
                DelArrayRows(Arr2D_SanNUM_NOnlyByHistory, I, 1)
                J3 -= 1
            End If
        Next I
        ' Gives the row count after merging. For example, 2 current rows (J2 = 1) and 2 remaining
        ' history rows (J3 = 1) give J = 3, that is, 4 rows.
        J = J2
        If J3 > -1 Then
            J = J2 + J3 + 1
            Dim bChanges As Boolean
            MergeMatrices(Arr2D_SanNUM_NExists, Arr2D_SanNUM_NOnlyByHistory, bChanges)
        End If

        CopyMatr(Arr2D_SanNUM_NExists, Arr2D)
L0:
        RedimPreserveStr2(Arr2D, J, 1)
    End Sub

    ''' <summary>
    ''' DELETE text removing every non-original (NUM &lt;&gt; 0) HIST5 record of one HIST row. With
    ''' local storage the row is matched by IDX alone and TaskIdx is not used. On SQL Server the
    ''' subquery also requires the HIST row to belong to TaskIdx.
    ''' </summary>
    Public Function GetDeleteFrom5_DML(TaskIdx As Integer, Count As Long) As String
        Dim sLOqry As String
        Dim sSrvSel As String
        Dim TabDETI As String
        TabDETI = HTab("HIST5")
        If SQL.HServer = "" Then
            sLOqry = "DELETE FROM " & TabDETI &
                          " WHERE Idx=" & Count & " AND Num <> 0 "
        Else
            sSrvSel = "SELECT [COUNT]" &
                " FROM " & HTab("HIST") & " H" &
                " WHERE H.TID=" & TaskIdx & " AND H.COUNT=" & Count & " "
            sLOqry = "DELETE FROM " & TabDETI &
                          " WHERE IDX IN (" & sSrvSel & ") AND Num <> 0 "
        End If
        Return sLOqry
    End Function

    ''' <summary>
    ''' UPDATE text that rewrites the original (NUM 0) record of one HIST row as type N, with error
    ''' 0, the given date and user, and the comment 'updated'. As in GetDeleteFrom5_DML, TaskIdx
    ''' narrows the match only on SQL Server.
    ''' </summary>
    Public Function GetUpdateOrig5ToN_DML(TaskIdx As Integer, Count As Long, DTM As Date, USR As String) As String
        Dim sLOqry As String
        Dim sSrvSel As String
        Dim sDTM As String = GetHistDateTimeStr(DTM)
        Dim sUSR As String = "NULL"
        Dim TabDETI = HTab("HIST5")
        If SQL.HServer = "" Then
            sLOqry = "UPDATE " & TabDETI &
                          " SET DTM=" & sDTM & ", MTP='N', MERR=0, USR='" & Replace(USR, "'", "''") & "', COMM='updated' WHERE Idx=" & Count &
                          " AND Num = 0 "
        Else
            sSrvSel = "SELECT [COUNT]" &
                " FROM " & HTab("HIST") & " H" &
                " WHERE H.TID=" & TaskIdx & " AND H.COUNT=" & Count & " "
            sLOqry = "UPDATE " & TabDETI &
                          " SET DTM=" & sDTM & ", MTP='N', MERR=0, USR='" & Replace(USR, "'", "''") & "', COMM='updated' WHERE IDX IN (" & sSrvSel &
                          ") AND Num = 0 "
        End If
        Return sLOqry
    End Function

    ''' <summary>
    ''' Returns 0 on success, otherwise the code of the stage that failed: 1 unknown file or
    ''' variant, 2 path, 3 task load, 7 defaults, or a negated error number from the handler.
    ''' </summary>
    Public Function OpenTask(FullName As String, Optional UseDefaults As Boolean = True, Optional ByRef ErrMess As String = "") As Integer
    On Error GoTo L0

        Dim ecd As Integer
        Dim ProcName As String = "OpenTask: "
        Dim Path As String
        Dim Name As String
        Dim ID As Integer

        ' Code 1 covers every exit before the path check. Besides an empty or missing file, these
        ' are a negative variant ID, a missing variant database beside the task, and an ID above
        ' the highest variant, which also closes VDB.Dbs.
        OpenTask = 1 : ErrMess = "Unknown file"
        FullName = Trim(FullName)
        If FullName = "" Then
            AppendMessage(OpenTask, ProcName & ErrMess & " """ & FullName & """")
            Exit Function
        End If
        AnalyzeTaskName(FullName, Path, Name, ID)
        If Not FilePresent(FullName) Then
            AppendMessage(OpenTask, ProcName & ErrMess & " """ & FullName & """")
            Exit Function
        End If

        If ID < 0 Then Exit Function
        If ID > 0 Then
            If Not FilePresent(Path & Name & "@V.ACCDB") Then
                Exit Function
            End If
            ' For a variant, WRK is pointed at the task before GetMaxVariantID is consulted.
            WRK.Path = Path : WRK.JustName = Name : WRK.Ext = ".BDT"
            If ID > GetMaxVariantID(False) Then
                CloseObject(VDB.Dbs)
                Exit Function
            End If
        End If

        OpenTask = 2
        ' The path must contain TASK or USER from the fourth character on. InStr gives 0 when the
        ' word is absent, and a match at positions 1 to 3 also fails. In "C:\TASKS\A.BDT", TASK is
        ' at position 4, so it passes.
        ecd = InStr(UCase(FullName), "TASK")
        If ecd < 4 Then ecd = InStr(UCase(FullName), "USER")
        If ecd < 4 Then
            ErrMess = "Inappropriate path"
            AppendMessage(OpenTask, ProcName & ErrMess & " """ & FullName & """")
            Exit Function
        End If

        ' Each later stage sets OpenTask to its code first, so an early exit reports that stage:
        ' App_Start, then Task_Load (3), then storing the variant ID and, if asked, restoring
        ' defaults (7).
        App_Start(FullName)
        OpenTask = 3
        If Not Task_Load() Then
            AppendMessage(OpenTask, "Task load failed")
            Exit Function
        End If
        BDT.Vari.ID = ID

        If UseDefaults Then
            OpenTask = 7
            If Not ORI_Unpack() Then
                AppendMessage(OpenTask, "Restoring default values failed")
                Exit Function
            End If
        End If
        OpenTask = 0 : ErrMess = ""
        Exit Function
L0:
        ErrMess = Err.Description & vbCrLf &
                    "ErrNum = " & Err.Number
        ' An error raised at any point returns the negated error number, so error 5 gives -5.
        OpenTask = -Err.Number
    End Function
    ''' <summary>
    ''' Entry point of the error manager. With no command line, only the task selection dialog
    ''' frmHistTp is shown. Otherwise it opens the working task, or the command-line task when none
    ''' is set, runs the gross-error pass when possible, and lets the user edit types in frmEditTp.
    ''' </summary>
    Public Sub RunErrMan(CmdLine As String)

        Dim ErrMess As String = ""
        If CmdLine = "" Then
            Dim frm As New frmHistTp
            Dim DResult As DialogResult = frm.ShowDialog()

            Exit Sub
        End If
        Dim Name As String
        Dim RetVal As Integer

        Name = WRK.Path & WRK.JustName & WRK.Ext
        ' The command-line task is used only when no working task exists. In that case export,
        ' history writing and import are switched off for the run.
        If Name = "" Then
            Name = CmdLine
            ParAC.NoExport = True
            ParAC.NoHistory = True
            ParAC.NoImport = True
        End If

        Name = PrunedText(Name, """")
        If Not FilePresent(Name) Then
            ErrBeep()
            ErrMess = "Unknown task """ & Name & """ !" & vbCrLf
            ErrMess = ErrMess & vbCrLf & "Try editing another task?"
            If AnswerIsYes(Application.ProductName & ":", ErrMess, 2) Then
                Dim frm As New frmHistTp
                Dim DResult As DialogResult = frm.ShowDialog()

            End If
            Exit Sub
        End If
        RetVal = OpenTask(Name, False, ErrMess)
        PrevRuns_Load(PathTo.Conf & "RECON.TSK")

        TSK.AutoMode = False

        ' Without a start date, one is derived by GetBalTime1 from BDT.BalTime2 or, failing that,
        ' from the latest end date found by GetLatestEndDtm.
        If ParAC.BegDate = "" Then
            If BDT.BalTime2 <> "" Then
                BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
                ParAC.BegDate = BDT.BalTime1
            Else
                Dim dtm As Date = GetLatestEndDtm(10, Nothing)
                Dim sDtm = GetAppDateTime(dtm, True)
                ParAC.BegDate = GetBalTime1(sDtm)
            End If
        End If
        ' The gross-error pass needs a successful open, a start date and import allowed. After it,
        ' ShowEditType must be answered Yes for the editor to open. With import off, the editor
        ' opens without that question.
        If (RetVal = 0) AndAlso (ParAC.BegDate <> "") AndAlso Not ParAC.NoImport Then
            ParAC.Ac = "GEE" : ParAC.Task = Name
            RunGEE(ParAC, WRK)
            If ParAC.MessGEE <> "" Then
                AppendToFile(RF.LOG, ParAC.MessGEE)
            End If
            If Not ShowEditType() Then
                Exit Sub
            End If
        ElseIf RetVal <> 0 Then
            AppendToFile(RF.LOG, $"Opening task {WRK.JustName} failed")
        End If
        ' The return codes listed here open the type editor, and the task is saved only when the
        ' editor closes with OK. Any other code shows ErrMess.
        Select Case RetVal
            Case 0, 4, 5, 6, 10, 11, 13
                ParAC.Ac = "GEE" : ParAC.Task = Name
                Dim frmET = New frmEditTp
                Dim DResult As DialogResult = frmET.ShowDialog()
                If DResult = DialogResult.OK Then Task_Save()
            Case Else
                ShowError(ErrMess & "." & vbCrLf & Msg(422, -1), "")
        End Select
    End Sub
    ''' <summary>
    ''' Takes the history storage ID from key TYP of the HISTORY section and falls back to key DTB.
    ''' A value found under DTB is written back under TYP, so later reads find it there.
    ''' </summary>
    Public Sub LoadFromHistory(FileCFG As String, ByRef SqlID As String)
        Dim TEMP_HIST As String = ""
        SqlID = ""
        If CFG_From(FileCFG, "HISTORY", "TYP", TEMP_HIST, True) Then
            SqlID = TEMP_HIST
        End If
        If SqlID <> "" Then Exit Sub
        Dim SqlX As String = ""
        If CFG_From(FileCFG, "HISTORY", "DTB", SqlX, True) Then
            SqlID = SqlX
        End If
        If SqlID <> "" Then
            If Not CFG_To(FileCFG, "HISTORY", "TYP", SqlID) Then
                ErrBeep()
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the history server configured in RECON.CFG and asks the user through SelectSqlServer
    ''' only when none is configured. An empty result comes back with ErrMess set.
    ''' </summary>
    Public Function GetHistServerID(ByRef SelID As String,
                             ByRef SqlDesc As String, ByRef ErrMess As String) As String
        ErrMess = ""
        Dim FileCFG As String = PathTo.Conf & "RECON.CFG"
        Dim SqlID As String = ""

        LoadFromHistory(FileCFG, SqlID)

        If SqlID = "" Then
            SelectSqlServer(SelID, SqlID, SqlDesc)
        End If
        If SqlID = "" Then ErrMess = "Database (SQL Server) not selected !"
        GetHistServerID = SqlID

    End Function
    ''' <summary>
    ''' Lets the user pick an SQL Server entry through frmSelec, which works on the shared SEL. SEL
    ''' is cloned before and restored after, so the caller's selection state is unchanged. A
    ''' confirmed choice is also stored in RECON.CFG under HISTORY/TYP.
    ''' </summary>
    Public Sub SelectSqlServer(SelID As String,
            ByRef SqlID As String, ByRef SqlDesc As String)

        Dim VypSEL As Boolean
        Dim VzdalSEL As Boolean
        Dim FileCFG As String
        Dim SaveSel As TypeSel
        SaveSel = CType(CloneObj(SEL), TypeSel)

        Dim DResult As DialogResult
        SEL.DstTP = "SQL-"
        SEL.SelID = SelID
        Dim frm As New frmSelec
        DResult = frm.ShowDialog()
        If Not FrmCanceled Then
            ReduceMultispaces(SEL.SelDesc)

            SqlID = SEL.SelID
            SqlDesc = SEL.SelDesc
            FileCFG = PathTo.Conf & "RECON.CFG"
            If Not CFG_To(FileCFG, "HISTORY", "TYP", SqlID) Then
                ErrBeep()
            End If
        End If
        SEL = CType(CloneObj(SaveSel), TypeSel)
    End Sub
    ''' <summary>
    ''' Gross-error run of the error manager: one balance of AC.Task from AC.BegDate by
    ''' CyclicRun, whose GEE branch closes the running window AC.RunF, keeps the status and
    ''' message in AC and opens frmElim on a status above 1. The working task W is kept.
    ''' </summary>
    Public Sub RunGEE(ByRef AC As TypeAC, ByRef W As TypeWRK)
        ' W is cloned here and restored from the clone at the end, so whatever CyclicRun changes
        ' in the working task does not reach the caller.
        Dim W_Old As TypeWRK = CType(CloneObj(W), TypeWRK)
        Dim ErrNum As Integer, Solved As Boolean, Status As Double
        ' StatusGEE stays -1 if the run never sets it.
        AC.MessGEE = "" : AC.StatusGEE = -1
        AC.RunF = New frmRun
        AC.RunF.Show()
        CyclicRun(0, AC.Task, AC.BegDate, AC.EndDate, AC.StepMinutes, ErrNum, Solved, Status)
        ' The window is hidden only if the run did not already close it and clear AC.RunF.
        If AC.RunF IsNot Nothing Then AC.RunF.Hide() : AC.RunF = Nothing
        ' A DLL error text is used only when the run left no message of its own.
        If ErrNum <> 0 And AC.MessGEE = "" Then AC.MessGEE = ErrDescDLL(ErrNum)
        W = CType(CloneObj(W_Old), TypeWRK)
    End Sub

    ''' <summary>
    ''' Tells the user how many active type changes the task has, adding any gross-error message,
    ''' and returns True only on Yes. With no changes it shows a notice and returns False.
    ''' </summary>
    Public Function ShowEditType() As Boolean
        Dim blnTpHistoryDone As Boolean
        Dim ChangedTask(,) As String = New String(-1, -1) {}
        blnTpHistoryDone = HasTaskTypeChanges(ChangedTask)
        Dim MessY As String
        If Not blnTpHistoryDone Then

            MessY = Msg(127, 0) & ":  " & UCase(Msg(2138, 0))   'There is no change in a task YET.
            If ParAC.MessGEE <> "" Then
                MessY &= vbCrLf & vbCrLf & ParAC.MessGEE & vbCrLf
            End If
            MessY = MessY & vbCrLf & Msg(1507, 0)
            MsgBox(MessY, vbExclamation + vbOKOnly, GetTaskCapt(False, False))
            Return False
        End If
        Dim MsgStyle As MsgBoxStyle = vbQuestion + vbYesNo
        ' The count is the row count of ChangedTask, one row per active change left by
        ' ClearTypeChanges.
        MessY = Msg(127, 0) & ":  " & CStr(UBound(ChangedTask, 1) + 1)
        If ParAC.MessGEE <> "" Then
            MessY &= vbCrLf & vbCrLf & ParAC.MessGEE & vbCrLf
        End If
        MessY = MessY & vbCrLf & Msg(2343, 0)
        Dim Resp As MsgBoxResult = MsgBox(MessY, MsgStyle, GetTaskCapt(False, False))
        If Resp <> vbYes Then
            Return False
        End If
        Return True
    End Function


End Module
End Namespace
