' Reads and writes per-node history info and whole-balance history rows for one balance time. The
' history connection HDB is shared: LoadHistInfo and SaveHistInfo open it, call their ...2 workers
' and then close it, while the workers expect it to be open already. The block save first calls
' SaveTableHIST so that every listed variable has a HIST row. It then loads HIST2 for one begin
' time and step, merges task parameters with imbalances, changes the rows in memory and sends them
' in a single adapter update. Resume_AfterError decides which errors IsHistRecSaved may resume
' past.
Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M58_History

    ''' <summary>
    ''' Fills Values(0) to Values(14) from the first Hist4 info row for the imbalance type, node
    ''' NodePos and CID 0 at the begin time derived from strDatum2. Values must hold at least 15
    ''' entries and stays unchanged when any guard exits or no row is found. Unlike LoadHistInfo, it
    ''' opens the history only when needed and closes it only after an error.
    ''' </summary>
    Public Sub LoadNodeInfo(strDatum2 As String, NodePos As Integer,
      ByRef Values() As String, Optional ByVal LookForInfo As Boolean = True)
        If Not LookForInfo Then Exit Sub
        If TSK.AppVersion < 3 Then Exit Sub
        If NodePos = 0 Then Exit Sub
        ' HDB.Present caches a successful presence check, so later calls skip IsHistPresent.
        If Not HDB.Present Then
            HDB.Present = IsHistPresent("")
            If Not HDB.Present Then Exit Sub
        End If
        If HDB.Ole Is Nothing Then
            If Not IsHistOpen() Then Exit Sub
        End If

        ' Only the first 16 characters of the date string are converted; GetBegDtm then maps that
        ' moment to the begin time that keys the history rows.
        Dim sDatum2 As String = Left(strDatum2, 16)
        Dim myDate As DateTime = GetWinDateTime(sDatum2, True)
        Dim begDTM As DateTime = GetBegDtm(myDate)

        If Not DoesTableExist(HDB.Ole, HTab(G_Hist4), True) Then Exit Sub
        If Not DoesTableExist(HDB.Ole, HTab(G_Hist), True) Then Exit Sub

        On Error GoTo Err_Renamed

        Dim Q As Integer
        Dim QType As String = tabImbal
        HDB.Sql = GetHist4InfoSQL(begDTM, QType, NodePos, 0)
        HDB.Dst = GetHistSnap(HDB.Sql, Q)
        ' GetHistSnap returns the row count in Q; zero means nothing is stored, and Values keeps
        ' its old contents.
        If Q = 0 Then Exit Sub
        Dim dvHist As New DataView(HDB.Dst.Tables(0))
        For Each drvW As DataRowView In dvHist
            With drvW
                ' Slot 0 takes the trimmed type, slots 1 to 9 take the numeric fields passed
                ' through PutDot, and slots 10 to 14 take the text fields unchanged.
                Values(0) = Trim(.Row.Item(fldTP).ToString)
                Values(1) = PutDot(.Row.Item(fldVAL1).ToString)
                Values(2) = PutDot(.Row.Item(fldVAL2).ToString)
                Values(3) = PutDot(.Row.Item(fldVAL3).ToString)
                Values(4) = PutDot(.Row.Item(fldVAL4).ToString)
                Values(5) = PutDot(.Row.Item(fldVAL5).ToString)
                Values(6) = PutDot(.Row.Item(fldVAL6).ToString)
                Values(7) = PutDot(.Row.Item(fldVAL7).ToString)
                Values(8) = PutDot(.Row.Item(fldVAL8).ToString)
                Values(9) = PutDot(.Row.Item(fldVAL9).ToString)
                Values(10) = .Row.Item(fldTXT1).ToString
                Values(11) = .Row.Item(fldTXT2).ToString
                Values(12) = .Row.Item(fldTXT3).ToString
                Values(13) = .Row.Item(fldTXT4).ToString
                Values(14) = .Row.Item(fldTXT5).ToString
            End With
            ' Only the first row is used, even if the query returns several.
            Exit For
        Next

Err_Renamed:
        ' The label is reached after success as well; only a nonzero Err.Number reports the error
        ' and closes the history.
        If Err.Number Then
            ShowErrorVBW("LoadNodeInfo", "")
            CloseHistory(True)
        End If
    End Sub

    ''' <summary>
    ''' Checks the version, a positive node and presence, then opens the history and verifies both
    ''' tables. It delegates to LoadHistInfo2 and closes the history afterwards, and also closes it
    ''' when a table is missing.
    ''' </summary>
    Public Sub LoadHistInfo(strDatum2 As String, NodePos As Integer,
      ByRef Values() As String, Optional ByVal LookForInfo As Boolean = True)

        If TSK.AppVersion < 3 Then Exit Sub
        If NodePos < 1 Then Exit Sub
        If Not LookForInfo Then Exit Sub

        If Not IsHistPresent("") Then Exit Sub
        If Not IsHistOpen() Then Exit Sub

        Dim sDatum2 As String = Left(strDatum2, 16)
        Dim myDate As DateTime = GetWinDateTime(sDatum2, True)
        Dim begDTM As DateTime = GetBegDtm(myDate)

        If Not DoesTableExist(HDB.Ole, HTab(G_Hist4), True) Then CloseHistory(True) : Exit Sub
        If Not DoesTableExist(HDB.Ole, HTab(G_Hist), True) Then CloseHistory(True) : Exit Sub

        LoadHistInfo2(begDTM, tabImbal, NodePos, 0, Values)
        CloseHistory(True)
    End Sub

    ''' <summary>
    ''' Expects the history connection to be open already and does not close it, so callers own
    ''' opening and closing.
    ''' </summary>
    Public Sub LoadHistInfo2(DTM1 As DateTime, QTP As String, QID As Integer, CID As Integer,
      ByRef Values() As String)

        On Error GoTo Err_Renamed

        ' A counter below 1 means the variable QTP, QID, CID was never registered, so no info
        ' query is run.
        Dim varCount As Integer = GetHistVarCounter(QTP, QID, CID)
        If varCount < 1 Then Exit Sub

        Dim Q As Integer
        HDB.Sql = GetHist4InfoSQL(DTM1, QTP, QID, CID)
        HDB.Dst = GetHistSnap(HDB.Sql, Q)
        If Q = 0 Then Exit Sub

        Dim dvHist As New DataView(HDB.Dst.Tables(0))
        For Each drvW As DataRowView In dvHist
            With drvW
                ' Uses the same slot layout as LoadNodeInfo, so both can fill the same array.
                Values(0) = Trim(.Row.Item(fldTP).ToString)
                Values(1) = PutDot(.Row.Item(fldVAL1).ToString)
                Values(2) = PutDot(.Row.Item(fldVAL2).ToString)
                Values(3) = PutDot(.Row.Item(fldVAL3).ToString)
                Values(4) = PutDot(.Row.Item(fldVAL4).ToString)
                Values(5) = PutDot(.Row.Item(fldVAL5).ToString)
                Values(6) = PutDot(.Row.Item(fldVAL6).ToString)
                Values(7) = PutDot(.Row.Item(fldVAL7).ToString)
                Values(8) = PutDot(.Row.Item(fldVAL8).ToString)
                Values(9) = PutDot(.Row.Item(fldVAL9).ToString)
                Values(10) = .Row.Item(fldTXT1).ToString
                Values(11) = .Row.Item(fldTXT2).ToString
                Values(12) = .Row.Item(fldTXT3).ToString
                Values(13) = .Row.Item(fldTXT4).ToString
                Values(14) = .Row.Item(fldTXT5).ToString
            End With
            Exit For
        Next

Err_Renamed:
        If Err.Number Then ShowErrorVBW("LoadHistInfo2", "")
    End Sub

    ''' <summary>
    ''' Saves Values for node NodePos under the imbalance type with CID 0, passing the node's ID as
    ''' the name. A failed open beeps, and the history is closed after the save or when a table is
    ''' missing.
    ''' </summary>
    Public Sub SaveHistInfo(strDatum2 As String, NodePos As Integer, ByRef Values() As String)

        If TSK.AppVersion < 3 Then Exit Sub
        If NodePos = 0 Then Exit Sub
        If Not IsHistPresent("") Then Exit Sub
        If Not IsHistOpen() Then ErrBeep() : Exit Sub

        If Not DoesTableExist(HDB.Ole, HTab(G_Hist4), True) Then CloseHistory(True) : Exit Sub
        If Not DoesTableExist(HDB.Ole, HTab(G_Hist), True) Then CloseHistory(True) : Exit Sub

        Dim sDatum2 As String = Left(strDatum2, 16)
        Dim myDate As DateTime = GetWinDateTime(sDatum2, True)
        Dim begDTM As DateTime = GetBegDtm(myDate)

        SaveHistInfo2(begDTM, tabImbal, NodePos, BDT.Node.ID(NodePos), 0, "", Values)

        CloseHistory(True)
    End Sub

    ''' <summary>
    ''' Works as an upsert on the open connection: it registers the variable if it has no counter
    ''' yet, then tries to insert the Hist4 row and updates it instead when the insert is not
    ''' executed.
    ''' </summary>
    Public Sub SaveHistInfo2(DTM1 As DateTime, QTP As String, QID As Integer, QNM As String, CID As Integer, CNM As String, ByRef Values() As String)

        On Error GoTo Err_Renamed

        Dim numb As Integer = numb
        If FirstNonEnStrm(numb, 0) = 0 Then Exit Sub

        Dim cnt As Integer = GetHistVarCounter(QTP, QID, CID)

        Dim Sql As String

        ' On the first save of a variable its HIST row is inserted, and the counter is read again
        ' so the Hist4 row can reference it.
        If cnt < 1 Then
            Sql = GetInsertHistSQL(QTP, QID, QNM, CID, CNM)
            If ExecuteDML(HDB.Ole, Sql, False) Then
                cnt = GetHistVarCounter(QTP, QID, CID)
            End If
        End If

        If cnt > 0 Then
            ' The insert is tried first and the update only after it fails; success of either ends
            ' the routine.
            Sql = GetInsertHist4SQL(cnt, DTM1, Values)
            If ExecuteDML(HDB.Ole, Sql, False) Then Exit Sub
            Sql = GetUpdateHist4SQL(cnt, DTM1, Values)
            If ExecuteDML(HDB.Ole, Sql, False) Then Exit Sub
        End If

        ' Reached only when the counter stayed below 1 or both statements failed; the keys of the
        ' failed save are appended to the log file.
        Dim myStr1 As String = Msg(MsgNum.NoAdd, -1) & ": DTM=" & DTM1 & ",QTP=" & QTP & ",QID=" & Trim(QID.ToString) &
          ",CID=" & Trim(CID.ToString) & " (" & HTab(G_Hist3) & ")"
        AppendToFile(RF.LOG, myStr1)

Err_Renamed:
        If Err.Number Then ShowErrorVBW("SaveHistInfo2", "")
    End Sub


    ''' <summary>
    ''' Builds parallel arrays in which entry n holds index n and the n-th QMin name, starting at 1
    ''' and stopping at the first empty name, with index 0 left at its default. For example, three
    ''' names give QID = {0,1,2,3}; with no names, both arrays keep the two elements from the first
    ''' ReDim.
    ''' </summary>
    Public Sub UseQminNames(ByRef QID() As Integer, ByRef QNM() As String, Optional ForExport As Boolean = False)
        ReDim QID(1)
        ReDim QNM(1)
        Dim n As Integer = 1
        Do
            Dim Idx As Integer = 0
            Dim Str1 As String = GetQminName(n, Idx)
            If Str1 = "" Then Exit Do
            ' ReDim Preserve grows both arrays by one on each pass and keeps the earlier entries.
            ReDim Preserve QID(n)
            ReDim Preserve QNM(n)
            QID(n) = n
            QNM(n) = Str1
            n = n + 1
        Loop
    End Sub

    ''' <summary>
    ''' Same as UseQminNames, but the texts come from GetQminDesc2.
    ''' </summary>
    Public Sub UseQminNames2(ByRef QID() As Integer, ByRef QNM() As String, Optional ForExport As Boolean = False)
        ReDim QID(1)
        ReDim QNM(1)
        Dim n As Integer = 1
        Do
            Dim DtbIdx As Integer = 0
            Dim Str1 As String = GetQminDesc2(n, DtbIdx)
            If Str1 = "" Then Exit Do
            ReDim Preserve QID(n)
            ReDim Preserve QNM(n)
            QID(n) = n
            QNM(n) = Str1
            n = n + 1
        Loop
    End Sub

    ''' <summary>
    ''' Returns True for error numbers the caller may silently resume past, and False after
    ''' reporting any other number. Case 3055 shows an invalid-file-name message; every unlisted
    ''' number gets the generic error report.
    ''' </summary>
    Public Function Resume_AfterError(eNumb As Integer, eDescr As String, Optional ByVal sCallingProc As String = "") As Boolean
        Resume_AfterError = False
        If String.IsNullOrEmpty(sCallingProc) Then sCallingProc = "Resume_AfterError"

        Select Case eNumb
            ' These cases have empty bodies, and VB does not fall through, so they go straight to
            ' the True result.
            Case 91, 53, 3112

            Case 5, 3010, 3061, 3375, 3204, 3211, 3262, 3380
                'Err (3010) Description: `Table ''TempOutVals'' already exists.'

            Case 3055 'When folders are read on CD

                ErrBeep()
                ShowError("Invalid file name!", sCallingProc)
                Exit Function

            Case Else
                ShowErrorVBW(sCallingProc, "")
                Exit Function
        End Select

        Resume_AfterError = True
    End Function


    ''' <summary>
    ''' Shows a progress message with the balance interval and saves the history record when the
    ''' history exists, returning True in that case. The previous G_Text, the message bar and the
    ''' cursor are restored on every exit through the label.
    ''' </summary>
    Public Function IsHistRecSaved(Frm As Form, Optional ImportsOnly As Boolean = False) As Boolean

        On Error GoTo Err_Renamed

        CursorWait2Current()
        Dim StrS As String = G_Text
        G_Text = Msg(MsgNum.UpdateHist2, -1)
        Dim Str7 As String = GetBalInterval2(BDT.BalTime2) & " ..."
        ' The import form shows the interval in its own test.Variable field instead of the message
        ' bar, and G_Text is emptied for it.
        If Not IsNothing(Frm) AndAlso Frm.Name = "frmImp2" Then
            MessBar(Frm, "", MessBarType.Regular)
            frmImp2.test.Variable = " " & Str7
            G_Text = ""
        Else
            MessBar(Frm, G_Text & " " & Str7, MessBarType.Regular)
        End If

        If IsHistCreated() Then
            SaveHistRec(ImportsOnly)
            IsHistRecSaved = True
        End If

Err_Renamed:
        If Err.Number Then
            ' Resume Next continues after the failing statement, so a tolerated error still
            ' reaches the cleanup below.
            If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        End If

        G_Text = StrS
        MessBar(Frm, "", MessBarType.Regular)
        CursorDefault2Current()
    End Function

    Public Sub SaveHistRecEnBlock(ByVal ImportsOnly As Boolean)
        'Balance is valid, get info from memory, create table, fill rows
        If SQL.HServer <> "" Then Exit Sub
        If Not BDT.Solved AndAlso Not ImportsOnly Then Exit Sub

        If HDB.Ole Is Nothing Then Exit Sub
        If HDB.Ole.State = ConnectionState.Open Then
        Else : HDB.Ole.Open()
        End If

        If HDB.Ole.State = ConnectionState.Open Then
        Else : Exit Sub
        End If

        ' Dtm.start and Dtm.Finish time the row preparation and the adapter update separately.
        Dtm.start = Now
        CursorWait2Current()

        Dim oVerArray(,) As Object = Nothing
        Dim VCount As Integer = RetrieveTaskParams(oVerArray)
        If oVerArray.Length = 0 Then
            CursorDefault2Current()
            Exit Sub
        End If

        Dim s As String = ""

        Dim dtHist As DataTable
        ' SaveTableHIST makes sure every variable has a HIST row and returns HIST, whose COUNT
        ' column becomes the IDX of each variable in HIST2.
        SaveTableHIST(HDB.Ole, dtHist, False)
        If dtHist Is Nothing Then HDB.Ole.Close() : Exit Sub

        s = "Reading HIST2"
        Dim strTime As String = Left(BDT.BalTime2, 16)
        Dim myDate As DateTime = GetWinDateTime(strTime, True)
        Dim begDTM As DateTime = GetBegDtm(myDate)
        Dim strDTM As String = GetHistDateTimeStr(begDTM)
        Dim cd As Integer = BDT.BalStep
        ' All HIST2 rows for this begin time and balance step are loaded once, so each variable
        ' below is matched in memory rather than by a query per row.
        Dim strSql As String = "select * from HIST2 where DTM=" & strDTM & " AND CD=" & cd & " "
        Dim da As New System.Data.OleDb.OleDbDataAdapter()
        da.SelectCommand = New System.Data.OleDb.OleDbCommand(strSql)
        da.SelectCommand.Connection = HDB.Ole
        Dim ds2 As New DataSet()
        Try
            da.Fill(ds2)
        Catch ex As Exception
            CursorDefault2Current()
            MsgBox(ex.Message)
            HDB.Ole.Close()
            Exit Sub
        End Try
        Dim RCount2 As Integer = ds2.Tables(0).Rows.Count

        ' blnResExcluded becomes True when GetMinQ exceeds 999 (it is then capped at 999) or reaches a
        ' positive SLV.StatusMax. It is passed to ProvideImbals and also stops rows of types HTC,
        ' Q, RE and IMB from being inserted or updated.
        Dim blnResExcluded As Boolean = False
        Dim QMin As Double = GetMinQ()
        ' For example, a QMin of 1500 is capped to 999 and sets the flag; with StatusMax 50, a
        ' QMin of 60 sets it and a QMin of 40 does not.
        If QMin > 999 Then QMin = 999 : blnResExcluded = True 'Prevent imbalance row
        If SLV.StatusMax > 0 Then If QMin >= SLV.StatusMax Then blnResExcluded = True 'Make sure imbals are processed
        Dim oImbalsArray(,) As Object = {}
        ProvideImbals(blnResExcluded, oImbalsArray)
        ' Imbalance rows are appended to the task parameters, so one lookup table serves both.
        oVerArray = MergeMatrices(oVerArray, oImbalsArray, False)
        CursorDefault2Current()

        Dim QType As String = ""
        Dim QID As Integer = 0
        Dim CID As Integer = 0
        Dim QNM As String = ""
        Dim CNM As String = ""
        Dim InsertCount As Integer = 0
        Dim UpdateCount As Integer = 0

        s = "Updating HIST2"
        For n = 0 To dtHist.Rows.Count - 1
            Dim dsrow As DataRow = dtHist.Rows(n)

            Dim idx2 As Integer
            ' A null COUNT is used as IDX 0.
            If dsrow("COUNT").Equals(DBNull.Value) Then
                idx2 = 0
            Else
                idx2 = CInt(dsrow("COUNT"))
            End If
            QType = dsrow(fldQTP).ToString
            QID = dsrow(fldQID)
            CID = dsrow(fldCID)
            QNM = dsrow(fldQNM).ToString
            CNM = dsrow(fldCNM).ToString

            Dim QUT As String = ""
            Dim MTP As String = ""
            Dim MVAL As Double = 0
            Dim RVAL As Double = 0
            Dim MERR As Double = 0
            Dim MTAG As String = ""
            Dim rval1 As Integer = 0
            ' The lookup key depends on the type: QMin rows use the type as name plus its
            ' description, imbalance rows use the CID as text, and C rows use the stream ID
            ' reached through BDT.MS.
            Select Case QType
                Case tabQMin
                    QNM = QType
                    CNM = GetQminDesc(QID)
                Case tabImbal
                    CNM = CID.ToString
                Case "C"
                    QNM = BDT.Strm.ID(BDT.MS(QID))
            End Select

            ' C rows are looked up only when BDT.C.n exceeds 1; otherwise rval1 stays 0, which is
            ' also the not-found result.
            If QType <> "C" OrElse BDT.C.n > 1 Then rval1 = GetValArrayRow(1, QType, QNM, CNM, oVerArray)
            If rval1 > 0 Then
                ' Columns read from the matched row: 3 type, 4 measured value, 6 reconciled value,
                ' 7 error, 8 unit, 9 tag.
                If Not IsAppDbl(oVerArray(rval1, 4), MVAL) Then
                End If
                If Not IsAppDbl(oVerArray(rval1, 6), RVAL) Then
                End If
                If Not IsAppDbl(oVerArray(rval1, 7), MERR) Then
                End If
                MTP = oVerArray(rval1, 3).ToString
                QUT = oVerArray(rval1, 8).ToString
                MTAG = oVerArray(rval1, 9).ToString
                ' A unit written in brackets is reduced with GetSubstring on the bracket
                ' delimiters, and a unit starting with % is cut to its first character.
                If QUT.Trim.StartsWith("[") Then QUT = GetSubstring(QUT, "[", "]", 0, 0).Trim
                If QUT.Trim.StartsWith("%") Then QUT = Left(QUT, 1)
            Else
                If QType = "C" Then
                    'For imbalance tracking:
                    Dim qid1 As Integer = QID
                    ' With a single C component and no lookup row, a fixed fraction row is
                    ' written: unit BDT.U.Conc, a value from RecalcC of 100 % into that unit, a
                    ' reconciled value equal to the measured one, and error 0.
                    If BDT.C.n = 1 Then
                        MTP = ValTP.f
                        QUT = BDT.U.Conc
                        MVAL = RecalcC("%", BDT.U.Conc, 100)
                        RVAL = MVAL
                        MERR = 0.0#
                        MTAG = ""
                    ElseIf qid1 = BDT.MS(qid1) Then 'Terminal with imb or pr or mvar change
                        QType = QType
                    Else
                        QType = QType
                    End If
                Else
                    QType = QType
                End If
            End If

            ' Finds this variable's HIST2 row for the same time and step among the rows read
            ' above.
            Dim In1 As String = "IDX=" & idx2 & " AND DTM=" & strDTM &
              " AND CD=" & cd & " "
            Dim ftrRows1() As DataRow = ds2.Tables(0).Select(In1)

            ' In import mode only rows without a tag are written; without ImportsOnly every row
            ' qualifies.
            Dim InsertNew As Boolean = Not ImportsOnly OrElse MTAG = ""

            ' HTC, Q, RE and IMB rows are additionally skipped when blnResExcluded is set.
            If QType = "HTC" OrElse QType = "Q" OrElse QType = tabRExtent OrElse QType = tabImbal Then
                InsertNew = InsertNew And Not blnResExcluded
            End If

            If InsertNew Then
                ' With no stored row a new one is added to ds2; otherwise the first match is
                ' overwritten. Both only change ds2 in memory until da.Update.
                If ftrRows1.Length = 0 Then
                    Dim nrow As DataRow
                    nrow = ds2.Tables(0).NewRow
                    ' A failure while setting a field is swallowed, and the row is still added
                    ' with the fields set so far.
                    Try
                        nrow(fldIDX) = idx2
                        nrow(fldDTM) = begDTM
                        nrow(fldCD) = BDT.BalStep

                        nrow(fldQUT) = QUT
                        nrow(fldMTP) = MTP
                        nrow(fldMVAL) = MVAL
                        nrow(fldRVAL) = RVAL
                        nrow(fldMTAG) = MTAG

                        ' Rows of type ValTP.n store no measured value or error; for other types
                        ' MERR is written only when column 7 of the matched row is not Nothing.
                        If MTP = ValTP.n Then
                            nrow(fldMVAL) = DBNull.Value
                            nrow(fldMERR) = DBNull.Value
                        Else
                            If Not IsNothing(oVerArray(rval1, 7)) Then nrow(fldMERR) = MERR
                        End If
                    Catch ex As Exception
                        InsertCount = InsertCount
                    End Try
                    ds2.Tables(0).Rows.Add(nrow)
                    InsertCount = InsertCount + 1
                Else
                    Try
                        ftrRows1(0)(fldIDX) = idx2
                        ftrRows1(0)(fldDTM) = begDTM
                        ftrRows1(0)(fldCD) = BDT.BalStep

                        ftrRows1(0)(fldQUT) = QUT
                        ftrRows1(0)(fldMTP) = MTP
                        ftrRows1(0)(fldMVAL) = MVAL
                        ftrRows1(0)(fldRVAL) = RVAL
                        ftrRows1(0)(fldMERR) = MERR
                        ftrRows1(0)(fldMTAG) = MTAG

                        If MTP = ValTP.n Then
                            ftrRows1(0)(fldMVAL) = DBNull.Value
                            ftrRows1(0)(fldMERR) = DBNull.Value
                        Else
                            ' On update, a missing error clears the stored MERR rather than
                            ' keeping the old value.
                            If IsNothing(oVerArray(rval1, 7)) Then ftrRows1(0)(fldMERR) = DBNull.Value
                        End If
                    Catch ex As Exception
                        UpdateCount = UpdateCount
                    End Try
                    UpdateCount = UpdateCount + 1
                End If
            End If
        Next

        Dtm.Finish = Now
        Dim s2 As String = GetTimeSpan(Dtm.start, Dtm.Finish, 0)
        Dtm.start = Now
        Try
            ' The command builder derives insert and update statements from the select, so one
            ' Update call writes every added and changed HIST2 row; s names the stage in the error
            ' message.
            Dim cb As New System.Data.OleDb.OleDbCommandBuilder(da)
            da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey
            cb.GetUpdateCommand()
            da.UpdateCommand = cb.GetUpdateCommand()
            da.Update(ds2)
        Catch ex As Exception
            ErrBeep()
            MsgBox(s & vbCrLf & ex.Message, MsgBoxStyle.Critical, "SaveHistRecEnBlock")
        End Try
        CursorDefault2Current()

        Dtm.Finish = Now
        s2 = GetTimeSpan(Dtm.start, Dtm.Finish, 0)
        ' The connection is closed after the batch, whether or not the update succeeded.
        HDB.Ole.Close()
    End Sub

    ''' <summary>
    ''' Loads all of HIST, adds a row for each QTP, QID and CID from ListHistVars that has none,
    ''' writes the additions back, then reads HIST again. dtHist is Nothing when cnnHist is Nothing
    ''' or HIST cannot be read.
    ''' </summary>
    Public Sub SaveTableHIST(ByVal cnnHist As OleDbConnection, ByRef dtHist As DataTable, Optional ShowError As Boolean = False)
        dtHist = Nothing
        If cnnHist Is Nothing Then Exit Sub

        'Check if all values are saved in HIST, (lack of lookup table row is consistent, yet common)
        Dim Sql As String = "select * from HIST "
        Dim da As New System.Data.OleDb.OleDbDataAdapter()
        da.SelectCommand = New System.Data.OleDb.OleDbCommand(Sql)
        da.SelectCommand.Connection = cnnHist
        Dim ds As New DataSet()
        Try
            ' A read failure leaves dtHist Nothing, which makes SaveHistRecEnBlock close the
            ' connection and stop.
            da.Fill(ds)
        Catch ex As Exception
            CursorDefault2Current()
            If ShowError Then MsgBox("Table HIST reading" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "SaveTableHIST")
            Exit Sub
        End Try

        Dim dtHist1 As DataTable = ds.Tables(0)
        Dim RCount As Integer = dtHist1.Rows.Count
        Dim oHist1(,) As Object = {}
        ListHistVars(oHist1)
        ' ListHistVars columns: 0 type, 1 QID, 2 name, 3 CID, 4 component name.
        For nh1 As Integer = 0 To oHist1.GetUpperBound(0)
            Dim QTP1 As String = oHist1(nh1, 0).ToString
            Dim QID1 As Integer = CInt(oHist1(nh1, 1))
            Dim CID1 As Integer = CInt(oHist1(nh1, 3))
            Dim In1 As String = "QTP='" & QTP1 & "' AND QID=" & QID1 & " AND CID=" & CID1 & " "
            ' Select also sees rows added earlier in this loop, so a variable listed twice gets
            ' only one new row.
            Dim ftrRows1() As DataRow = ds.Tables(0).Select(In1)
            If ftrRows1.Length = 0 Then
                Dim nrow As DataRow
                nrow = ds.Tables(0).NewRow
                nrow(fldQTP) = QTP1
                nrow(fldQID) = QID1
                nrow(fldQNM) = oHist1(nh1, 2)
                nrow(fldCID) = CID1
                nrow(fldCNM) = oHist1(nh1, 4)


                ds.Tables(0).Rows.Add(nrow)
            End If
        Next

        ' A failed update is only reported; the method still reads HIST again and returns what is
        ' stored.
        Try
            Dim cb As New System.Data.OleDb.OleDbCommandBuilder(da)
            da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey
            cb.GetUpdateCommand()
            da.UpdateCommand = cb.GetUpdateCommand()
            da.Update(ds)
        Catch ex As Exception
            ErrBeep()
            If ShowError Then MsgBox("Table HIST update" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "SaveTableHIST")
        End Try

        ' Rows added locally carry no COUNT, which callers use as IDX, so the stored rows are read
        ' again instead of returning the in-memory table.
        Dim da1 As New System.Data.OleDb.OleDbDataAdapter()
        da1.SelectCommand = New System.Data.OleDb.OleDbCommand(Sql)
        da1.SelectCommand.Connection = cnnHist
        Dim ds1 As New DataSet()
        da1.SelectCommand = New System.Data.OleDb.OleDbCommand(Sql)
        da1.SelectCommand.Connection = cnnHist
        Try
            da1.Fill(ds1)
        Catch ex As Exception
            CursorDefault2Current()
            If ShowError Then MsgBox("Table HIST row numbers" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "SaveTableHIST")
            Exit Sub
        End Try

        dtHist = ds1.Tables(0)
        RCount = dtHist.Rows.Count
    End Sub
End Module
End Namespace
