' Builds day-by-day date arrays for a history span and reads stored history rows into grids for
' spreadsheet export and trend plots, converting values through GetRecalcValue. CreateHistDates
' finds the span and CreateHistDates2 fills the arrays. ReadForExcel and ReadForTrend each load a
' snapshot into HDB.Dst and walk it once, opening a new output row whenever the timestamp changes.
' The remaining helpers resolve the history task index, connect to server storage, and build SQL
' fragments whose dialect depends on whether SQL.HServer is empty: a file-based form with
' #-delimited dates and DATESERIAL, or a server form with quoted dates and CONVERT.
' IsStrmConvenient works on the shared BDT state and restores it from a clone when it finishes.
Imports System.Data.OleDb
Imports System.Diagnostics.Eventing
Imports System.IO

Namespace Torlafen.Net
Partial Module M58_History

    ''' <summary>
    ''' Fills the DHCR date arrays for either a fixed window ending yesterday (wMode 8) or the span
    ''' between the lowest and highest dates found in history.
    ''' </summary>
    Public Sub CreateHistDates()

        Dim InitDat As Date, LastDat As Date, HFirstDat As Date
        Dim ustrHFirstDat As String = "", ustrHLastDat As String = ""

        ' Resetting to a single element first means that, if history is closed or empty, callers
        ' see no dated entries, because CreateHistDates2 starts its data at index 1.
        ReDim DHCR.DT(0)
        ReDim DHCR.TM(0)
        ReDim DHCR.RM(0)

        If PAR.wMode = 8 Then
            'Evaluate initial Date from History/Spreadsheets (Ranges for Recon.Net)
            LastDat = DateAdd(DateInterval.Day, -1, Now.Date)
            ' The start is found by applying GetMonth1st twice, the second time from the day
            ' before the first result, so the window reaches into the month before yesterday's
            ' month.
            InitDat = GetMonth1st(LastDat, 0)
            InitDat = GetMonth1st(DateAdd(DateInterval.Day, -1, InitDat), 0)
            CreateHistDates2(InitDat, LastDat)
        Else

            If Not IsHistOpen() Then
                ErrBeep()
                Exit Sub
            End If

            HDB.Sql = GetHistHighestDateSQL()
            ustrHLastDat = ""
            ReadScalar(HDB.Ole, HDB.Sql, ustrHLastDat, "")

            ' ReadScalar leaves the string empty when it finds nothing, and then no dates are
            ' built.
            If ustrHLastDat <> "" Then
                LastDat = DateValue(ustrHLastDat)

                HDB.Sql = GetHistLowestDateSQL()
                ustrHFirstDat = ""
                ReadScalar(HDB.Ole, HDB.Sql, ustrHFirstDat, "")

                If ustrHFirstDat <> "" Then
                    HFirstDat = DateValue(ustrHFirstDat)

                    InitDat = DateSerial(Year(HFirstDat), Month(HFirstDat), HFirstDat.Day)

                    CreateHistDates2(InitDat, LastDat)
                End If

            End If

        End If


    End Sub
    ''' <summary>
    ''' Slot r holds StartDate plus r-1 days and slot 0 stays unused. Example: StartDate 1 Jan and
    ''' LastDate 3 Jan give a DateDiff of 2, so uBd is 3 and slots 1..3 hold 1, 2 and 3 Jan. When
    ''' LastDate is the day before StartDate, uBd is 0 and the loop does not run.
    ''' </summary>
    Public Sub CreateHistDates2(ByVal StartDate As Date, ByVal LastDate As Date)

        Dim r As Integer, uBd As Integer, curDate As String
        Dim HDT As Date

        uBd = DateDiff(DateInterval.Day, StartDate, LastDate) + 1
        ReDim DHCR.DT(uBd)
        ReDim DHCR.TM(uBd)
        ReDim DHCR.RM(uBd)

        uBd = UBound(DHCR.DT)
        For r = 1 To uBd
            HDT = DateAdd(DateInterval.Day, r - 1, StartDate)
            DHCR.TM(r) = HDT
            ' Each day is kept twice: as a Date in TM and as the GetAppDate string in DT. RM is
            ' cleared.
            curDate = GetAppDate(HDT)
            DHCR.DT(r) = curDate
            DHCR.RM(r) = ""
        Next

    End Sub

    ''' <summary>
    ''' Writes into utpEX one row per distinct timestamp and one column per item mapped through .ID.
    ''' ArrM and ArrR get measured and reconciled values, DTM1 gets the timestamp and ValT gets the
    ''' minute offset from InitDate.
    ''' </summary>
    Public Sub ReadForExcel(ByVal InitDate As Date, ByVal LastDate As Date, ByVal QTP As String, ByVal QID As Integer, ByVal CID As Integer, ByVal QLimit As Double, ByRef utpEX As TypeEX)

        Dim uBndX As Integer, uBndY As Integer
        Dim R1 As Integer, R2 As Integer, i As Integer, j As Integer
        Dim rowCount As Integer
        Dim HstRVW As DataView

        Dim strHUnit As String = ""
        Dim strQnm As String = ""
        Dim MeasVal As Double, ReconVal As Double
        Dim HisDate As Date, aDate As Date, iDate As Date, CurDat As Date

        If Not IsHistOpen() Then Exit Sub

        On Error GoTo Err_Renamed

        aDate = DateSerial(1, 1, 1)

        HDB.Sql = GetHist2ExcelSQL(InitDate, LastDate, QTP, QID, CID, QLimit)
        HDB.Dst = GetHistSnap(HDB.Sql, rowCount)

        ' An empty result jumps straight to cleanup. Err.Number is 0 there, so nothing is logged
        ' and utpEX stays unchanged.
        If rowCount = 0 Then GoTo Err_Renamed

        With utpEX
            .InitDate = InitDate
            iDate = .InitDate
            ' Starting at -1 makes the first dated row open row 0 through the R1 < 0 test.
            R1 = -1
            ' The row estimate is the minutes in the span divided by BalStep. For example, 1440
            ' minutes with BalStep 60 gives 24. The arrays are grown further below if more rows
            ' arrive.
            uBndY = DateDiff(DateInterval.Minute, InitDate, GetEndDtm(LastDate)) \ BDT.BalStep
            RedimExcArrays(uBndY, UBound(.ArrM, 2), utpEX)

            '*********************************************

            HstRVW = New DataView(HDB.Dst.Tables(0))
            For Each HstROV As DataRowView In HstRVW
                If Not HstROV.Row.Item(fldQNM).Equals(DBNull.Value) Then
                    strQnm = CStr(HstROV.Row.Item(fldQNM))
                End If
                If Not HstROV.Row.Item(fldDTM).Equals(DBNull.Value) Then
                    HisDate = CDate(HstROV.Row.Item(fldDTM))
                    CurDat = GetEndDtm(HisDate)
                    ' R2 is the gap in minutes to the previous row's timestamp. Rows share an
                    ' output row only when they arrive one after another with equal times, so the
                    ' grouping relies on the ordering of the query result.
                    R2 = DateDiff(DateInterval.Minute, iDate, HisDate)
                    If R2 <> 0 Or R1 < 0 Then
                        R1 = R1 + 1
                        If R1 > uBndY Then
                            uBndY = R1
                            RedimExcArrays(uBndY, UBound(.ArrM, 2), utpEX)
                        End If
                        .ValT(R1) = DateDiff(DateInterval.Minute, .InitDate, HisDate)
                    End If

                    i = If(Not HstROV.Row.Item(fldQID).Equals(DBNull.Value), CInt(HstROV.Row.Item(fldQID)), 0)
                    j = If(Not HstROV.Row.Item(fldCID).Equals(DBNull.Value), CInt(HstROV.Row.Item(fldCID)), 0)
                    strHUnit = If(Not HstROV.Row.Item(fldQUT).Equals(DBNull.Value), CStr(HstROV.Row.Item(fldQUT)), "")
                    ' When uBndX stays -1, the row's values are dropped but iDate still advances.
                    uBndX = -1
                    If i <= UBound(.ID) Then
                        uBndX = .ID(i)
                    End If
                    ' When a single item is requested (QID > 0) and the row carries a CID, the
                    ' column comes from the CID mapping instead of the QID one.
                    If QID > 0 And j > 0 Then
                        If j <= UBound(.ID) Then
                            uBndX = .ID(j)
                        End If
                    End If
                    If uBndX >= 0 Then
                        If uBndX > UBound(.ArrM, 2) Then RedimExcArrays(uBndY, uBndX, utpEX)

                        If Not HstROV.Row.Item(fldMVAL).Equals(DBNull.Value) Then
                            MeasVal = GetRecalcValue(QTP, i, strHUnit, CDbl(HstROV.Row.Item(fldMVAL)))
                            ' Values are stored as Single-precision strings, which keeps only
                            ' about seven significant digits.
                            .ArrM(R1, uBndX) = CSng(MeasVal).ToString()
                        End If

                        If Not HstROV.Row.Item(fldRVAL).Equals(DBNull.Value) Then
                            ReconVal = GetRecalcValue(QTP, i, strHUnit, CDbl(HstROV.Row.Item(fldRVAL)))
                            .ArrR(R1, uBndX) = CSng(ReconVal).ToString()
                        End If

                        .DTM1(R1, uBndX) = HisDate

                    End If

                    iDate = HisDate
                End If
            Next
            '*********************************************

        End With

' This label is reached both by falling through and by an error jump. Only the error path has a
' non-zero Err.Number, and it logs the last item name and date read.
Err_Renamed:
        If Err.Number Then
            ShowDebug("ReadForExcel_" & strQnm & "_" & Str(HisDate), Err.Description)
        End If

        HDB.Dst = Nothing
    End Sub
    ''' <summary>
    ''' Fills TR(intVar).Arr with one column per distinct timestamp. Row 0 holds minutes from
    ''' InitDate, row 1 the measured value, row 2 the reconciled value and row 3 the timestamp.
    ''' PointCount is then set to the number of columns.
    ''' </summary>
    Public Sub ReadForTrend(ByVal InitDate As Date, ByVal LastDate As Date, ByVal QLimit As Double, ByVal intVar As Integer)
        Dim rowCount As Integer
        Dim R1 As Integer, R2 As Integer
        Dim HstRVW As DataView
        Dim HisDate As Date, curDat As Date, iDate As Date
        Dim VarVal As Double, recVar As Double
        Dim strHUnit As String = ""
        Dim MTP As String

        Dim QTP As String
        Dim QID As Integer
        Dim CID As Integer

        ' The handler is set before the IsHistOpen check, but that early exit skips the
        ' CloseHistory call at the end.
        On Error GoTo Err_Renamed

        If Not IsHistOpen() Then Exit Sub

        QTP = TR(intVar).QTP
        QID = TR(intVar).QID
        CID = TR(intVar).CID

        ' For type "S", the stream symbol from GetStrmSymbol replaces QTP before both the SQL and
        ' the unit recalculation.
        If QTP = "S" Then
            'for variables here, stream number is needed
            QTP = GetStrmSymbol(QID)
        End If

        HDB.Sql = GetHist2TrendSQL(InitDate, LastDate, QTP, QID, CID, QLimit)
        HDB.Dst = GetHistSnap(HDB.Sql, rowCount)

        If rowCount = 0 Then GoTo Err_Renamed

        With TR(intVar)
            iDate = InitDate
            R1 = -1

            HstRVW = New DataView(HDB.Dst.Tables(0))
            For Each HstROV As DataRowView In HstRVW

                If Not HstROV.Row.Item(fldDTM).Equals(DBNull.Value) Then
                    HisDate = CDate(HstROV.Row.Item(fldDTM))
                    curDat = GetEndDtm(HisDate)

                    ' If a row's date is null, HisDate and R2 keep the previous row's values, so
                    ' the new-row test below reuses them.
                    R2 = DateDiff(DateInterval.Minute, iDate, HisDate)

                End If

                If R2 <> 0 Or R1 < 0 Then
                    R1 = R1 + 1

                    ' ReDim Preserve can only grow the last dimension, which is why points run
                    ' along dimension 2 and grow by one per new timestamp.
                    ReDim Preserve .Arr(3, R1)
                    .Arr(0, R1) = DateDiff(DateInterval.Minute, InitDate, HisDate)
                    .Arr(3, R1) = HisDate

                End If

                strHUnit = If(Not HstROV.Row.Item(fldQUT).Equals(DBNull.Value), CStr(HstROV.Row.Item(fldQUT)), "")

                MTP = If(Not HstROV.Row.Item(fldMTP).Equals(DBNull.Value), CStr(HstROV.Row.Item(fldMTP)), "")

                If Not HstROV.Row.Item(fldMVAL).Equals(DBNull.Value) Then
                    VarVal = GetRecalcValue(QTP, QID, strHUnit, CDbl(HstROV.Row.Item(fldMVAL)))
                    .Arr(1, R1) = VarVal
                    ' ExpIdx 1 blanks measured values and ExpIdx 0 blanks reconciled ones, so only
                    ' one series is kept when either flag is set.
                    If HST.ExpIdx = 1 Then
                        .Arr(1, R1) = Nothing
                    End If
                End If

                If Not HstROV.Row.Item(fldRVAL).Equals(DBNull.Value) Then
                    recVar = GetRecalcValue(QTP, QID, strHUnit, CDbl(HstROV.Row.Item(fldRVAL)))
                    .Arr(2, R1) = recVar
                    ' If a row has a reconciled value, its measured value is kept only when MTP is
                    ' ValTP.M or ValTP.f.
                    If MTP <> ValTP.M And MTP <> ValTP.f Then
                        .Arr(1, R1) = Nothing
                    End If
                    If HST.ExpIdx = 0 Then
                        .Arr(2, R1) = Nothing
                    End If
                End If

                iDate = HisDate
            Next

            ' This is not reached when the result is empty, so PointCount then keeps its earlier
            ' value.
            .PointCount = R1 + 1
        End With

Err_Renamed:
        If Err.Number Then
            ShowErrorVBW("ReadForTrend", "")
        End If

        ' History is closed on every path that got past IsHistOpen, including an empty result and
        ' an error.
        CloseHistory(False)
    End Sub
    ''' <summary>
    ''' Imbalance values are converted using the mass-flow table unless their unit is "%". Type "V"
    ''' is returned unchanged, and every other type is converted with its own QTP. Example: an
    ''' imbalance stored in "%" comes back as oldVal.
    ''' </summary>
    Public Function GetRecalcValue(ByVal QTP As String, ByVal QID As Integer, ByVal strHistUnit As String, ByVal oldVal As Double) As Double
        'get recalculated value

        GetRecalcValue = oldVal

        If QTP = tabImbal Then
            'change for imbalance but not for %
            If strHistUnit <> "%" Then
                GetRecalcValue = RecalcToTaskUnits(tabMFlows, strHistUnit, oldVal, QID)
            End If
        Else
            'change Vars and Flows to task Unit
            If QTP <> "V" Then
                GetRecalcValue = RecalcToTaskUnits(QTP, strHistUnit, oldVal, QID)
            End If
        End If
    End Function
    ''' <summary>
    ''' Replaces the minute offsets in row 0 with GetEndDtm of each column's timestamp from row 3.
    ''' Row 3 itself is written back unchanged.
    ''' </summary>
    Public Sub CalcXAxis(ByVal XUnit As String, ByVal intTrend As Integer)

        Dim InitDat As Date, EndDat As Date
        Dim y As Integer, uBndX As Integer

        '...Basis-ValT & time
        With TR(intTrend)
            uBndX = UBound(.Arr, 2)
            For y = 0 To uBndX
                InitDat = CDate(.Arr(3, y))
                EndDat = GetEndDtm(InitDat)
                .Arr(0, y) = EndDat
                .Arr(3, y) = InitDat
            Next
        End With

    End Sub

    ''' <summary>
    ''' The delete result is ignored. GetMaxVariantID is read only after the delete, and the update
    ''' SQL runs only when VID differs from that maximum.
    ''' </summary>
    Public Sub DeleteHistVariant(ByVal VID As Integer)
        Dim MaxVID As Integer
        Dim bl As Boolean

        Dim sqlx As String
        sqlx = GetDeleteHist2VariSQL(VID)
        If ExecuteDML(HDB.Ole, sqlx, True) Then
        End If

        MaxVID = GetMaxVariantID(bl)
        If VID = MaxVID Then Exit Sub

        sqlx = GetUpdateHist2VariSQL(VID)
        If ExecuteDML(HDB.Ole, sqlx, True) Then
        End If

    End Sub

    ''' <summary>
    ''' Returns HDB.TaskIdx when it is non-zero and TaskName equals WRK.JustName. Otherwise it looks
    ''' the name up on server connection 1 and inserts the task when CreateIt is set. Without a
    ''' server it returns 0. The result is not written back to HDB.TaskIdx here.
    ''' </summary>
    Public Function GetHistTaskCounter(ByVal TaskName As String, Optional ByVal TaskDesc As String = "", Optional ByVal TaskPref As String = "", Optional ByVal CreateIt As Boolean = True) As Integer

        Dim tidx As Integer

        tidx = HDB.TaskIdx

        '...Only if wrong task or taskidx is zero
        If tidx = 0 Or TaskName <> WRK.JustName Then
            If SQL.HServer = "" Then
                tidx = 0
            Else
                If HDB.Server.n > 0 AndAlso HDB.Server.Ole(1) IsNot Nothing Then
                    HDB.Ole = HDB.Server.Ole(1)
                    tidx = GetHistTaskCounter2(TaskName)
                    If tidx = 0 Then
                        If CreateIt Then
                            If IsHistTaskInserted(TaskName, TaskDesc, TaskPref) Then
                                tidx = GetHistTaskCounter2(TaskName)
                            Else
                                'ERROR
                            End If
                        Else
                            'just for ease of finding in case of breakpoint
                        End If
                    End If
                Else
                    Dim Mess As String = ""
                    ' When no connection exists yet, the storage is set up first and the function
                    ' calls itself. Because HDB.Server.n is then 1 and Ole(1) is set, the
                    ' recursive call takes the lookup branch and does not recurse again.
                    If Not IsHistStorageDefined("SQL", SQL.HServer, Mess) Then
                        tidx = 0
                    Else
                        HDB.Ole = HDB.Server.Ole(1)
                        If HDB.Server.Ole(1) IsNot Nothing Then
                            tidx = GetHistTaskCounter(TaskName, TaskDesc, TaskPref, CreateIt)
                        End If
                    End If
                End If
            End If
        End If

        Return tidx

    End Function
    Public Function GetHistTaskCounter2(ByVal TaskName As String) As Integer

        Dim TaskIdx As Integer
        Dim sqly As String
        Dim oky As Boolean
        Dim rtval As String

        TaskIdx = 0
        If SQL.HServer <> "" And HDB.Ole IsNot Nothing Then
            oky = False
            sqly = GetHist1TaskCounterSQL(TaskName)
            ' oky reports whether a value came back. Val turns non-numeric text into 0, so 0 means
            ' the task was not found.
            rtval = RetrieveStrValue(HDB.Ole, sqly, False, oky)
            If oky Then
                TaskIdx = CInt(Val(rtval))
            End If
        End If

        Return TaskIdx

    End Function
    ''' <summary>
    ''' Returns False by default when the insert fails.
    ''' </summary>
    Public Function IsHistTaskInserted(ByVal TaskName As String, ByVal TaskDesc As String, ByVal TaskPref As String) As Boolean
        Dim sqly As String
        sqly = GetInsertHist1SQL(TaskName, TaskDesc, TaskPref)
        If ExecuteDML(HDB.Ole, sqly, False) Then
            IsHistTaskInserted = True
        Else
            'ERROR
        End If
    End Function
    ''' <summary>
    ''' On a server, table names get the "RECON" prefix, so "X" becomes "RECONX". File-based names
    ''' are left unchanged.
    ''' </summary>
    Public Function HTab(ByVal strHistTab As String) As String

        HTab = strHistTab
        If SQL.HServer <> "" Then
            HTab = "RECON" & strHistTab
        End If
    End Function
    ''' <summary>
    ''' Example: TabID "T" and TaskIdx 5 give "WHERE T.TID=5 ". Trim removes the leading space that
    ''' Str adds to positive numbers. File-based history gets no task filter.
    ''' </summary>
    Public Function GetWhereTask(ByVal TabID As String, ByVal TaskIdx As Integer) As String
        If SQL.HServer = "" Then
            GetWhereTask = ""
        Else
            Dim strTask As String
            strTask = Trim(Str(TaskIdx))
            If TabID <> "" Then
                GetWhereTask = "WHERE " & TabID & ".TID=" & strTask & " "
            Else
                GetWhereTask = "WHERE TID=" & strTask & " "
            End If
        End If
    End Function
    ''' <summary>
    ''' Builds the same TID condition as GetWhereTask, but with a trailing AND so it can be put in
    ''' front of other conditions inside an existing WHERE.
    ''' </summary>
    Public Function GetWhatTask(ByVal TabID As String, ByVal TaskIdx As Integer) As String
        If SQL.HServer = "" Then
            GetWhatTask = ""
        Else
            Dim strTask As String
            strTask = Trim(Str(TaskIdx))
            If TabID <> "" Then
                GetWhatTask = " " & TabID & ".TID=" & strTask & " AND "
            Else
                GetWhatTask = " " & "TID=" & strTask & " AND "
            End If
        End If
    End Function
    ''' <summary>
    ''' Rebuilds HDB.Server from SRC_Init, finds SrcID among the sources of type SrcTP, and opens
    ''' that server. If the RECONHIST table is present, it copies the source into slot 1 and logs
    ''' in. It returns True only when that login succeeds, and it sets Mess when the table or the
    ''' server is missing.
    ''' </summary>
    Public Function IsHistStorageDefined(ByVal SrcTP As String, ByVal SrcID As String, Optional ByRef Mess As String = "") As Boolean
        Dim p As Integer = 0
        Dim DBSourceName As String
        IsHistStorageDefined = False
        HDB.Server = CloneObj(SRC_Init)
        Mess = ""
        If SrcID = "" Then
            Exit Function
        Else
            ReadSources(SrcTP, "")
            If src.n = 0 Then
                Exit Function
            End If
            ' GetVectorIdx returns 0 when SrcID is not listed, and that ends the function with
            ' False.
            p = GetVectorIdx(1, SrcID, src.ID)
            If p = 0 Then
                Exit Function
            Else
                ' When HDB.Accessible is False, no connection is attempted and the result stays
                ' False.
                If Not HDB.Accessible Then
                Else
                    If p > 0 Then
                        If IsSQLServerOpen(p, "", "") Then
                            DBSourceName = "RECONHIST"
                            If SqlTabPresent(src.Ole(p), DBSourceName) Then
                                HDB.Server.n = 1
                                ReDim HDB.Server.ID(1)
                                ReDim HDB.Server.Cnn(1)
                                ReDim HDB.Server.USR(1)
                                ReDim HDB.Server.SRV(1)
                                ReDim HDB.Server.PSW(1)
                                ReDim HDB.Server.src(1)
                                ReDim HDB.Server.Ole(1)
                                ReDim HDB.Server.Obj(1)
                                HDB.Server.ID(1) = src.ID(p)
                                HDB.Server.Cnn(1) = src.Cnn(p)
                                HDB.Server.USR(1) = src.USR(p)
                                HDB.Server.SRV(1) = src.SRV(p)
                                HDB.Server.PSW(1) = src.PSW(p)
                                HDB.Server.src(1) = src.src(p)
                                ' A failed login clears the connection and closes the sources
                                ' itself, because Exit Function skips the CloseSources call below.
                                If Not LoginSQLServer(HDB.Server.USR(1), HDB.Server.Cnn(1), HDB.Server.PSW(1), HDB.Server.SRV(1), HDB.Server.Ole(1), "", "") Then
                                    HDB.Server.Ole(1) = Nothing
                                    CloseSources()
                                    Exit Function
                                Else
                                    IsHistStorageDefined = True
                                End If
                            Else
                                Mess = Msg(719, -1) & " " & src.ID(p) & ": " & vbCrLf & Msg(1428, -1) & DBSourceName & "' !"
                            End If
                        Else
                            Mess = Msg(881, -1) & " " & src.ID(p) & " ! "
                            ' Marking storage inaccessible makes later calls skip connection
                            ' attempts.
                            HDB.Accessible = False
                        End If
                    End If

                End If
                CloseSources()
            End If
        End If

    End Function
    ''' <summary>
    ''' File-based history needs #-delimited date literals and the server needs quoted ones, both
    ''' built around the USDateTimeStr text.
    ''' </summary>
    Public Function GetHistDateTimeStr(ByVal Datum As Date) As String
        GetHistDateTimeStr = USDateTimeStr(Datum)
        If SQL.HServer = "" Then
            GetHistDateTimeStr = "#" & GetHistDateTimeStr & "#"
        Else
            GetHistDateTimeStr = "'" & GetHistDateTimeStr & "'"
        End If
    End Function
    ''' <summary>
    ''' Produces the grouping date column. Daily values and hourly values with BalStep up to 60
    ''' group by calendar day; CONVERT style 105 gives dd-mm-yyyy text on the server. When BalStep
    ''' is above 60, the raw timestamp is used.
    ''' </summary>
    Public Function GetHistDatesCol(ByVal HourlyVal As Boolean) As String
        '...CONVERT(varchar, eoo1.DTM, 105)
        '...CONVERT(varchar, A.x3, 105) AS Expr1,
        If Not HourlyVal Then
            GetHistDatesCol = "DATESERIAL(YEAR(H2.DTM),MONTH(H2.DTM),DAY(H2.DTM))"
            If SQL.HServer <> "" Then
                GetHistDatesCol = "CONVERT(varchar,H2.DTM,105)"
            End If
        Else
            Select Case BDT.BalStep
                Case Is > 60
                    GetHistDatesCol = "H2.DTM"
                Case Else
                    '...Access: DATESERIAL(2012,01,20)
                    GetHistDatesCol = "DATESERIAL(YEAR(H2.DTM),MONTH(H2.DTM),DAY(H2.DTM))"
                    If SQL.HServer <> "" Then
                        GetHistDatesCol = "CONVERT(varchar,H2.DTM,105)"
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Produces the hour column that goes with GetHistDatesCol. It is hour-of-day only for hourly
    ''' values with BalStep up to 60, and a constant otherwise. The server constant is AVG(0), an
    ''' aggregate, so it needs no GROUP BY entry.
    ''' </summary>
    Public Function GetHistHoursCol(ByVal HourlyVal As Boolean, ByVal AgrFun As String) As String
        If AgrFun = "" Then
            GetHistHoursCol = "'0'"
            Exit Function
        End If
        If Not HourlyVal Then
            GetHistHoursCol = "'0'"
            If SQL.HServer <> "" Then
                GetHistHoursCol = "AVG(0)"
            End If
        Else
            Select Case BDT.BalStep
                Case Is > 60
                    GetHistHoursCol = "'0'"
                    If SQL.HServer <> "" Then
                        GetHistHoursCol = "AVG(0)"
                    End If
                Case Else
                    '...Access: HOUR(H2.DTM)
                    GetHistHoursCol = "HOUR(H2.DTM)"
                    If SQL.HServer <> "" Then
                        GetHistHoursCol = "datepart(hour,H2.DTM)"
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Computes the tracked component's flow and its percentage of the stream flow. Early exits (no
    ''' tracked component, a single component, or an unsolved balance) return True with zeros. Past
    ''' them, the result is True only when CompFlow is non-zero.
    ''' </summary>
    Public Function IsStrmConvenient(ByVal StrmPos As Integer, ByRef CompFlow As Double, ByRef CompPerc As Double, Optional ByVal InputVals As Boolean = False) As Boolean

        Dim fB As Integer, uBc As Integer
        Dim TC As Double, TCin As Double, workflow As Double, ConnFlow As Double
        Dim allConc As Double, corFc As Double, corFl As Double
        Dim conTime1 As String, UnitFl As String, UnitConc As String
        Dim stockFact As Double, closingFlow As Double, openingFlow As Double, closingConc As Double, openingConc As Double
        Dim OpenBas As Integer
        Dim CError As Boolean

        Dim tmpBDT As TypeBDT

        IsStrmConvenient = True

        With BDT

            CompFlow = 0
            CompPerc = 0
            If ZM.TrackComp = 0 Then Exit Function
            If .C.n = 1 Then Exit Function
            If Not BDT.Solved Then Exit Function

        End With

        IsStrmConvenient = False

        ' A snapshot is taken because TakeVirtResults and the FlowBas swap below change BDT. It is
        ' restored at NoCorrComp.
        tmpBDT = CloneObj(BDT)

        With BDT

            On Error GoTo NoCorrComp
            ' This exit happens before BDT is changed, so skipping the restore leaves nothing
            ' altered.
            If .EnS(StrmPos) = 1 Then
                Exit Function
            End If

            If Not InputVals Then
                If BDT_Solv.nViA > 0 Then
                    TakeVirtResults(True)
                End If
            End If

            fB = .FlowBas(StrmPos)
            uBc = ZM.TrackComp

            stockFact = GetStockFact(BDT.BalTime1)

            'CalcFlowCorrections - only final value to retrieve --- TC (and not openTC)
            CalcFlowCor(StrmPos, TC, CError, InputVals, True)
            ' A zero correction factor is treated as 1 so the flow is not wiped out.
            If IsEQZero(TC) Then TC = 1

            'stream flow on the corresponding basis - input value
            workflow = GetStrmFlow(StrmPos, InputVals)

            If BDT.StS(StrmPos) = 0 Then
                'flow-based streams

                UnitFl = GetStreamUnit(tabMFlows, fB, False)
                workflow = GetKgPerSec(UnitFl, workflow, 0) * TC

                'change unit to true composition
                UnitFl = BaseUnit(tabMFlows)
                workflow = RecalcMF(UnitFl, .U.Flow, workflow)


                'conc value
                allConc = GetVarValue("C", .MS(StrmPos), uBc, InputVals)

                'change unit to true composition
                UnitConc = .U.Conc
                allConc = GetFraction(UnitConc, allConc, 1)

                CalcConcCor(StrmPos, uBc, corFc, corFl, CError, InputVals, True)
                ' The component flow is the flow times the corrected concentration, so CompPerc
                ' reduces to (allConc*corFc+corFl)*100. Example: allConc 0.2, corFc 1 and corFl 0
                ' give 20.
                ConnFlow = workflow * (allConc * corFc + corFl)
                CompFlow = ConnFlow
                CompPerc = ConnFlow / workflow * 100

            Else
                'Concentration-based - Mass Balance of this Volume element is considered --- not data in basic stream

                If IsGTZero(stockFact) Then
                    'gets conc of this stock element for specified Unit/FlowUnit and basis
                    conTime1 = .BalTime1
                    ' Only reached when stockFact > 0. Otherwise CompFlow stays 0 and the result
                    ' is False.
                    UnitFl = GetStreamUnit("M", fB, False)
                    ' Stock elements use an amount in kg, not a rate, because the balance compares
                    ' closing and opening quantities.
                    workflow = GetKg(UnitFl, workflow, 0) * TC
                    '...gets the closing and opening flow values
                    closingFlow = GetOpeningValue("M", StrmPos, 0, conTime1, "", "", 0, False, OpenBas)
                    'flow base for opening values can be changed
                    fB = .FlowBas(StrmPos)
                    ' FlowBas is switched to the opening basis only for this CalcFlowCor call and
                    ' then set back. TCin uses OpenBas while later code sees the original basis,
                    ' so the swap must stay between these three lines.
                    .FlowBas(StrmPos) = OpenBas
                    CalcFlowCor(StrmPos, TCin, CError, InputVals, True)
                    If IsEQZero(TCin) Then TCin = 1
                    .FlowBas(StrmPos) = fB

                    UnitFl = GetStreamUnit("M", OpenBas, False)
                    ' The opening flow is converted with the opening basis and its own factor
                    ' TCin, not with fB and TC.
                    closingFlow = GetKg(UnitFl, closingFlow, 0) * TCin
                    'change unit to true composition
                    UnitFl = BaseUnit(tabMFlows)
                    '... * stockFact = Kg ..... stockFact comes in 1 Unit for Flow Base
                    openingFlow = RecalcToTaskUnits(tabMFlows, UnitFl, (workflow - closingFlow) / stockFact, 0)

                    '...closing conc
                    closingConc = GetVarValue("C", .MS(StrmPos), uBc, InputVals)
                    'change unit to true composition
                    UnitConc = .U.Conc
                    closingConc = GetFraction(UnitConc, closingConc, 1)

                    openingConc = GetOpeningValue("C", .MS(StrmPos), uBc, conTime1, "", "", 0, False, 0)
                    'change unit to true composition
                    openingConc = GetFraction(UnitConc, openingConc, 1)

                    CalcConcCor(StrmPos, uBc, corFc, corFl, CError, InputVals, True)
                    ' Accumulated component amount: workflow times the corrected closingConc,
                    ' minus closingFlow times the corrected openingConc. Like openingFlow, it is
                    ' divided by stockFact below, so CompPerc compares like units.
                    ConnFlow = workflow * (closingConc * corFc + corFl) - closingFlow * (openingConc * corFc + corFl)
                    'change unit to true composition
                    CompFlow = RecalcToTaskUnits(tabMFlows, UnitFl, ConnFlow / stockFact, 0)
                    ' The percentage is taken against openingFlow, the stock-divided net flow, not
                    ' against workflow.
                    CompPerc = CompFlow / openingFlow * 100
                End If

            End If

            ' When stockFact is not positive, CompFlow stays 0 and the result is False.
            IsStrmConvenient = IsNonZero(CompFlow)

        End With

' This label is reached both normally and on error. DtbTp, MW and MwOK are copied from the live
' BDT into the snapshot before restoring, so those component results survive while everything else
' reverts.
NoCorrComp:

        CopyVect(BDT.C.DtbTp, tmpBDT.C.DtbTp)
        CopyVect(BDT.C.MW, tmpBDT.C.MW)
        tmpBDT.C.MwOK = BDT.C.MwOK

        BDT = CloneObj(tmpBDT)

    End Function

    ''' <summary>
    ''' Scans rows from StartRow for the first one whose column 0 equals Tp and column 1 equals
    ''' Name, and returns -1 when nothing matches. A negative StartRow is treated as 0. Calling
    ''' again with the last hit plus 1 finds the next match.
    ''' </summary>
    Public Function GetValArrayRow(ByVal StartRow As Integer, ByVal Tp As String, ByVal Name As String, ByVal ValArr(,) As Object) As Integer

        Dim Vri As Integer, uBd As Integer
        Dim Tip As String, Nam As String
        GetValArrayRow = -1

        If Not IsArrayOK(ValArr) Then Exit Function
        uBd = UBound(ValArr, 1)
        If uBd > -1 Then
            If StartRow < 0 Then StartRow = 0
            For Vri = StartRow To uBd
                Tip = CStr(ValArr(Vri, 0))
                Nam = CStr(ValArr(Vri, 1))
                If Tip = Tp Then
                    If Nam = Name Then
                        GetValArrayRow = Vri
                        Exit For
                    End If
                End If
            Next
        End If
    End Function

End Module
End Namespace
