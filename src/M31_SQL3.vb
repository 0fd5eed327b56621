Namespace Torlafen.Net
Module M31_SQL3
    ''' <summary>
    ''' Builds the trend query for one variable fixed by QTP, QID and CID, with rows ordered by
    ''' time, then QID and CID. IsLEZero(QLimit) picks the FROM/WHERE. When it is true, every row in
    ''' the date range is taken. Otherwise only the timestamps whose QMIN marker row (QID 1, CID 0)
    ''' has RVAL at or below QLimit are kept.
    ''' </summary>
    Function GetHist2TrendSQL(DTM1 As Date, DTM2 As Date, QTP As String, QID As Integer, CID As Integer, Optional QLimit As Double = 0) As String
        Dim SQL1 As String
        Dim SQL21 As String
        Dim SQL22 As String
        Dim SQL23 As String
        Dim SQL3 As String
        SQL1 = "SELECT H2.DTM,H2.CD,H.QTP,H.QID,H.QNM,H.CNM,H2.QUT,H2.MTP,H2.MTAG,H2.MVAL,H2.RVAL,H2.MERR "
        If IsLEZero(QLimit) Then
            SQL23 = GetHist2FromWhereTrendSQL(QTP, QID, CID, DTM1, DTM2)
        Else
            ' Recomputes the task index and stores it in the shared HDB.TaskIdx, which
            ' GetInsertHistSQL later reads. GetWhatTask's result is spliced right after "AND " and
            ' before "H.QTP=", so it has to fit there as either nothing or a complete condition
            ' with its connector.
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
            Dim SQL2Task As String = GetWhatTask("H", HDB.TaskIdx)
            SQL21 = "SELECT H2.DTM "
            ' Inner subquery. The three-argument overload returns FROM/WHERE for QMIN marker rows
            ' in [DTM1, GetEndDtm(DTM2)) with RVAL <= QLimit. Prefixing "SELECT H2.DTM " turns
            ' that into a list of qualifying times.
            SQL22 = GetHist2FromWhereSQL(DTM1, DTM2, QLimit)
            SQL23 = SQL21 & SQL22
            ' SQL21 and SQL22 are reused for the outer clause only after SQL23 has captured the
            ' inner subquery. Swapping these assignments would lose the subquery.
            SQL21 = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
            ' The outer WHERE keeps rows of the requested variable whose time is in that list. For
            ' example, with QLimit 2 a time whose marker RVAL is 3 drops out for this variable.
            SQL22 = "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM IN (" & SQL23 & ") AND H2.IDX=H.COUNT AND " & SQL2Task & "H.QTP='" & SqlStr(QTP) & "' AND H.QID=" & QID & " AND H.CID=" & CID & " "
            SQL23 = SQL21 & SQL22
        End If
        'order by selected
        SQL3 = "ORDER BY H2.DTM,H.QID,H.CID "
        Return SQL1 & SQL23 & SQL3
    End Function
    ''' <summary>
    ''' Returns FROM/WHERE for all rows of one exact variable from DTM1 inclusive to GetEndDtm(DTM2)
    ''' exclusive. HIST2 is joined to HIST through H2.IDX = H.COUNT, and rows are limited to the
    ''' current BalStep in column CD.
    ''' </summary>
    Function GetHist2FromWhereTrendSQL(QTP As String, QID As Integer, CID As Integer, DTM1 As Date, DTM2 As Date) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim TimeFrom As String
        Dim TimeTo As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        Dim SQLTask As String = GetWhatTask("H", HDB.TaskIdx)
        TimeFrom = GetHistDateTimeStr(DTM1)
        ' The upper bound is exclusive, so GetEndDtm decides how much of DTM2 falls inside the
        ' range.
        TimeTo = GetHistDateTimeStr(GetEndDtm(DTM2))
        SQL = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
        SQL2 = "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM>=" & TimeFrom & " AND H2.DTM<" & TimeTo & " AND H2.IDX=H.COUNT AND " & SQLTask & "H.QTP='" & SqlStr(QTP) & "' AND H.QID=" & QID & " AND H.CID=" & CID & " "
        Return SQL & SQL2
    End Function
    ''' <summary>
    ''' Same shape as GetHist2TrendSQL, but it also returns H.CID and treats QID and CID as optional
    ''' filters. A value of 0 or less drops that filter.
    ''' </summary>
    Function GetHist2ExcelSQL(DTM1 As Date, DTM2 As Date, QTP As String, QID As Integer, CID As Integer, Optional QLimit As Double = 0) As String
        Dim SQL1 As String
        Dim SQL21 As String
        Dim SQL22 As String
        Dim SQL23 As String
        Dim SQL3 As String
        SQL1 = "SELECT H2.DTM,H2.CD,H.QTP,H.QID,H.CID,H.QNM,H.CNM,H2.QUT,H2.MTP,H2.MTAG,H2.MVAL,H2.RVAL,H2.MERR "
        If IsLEZero(QLimit) Then
            SQL23 = GetHist2FromWhereExcelSQL(QTP, QID, CID, DTM1, DTM2)
        Else
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
            Dim SQL2Task As String = GetWhatTask("H", HDB.TaskIdx)
            SQL21 = "SELECT H2.DTM "
            SQL22 = GetHist2FromWhereSQL(DTM1, DTM2, QLimit)
            SQL23 = SQL21 & SQL22
            SQL21 = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
            SQL22 = "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM IN (" & SQL23 & ") AND H2.IDX=H.COUNT AND " & SQL2Task & "H.QTP='" & SqlStr(QTP) & "' "
            ' For example, QID 4 with CID 0 adds only "AND H.QID =4", which returns every
            ' component of variable 4 under the given QTP.
            If QID > 0 Then SQL22 = SQL22 & "AND H.QID =" & QID & " "
            If CID > 0 Then SQL22 = SQL22 & "AND H.CID =" & CID & " "
            SQL23 = SQL21 & SQL22
        End If
        'order by selected
        SQL3 = "ORDER BY H2.DTM,H.QID,H.CID "
        Return SQL1 & SQL23 & SQL3
    End Function
    ''' <summary>
    ''' Range counterpart of GetHist2FromWhereTrendSQL, using the same optional QID and CID filters
    ''' as GetHist2ExcelSQL.
    ''' </summary>
    Function GetHist2FromWhereExcelSQL(QTP As String, QID As Integer, CID As Integer, DTM1 As Date, DTM2 As Date) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim TimeFrom As String
        Dim TimeTo As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        Dim SQLTask As String = GetWhatTask("H", HDB.TaskIdx)
        TimeFrom = GetHistDateTimeStr(DTM1)
        TimeTo = GetHistDateTimeStr(GetEndDtm(DTM2))
        SQL = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
        SQL2 = "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM>=" & TimeFrom & " AND H2.DTM<" & TimeTo & " AND H2.IDX=H.COUNT AND " & SQLTask & "H.QTP='" & SqlStr(QTP) & "' "
        If QID > 0 Then SQL2 = SQL2 & "AND H.QID =" & QID & " "
        If CID > 0 Then SQL2 = SQL2 & "AND H.CID =" & CID & " "
        Return SQL & SQL2
    End Function
    ''' <summary>
    ''' SELECT over HIST, filtered by GetWhereTask's clause for TaskIdx. An empty Cols falls back to
    ''' the counter, type, id, name and task columns.
    ''' </summary>
    Function GetHistTabArraySQL(ByVal TaskIdx As Integer, Optional ByVal Cols As String = "") As String
        Dim SQL2 As String
        SQL2 = GetWhereTask("", TaskIdx)
        If Cols = "" Then
            Cols = "[COUNT],QTP,QID,QNM,CID,CNM,TID"
        End If
        Return "SELECT " & Cols & " FROM " & HTab("HIST") & " " & SQL2
    End Function
    ''' <summary>
    ''' Selects Cols from the caller-named table HistTabN for rows whose IDX is a HIST counter owned
    ''' by task TaskIdx through H.TID.
    ''' </summary>
    Function GetHistNTabArraySQL(TaskIdx As Integer, HistTabN As String, Cols As String) As String
        Dim SQL As String, SQL2 As String, SQL3 As String
        SQL2 = GetWhereTask("H", TaskIdx)
        SQL3 = "SELECT [COUNT] FROM " & HTab("HIST") & " H WHERE H.TID=" & TaskIdx & " "
        SQL = "SELECT " & Cols & " FROM " & HistTabN & " WHERE IDX IN (" & SQL3 & ") "
        Return SQL
    End Function
    ''' <summary>
    ''' Lists the registered tasks from HIST1. An empty Cols selects name, description and prefix.
    ''' </summary>
    Function GetHist1TasksSQL(Optional ByVal Cols As String = "") As String
        If Cols = "" Then
            Cols = "TASKNM,TASKDSC,TASKPRFX"
        End If
        Return "SELECT " & Cols & " FROM " & HTab("HIST1") & " "
    End Function
    ''' <summary>
    ''' Looks up the HIST1 counter for a task name, quote-escaped by SqlStr.
    ''' </summary>
    Function GetHist1TaskCounterSQL(TaskName As String) As String
        Return "SELECT [COUNT] FROM " & HTab("HIST1") & " WHERE TASKNM='" & SqlStr(TaskName) & "' "
    End Function
    ''' <summary>
    ''' Removes every HIST row owned by the task. GetDeleteHistNTaskSQL finds dependent rows through
    ''' HIST.TID, so with HServer set it has to run before this statement, or its subquery matches
    ''' nothing.
    ''' </summary>
    Function GetDeleteHistTaskSQL(ByVal TaskIdx As Integer) As String
        Return "DELETE FROM " & HTab("HIST") & " WHERE TID=" & TaskIdx & " "
    End Function
    Function GetDeleteHist1TaskSQL(ByVal TaskName As String) As String
        Return "DELETE FROM " & HTab("HIST1") & " WHERE TASKNM='" & SqlStr(TaskName) & "' "
    End Function
    ''' <summary>
    ''' Without an HServer setting, the statement empties HistTabN entirely. With one, it deletes
    ''' only rows whose IDX belongs to this task's HIST rows, matching GetInsertHistSQL, which
    ''' writes TID only when HServer is set.
    ''' </summary>
    Function GetDeleteHistNTaskSQL(TaskIdx As Integer, HistTabN As String) As String
        Dim SQL As String
        Dim SQL2 As String
        If M02_Declar.SQL.HServer = "" Then
            SQL = "DELETE FROM " & HistTabN & " "
        Else
            SQL2 = "SELECT [COUNT] FROM " & HTab("HIST") & " H WHERE H.TID=" & TaskIdx & " "
            SQL = "DELETE FROM " & HistTabN & " WHERE IDX IN (" & SQL2 & ") "
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Builds (DTM, value) pairs. Times that carry a QMIN marker row (QID 1, CID 0) return that
    ''' row's RVAL. Times that exist only for the lowest-counter non-QMIN variable return -1.
    ''' </summary>
    Function GetHistDatesSQL() As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL10 As String
        Dim SQL11 As String
        Dim SQL12 As String
        Dim SQL13 As String
        Dim MinCount As Integer
        Dim TmpStr As String
        Dim I As Integer
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL2 = GetWhereTask("H", HDB.TaskIdx)
        ' The code treats GetWhereTask's result as either empty or a full WHERE clause, so the
        ' extra QTP condition needs "WHERE " or "AND " accordingly.
        If SQL2 = "" Then
            SQL2 = "WHERE "
        Else
            SQL2 = SQL2 & "AND "
        End If
        SQL2 = SQL2 & " H.QTP<>'QMIN' "
        SQL10 = "SELECT min([COUNT]) FROM " & HTab("HIST") & " H " & SQL2
        HDB.Dst = GetHistSnap(SQL10, I)
        MinCount = 0
        If I > 0 Then
            With HDB.Dst.Tables(0).Rows(0)
                If Not IsDBNull(.Item(0)) Then
                    MinCount = .Item(0)
                End If
            End With
        End If
        ' From here on, the task filter comes from GetWhatTask, which is placed in the middle of
        ' the clause before "H.QTP=".
        SQL2 = GetWhatTask("H", HDB.TaskIdx)
        SQL11 = "SELECT H2.DTM FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H " & _
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.IDX=H.COUNT AND " & SQL2 & "H.QTP='QMIN' AND H.QID=1 AND H.CID=0 "
        SQL12 = "SELECT H2.DTM,H2.RVAL FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H " & _
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.IDX=H.COUNT AND " & SQL2 & "H.QTP='QMIN' AND H.QID=1 AND H.CID=0 "
        TmpStr = Trim(Str(MinCount))
        ' The lowest-counter variable is the reference for which times exist. Its times missing
        ' from SQL11 get -1. Example: markers at 08:00 and 09:00 with reference rows at 08:00,
        ' 09:00 and 10:00 give 08:00/RVAL, 09:00/RVAL and 10:00/-1.
        SQL13 = "SELECT H2.DTM,-1 FROM " & HTab("HIST2") & " H2 " & _
            "WHERE H2.DTM NOT IN (" & SQL11 & ") AND H2.CD=" & BDT.BalStep & " AND H2.IDX=" & TmpStr & " "
        ' UNION, not UNION ALL, so duplicate (DTM, value) pairs appear only once.
        SQL = SQL12 & _
            "UNION " & SQL13
        Return SQL
    End Function
    ''' <summary>
    ''' Finds the earliest HIST2 time for the current BalStep under the task's lowest HIST counter.
    ''' That single variable stands in for the task's date range.
    ''' </summary>
    Function GetHistLowestDateSQL() As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL10 As String
        Dim MinCount As Integer
        Dim TmpStr As String
        Dim I As Integer
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL2 = GetWhereTask("H", HDB.TaskIdx)
        SQL3 = ""
        SQL10 = "SELECT min([COUNT]) FROM " & HTab("HIST") & " H " & SQL2
        MinCount = 0 : I = 0
        HDB.Dst = GetHistSnap(SQL10, I)
        If I > 0 Then
            With HDB.Dst.Tables(0).Rows(0)
                If Not IsDBNull(.Item(0)) Then
                    MinCount = .Item(0)
                End If
            End With
        End If
        TmpStr = Trim(Str(MinCount))
        SQL = "SELECT min(DTM) as DATUM FROM " & HTab("HIST2") & " " & _
            "WHERE CD=" & BDT.BalStep & " AND IDX=" & TmpStr & " "
        Return SQL
    End Function
    ''' <summary>
    ''' Mirror of GetHistLowestDateSQL that returns max(DTM), still keyed by the lowest counter.
    ''' </summary>
    Function GetHistHighestDateSQL() As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL10 As String
        Dim MinCount As Integer
        Dim TmpStr As String
        Dim I As Integer
        MinCount = 0 : I = 0 : SQL3 = ""
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL2 = GetWhereTask("H", HDB.TaskIdx)
        SQL10 = "SELECT min([COUNT]) FROM " & HTab("HIST") & " H " & SQL2
        HDB.Dst = GetHistSnap(SQL10, I)
        If I > 0 Then
            With HDB.Dst.Tables(0).Rows(0)
                If Not IsDBNull(.Item(0)) Then
                    MinCount = .Item(0)
                End If
            End With
        End If
        TmpStr = Trim(Str(MinCount))
        SQL = "SELECT max(DTM) as DATUM FROM " & HTab("HIST2") & " " & _
            "WHERE CD=" & BDT.BalStep & " AND IDX=" & TmpStr & " "
        Return SQL
    End Function
    ''' <summary>
    ''' Counts HIST2 rows at exactly DTM1 for the current BalStep. With HServer set, only IDX values
    ''' of this task's HIST rows count; without it, rows of every task count.
    ''' </summary>
    Function GetHist2DateCountSQL(ByVal DTM1 As Date) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim TimeFrom As String
        TimeFrom = GetHistDateTimeStr(DTM1)
        If M02_Declar.SQL.HServer = "" Then
            SQL = "SELECT COUNT(*) FROM " & HTab("HIST2") & " WHERE DTM=" & TimeFrom & " AND CD=" & BDT.BalStep & " "
        Else
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
            SQL2 = "SELECT [COUNT] FROM " & HTab("HIST") & " H WHERE H.TID=" & HDB.TaskIdx & " "
            SQL = "SELECT COUNT(*) FROM " & HTab("HIST2") & " WHERE IDX IN (" & SQL2 & ") AND DTM=" & TimeFrom & " AND CD=" & BDT.BalStep & " "
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Counts QMIN marker rows (QID 8, CID 0) whose RVAL equals VID, giving how many times refer to
    ''' value VID.
    ''' </summary>
    Function GetHist2VariCountSQL(ByVal VID As Integer) As String
        Dim SQL As String
        Dim SQL1 As String
        Dim SQL2 As String
        Dim SQL3 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL3 = GetWhatTask("H", HDB.TaskIdx)
        SQL1 = "SELECT COUNT(*) "
        SQL2 = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
        SQL = "WHERE H2.CD=" & BDT.BalStep & " AND H2.RVAL=" & VID & " AND H2.IDX=H.COUNT AND " & SQL3 & "H.QTP='QMIN' AND H.QID=8 AND H.CID=0 "
        Return SQL1 & SQL2 & SQL
    End Function
    ''' <summary>
    ''' Returns comments stored in HIST3 at exactly DTM1 for component-0 rows of types MF, HF and M,
    ''' ordered by QID. Rows with empty comments are included.
    ''' </summary>
    Function GetHist3CommSQL(ByVal DTM1 As Date) As String
        Dim SQL As String
        Dim SQL0 As String
        Dim SQL00 As String
        Dim SQL1 As String
        Dim SQL2 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL0 = GetWhatTask("H", HDB.TaskIdx)
        SQL00 = GetHistDateTimeStr(DTM1)
        SQL1 = "SELECT H.QTP,H.QID,H.QNM,H3.Idx,H3.COMM "
        SQL2 = "FROM " & HTab("HIST3") & " H3, " & HTab("HIST") & " H "
        SQL = "WHERE H3.CD=" & BDT.BalStep & " AND H3.DTM=" & SQL00 & " AND H3.IDX=H.COUNT AND " & _
            SQL0 & "(H.QTP='MF' OR H.QTP='HF' OR H.QTP='M') AND H.CID=0 "
        SQL = SQL & "ORDER BY H.QID "
        Return SQL1 & SQL2 & SQL
    End Function

    ''' <summary>
    ''' Same as GetHist3CommSQL, but rows whose comment is empty or NULL are left out.
    ''' </summary>
    Function GetHist3CommSQL2(ByVal DTM1 As Date) As String
        Dim SQL As String
        Dim SQL0 As String
        Dim SQL00 As String
        Dim SQL1 As String
        Dim SQL2 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL0 = GetWhatTask("H", HDB.TaskIdx)
        SQL00 = GetHistDateTimeStr(DTM1)
        SQL1 = "SELECT H.QTP,H.QID,H.QNM,H3.Idx,H3.COMM "
        SQL2 = "FROM " & HTab("HIST3") & " H3, " & HTab("HIST") & " H "
        SQL = "WHERE H3.COMM<>'' AND (Not H3.COMM is null) AND H3.CD=" & BDT.BalStep & " AND H3.DTM=" & SQL00 & " AND " & _
            SQL0 & "H3.IDX=H.COUNT AND " & _
            "(H.QTP='MF' OR H.QTP='HF' OR H.QTP='M') AND H.CID=0 "
        SQL = SQL & "ORDER BY H.QID "
        Return SQL1 & SQL2 & SQL
    End Function
    ''' <summary>
    ''' Gets the newest HIST4 record at or before DTM1 for one variable. The WHERE fixes QTP, QID
    ''' and CID, so only H4.DTM desc decides the order, and TOP 1 yields the latest row.
    ''' </summary>
    Function GetHist4InfoSQL(ByVal DTM1 As Date, QTP As String, ByVal QID As Integer, ByVal CID As Integer) As String
        Dim SQL As String
        Dim SQL1 As String
        Dim SQL2 As String
        Dim SQL13 As String
        Dim SQL3 As String
        Dim SQL4 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL3 = GetWhatTask("H", HDB.TaskIdx)
        SQL4 = GetHistDateTimeStr(DTM1)
        SQL1 = "SELECT top 1 H4.TP,H4.QUT,H4.VAL1,H4.VAL2,H4.VAL3,H4.VAL4,H4.VAL5,H4.VAL6,H4.VAL7,H4.VAL8,H4.VAL9," & _
            "H4.TXT1,H4.TXT2,H4.TXT3,H4.TXT4,H4.TXT5 "
        SQL2 = "FROM " & HTab("HIST4") & " H4, " & HTab("HIST") & " H "
        SQL13 = "WHERE H4.CD=" & BDT.BalStep & " AND H4.DTM<=" & SQL4 & " AND H4.IDX=H.COUNT AND " & _
            SQL3 & "H.QTP='" & SqlStr(QTP) & "' AND H.QID=" & QID & " AND H.CID=" & CID & " "
        SQL = "ORDER BY H.QID,H.CID,H4.DTM desc "
        Return SQL1 & SQL2 & SQL13 & SQL
    End Function
    ''' <summary>
    ''' Counts HIST4 rows for the current BalStep, limited to this task's counters when HServer is
    ''' set.
    ''' </summary>
    Function GetHist4CountSQL() As String
        Dim SQL As String
        Dim SQL2 As String
        If M02_Declar.SQL.HServer = "" Then
            SQL = "SELECT COUNT(*) FROM " & HTab("HIST4") & " WHERE CD=" & BDT.BalStep & " "
        Else
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
            SQL2 = "SELECT [COUNT] FROM " & HTab("HIST") & " H WHERE H.TID=" & HDB.TaskIdx & " "
            SQL = "SELECT COUNT(*) FROM " & HTab("HIST4") & " WHERE IDX IN (" & SQL2 & ") AND CD=" & BDT.BalStep & " "
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Deletes one time slice from any table that has DTM, CD and IDX columns, scoped the same way
    ''' as GetHist2DateCountSQL.
    ''' </summary>
    Function GetDeleteHistTimeSQL(ByVal DTM1 As Date, HistTabX As String) As String
        Dim SQL As String, SQL2 As String, TimeFrom As String
        TimeFrom = GetHistDateTimeStr(DTM1)
        If M02_Declar.SQL.HServer = "" Then
            SQL = "DELETE FROM " & HistTabX & " WHERE DTM=" & TimeFrom & " AND CD=" & BDT.BalStep & " "
        Else
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
            SQL2 = "SELECT [COUNT] FROM " & HTab("HIST") & " H WHERE H.TID=" & HDB.TaskIdx & " "
            SQL = "DELETE FROM " & HistTabX & " WHERE IDX IN (" & SQL2 & ") AND DTM=" & TimeFrom & " AND CD=" & BDT.BalStep & " "
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Deletes the HIST rows of one component. QID 0 or less removes that CID under the given QTP
    ''' for every QID. GetUpdateHistCompSQL then closes the numbering gap.
    ''' </summary>
    Function GetDeleteHistCompSQL(QTP As String, ByVal QID As Integer, CID As Integer) As String
        Dim SQL As String
        Dim SQL2 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL2 = GetWhatTask("", HDB.TaskIdx)
        SQL = "DELETE FROM " & HTab("HIST") & " WHERE " & SQL2 & "QTP='" & SqlStr(QTP) & "' AND CID=" & CID & " "
        If QID > 0 Then SQL = SQL & " AND QID=" & QID & " "
        Return SQL
    End Function
    ''' <summary>
    ''' Deletes rows from HistTabX whose IDX points at HIST rows with the given QTP and with H.CID
    ''' equal to QID2. QID &gt; 0 narrows this to one QID. Rows are found through HIST, so this must
    ''' run before GetDeleteHistCompSQL removes those HIST rows.
    ''' </summary>
    Function GetDeleteHistCompSQL2(QTP As String, ByVal QID As Integer, QID2 As Integer, HistTabX As String, Optional DTM1 As Date = Nothing) As String
        Dim SQL As String
        Dim SQLTask As String
        Dim SQL2 As String
        Dim TimeFrom As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQLTask = GetWhatTask("H", HDB.TaskIdx)
        SQL2 = "SELECT H.COUNT FROM " & HTab("HIST") & " H " & _
            "WHERE " & SQLTask & "H.QTP='" & SqlStr(QTP) & "' AND H.CID=" & QID2 & " "
        If QID > 0 Then SQL2 = SQL2 & "AND H.QID=" & QID & " "
        SQL = "DELETE FROM " & HistTabX & " WHERE CD=" & BDT.BalStep & " AND IDX IN (" & SQL2 & ") "
        ' A Date parameter left at Nothing holds the default Date value, so this test means no
        ' time filter and every time slice is deleted. Passing that default date explicitly has
        ' the same effect.
        If DTM1 <> Nothing Then
            TimeFrom = GetHistDateTimeStr(DTM1)
            SQL = SQL & "AND DTM=" & TimeFrom & " "
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Deletes the HIST rows of one variable. MF, M and HF are removed together with C, and N
    ''' stands for the RE and IMB types, so each group shares one QID and goes at once.
    ''' </summary>
    Function GetDeleteHistVarSQL(QTP As String, ByVal QID As Integer) As String
        Dim SQL As String
        Dim SQLTask As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQLTask = GetWhatTask("", HDB.TaskIdx)
        Select Case QTP
            Case "MF", "M", "HF"
                SQL = "DELETE FROM " & HTab("HIST") & " WHERE " & SQLTask & "(QTP='MF' OR QTP='HF' OR QTP='M' OR QTP='C') AND QID=" & QID & " "
            Case "N"
                SQL = "DELETE FROM " & HTab("HIST") & " WHERE " & SQLTask & "(QTP='RE' OR QTP='IMB') AND QID=" & QID & " "
            Case Else
                SQL = "DELETE FROM " & HTab("HIST") & " WHERE " & SQLTask & "QTP='" & SqlStr(QTP) & "' AND QID = " & QID & " "
        End Select
        Return SQL
    End Function
    ''' <summary>
    ''' Counterpart of GetDeleteHistVarSQL for a data table, using the same type groups. Other types
    ''' go through GetHistVarCounterSQL, which is TOP 1 with CID 0, so only that single counter is
    ''' targeted.
    ''' </summary>
    Function GetDeleteHistVarSQL2(QTP As String, ByVal QID As Integer, HistTabX As String, Optional DTM1 As Date = Nothing) As String
        Dim SQL As String
        Dim SQLTask As String
        Dim SQL2 As String
        Dim TimeFrom As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQLTask = GetWhatTask("H", HDB.TaskIdx)
        Select Case QTP
            Case "MF", "M", "HF"
                SQL = "Select H.COUNT FROM " & HTab("HIST") & " H WHERE " & SQLTask & "(H.QTP='MF' OR H.QTP='HF' OR H.QTP='M' OR H.QTP='C') AND H.QID=" & QID & " "
            Case "N"
                SQL = "SELECT H.COUNT FROM " & HTab("HIST") & " H WHERE " & SQLTask & "(H.QTP='RE' OR H.QTP='IMB') AND H.QID=" & QID & " "
            Case Else
                SQL = GetHistVarCounterSQL(QTP, QID, 0)
        End Select
        SQL2 = "DELETE FROM " & HistTabX & " WHERE CD=" & BDT.BalStep & " AND IDX IN (" & SQL & ") "
        If DTM1 <> Nothing Then
            TimeFrom = GetHistDateTimeStr(DTM1)
            SQL2 = SQL2 & "AND DTM=" & TimeFrom & " "
        End If
        Return SQL2
    End Function
    ''' <summary>
    ''' Deletes the QMIN QID-8 marker rows whose RVAL equals VID. Run it before
    ''' GetUpdateHist2VariSQL, because that statement shifts higher RVAL values down into VID's
    ''' slot.
    ''' </summary>
    Function GetDeleteHist2VariSQL(ByVal VID As Integer) As String
        Dim SQL As String
        Dim SQL1 As String
        SQL1 = GetHistVarCounterSQL("QMIN", 8, 0)
        SQL = "DELETE FROM " & HTab("HIST2") & " H2 " & _
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.RVAL=" & VID & " AND H2.IDX IN (" & SQL1 & ") "
        Return SQL
    End Function
    ''' <summary>
    ''' Renumbers after a component delete: every CID above CID drops by one, so deleting CID 2 from
    ''' 0..4 turns 3 and 4 into 2 and 3. It must follow the delete, or the old CID 3 becomes 2 and
    ''' is removed as well.
    ''' </summary>
    Function GetUpdateHistCompSQL(ByVal QTP As String, ByVal QID As Integer, CID As Integer) As String
        Dim SQL As String
        Dim SQL2 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL2 = GetWhatTask("", HDB.TaskIdx)
        SQL = "UPDATE " & HTab("HIST") & " SET CID=CID-1 WHERE " & SQL2 & "QTP='" & SqlStr(QTP) & "' AND CID>" & CID & " "
        If QID > 0 Then SQL = SQL & "AND QID=" & QID & " "
        Return SQL
    End Function
    ''' <summary>
    ''' Applies the same QID renumbering with the type groups of GetDeleteHistVarSQL, so all types
    ''' sharing a sequence shift together.
    ''' </summary>
    Function GetUpdateHistVarSQL(ByVal QTP As String, ByVal QID As Integer) As String
        Dim SQL As String
        Dim SQLTask As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQLTask = GetWhatTask("", HDB.TaskIdx)
        Select Case QTP
            Case "MF", "M", "HF"
                SQL = "UPDATE " & HTab("HIST") & " SET QID=QID-1 WHERE " & SQLTask & "(QTP='MF' OR QTP='HF' OR QTP='M' OR QTP='C') AND QID>" & QID & " "
            Case "N"
                SQL = "UPDATE " & HTab("HIST") & " SET QID=QID-1 WHERE " & SQLTask & "(QTP='RE' OR QTP='IMB') AND QID>" & QID & " "
            Case Else
                SQL = "UPDATE " & HTab("HIST") & " SET QID=QID-1 WHERE " & SQLTask & "QTP='" & SqlStr(QTP) & "' AND QID>" & QID & " "
        End Select
        Return SQL
    End Function
    ''' <summary>
    ''' Updates one HIST2 row identified by IDX, DTM and BalStep. Each numeric argument passes
    ''' through CStr and IsAppDbl, and anything not parsed becomes NULL. MVal also becomes NULL when
    ''' IsValMissing flags the number. Str always uses a period and adds a leading space for
    ''' non-negative values, so 12.5 becomes " 12.5".
    ''' </summary>
    Function GetUpdateHist2SQL(ByVal Idx As Integer, DTM1 As Date, QUT As String, ByVal MTp As String, MTag As String, MVal As Object, rval As Object, AErr As Object) As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL4 As String
        Dim SQL5 As String
        Dim SQL6 As String
        Dim TimeFrom As String
        Dim TmpNum As Double
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL4 = "NULL"
        If IsAppDbl(CStr(MVal), TmpNum) Then
            If Not IsValMissing(TmpNum) Then
                SQL4 = Str(TmpNum)
            End If
        End If
        If IsAppDbl(CStr(rval), TmpNum) Then
            SQL5 = Str(TmpNum)
        Else
            SQL5 = "NULL"
        End If
        If IsAppDbl(CStr(AErr), TmpNum) Then
            SQL6 = Str(TmpNum)
        Else
            SQL6 = "NULL"
        End If
        SQL2 = "UPDATE " & HTab("HIST2") & " "
        SQL3 = "SET QUT='" & SqlStr(QUT) & "',MTP='" & SqlStr(MTp) & "',MTAG='" & SqlStr(MTag) & "',MVAL=" & SQL4 & ",RVAL=" & SQL5 & ",MERR=" & SQL6 & " "
        SQL4 = "WHERE DTM=" + TimeFrom & " AND CD=" & BDT.BalStep & " AND IDX=" & Idx & " "
        Return SQL2 & SQL3 & SQL4
    End Function

    ''' <summary>
    ''' Shifts marker references above VID down by one after GetDeleteHist2VariSQL, so values 1, 2
    ''' and 3 with 2 deleted become 1 and 2.
    ''' </summary>
    Function GetUpdateHist2VariSQL(ByVal VID As Integer) As String
        Dim SQL As String
        Dim SQL1 As String
        SQL1 = GetHistVarCounterSQL("QMIN", 8, 0)
        SQL = "UPDATE " & HTab("HIST2") & " H2 SET RVAL=RVAL-1 " & _
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.RVAL>" & VID & " AND H2.IDX IN (" & SQL1 & ") "
        Return SQL
    End Function
    ''' <summary>
    ''' Replaces the comment of one HIST3 entry, escaping SComm first.
    ''' </summary>
    Function GetUpdateHist3SQL(ByVal Idx As Integer, ByVal DTM1 As Date, ByVal SComm As String) As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL4 As String
        Dim TimeFrom As String
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL2 = "UPDATE " & HTab("HIST3") & " "
        SQL4 = "SET COMM='" & SqlStr(SComm) & "' "
        SQL3 = "WHERE DTM=" + TimeFrom & " AND CD=" & BDT.BalStep & " AND IDX=" & Idx & " "
        Return SQL2 & SQL4 & SQL3
    End Function
    ''' <summary>
    ''' Values holds TP at index 0, VAL1-9 at 1-9 and TXT1-5 at 10-14. Entries are rewritten in
    ''' place into SQL literals, so the caller's array changes. Values(0) is inserted as given, so
    ''' it must already be valid SQL.
    ''' </summary>
    Function GetUpdateHist4SQL(ByVal Idx As Integer, DTM1 As Date, ByRef Values() As String) As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL4 As String
        Dim TimeFrom As String
        Dim J As Integer
        Dim TmpNum As Double
        TimeFrom = GetHistDateTimeStr(DTM1)
        ' Numeric slots: "" becomes null, and text that IsAppDbl parses is re-emitted through Str,
        ' e.g. "3.5" becomes " 3.5". Anything else stays as given.
        For J = 1 To 9
            If Values(J) = "" Then
                Values(J) = "null"
            ElseIf IsAppDbl(Values(J), TmpNum) Then
                Values(J) = Str(TmpNum)
            End If
        Next J
        ' Text slots: "" becomes null, and NULL in any case stays a keyword. An already quoted
        ' literal such as 'a''b' passes unchanged. Anything else is escaped and quoted, so it's
        ' becomes 'it''s'.
        For J = 10 To UBound(Values)
            If Values(J) = "" Then
                Values(J) = "null"
            ElseIf UCase(Trim(Values(J))) = "NULL" Then
            ElseIf Not IsQuotedLiteral(Values(J)) Then
                Values(J) = "'" & SqlStr(Values(J)) & "'"
            End If
        Next J
        SQL2 = "UPDATE " & HTab("HIST4") & " "
        ' QUT is set to null on every update, whatever it held before.
        SQL3 = "SET TP=" & Values(0) & ",QUT=null,VAL1=" & Values(1) & "," & _
            "VAL2=" & Values(2) & ",VAL3=" & Values(3) & "," & _
            "VAL4=" & Values(4) & ",VAL5=" & Values(5) & "," & _
            "VAL6=" & Values(6) & ",VAL7=" & Values(7) & "," & _
            "VAL8=" & Values(8) & ",VAL9=" & Values(9) & "," & _
            "TXT1=" & Values(10) & "," & _
            "TXT2=" & Values(11) & "," & _
            "TXT3=" & Values(12) & "," & _
            "TXT4=" & Values(13) & "," & _
            "TXT5=" & Values(14) & " "
        SQL4 = "WHERE DTM=" + TimeFrom & " AND CD=" & BDT.BalStep & " AND IDX=" & Idx & " "
        Return SQL2 & SQL3 & SQL4
    End Function
    ''' <summary>
    ''' The value list follows GetHistCols. TID is added only when HServer is set, and it takes
    ''' HDB.TaskIdx as left by the last builder or lookup, so that index must be current before this
    ''' call.
    ''' </summary>
    Function GetInsertHistSQL(ByVal QTP As String, ByVal QID As Integer, QNM As String, ByVal CID As Integer, CNM As String) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL4 As String
        SQL2 = GetHistCols()
        SQL4 = "'" & SqlStr(QTP) & "'," & QID & ",'" & SqlStr(QNM) & "'," & CID & ",'" & SqlStr(CNM) & "' "
        If M02_Declar.SQL.HServer <> "" Then
            SQL2 = SQL2 & ",TID "
            SQL4 = Trim(SQL4) & "," & Str(HDB.TaskIdx) & " "
        End If
        SQL = "INSERT INTO " & HTab("HIST") & " (" & SQL2 & ") VALUES(" & SQL4 & ")"
        Return SQL
    End Function
    ''' <summary>
    ''' Registers a task in HIST1 with the current user (falling back to "Anonymous"), the current
    ''' time, and WRK.Path after SlashRemoving.
    ''' </summary>
    Function GetInsertHist1SQL(ByVal TaskName As String, TaskDesc As String, ByVal TaskPref As String) As String
        Dim SQL2 As String
        Dim SQL4 As String
        Dim UsrName As String
        Dim TimeFrom As String
        UsrName = USR.ID
        If UsrName = "" Then UsrName = "Anonymous"
        TimeFrom = GetHistDateTimeStr(Date.Now)
        Dim BDT2 As String = SlashRemoving(WRK.Path)
        SQL2 = "TASKNM,TASKDSC,TASKPRFX,USR,DTM,BDT"
        SQL4 = "'" & SqlStr(TaskName) & "','" & SqlStr(TaskDesc) & "','" & SqlStr(TaskPref) & "','" & SqlStr(UsrName) & "'," + TimeFrom + ",'" & SqlStr(BDT2) & "'"
        Return "INSERT INTO " & HTab("HIST1") & " (" & SQL2 & ") VALUES(" & SQL4 & ")"
    End Function
    ''' <summary>
    ''' Insert counterpart of GetUpdateHist2SQL with the same NULL rules. Values are emitted in
    ''' GetHist2Cols order, so any change to that list needs the same change here.
    ''' </summary>
    Function GetInsertHist2SQL(ByVal Idx As Integer, ByVal DTM1 As Date, ByVal QUT As String, ByVal MTp As String, ByVal MTag As String,
                               ByVal MVal As Object, ByVal rval As Object, ByVal AErr As Object) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL4 As String
        Dim SQL5 As String
        Dim SQL6 As String
        Dim TimeFrom As String
        Dim TmpNum As Double
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL4 = "NULL"
        If IsAppDbl(CStr(MVal), TmpNum) Then
            If Not IsValMissing(TmpNum) Then
                SQL4 = Str(TmpNum)
            End If
        End If
        If IsAppDbl(CStr(rval), TmpNum) Then
            SQL5 = Str(TmpNum)
        Else
            SQL5 = "NULL"
        End If
        If IsAppDbl(CStr(AErr), TmpNum) Then
            SQL6 = Str(TmpNum)
        Else
            SQL6 = "NULL"
        End If
        SQL2 = GetHist2Cols()
        SQL3 = Idx & "," & TimeFrom & "," & BDT.BalStep & ",'" & SqlStr(QUT) & "','" & SqlStr(MTp) & "','" & SqlStr(MTag) & "'," & SQL4 & "," & SQL5 & "," & SQL6 & ""
        SQL = "INSERT INTO " & HTab("HIST2") & " (" & SQL2 & ") VALUES(" & SQL3 & ")"
        Return SQL
    End Function
    ''' <summary>
    ''' Inserts one escaped comment into HIST3 in GetHist3Cols order.
    ''' </summary>
    Function GetInsertHist3SQL(ByVal Idx As Integer, ByVal DTM1 As Date, ByVal SComm As String) As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim TimeFrom As String
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL2 = GetHist3Cols()
        SQL3 = Idx & "," & TimeFrom & "," & BDT.BalStep & ",'" & SqlStr(SComm) & "'"
        Return "INSERT INTO " & HTab("HIST3") & " (" & SQL2 & ") VALUES(" & SQL3 & ")"
    End Function
    ''' <summary>
    ''' Applies the same literal rules as GetUpdateHist4SQL. The 19 values (IDX, DTM, CD, TP, null
    ''' QUT, nine VAL, five TXT) line up with the 19 names from GetHist4Cols.
    ''' </summary>
    Function GetInsertHist4SQL(ByVal Idx As Integer, ByVal DTM1 As Date, ByRef Values() As String) As String
        Dim SQL2 As String
        Dim SQL4 As String
        Dim J As Integer
        Dim TimeFrom As String
        Dim TmpNum As Double
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL4 = GetHist4Cols()
        For J = 1 To 9
            If Values(J) = "" Then
                Values(J) = "null"
            ElseIf IsAppDbl(Values(J), TmpNum) Then
                Values(J) = Str(TmpNum)
            End If
        Next J
        For J = 10 To UBound(Values)
            If Values(J) = "" Then
                Values(J) = "null"
            ElseIf UCase(Trim(Values(J))) = "NULL" Then
            ElseIf Not IsQuotedLiteral(Values(J)) Then
                Values(J) = "'" & SqlStr(Values(J)) & "'"
            End If
        Next J
        SQL2 = Idx & "," & TimeFrom & "," & BDT.BalStep & "," & Values(0) & ",null," & Values(1) & "," & _
            Values(2) & "," & Values(3) & "," &
            Values(4) & "," & Values(5) & "," &
            Values(6) & "," & Values(7) & "," &
            Values(8) & "," & Values(9) & "," &
            Values(10) & "," & Values(11) & "," &
            Values(12) & "," & Values(13) & "," & Values(14) & " "
        Return "INSERT INTO " & HTab("HIST4") & " (" & SQL4 & ") VALUES(" & SQL2 & ")"
    End Function
    ''' <summary>
    ''' Returns a subquery yielding the first HIST counter for QTP, QID and CID. Its task lookup
    ''' passes an empty description and False, unlike the other builders, and the result overwrites
    ''' HDB.TaskIdx.
    ''' </summary>
    Function GetHistVarCounterSQL(QTP As String, ByVal QID As Integer, ByVal CID As Integer) As String
        Dim SQLTask As String
        HDB.TaskIdx = 0
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, "", "", False)
        SQLTask = GetWhatTask("", HDB.TaskIdx)
        Return "SELECT TOP 1 [COUNT] FROM " & HTab("HIST") & " WHERE " & SQLTask & "QTP='" & SqlStr(QTP) & "' AND QID=" & QID & " AND CID=" & CID & " "
    End Function
    ''' <summary>
    ''' FROM/WHERE for one variable at exactly DTM1.
    ''' </summary>
    Function GetHist2FromWhereSQL(QTP As String, ByVal QID As Integer, CID As Integer, ByVal DTM1 As Date) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim TimeFrom As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL3 = GetWhatTask("H", HDB.TaskIdx)
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
        SQL2 = "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM=" & TimeFrom & " AND H2.IDX=H.COUNT AND " & SQL3 & "H.QTP='" & SqlStr(QTP) & "' AND H.QID=" & QID & " AND H.CID=" & CID & " "
        Return SQL & SQL2
    End Function
    ''' <summary>
    ''' Like the overload above, but takes every time at or before DTM1. Callers add TOP 1 with
    ''' ORDER BY H2.DTM DESC to get the latest value.
    ''' </summary>
    Function GetHist2FromWhereSQL2(QTP As String, ByVal QID As Integer, CID As Integer, ByVal DTM1 As Date) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim TimeFrom As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL3 = GetWhatTask("H", HDB.TaskIdx)
        TimeFrom = GetHistDateTimeStr(DTM1)
        SQL = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
        SQL2 = "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM<=" & TimeFrom & " AND H2.IDX=H.COUNT AND " & SQL3 & "H.QTP='" & SqlStr(QTP) & "' AND H.QID=" & QID & " AND H.CID=" & CID & " "
        Return SQL & SQL2
    End Function
    ''' <summary>
    ''' FROM/WHERE over QMIN marker rows (QID 1, CID 0) in [DTM1, GetEndDtm(DTM2)) whose RVAL is at
    ''' most QLimit, so QLimit 2 gives "H2.RVAL&lt;= 2". The trend and Excel builders wrap it as a
    ''' time list.
    ''' </summary>
    Function GetHist2FromWhereSQL(ByVal DTM1 As Date, ByVal DTM2 As Date, Optional QLimit As Double = 0) As String
        Dim SQL As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim TimeFrom As String
        Dim TimeTo As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL3 = GetWhatTask("H", HDB.TaskIdx)
        TimeFrom = GetHistDateTimeStr(DTM1)
        TimeTo = GetHistDateTimeStr(GetEndDtm(DTM2))
        SQL = "FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H "
        SQL2 = "WHERE H2.RVAL<=" & Str(QLimit) & " AND H2.CD=" & BDT.BalStep & " AND H2.DTM>=" & TimeFrom & " AND H2.DTM<" & TimeTo &
            " AND H2.IDX=H.COUNT AND " & SQL3 & "H.QTP='QMIN' AND H.QID=1 AND H.CID=0 "
        Return SQL & SQL2
    End Function
    ''' <summary>
    ''' Reads one value by tag at exactly DTM1. ValCol names the HIST2 column to return. Without
    ''' ORDER BY, TOP 1 takes whichever matching row the database yields first.
    ''' </summary>
    Function GetHist2ValueTagSQL(ByVal TheTag As String, ByVal DTM1 As Date, DTM2 As Date, ByVal ValCol As String) As String
        Dim SQL As String
        Dim SQL0 As String
        Dim SQL1 As String
        Dim SQL2 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL0 = GetWhatTask("H", HDB.TaskIdx)
        SQL1 = GetHistDateTimeStr(DTM1)
        SQL2 = GetHistDateTimeStr(DTM2)
        SQL = "SELECT TOP 1 H.QTP,H2." & ValCol & ",H2.QUT,H2.MERR FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H " &
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM=" + SQL1 & " AND " & SQL0 & "H2.IDX=H.COUNT AND H2.MTAG='" & SqlStr(TheTag) & "' "
        Return SQL
    End Function
    ''' <summary>
    ''' Latest value for the tag at or before DTM1, newest first.
    ''' </summary>
    Function GetHist2LValueTagSQL(ByVal TheTag As String, ByVal DTM1 As Date, DTM2 As Date, ByVal ValCol As String) As String
        Dim SQL As String
        Dim SQL0 As String
        Dim SQL1 As String
        Dim SQL2 As String
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL0 = GetWhatTask("H", HDB.TaskIdx)
        SQL1 = GetHistDateTimeStr(DTM1)
        SQL2 = GetHistDateTimeStr(DTM2)
        SQL = "SELECT TOP 1 H.QTP,H2." & ValCol & ",H2.QUT,H2.MERR FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H " &
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM<=" + SQL1 & " AND " & SQL0 & "H2.IDX=H.COUNT AND H2.MTAG='" & SqlStr(TheTag) & "' "
        SQL = SQL & "ORDER BY H2.DTM DESC "
        Return SQL
    End Function
    ''' <summary>
    ''' When blnLastVal is False, every row at exactly DTM1 is returned. When it is True, only the
    ''' newest row at or before DTM1 is returned.
    ''' </summary>
    Function GetHist2ValueVarSQL(QTP As String, ByVal QID As Integer, ByVal CID As Integer, ByVal DTM1 As Date, blnLastVal As Boolean, ByVal ValCol As String) As String
        Dim SQL As String
        Dim SQL0 As String
        Dim SQL00 As String
        If blnLastVal = False Then
            SQL00 = "SELECT H2.MTP,H2." & ValCol & ",H2.QUT,H2.MERR "
            SQL0 = GetHist2FromWhereSQL(QTP, QID, CID, DTM1)
            SQL = SQL00 & SQL0
        Else
            SQL00 = "SELECT TOP 1 H2.MTP,H2." & ValCol & ",H2.QUT,H2.MERR "
            SQL0 = GetHist2FromWhereSQL2(QTP, QID, CID, DTM1)
            SQL = SQL00 & SQL0 & "ORDER BY H2.DTM DESC "
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Builds a time series for one tag over [DTM1, DTM2), without GetEndDtm, and skips NULL
    ''' values. GetHistDatesCol and GetHistHoursCol supply the date and hour columns, and a
    ''' non-empty AgrFun wraps ValCol in that aggregate.
    ''' </summary>
    Function GetHist2ArrayTagSQL(ByVal TheTag As String, ByVal DTM1 As Date, ByVal DTM2 As Date, AgrFun As String, ByVal ValCol As String, HourlyVal As Boolean) As String
        Dim SQL As String
        Dim SQL1 As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL4 As String
        Dim SQL5 As String
        Dim SQL6 As String
        Dim SQL7 As String
        If HourlyVal And BDT.BalStep > 60 Then
            SQL = GetHistVarCounterSQL("", 0, 0)
            Return SQL
        End If
        SQL1 = GetHistDateTimeStr(DTM1)
        SQL2 = GetHistDateTimeStr(DTM2)
        SQL3 = GetHistDatesCol(HourlyVal)
        SQL4 = GetHistHoursCol(HourlyVal, AgrFun)
        SQL5 = SQL3 & "," & SQL4
        SQL6 = "H2." & ValCol
        If AgrFun <> "" Then SQL6 = AgrFun & "(H2." & ValCol & ")"
        If M02_Declar.SQL.HServer = "" Then
            SQL = "SELECT " & SQL5 & "," & SQL6 &
                " FROM " & HTab("HIST2") & " H2 WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM>=" & SQL1 & " AND H2.DTM<" & SQL2 &
                " AND NOT H2." & ValCol & " IS NULL AND H2.MTAG='" & SqlStr(TheTag) & "' "
        Else
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
            SQL7 = "SELECT [COUNT] FROM " & HTab("HIST") & " H WHERE H.TID=" & HDB.TaskIdx & " "
            SQL = "SELECT " & SQL5 & "," & SQL6 &
                " FROM " & HTab("HIST2") & " H2 WHERE H2.CD=" & BDT.BalStep & " AND H2.IDX IN (" & SQL7 & ") AND H2.DTM>=" & SQL1 & " AND H2.DTM<" & SQL2 &
                " AND NOT H2." & ValCol & " IS NULL AND H2.MTAG='" & SqlStr(TheTag) & "' "
        End If
        ' When aggregating, GROUP BY uses both the date and hour columns. The exception is an hour
        ' column of the constant AVG(0), where grouping is by date alone.
        If AgrFun <> "" Then
            If SQL4 = "'0'" Then
                SQL = SQL & "GROUP BY " & SQL5 & " "
            ElseIf SQL4 = "AVG(0)" Then
                SQL = SQL & "GROUP BY " & SQL3 & " "
            Else
                SQL = SQL & "GROUP BY " & SQL5 & " "
            End If
        End If
        Return SQL
    End Function
    ''' <summary>
    ''' Variable-based counterpart of GetHist2ArrayTagSQL, joined through HIST. CID 0 or less
    ''' includes every component, and rows are sorted by the date and hour columns.
    ''' </summary>
    Function GetHist2ArrayVarSQL(QTP As String, ByVal QID As Integer, ByVal CID As Integer, DTM1 As Date,
        ByVal DTM2 As Date, AgrFun As String, ByVal ValCol As String, HourlyVal As Boolean) As String
        Dim SQL As String
        Dim SQL0 As String
        Dim SQL1 As String
        Dim SQL2 As String
        Dim SQL3 As String
        Dim SQL4 As String
        Dim SQL5 As String
        Dim SQL6 As String
        If HourlyVal And BDT.BalStep > 60 Then
            SQL = GetHistVarCounterSQL("", 0, 0)
            Return SQL
        End If
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)
        SQL0 = GetWhatTask("H", HDB.TaskIdx)
        SQL1 = GetHistDateTimeStr(DTM1)
        SQL2 = GetHistDateTimeStr(DTM2)
        SQL3 = GetHistDatesCol(HourlyVal)
        SQL4 = GetHistHoursCol(HourlyVal, AgrFun)
        SQL5 = SQL3 & "," & SQL4
        SQL6 = "H2." & ValCol
        If AgrFun <> "" Then SQL6 = AgrFun & "(H2." & ValCol & ")"
        SQL = "SELECT " & SQL5 & "," & SQL6 & " FROM " & HTab("HIST2") & " H2, " & HTab("HIST") & " H " &
            "WHERE H2.CD=" & BDT.BalStep & " AND H2.DTM>=" & SQL1 & " AND H2.DTM<" & SQL2 & " AND NOT H2." & ValCol & " IS NULL AND " & SQL0 & "H2.IDX=H.COUNT AND " &
            "H.QTP='" & SqlStr(QTP) & "' AND H.QID=" & QID & " "
        If CID > 0 Then SQL = SQL & "AND H.CID=" & CID & " "
        If AgrFun <> "" Then
            If SQL4 = "'0'" Then
                SQL = SQL & "GROUP BY " & SQL5 & " "
            ElseIf SQL4 = "AVG(0)" Then
                SQL = SQL & "GROUP BY " & SQL3 & " "
            Else
                SQL = SQL & "GROUP BY " & SQL5 & " "
            End If
        End If
        SQL = SQL & "ORDER BY " & SQL5 & " "
        Return SQL
    End Function

    ''' <summary>
    ''' Column lists used by the insert builders, which emit their values in this same order.
    ''' </summary>
    Function GetHistCols() As String
        Return "QTP,QID,QNM,CID,CNM"
    End Function
    Function GetHist2Cols() As String
        Return "IDX,DTM,CD,QUT,MTP,MTAG,MVAL,RVAL,MERR"
    End Function
    Function GetHist3Cols() As String
        Return "IDX,DTM,CD,COMM"
    End Function
    Function GetHist4Cols() As String
        Dim Str As String
        Str = "IDX,DTM,CD,TP,QUT,VAL1,VAL2,VAL3,VAL4,VAL5,VAL6,VAL7,VAL8,VAL9," & _
            "TXT1,TXT2,TXT3,TXT4,TXT5"
        Return Str
    End Function

    Function GetHist5Cols() As String
        Return "IDX,DTM,USR,QUT,MTP,MVAL,MERR,COMM,DTM2,USR2,NUM "
    End Function

    ''' <summary>
    ''' Doubles single quotes so text can sit inside '...'. Nothing is returned unchanged, and
    ''' concatenating Nothing yields an empty string.
    ''' </summary>
    Private Function SqlStr(ByVal Value As String) As String
        If Value Is Nothing Then Return Value
        Return Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns True only for text wrapped in single quotes whose inner quotes all come in doubled
    ''' pairs. 'a''b' passes; 'a'b' fails because one quote is left after removing each "''".
    ''' </summary>
    Private Function IsQuotedLiteral(ByVal Value As String) As Boolean
        If Value Is Nothing OrElse Value.Length < 2 Then Return False
        If Not Value.StartsWith("'") OrElse Not Value.EndsWith("'") Then Return False
        Return Value.Substring(1, Value.Length - 2).Replace("''", "").IndexOf("'"c) < 0
    End Function

End Module
End Namespace
