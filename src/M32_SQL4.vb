Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M24_Base
Imports Torlafen.Net.M54_Import
Imports Torlafen.Net.M56_Export
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M64_Solver2
Imports Torlafen.Net.M80_OPCHDA
Namespace Torlafen.Net
''' <summary>
''' Builds SQL text for reading measured values from, and writing balance results to, several kinds
''' of data source: Oracle, SQL Server, MySQL, Jet/Access, Excel, dBase, text files and historian
''' servers. Read builders take a source index into the shared src arrays (table, tag, date, value
''' and qualifier columns), a tag and an interval end time. They return either an AgrFun aggregate
''' over the interval or the newest value before its end. Write builders also take a target index
''' into TRG and a value, and return SELECT, UPDATE, INSERT or DELETE text. Interval starts come
''' from GetBegDtm or CalcImportDates, and write times come from GetExportDtm.
''' </summary>
Module M32_SQL4

    ''' <summary>
    ''' Returns Oracle text that does one of two things. Normally it aggregates a tag's values over
    ''' the import window with AgrFun. When blnLastVal is set, it instead fetches the newest
    ''' non-blank value recorded before the window end.
    ''' </summary>
    Public Function GetOraCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                    ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strWhere As String
        Dim strTAB As String
        ' CalcImportDates is given DTM2 both as the requested time and as the variable for the
        ' upper bound. The window used below therefore ends at whatever that call leaves in DTM2.
        Call CalcImportDates(Idx, DTM2, DTM1, DTM2)
        ' Dates are sent as To_date calls with an explicit 'DD.MM.YYYY HH24:MI' mask, so the
        ' server parses them by that mask and not by its session date settings.
        ' GetAppDateTimeShort must produce text in that day.month.year hour:minute shape.
        strDT1 = "To_date('" & GetAppDateTimeShort(DTM1) & "','DD.MM.YYYY HH24:MI')"
        strDT2 = "To_date('" & GetAppDateTimeShort(DTM2) & "','DD.MM.YYYY HH24:MI')"
        strWhere = ""

        ' This is an optional qualifier filter. When QCOL is set, rows must also match QVAL, which
        ' is quoted unless QTP marks the qualifier as numeric ("N"). The fragment ends in AND so
        ' it can sit directly before the tag condition.
        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = src.QCOL(Idx) & "=" & src.QVAL(Idx) & "AND "
            Else
                strWhere = src.QCOL(Idx) & "='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        strTAB = src.VTAB(Idx)
        If Not blnLastVal Then
            If src.VTP(Idx) = "N" Then
                strVAL = src.VCOL(Idx)
            Else
                ' Text values are converted to numbers by swapping a decimal comma for a dot and
                ' parsing with a fixed mask of 12 integer and 12 fractional digits. For example
                ' '12,5' becomes 12.5. Text with more digits than the mask allows fails the
                ' conversion on the server.
                strVAL = "To_number(Replace(" & src.VCOL(Idx) & ",',','.'),'999999999999.999999999999') "
            End If
            ' The window is half-open (>= start, < end), so back-to-back intervals never count a
            ' row twice. Blank and null values are excluded so they take no part in AgrFun.
            SQLCmd = "SELECT " & AgrFun & "(" & strVAL & ") FROM " &
                     src.SRV(Idx) & "." & strTAB & " WHERE " & strWhere & src.TCOL(Idx) & "='" & strTag & "' AND " &
                     src.DCOL(Idx) & ">=" & strDT1 & " AND " &
                     src.DCOL(Idx) & "<" & strDT2 & " AND trim(" & src.VCOL(Idx) & ") is not null "
        Else
            ' Oracle assigns ROWNUM before an ORDER BY in the same query level. The ordering is
            ' therefore done in an inner query, and ROWNUM<=1 is applied outside so only the
            ' latest row before the window end remains.
            SQLCmd = "SELECT " & src.VCOL(Idx) & " FROM (SELECT " & src.VCOL(Idx) & " FROM " &
                     src.SRV(Idx) & "." & strTAB & " WHERE " & strWhere & src.TCOL(Idx) & "='" & strTag & "' AND " &
                     src.DCOL(Idx) & "<" & strDT2 & " AND trim(" & src.VCOL(Idx) & ") is not null" &
                     " ORDER BY " & src.DCOL(Idx) & " DESC ) WHERE ROWNUM<=1 "
        End If

        GetOraCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Reads from yearly Oracle tables where one row per tag and period holds values in period
    ''' columns. blnWholeRow asks for all value columns of that row instead of the single column
    ''' belonging to DTM2.
    ''' </summary>
    Public Function GetOraChemplantMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                              ByVal blnWholeRow As Boolean) As String
        Dim strVal As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim SQLCmd As String
        Dim strWhere As String
        Dim strTAB As String

        ' Unlike the common builders, the period start comes from GetBegDtm alone, and only its
        ' date part is sent to the server.
        DTM1 = GetBegDtm(DTM2)
        strDT1 = "To_date('" & GetAppDate(DTM1) & "','DD.MM.YYYY') "

        strWhere = ""
        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = src.QCOL(Idx) & "=" & src.QVAL(Idx) & "AND "
            Else
                strWhere = src.QCOL(Idx) & "='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        ' GetSourceValCol picks the value column for DTM2. That column is replaced by the full
        ' column list only when BASIS is above zero and the whole row is wanted.
        strVal = GetSourceValCol(Idx, DTM2)

        If src.BASIS(Idx) > 0 And blnWholeRow Then
            strVal = GetAllValColumns(src.BASIS(Idx), True, DTM1)
        End If

        ' The table name gets an underscore and the four-digit year of the period start appended,
        ' so a period is read from the table of the year in which it starts.
        strTAB = src.VTAB(Idx) & "_" & Format$(DTM1, "yyyy")
        ' BASIS 0 tables hold one row per month, keyed by the month number (1 to 12) of the period
        ' start. Any other BASIS keys rows by the day date, passed through To_date.
        Select Case src.BASIS(Idx)
            Case 0
                SQLCmd = "SELECT " & strVal & " FROM " & src.SRV(Idx) & "." & strTAB & " WHERE " & strWhere & src.TCOL(Idx) & "='" & strTag & "' AND " &
                         src.DCOL(Idx) & "=" & Month(DTM1) & " "
            Case Else
                SQLCmd = "SELECT " & strVal & " FROM " & src.SRV(Idx) & "." & strTAB & " WHERE " & strWhere & src.TCOL(Idx) & "='" & strTag & "' AND " &
                         src.DCOL(Idx) & "=" & strDT1 & " "
        End Select

        GetOraChemplantMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' SQL Server form of the common read. It returns an AgrFun aggregate over the import window
    ''' or, with blnLastVal, the newest value together with its timestamp before the window end.
    ''' </summary>
    Public Function GetSQLServerCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                              ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVal As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strWhere As String
        strVal = ""

        Call CalcImportDates(Idx, DTM2, DTM1, DTM2)
        ' Both bounds are quoted string literals in ISO form. The server converts them when
        ' comparing with the date column.
        strDT1 = "'" & IsoDateTimeStr(DTM1) & "'"
        strDT2 = "'" & IsoDateTimeStr(DTM2) & "'"

        strWhere = ""
        ' ImportStatus may fill strWhere with a comparison for the qualifier column. When it does,
        ' rows pass if they meet that comparison, and also rows whose qualifier is null or only
        ' spaces.
        Call ImportStatus(Idx, strWhere)
        If strWhere <> "" Then
            strWhere = "( [" & src.QCOL(Idx) & "]" & strWhere & " OR LTRIM(ISNULL([" & src.QCOL(Idx) & "],''))='' ) AND "
        End If

        If src.VTP(Idx) = "N" Then
            strVal = "[" & src.VCOL(Idx) & "]"
        Else
            strVal = "[" & src.VCOL(Idx) & "]"
            ' For text values, STUFF replaces the first comma with a dot before CONVERT to FLOAT.
            ' With no comma, CHARINDEX returns 0, STUFF then yields NULL, and COALESCE falls back
            ' to the raw column. So '3,75' gives 3.75, and '4' stays 4.
            strVal = "CONVERT(FLOAT,COALESCE(STUFF(" & strVal & ",CHARINDEX(','," & strVal & "),1,'.')," & strVal & "))"
        End If

        If Not blnLastVal Then
            SQLCmd = "SELECT " & AgrFun & "(" & strVal & ") FROM [" & src.VTAB(Idx) & "] WHERE " & strWhere &
                     "[" & src.DCOL(Idx) & "]>=" & strDT1 & " AND [" & src.DCOL(Idx) & "]<" & strDT2 & " AND [" & src.TCOL(Idx) & "]='" & strTag & "' "
        Else
            ' The date column is added to the select list so the timestamp of the newest value
            ' comes back alongside it. TOP 1 with descending order picks that row.
            strVal = strVal & ",[" & src.DCOL(Idx) & "]"
            SQLCmd = "SELECT TOP 1 " & strVal & " FROM [" & src.VTAB(Idx) & "] WHERE " & strWhere &
                      "[" & src.DCOL(Idx) & "]<" & strDT2 & " AND [" & src.TCOL(Idx) & "]='" & strTag & "' ORDER BY [" & src.DCOL(Idx) & "] DESC "
        End If

        GetSQLServerCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Reads from SQL Server tables holding one row per tag and date, with one column per time slot
    ''' named T plus hour and minute. blnWholeRow takes the column list from GetAllSqlColumns
    ''' instead.
    ''' </summary>
    Public Function GetSqlChemplantMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                           Optional ByVal blnWholeRow As Boolean = False) As String

        Dim DTM1 As Date
        Dim strDATE As String
        Dim intTIME As Integer
        Dim strVal As String
        Dim SQLCmd As String
        Dim strWhere As String

        DTM1 = GetBegDtm(DTM2)
        strDATE = "'" & IsoDateStr(DTM1) & "' "
        ' The slot is minutes since midnight, rounded down to the balance step. At 14:37 with
        ' BalStep 15: 14*60 + (37\15)*15 = 870, giving column T1430. When BalStep is 60 or more,
        ' Minute\BalStep is always 0, so only the hour counts.
        intTIME = (Hour(DTM1) * 60 + (Minute(DTM1) \ BDT.BalStep) * BDT.BalStep)
        ' With TYPE2 stamping, the row date and slot are taken from the period end DTM2 instead of
        ' its start.
        If src.STAMP(Idx) = ETimeStamp.TYPE2 Then
            strDATE = "'" & IsoDateStr(DTM2) & "' "
            intTIME = (Hour(DTM2) * 60 + (Minute(DTM2) \ BDT.BalStep) * BDT.BalStep)
        End If

        strWhere = ""
        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = src.QCOL(Idx) & "=" & src.QVAL(Idx) & "AND "
            Else
                strWhere = src.QCOL(Idx) & "='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        ' Format$ with "00" pads hour and minute to two digits, so 390 minutes becomes T0630.
        strVal = "T" & Format$(intTIME \ 60, "00") & Format$(intTIME Mod 60, "00")
        If blnWholeRow Then strVal = GetAllSqlColumns(src.BASIS(Idx))

        ' No time range is needed here: the date match plus the slot column pick exactly one value
        ' per tag row.
        SQLCmd = "SELECT " & strVal & " FROM [" & src.VTAB(Idx) & "] WHERE " & strWhere &
                 "[" & src.TCOL(Idx) & "]='" & strTag & "' AND [" & src.DCOL(Idx) & "]=" & strDATE & " "

        GetSqlChemplantMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Jet/Access form of the common read, with the same aggregate and last-value modes as the
    ''' other common builders.
    ''' </summary>
    Public Function GetMdbCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                        ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strWhere As String
        Dim strTAB As String

        Call CalcImportDates(Idx, DTM2, DTM1, DTM2)
        ' Jet reads date literals between # signs in US month/day order, which is why US-format
        ' text is used for both bounds.
        strDT1 = USDateTimeStr(DTM1)
        strDT2 = USDateTimeStr(DTM2)

        strWhere = ""
        Call ImportStatus(Idx, strWhere)
        If strWhere <> "" Then
            ' Rows pass when the qualifier meets the ImportStatus comparison, or when the
            ' qualifier is null.
            strWhere = "( [" & src.QCOL(Idx) & "]" & strWhere & " OR [" & src.QCOL(Idx) & "] is null) AND "
        End If

        strTAB = "[" & src.VTAB(Idx) & "]"

        If Not blnLastVal Then
            If src.VTP(Idx) = "N" Then
                strVAL = "[" & src.VCOL(Idx) & "]"
            Else
                ' CDbl converts text values on the server so AgrFun works on numbers.
                strVAL = "CDbl([" & src.VCOL(Idx) & "]) "
            End If
            SQLCmd = "SELECT " & AgrFun & "(" & strVAL & ") FROM " & strTAB & " WHERE " & strWhere &
                     src.TCOL(Idx) & "='" & strTag & "' AND " &
                     src.DCOL(Idx) & ">=#" & strDT1 & "# AND " &
                     src.DCOL(Idx) & "<#" & strDT2 & "# AND [" & src.VCOL(Idx) & "] is not null "
        Else
            ' The last-value mode selects the raw column without the CDbl conversion used by the
            ' aggregate mode.
            SQLCmd = "SELECT TOP 1 [" & src.VCOL(Idx) & "] FROM " & strTAB & " WHERE " & strWhere &
                     src.TCOL(Idx) & "='" & strTag & "' AND " &
                     src.DCOL(Idx) & "<#" & strDT2 & "# AND [" & src.VCOL(Idx) & "] is not null" &
                     " ORDER BY [" & src.DCOL(Idx) & "] DESC "
        End If

        GetMdbCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Jet/Access counterpart of the per-period column layout used by GetOraChemplantMValSQL.
    ''' </summary>
    Public Function GetMdbChemplantMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                          ByVal blnWholeRow As Boolean) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim SQLCmd As String
        Dim strWhere As String
        Dim strTAB As String

        DTM1 = GetBegDtm(DTM2)
        ' With a daily step of 1440 minutes, rows are keyed by date alone, so the literal carries
        ' no time. Shorter steps need the full date and time.
        If BDT.BalStep = 1440 Then
            strDT1 = USDateStr(DTM1)
        Else
            strDT1 = USDateTimeStr(DTM1)
        End If

        strTAB = src.VTAB(Idx)
        strWhere = ""
        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = "[" & src.QCOL(Idx) & "]=" & src.QVAL(Idx) & " AND "
            Else
                strWhere = "[" & src.QCOL(Idx) & "]='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        strVAL = GetSourceValCol(Idx, DTM2)

        If src.BASIS(Idx) > 0 And blnWholeRow Then
            strVAL = GetAllValColumns(src.BASIS(Idx), False, DTM1)
        End If

        ' In Case 0, strVAL is always the single period column, because the whole-row list is only
        ' taken when BASIS is above zero. In Case Else strVAL may be a list, so the null test
        ' calls GetSourceValCol again to test just the period column.
        Select Case src.BASIS(Idx)
            Case 0
                SQLCmd = "SELECT " & strVAL & " FROM " & strTAB & " WHERE " & strWhere &
                         src.TCOL(Idx) & "='" & strTag & "' AND " &
                         src.DCOL(Idx) & "=" & Month(DTM1) & " AND " & strVAL & " is not null "
            Case Else
                SQLCmd = "SELECT " & strVAL & " FROM " & strTAB & " WHERE " & strWhere &
                         src.TCOL(Idx) & "='" & strTag & "' AND " &
                         src.DCOL(Idx) & "=#" & strDT1 & "# AND " & GetSourceValCol(Idx, DTM2) & " is not null "
        End Select

        GetMdbChemplantMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Reads an Excel sheet through Jet with the same tag, date and value columns as the database
    ''' sources. No qualifier or null filter is applied.
    ''' </summary>
    Public Function GetXlsCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                        ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strTAB As String

        ' The window runs from GetBegDtm(DTM2) to DTM2 itself, not to a CalcImportDates bound.
        DTM1 = GetBegDtm(DTM2)
        strDT1 = USDateTimeStr(DTM1)
        strDT2 = USDateTimeStr(DTM2)

        ' Jet addresses a worksheet as a table whose name ends in $. That is why the sheet name
        ' passes through PlusChar with "$" and is then bracketed.
        strTAB = PlusChar(src.VTAB(Idx), "$")

        If Not blnLastVal Then
            SQLCmd = "SELECT " & AgrFun & "([" & src.VCOL(Idx) & "]) FROM [" & strTAB & "] WHERE " &
                     "[" & src.TCOL(Idx) & "]='" & strTag & "' AND " &
                     "[" & src.DCOL(Idx) & "]>=#" & strDT1 & "# AND " &
                     "[" & src.DCOL(Idx) & "]<#" & strDT2 & "# "
        Else
            SQLCmd = "SELECT TOP 1 [" & src.VCOL(Idx) & "] FROM [" & strTAB & "] WHERE [" & src.TCOL(Idx) & "]='" & strTag & "' AND [" & src.DCOL(Idx) & "]<#" & strDT2 & "#" &
                     " ORDER BY [" & src.DCOL(Idx) & "] DESC "
        End If

        GetXlsCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' For sheets laid out with one column per tag. The tag name itself is the value column, and
    ''' rows are selected by date only.
    ''' </summary>
    Public Function GetXlsSpecificMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                          ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strTAB As String

        DTM1 = GetBegDtm(DTM2)
        strDT1 = USDateTimeStr(DTM1)
        strDT2 = USDateTimeStr(DTM2)

        strTAB = PlusChar(src.VTAB(Idx), "$")

        If Not blnLastVal Then
            ' IS NOT NULL keeps empty cells out of the aggregate.
            SQLCmd = "SELECT " & AgrFun & "([" & strTag & "]) FROM [" & strTAB & "] WHERE [" & src.DCOL(Idx) & "]>=#" & strDT1 & "# AND [" & src.DCOL(Idx) & "]<#" & strDT2 & "# AND [" & strTag & "] IS NOT NULL "
        Else
            SQLCmd = "SELECT TOP 1 [" & strTag & "] FROM [" & strTAB & "] WHERE [" & src.DCOL(Idx) & "]<#" & strDT2 & "#" &
                    " ORDER BY [" & src.DCOL(Idx) & "] DESC "
        End If

        GetXlsSpecificMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' dBase form of the common read, using # date literals in US format and CDbl for text values.
    ''' </summary>
    Public Function GetDbfCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                        ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strWhere As String
        Dim strTAB As String

        Call CalcImportDates(Idx, DTM2, DTM1, DTM2)
        strDT1 = USDateTimeStr(DTM1)
        strDT2 = USDateTimeStr(DTM2)

        strTAB = "[" & src.VTAB(Idx) & "]"
        ' strVAL is built before the mode branch, so the last-value mode also returns the
        ' CDbl-converted number for text columns.
        If src.VTP(Idx) = "N" Then
            strVAL = "[" & src.VCOL(Idx) & "]"
        Else
            strVAL = "CDbl([" & src.VCOL(Idx) & "]) "
        End If

        strWhere = ""
        ' Qualifier equality filter, bracketed and quoted according to QTP as in the Access
        ' chemplant read.
        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = "[" & src.QCOL(Idx) & "]=" & src.QVAL(Idx) & " AND "
            Else
                strWhere = "[" & src.QCOL(Idx) & "]='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        If Not blnLastVal Then
            SQLCmd = "SELECT " & AgrFun & "(" & strVAL & ") FROM " & strTAB & " WHERE " & strWhere &
                     src.TCOL(Idx) & "='" & strTag & "' AND " &
                     src.DCOL(Idx) & ">=#" & strDT1 & "# AND " &
                     src.DCOL(Idx) & "<#" & strDT2 & "# AND [" & src.VCOL(Idx) & "] is not null "
        Else
            SQLCmd = "SELECT TOP 1 " & strVAL & " FROM " & strTAB & " WHERE " & strWhere &
                     src.TCOL(Idx) & "='" & strTag & "' AND " &
                     src.DCOL(Idx) & "<#" & strDT2 & "# AND [" & src.VCOL(Idx) & "] is not null" &
                     " ORDER BY " & src.DCOL(Idx) & " DESC "
        End If

        GetDbfCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' dBase data for this layout sits in one file per period. The file name comes from GetNameDbf
    ''' for the period start, so only the tag filter is needed in WHERE.
    ''' </summary>
    Public Function GetDbfChemplantMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date, ByVal blnWholeRow As Boolean) As String
        Dim DTM1 As Date
        Dim strVAL As String
        Dim strDbfNm As String
        Dim SQLCmd As String
        Dim strType As String

        ' The second character of the configured table name is passed to GetNameDbf as the file
        ' type.
        strType = Mid$(src.VTAB(Idx), 2, 1)
        strVAL = GetSourceValCol(Idx, DTM2)
        DTM1 = GetBegDtm(DTM2)

        strDbfNm = GetNameDbf(strType, DTM1)
        If src.BASIS(Idx) > 0 And blnWholeRow Then
            strVAL = GetAllValColumns(src.BASIS(Idx), False, DTM1)
        End If

        SQLCmd = "SELECT " & strVAL & " FROM " & strDbfNm & " WHERE " & src.TCOL(Idx) & "='" & strTag & "' "

        GetDbfChemplantMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Reads a text file as a table named after VTAB with .TXT appended, returning every value for
    ''' the tag. DTM2, blnLastVal and AgrFun are not used, so all matching rows come back.
    ''' </summary>
    Public Function GetTxtCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                        ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim strTAB As String
        Dim SQLCmd As String

        strTAB = "[" & src.VTAB(Idx) & ".TXT]"
        strVAL = "[" & src.VCOL(Idx) & "]"

        SQLCmd = "SELECT " & strVAL & " FROM " & strTAB & " WHERE " & src.TCOL(Idx) & "='" & strTag & "' "

        GetTxtCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Historian read in which the condition QCOL &gt;= QVAL is always part of WHERE, not only when
    ''' QCOL is set.
    ''' </summary>
    Public Function GetINServerCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                             ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String

        Call CalcImportDates(Idx, DTM2, DTM1, DTM2)
        strDT1 = USDateTimeStr(DTM1)
        strDT2 = USDateTimeStr(DTM2)

        If Not blnLastVal Then
            ' wwRetrievalMode='CYCLIC' selects the historian's cyclic retrieval mode for the rows
            ' inside the half-open window.
            SQLCmd = "SELECT " & AgrFun & "(" & src.VCOL(Idx) & ") FROM " & src.VTAB(Idx) & " WHERE " &
                     src.QCOL(Idx) & ">=" & src.QVAL(Idx) & " AND " &
                     src.DCOL(Idx) & ">=#" & strDT1 & "# AND " &
                     src.DCOL(Idx) & "<#" & strDT2 & "# AND " &
                     src.TCOL(Idx) & "='" & strTag & "' AND wwRetrievalMode='CYCLIC' "
        Else
            SQLCmd = "SELECT TOP 1 " & src.VCOL(Idx) & " FROM " & src.VTAB(Idx) & " WHERE " &
                     src.QCOL(Idx) & ">=" & src.QVAL(Idx) & " AND " &
                     src.DCOL(Idx) & "<#" & strDT2 & "# AND " &
                     src.TCOL(Idx) & "='" & strTag & "' AND wwRetrievalMode='CYCLIC' " &
                     " ORDER BY " & src.DCOL(Idx) & " DESC "
        End If

        GetINServerCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Reads the avg column of the historian's Aggregates table for the tag. AgrFun is not used;
    ''' the period string decides the span each aggregate covers.
    ''' </summary>
    Public Function GetIP21ServerCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                               ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String

        Dim DTM1 As Date
        Dim intI As Integer
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strPeriod As String

        DTM1 = GetBegDtm(DTM2)
        ' intI is the window length in seconds. For example, a 15-minute window gives 900 and the
        ' period 00:15:00.0.
        intI = DateDiff("s", DTM1, DTM2)

        ' A daily step is written literally as 24:00, because TimeSerial(0,0,86400) wraps to
        ' midnight and would format as 00:00.
        If BDT.BalStep = 1440 Then
            strPeriod = "24:00"
        Else
            strPeriod = Format$(TimeSerial(0, 0, intI), "HH:mm:00.0")
        End If

        ' Last-value mode replaces the window with the single minute ending at DTM2 and a
        ' one-minute period. The average over that minute is what this mode returns.
        If blnLastVal Then
            intI = 60
            DTM1 = DateAdd("s", -intI, DTM2)
            strPeriod = Format$(TimeSerial(0, 0, intI), "HH:mm:00.0")
        End If

        strDT1 = GetIP21TimeFormat(DTM1)
        strDT2 = GetIP21TimeFormat(DTM2)

        ' BETWEEN includes both ends, so rows stamped exactly at DTM1 and at DTM2 both qualify.
        SQLCmd = "SELECT name,ts,avg FROM Aggregates WHERE name='" & strTag & "' AND ts BETWEEN '" & strDT1 & "' AND '" & strDT2 & "' AND period=" & strPeriod & "; "

        GetIP21ServerCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' MySQL form of the common read. It returns an aggregate over the window or, with blnLastVal,
    ''' the newest value through ORDER BY ... DESC LIMIT 1.
    ''' </summary>
    Public Function GetMySQLServerCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                                ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String
        Dim strWhere As String

        Call CalcImportDates(Idx, DTM2, DTM1, DTM2)
        strDT1 = "'" & IsoDateTimeStr(DTM1) & "'"
        strDT2 = "'" & IsoDateTimeStr(DTM2) & "'"

        strWhere = ""
        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = src.QCOL(Idx) & "=" & strWhere & " AND "
            Else
                strWhere = src.QCOL(Idx) & "='" & strWhere & "' AND "
            End If
        End If
        strWhere = ""

        ' Text values are cast to Numeric on the server.
        If src.VTP(Idx) = "N" Then
            strVAL = "" & src.VCOL(Idx) & ""
        Else
            strVAL = "Cast(" & src.VCOL(Idx) & " As Numeric) "
        End If

        If Not blnLastVal Then
            SQLCmd = "SELECT " & AgrFun & "(" & strVAL & ") FROM " & src.VTAB(Idx) & " WHERE " & strWhere &
                     src.DCOL(Idx) & ">=" & strDT1 & " AND " &
                     src.DCOL(Idx) & "<" & strDT2 & " AND " &
                     src.TCOL(Idx) & "='" & strTag & "' "
        Else
            SQLCmd = "SELECT " & strVAL & " FROM " & src.VTAB(Idx) & " WHERE " & strWhere &
                     src.DCOL(Idx) & "<" & strDT2 & " AND " &
                     src.TCOL(Idx) & "='" & strTag & "' ORDER BY " &
                     src.DCOL(Idx) & " DESC LIMIT 1 "
        End If

        GetMySQLServerCommonMValSQL = SQLCmd

    End Function

    ''' <summary>
    ''' Builds an Oracle SELECT of the given strCol for one tag at one export time in the target
    ''' table.
    ''' </summary>
    Public Function GetSelectOracleValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String,
                                          ByVal strCol As String) As String
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim DTS As String
        Dim SQLCmd As String
        Dim strTAB As String
        Dim strChr As String

        DTM0 = GetBegDtm(DTM2)
        ' TYPE0 targets store one row per time stamp in TRG.VTAB. Other formats use yearly tables
        ' named like the read side: VTAB, an underscore and the year of the period start.
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTAB = TRG.VTAB(IdxT)
        Else
            strChr = Mid$("DHPxM", src.BASIS(IdxS) + 1, 1)
            strTAB = TRG.VTAB(IdxT) & "_" & Format$(DTM0, "yyyy")
        End If

        SQLCmd = "SELECT " & strCol & " FROM " & src.SRV(IdxS) & "." & strTAB & " "

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            ' TYPE0 rows are matched on the exact export time from GetExportDtm, formatted to the
            ' minute.
            DTS = "To_date('" & GetAppDateTime(DTM1, True) & "','DD.MM.YYYY HH24:MI') "
        Else
            Select Case src.BASIS(IdxS)
                Case 0
                    ' Str$ puts a leading space before positive numbers, which is harmless inside
                    ' SQL. Month keys match BASIS 0 rows, and any other BASIS matches the day
                    ' date.
                    DTS = Str$(Month(DTM0))
                Case Else
                    DTS = "To_date('" & GetAppDate(DTM0) & "','DD.MM.YYYY') "
            End Select
        End If

        SQLCmd = SQLCmd & "WHERE " & src.TCOL(IdxS) & "='" & VarNm & "' AND " & src.DCOL(IdxS) & "=" & DTS & " "

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Builds the Oracle UPDATE for one exported value. A missing value is first turned into a
    ''' DELETE. GetDeleteOracleValSQL returns empty text for non-TYPE0 formats; the code then
    ''' continues and writes NULL or an empty string instead.
    ''' </summary>
    Public Function GetUpdateOracleValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String,
                                          ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim DTS As String
        Dim strCol As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim Status As String = ""
        Dim strTAB As String
        Dim strChr As String

        If IsValMissing(VarVal) Then
            SQLCmd = GetDeleteOracleValSQL(IdxS, IdxT, DTM2, VarNm)
            If SQLCmd <> "" Then Return SQLCmd
        End If

        ' DTM0 is the period start and decides the yearly table for non-TYPE0 targets.
        DTM0 = GetBegDtm(DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTAB = TRG.VTAB(IdxT)
            strCol = src.VCOL(IdxS)
        Else
            strChr = Mid$("DHPxM", src.BASIS(IdxS) + 1, 1)
            strCol = GetSourceValCol(IdxS, DTM2)
            strTAB = TRG.VTAB(IdxT) & "_" & Format$(DTM0, "yyyy")
        End If

        If src.VTP(IdxS) = "N" Then
            ' Str$ always writes a dot as decimal separator, whatever the regional settings. Trim$
            ' removes the leading space Str$ adds for non-negative numbers, so 12.5 becomes
            ' "12.5".
            VAL = Trim$(Str$(VarVal))
        Else
            ' For text value columns, GetAdjustedVal produces the string to store from the table,
            ' column and value. It is then quoted.
            VAL = GetAdjustedVal(IdxS, IdxT, strTAB, strCol, VarVal)
            VAL = "'" & VAL & "' "
        End If
        ' Reached with a missing value only when no DELETE was returned above. The row keeps its
        ' key but its value becomes NULL for numeric columns or '' for text.
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "To_date('" & GetAppDateTime(DTM1, True) & "','DD.MM.YYYY HH24:MI') "
            SQLCmd = "UPDATE " & src.SRV(IdxS) & "." & strTAB & " SET " & strCol & "=" & VAL & " "
            ' ExportStatus may supply a status for the qualifier column. It is added with a
            ' leading comma, so it must stay after the value assignment and before WHERE.
            Call ExportStatus(IdxS, IdxT, SLV.StatusMax, Status)
            If Status <> "" Then SQLCmd = SQLCmd & "," & src.QCOL(IdxS) & " =" & Status & " "
            SQLCmd = SQLCmd & "WHERE " & src.TCOL(IdxS) & "='" & VarNm & "' AND " & src.DCOL(IdxS) & "=" & DTS & " "
        Else
            Select Case src.BASIS(IdxS)
                Case 0
                    DTS = Str$(Month(DTM0))
                Case Else
                    DTS = "To_date('" & GetAppDate(DTM0) & "','DD.MM.YYYY') "
            End Select
            SQLCmd = "UPDATE " & src.SRV(IdxS) & "." & strTAB & " SET " & strCol & "=" & VAL & " WHERE " &
                     src.TCOL(IdxS) & "='" & VarNm & "' AND " & src.DCOL(IdxS) & "=" & DTS & " "
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' INSERT counterpart of GetUpdateOracleValSQL, with the same missing-value handling and value
    ''' formatting.
    ''' </summary>
    Public Function GetInsertOracleValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String,
                                          ByVal VarVal As Double) As String
        Dim intStat As Integer
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim DTS As String
        Dim strCol As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim Status As String
        Dim strTAB As String
        Dim strFld As String
        Dim strVal As String
        Dim strChr As String

        If IsValMissing(VarVal) Then
            SQLCmd = GetDeleteOracleValSQL(IdxS, IdxT, DTM2, VarNm)
            If SQLCmd <> "" Then Return SQLCmd
        End If

        DTM0 = GetBegDtm(DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTAB = TRG.VTAB(IdxT)
            strCol = src.VCOL(IdxS)
        Else
            strChr = Mid$("DHPxM", src.BASIS(IdxS) + 1, 1)
            strCol = GetSourceValCol(IdxS, DTM2)
            strTAB = TRG.VTAB(IdxT) & "_" & Format$(DTM0, "yyyy")
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, strTAB, strCol, VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "To_date('" & GetAppDateTime(DTM1, True) & "','DD.MM.YYYY HH24:MI') "
            Status = ""
            intStat = 0
            ' The column list and the value list are built in step. Any added status column must
            ' be appended to both in the same position.
            strFld = src.DCOL(IdxS) & "," & src.TCOL(IdxS) & "," & src.VCOL(IdxS) & " "
            strVal = DTS & ",'" & VarNm & "'," & VAL
            Call ExportStatus(IdxS, IdxT, SLV.StatusMax, Status)
            If Status <> "" Then
                strFld = strFld & "," & src.QCOL(IdxS) & " "
                strVal = strVal & "," & Status & " "
            End If
            SQLCmd = "INSERT INTO " & src.SRV(IdxS) & "." & strTAB & " (" & strFld & ") VALUES(" & strVal & ")"
        Else
            Select Case src.BASIS(IdxS)
                Case 0
                    ' BASIS 0 rows carry the year in ROK and the month number in the date column.
                    ' For example, a period starting in March sends Str$ of the year and " 3".
                    ' Every non-TYPE0 insert sets STATUS to 'A'.
                    DTS = Str$(Year(DTM0)) & "," & Str$(Month(DTM0))
                    strFld = "ROK," & src.DCOL(IdxS) & "," & src.TCOL(IdxS) & "," & strCol & ",STATUS"
                Case Else
                    DTS = "To_date('" & GetAppDate(DTM0) & "','DD.MM.YYYY') "
                    strFld = src.DCOL(IdxS) & "," & src.TCOL(IdxS) & "," & strCol & ",STATUS"
            End Select
            strVal = DTS & ",'" & VarNm & "'," & VAL & ",'A' "
            SQLCmd = "INSERT INTO " & src.SRV(IdxS) & "." & strTAB & " (" & strFld & ") VALUES(" & strVal & ") "
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Only TYPE0 targets have one row per time that can be deleted. For other formats the code
    ''' beeps and returns empty text, which the update and insert builders check before falling back
    ''' to writing NULL or ''.
    ''' </summary>
    Public Function GetDeleteOracleValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String) As String
        Dim DTM1 As Date
        Dim DTS As String
        Dim strTAB As String
        Dim SQLCmd As String

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTAB = src.SRV(IdxS) & "." & TRG.VTAB(IdxT)
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "To_date('" & GetAppDateTime(DTM1, True) & "','DD.MM.YYYY HH24:MI') "
            SQLCmd = "DELETE FROM " & strTAB & " "
            SQLCmd = SQLCmd & "WHERE " & src.TCOL(IdxS) & "='" & VarNm & "' AND " & src.DCOL(IdxS) & "=" & DTS & " "
        Else
            ErrBeep()
            SQLCmd = ""
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' SQL Server SELECT of strCol for one tag at the export time. TYPE0 tables are matched on date
    ''' and time; others are matched on the date only, like the per-day rows written by the
    ''' slot-column builders.
    ''' </summary>
    Public Function GetSelectSqlValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                       ByVal DTM2 As Date, ByVal VarNm As String,
                                       ByVal strCol As String) As String
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim DTS As String
        Dim SQLCmd As String

        DTM0 = GetBegDtm(DTM2)
        SQLCmd = "SELECT " & strCol & " FROM " & TRG.VTAB(IdxT) & " "
        DTM1 = GetExportDtm(IdxS, DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTS = "'" & IsoDateTimeStr(DTM1) & "' "
        Else
            DTS = "'" & IsoDateStr(DTM1) & "' "
        End If

        SQLCmd = SQLCmd & "WHERE " & src.TCOL(IdxS) & "='" & VarNm & "' AND " & src.DCOL(IdxS) & "=" & DTS & " "

        Return SQLCmd

    End Function

    ''' <summary>
    ''' SQL Server UPDATE. A missing value is not turned into a DELETE here; it is written as NULL
    ''' or ''.
    ''' </summary>
    Public Function GetUpdateSQLServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                             ByVal DTM2 As Date, ByVal VarNm As String,
                                             ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim DTS As String
        Dim SQLCmd As String = ""
        Dim VAL As String
        Dim Status As String = ""
        Dim intTIME As Integer
        Dim strCol As String

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), src.VCOL(IdxS), VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        DTM1 = GetExportDtm(IdxS, DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "'" & IsoDateTimeStr(DTM1) & "'"
            SQLCmd = "UPDATE [" & TRG.VTAB(IdxT) & "] SET [" & src.VCOL(IdxS) & "]=" & VAL & " "
            Call ExportStatus(IdxS, IdxT, SLV.StatusMax, Status)
            If Status <> "" Then SQLCmd = SQLCmd & ",[" & src.QCOL(IdxS) & "]=" & Status & " "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=" & DTS & " AND [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        Else
            DTS = "'" & IsoDateStr(DTM1) & "' "
            ' Non-TYPE0 rows hold one column per slot, derived from the export time. For example,
            ' 06:50 with BalStep 30 gives 6*60 + (50\30)*30 = 390 and column T0630.
            intTIME = (Hour(DTM1) * 60 + (Minute(DTM1) \ BDT.BalStep) * BDT.BalStep)
            strCol = "T" & Format$(intTIME \ 60, "00") & Format$(intTIME Mod 60, "00")
            SQLCmd = "UPDATE [" & TRG.VTAB(IdxT) & "] SET [" & strCol & "]=" & VAL & " "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=" & DTS & " AND [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        End If

        Return SQLCmd

    End Function

    Public Function GetInsertSQLServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                             ByVal DTM2 As Date, ByVal VarNm As String,
                                             ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim strFld As String
        Dim DTS As String
        Dim VAL As String
        Dim strVal As String
        Dim Status As String = ""
        Dim SQLCmd As String
        Dim intTIME As Integer
        Dim strCol As String

        ' Only TYPE0 targets try a DELETE for a missing value, because GetDeleteSQLServerValSQL
        ' returns empty text for every other format.
        If IsValMissing(VarVal) Then
            If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
                SQLCmd = GetDeleteSQLServerValSQL(IdxS, IdxT, DTM2, VarNm)
                If SQLCmd <> "" Then Return SQLCmd
            End If
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), src.VCOL(IdxS), VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "'" & IsoDateTimeStr(DTM1) & "'"
            strFld = "[" & src.DCOL(IdxS) & "],[" & src.TCOL(IdxS) & "],[" & src.VCOL(IdxS) & "]"
            strVal = DTS & ",'" & VarNm & "'," & VAL & " "
            Call ExportStatus(IdxS, IdxT, SLV.StatusMax, Status)
            If Status <> "" Then
                strFld = strFld & ",[" & src.QCOL(IdxS) & "]"
                strVal = strVal & "," & Status & " "
            End If
            SQLCmd = "INSERT INTO [" & TRG.VTAB(IdxT) & "] (" & strFld & ") VALUES(" & strVal & ")"
        Else
            ' A per-day row is inserted naming only the date, the tag and the one slot column for
            ' the export time.
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "'" & IsoDateStr(DTM1) & "' "
            intTIME = (Hour(DTM1) * 60 + (Minute(DTM1) \ BDT.BalStep) * BDT.BalStep)
            strCol = "T" & Format$(intTIME \ 60, "00") & Format$(intTIME Mod 60, "00")
            strFld = "[" & src.DCOL(IdxS) & "],[" & src.TCOL(IdxS) & "],[" & strCol & "]"
            strVal = DTS & ",'" & VarNm & "'," & VAL & " "
            SQLCmd = "INSERT INTO [" & TRG.VTAB(IdxT) & "] (" & strFld & ") VALUES(" & strVal & ")"
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Builds a DELETE keyed on the exact export time and the tag for TYPE0 targets. For other
    ''' formats it beeps and returns empty text.
    ''' </summary>
    Public Function GetDeleteSQLServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                             ByVal DTM2 As Date, ByVal VarNm As String) As String
        Dim DTM1 As Date
        Dim DTS As String
        Dim SQLCmd As String = ""

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "'" & IsoDateTimeStr(DTM1) & "'"
            SQLCmd = "DELETE FROM [" & TRG.VTAB(IdxT) & "] "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=" & DTS & " AND [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        Else
            ErrBeep()
            SQLCmd = ""
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Same shape as the SQL Server delete, with the time written as a # literal in US format for
    ''' Jet.
    ''' </summary>
    Public Function GetDeleteAccessValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String) As String
        Dim DTM1 As Date
        Dim DTS As String
        Dim SQLCmd As String

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = USDateTimeStr(DTM1)
            SQLCmd = "DELETE FROM [" & TRG.VTAB(IdxT) & "] "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=#" & DTS & "# AND [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        Else
            ErrBeep()
            SQLCmd = ""
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Jet/Access UPDATE. Missing values become a DELETE for TYPE0 targets; for other formats the
    ''' value is set to NULL or ''.
    ''' </summary>
    Public Function GetUpdateAccessValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String,
                                          ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim strCol As String
        Dim DTS As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim Status As String

        If IsValMissing(VarVal) Then
            SQLCmd = GetDeleteAccessValSQL(IdxS, IdxT, DTM2, VarNm)
            If SQLCmd <> "" Then Return SQLCmd
        End If

        ' For non-TYPE0 targets, the row is keyed by the date of the period start, and the value
        ' goes to the period column from GetSourceValCol.
        DTM0 = GetBegDtm(DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strCol = src.VCOL(IdxS)
        Else
            strCol = GetSourceValCol(IdxS, DTM2)
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), strCol, VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = USDateTimeStr(DTM1)
            SQLCmd = "UPDATE [" & TRG.VTAB(IdxT) & "] SET [" & strCol & "]=" & VAL & " "
            Status = ""
            Call ExportStatus(IdxS, IdxT, SLV.StatusMax, Status)
            ' The status assignment starts with a comma, so it has to follow the value assignment
            ' and come before WHERE.
            If Status <> "" Then SQLCmd = SQLCmd & ",[" & src.QCOL(IdxS) & "]=" & Status & " "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=#" & DTS & "# AND [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        Else
            DTS = USDateStr(DTM0)
            SQLCmd = "UPDATE [" & TRG.VTAB(IdxT) & "] SET [" & strCol & "]=" & VAL & " "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=#" & DTS & "# AND [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Jet/Access INSERT. Status is fetched only for TYPE0 targets, so the qualifier column is
    ''' added only there. Missing values are inserted as NULL or '' rather than deleted.
    ''' </summary>
    Public Function GetInsertAccessValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                          ByVal DTM2 As Date, ByVal VarNm As String,
                                          ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim strCol As String
        Dim strFld As String
        Dim DTS As String
        Dim VAL As String
        Dim strVal As String
        Dim Status As String = ""
        Dim SQLCmd As String

        DTM0 = GetBegDtm(DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strCol = src.VCOL(IdxS)
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = USDateTimeStr(DTM1)
            Call ExportStatus(IdxS, IdxT, SLV.StatusMax, Status)
        Else
            strCol = GetSourceValCol(IdxS, DTM2)
            DTS = USDateStr(DTM0)
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), strCol, VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        strFld = "[" & src.DCOL(IdxS) & "],[" & src.TCOL(IdxS) & "],[" & strCol & "] "
        strVal = "#" & DTS & "#,'" & VarNm & "'," & VAL & " "
        If Status <> "" Then
            strFld = strFld & ",[" & src.QCOL(IdxS) & "]"
            strVal = strVal & "," & Status & " "
        End If
        SQLCmd = "INSERT INTO [" & TRG.VTAB(IdxT) & "] (" & strFld & ") VALUES (" & strVal & ")"

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Updates a row of the sheet returned by GetTargetSheet. The value is narrowed to Single
    ''' first, leaving about seven significant digits: 123456.789 is written as 123456.8.
    ''' </summary>
    Public Function GetUpdateExcelValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                         ByVal DTM2 As Date, ByVal VarNm As String,
                                         ByVal VarVal As Double) As String
        Dim sngVal As Single
        Dim DTM1 As Date
        Dim DTS As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim strSheet As String
        Dim strTagCol As String
        Dim strValCol As String

        DTM1 = GetExportDtm(IdxS, DTM2)
        sngVal = CSng(VarVal)
        ' Unlike the Access builders, the # literal here holds ISO date-time text.
        DTS = IsoDateTimeStr(DTM1)
        VAL = Trim$(Str$(sngVal))
        strSheet = GetTargetSheet(IdxT)
        If IsValMissing(sngVal) Then VAL = "NULL"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTagCol = src.TCOL(IdxS)
            strValCol = src.VCOL(IdxS)
            SQLCmd = "UPDATE [" & strSheet & "] SET [" & strValCol & "]=" & VAL & " "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=#" & DTS & "# AND [" & strTagCol & "]='" & VarNm & "' "
        Else
            ' Non-TYPE0 sheets use fixed TAGNAME and TAGVALUE columns together with the configured
            ' date column.
            strTagCol = "TAGNAME"
            strValCol = "TAGVALUE"
            SQLCmd = "UPDATE [" & strSheet & "] SET [" & strValCol & "]=" & VAL & " "
            SQLCmd = SQLCmd & "WHERE [" & src.DCOL(IdxS) & "]=#" & DTS & "# AND [" & strTagCol & "]='" & VarNm & "' "
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' INSERT counterpart of GetUpdateExcelValSQL, with the same Single conversion and the same two
    ''' column layouts. A missing value is inserted as NULL.
    ''' </summary>
    Public Function GetInsertExcelValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                         ByVal DTM2 As Date, ByVal VarNm As String,
                                         ByVal VarVal As Double) As String
        Dim sngVal As Single
        Dim DTM1 As Date
        Dim strFld As String
        Dim DTS As String
        Dim VAL As String
        Dim strVal As String
        Dim SQLCmd As String
        Dim strSheet As String
        Dim strTagCol As String
        Dim strValCol As String

        DTM1 = GetExportDtm(IdxS, DTM2)
        sngVal = CSng(VarVal)
        DTS = IsoDateTimeStr(DTM1)
        strSheet = GetTargetSheet(IdxT)
        VAL = Trim$(Str$(sngVal))
        If IsValMissing(sngVal) Then VAL = "NULL"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTagCol = src.TCOL(IdxS)
            strValCol = src.VCOL(IdxS)
            strFld = "[" & src.DCOL(IdxS) & "],[" & strTagCol & "],[" & strValCol & "]"
            strVal = "#" & DTS & "#,'" & VarNm & "'," & VAL & " "
            SQLCmd = "INSERT INTO [" & strSheet & "] (" & strFld & ") VALUES (" & strVal & ")"
        Else
            strTagCol = "TAGNAME"
            strValCol = "TAGVALUE"
            strFld = "[" & src.DCOL(IdxS) & "],[" & strTagCol & "],[" & strValCol & "]"
            strVal = "#" & DTS & "#,'" & VarNm & "'," & VAL & " "
            SQLCmd = "INSERT INTO [" & strSheet & "] (" & strFld & ") VALUES (" & strVal & ")"
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' dBase DELETE keyed on tag and export time for TYPE0 targets. Other formats beep and return
    ''' empty text.
    ''' </summary>
    Public Function GetDeleteDbfValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                       ByVal DTM2 As Date, ByVal VarNm As String) As String
        Dim DTM1 As Date
        Dim DTS As String
        Dim SQLCmd As String

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = USDateTimeStr(DTM1)
            SQLCmd = "DELETE FROM [" & TRG.VTAB(IdxT) & "] "
            SQLCmd = SQLCmd & "WHERE [" & src.TCOL(IdxS) & "]='" & VarNm & "' AND [" & src.DCOL(IdxS) & "]=#" & DTS & "# "
        Else
            ErrBeep()
            SQLCmd = ""
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' dBase UPDATE. Missing values are written as NULL or '' and are not deleted here.
    ''' </summary>
    Public Function GetUpdateDbfValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                       ByVal DTM2 As Date, ByVal VarNm As String,
                                       ByVal VarVal As Double) As String
        Dim intStat As Integer
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim DTS As String
        Dim strCol As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim strQVal As String
        Dim strTAB As String
        Dim strChr As String

        DTM0 = GetBegDtm(DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTAB = TRG.VTAB(IdxT)
            strCol = src.VCOL(IdxS)
        Else
            strChr = Mid$("DHPxM", src.BASIS(IdxS) + 1, 1)
            strCol = GetSourceValCol(IdxS, DTM2)
            ' Non-TYPE0 targets are per-period files. GetNameDbf gives the name for the period
            ' start; its first two characters are dropped, the rest is appended to VTAB, and the
            ' result passes through BaseName. The letter comes from "DHPxM" by BASIS, so BASIS 0
            ' gives D and BASIS 1 gives H.
            strTAB = BaseName(TRG.VTAB(IdxT) & Mid$(GetNameDbf(strChr, DTM0), 3))
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, strTAB, strCol, VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = USDateTimeStr(DTM1)
            SQLCmd = "UPDATE [" & strTAB & "] SET [" & strCol & "]=" & VAL & " "
            ' When GetStatVal(0, 0) returns 0 and a qualifier column exists, the configured QVAL
            ' is written into that column, unquoted for numeric qualifiers. Any other status
            ' leaves the qualifier untouched.
            intStat = GetStatVal(0, 0)
            If src.QCOL(IdxS) <> "" And intStat = 0 Then
                If src.QTP(IdxS) = "N" Then strQVal = Trim$(src.QVAL(IdxS)) Else strQVal = "'" & Trim$(src.QVAL(IdxS)) & "'"
                SQLCmd = SQLCmd & ",[" & src.QCOL(IdxS) & "]=" & strQVal & " "
            End If
            SQLCmd = SQLCmd & "WHERE [" & src.TCOL(IdxS) & "]='" & VarNm & "' AND [" & src.DCOL(IdxS) & "]=#" & DTS & "# "
        Else
            ' Per-period files hold one row per tag, so the tag alone identifies the row.
            SQLCmd = "UPDATE [" & strTAB & "] SET [" & strCol & "]=" & VAL & " WHERE [" & src.TCOL(IdxS) & "]='" & VarNm & "' "
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' dBase INSERT. Missing values are inserted as NULL or ''.
    ''' </summary>
    Public Function GetInsertDbfValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                       ByVal DTM2 As Date, ByVal VarNm As String,
                                       ByVal VarVal As Double) As String
        Dim intStat As Integer
        Dim DTM1 As Date
        Dim DTM0 As Date
        Dim DTS As String
        Dim strCol As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim Status As String
        Dim strTAB As String
        Dim strFld As String
        Dim strVal As String
        Dim strChr As String

        DTM0 = GetBegDtm(DTM2)
        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strTAB = TRG.VTAB(IdxT)
            strCol = src.VCOL(IdxS)
        Else
            strChr = Mid$("DHPxM", src.BASIS(IdxS) + 1, 1)
            strCol = GetSourceValCol(IdxS, DTM2)
            strTAB = BaseName(TRG.VTAB(IdxT) & Mid$(GetNameDbf(strChr, DTM0), 3))
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, strTAB, strCol, VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = USDateTimeStr(DTM1)
            Status = ""
            intStat = 0
            strFld = "[" & src.DCOL(IdxS) & "],[" & src.TCOL(IdxS) & "],[" & strCol & "]"
            strVal = "#" & DTS & "#,'" & VarNm & "'," & VAL
            If src.QCOL(IdxS) <> "" Then
                strFld = strFld & ",[" & src.QCOL(IdxS) & "] "
                ' Because intStat and Status are reset just above, the qualifier column is written
                ' as 0 for numeric qualifiers and as an empty string otherwise.
                If src.QTP(IdxS) = "N" Then strVal = strVal & "," & intStat & " " Else strVal = strVal & ",'" & Status & "' "
            End If
            SQLCmd = "INSERT INTO [" & strTAB & "] (" & strFld & ") VALUES (" & strVal & ")"
        Else
            ' Per-period rows are keyed by tag only, so only the tag and the period column are
            ' inserted.
            SQLCmd = "INSERT INTO [" & strTAB & "] ([" & src.TCOL(IdxS) & "]," & strCol & ") VALUES ('" & VarNm & "'," & VAL & ")"
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Historian UPDATE sent through a linked server as OpenQuery(INSQL, '...'). Only TYPE0 is
    ''' handled; other formats beep and get empty text.
    ''' </summary>
    Public Function GetUpdateINServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                            ByVal DTM2 As Date, ByVal VarNm As String,
                                            ByVal VarVal As Double) As String
        Dim intStat As Integer
        Dim intQual As Integer
        Dim strDT1 As String
        Dim strDT2 As String
        Dim strSet As String
        Dim SQLCmd As String
        Dim strUpd As String
        Dim strWhere As String
        Dim VAL As String
        Dim DTM1 As Date

        DTM1 = GetBegDtm(DTM2)
        strDT2 = USDateTimeStr(DTM2)
        strDT1 = USDateTimeStr(DTM1)
        ' intQual is passed to GetStatVal and then written to QUALITYDETAIL alongside the value.
        intStat = GetStatVal(intQual, 0)
        VAL = Str$(VarVal)
        If IsValMissing(VarVal) Then VAL = "NULL"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            strUpd = "UPDATE " & TRG.VTAB(IdxT) & " "
            strSet = "SET " & src.VCOL(IdxS) & "=" & VAL & ", QUALITYDETAIL=" & intQual & " "
            ' The outer OpenQuery text uses single quotes, so the inner tag and date literals use
            ' doubled double quotes, which VB turns into single " characters. The range is
            ' half-open from GetBegDtm to DTM2, so every stored sample in the period gets the same
            ' value.
            strWhere = "WHERE TAGNAME=""" & VarNm & """ AND DATETIME>=""" & strDT1 & """ AND DATETIME<""" & strDT2 & """ "
            SQLCmd = "SELECT * FROM OpenQuery(INSQL,'" & strUpd & strSet & strWhere & "') "
        Else
            ErrBeep()
            Return ""
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Reads the trend value stored for the tag at exactly the export time from IP_AnalogDef.
    ''' </summary>
    Public Function GetSelectIP21ValSQL(ByVal IdxS As Integer, ByVal DTM2 As Date, ByVal strTag As String) As String
        Dim DTM1 As Date
        Dim strDT As String
        Dim SQLCmd As String
        Dim strTAB As String

        DTM1 = GetExportDtm(IdxS, DTM2)
        strDT = GetIP21TimeFormat(DTM1)
        strTAB = "IP_AnalogDef"
        SQLCmd = "SELECT IP_TREND_VALUE FROM " & strTAB & " WHERE NAME = '" & strTag & "' AND IP_TREND_TIME = '" & strDT & "'; "

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Uses the tag name as the table name and inserts value, time and quality status as one trend
    ''' entry. A missing value becomes NULL.
    ''' </summary>
    Public Function GetInsertIntoIP21TrendValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal DTM2 As Date,
                                                 ByVal strTag As String, ByVal dblVal As Double,
                                                 Optional ByVal strStatus As String = "good") As String
        Dim DTM1 As Date
        Dim strDT As String
        Dim SQLCmd As String
        Dim VAL As String

        DTM1 = GetExportDtm(IdxS, DTM2)
        strDT = GetIP21TimeFormat(DTM1)
        ' Str$ keeps a dot as decimal separator. The leading space it may add is harmless in the
        ' VALUES list.
        VAL = Str$(dblVal)
        If IsValMissing(dblVal) Then VAL = "NULL"
        SQLCmd = "INSERT INTO " & strTag & " (IP_TREND_VALUE,IP_TREND_TIME,IP_TREND_QSTATUS) VALUES (" & VAL & ",'" & strDT & "','" & strStatus & "'); "

        Return SQLCmd

    End Function

    Public Function GetUpdateIP21TrendValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal DTM2 As Date,
                                             ByVal strTag As String, ByVal dblVal As Double,
                                             Optional ByVal strStatus As String = "Good") As String
        Dim DTM1 As Date
        Dim strDT As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim strTAB As String

        DTM1 = GetExportDtm(IdxS, DTM2)
        strDT = GetIP21TimeFormat(DTM1)
        VAL = Str$(dblVal)
        strTAB = "IP_AnalogDef"
        If IsValMissing(dblVal) Then VAL = "NULL"
        ' The time condition matches a band from one unit below to one unit above the cast
        ' timestamp instead of exact equality, so an entry stored near the export time is also
        ' updated.
        SQLCmd = "UPDATE " & strTAB & " SET IP_TREND_VALUE= " & VAL & ", QSTATUS(IP_TREND_VALUE)= '" & strStatus & "' WHERE NAME= '" & strTag &
                 "' AND QTIMESTAMP(""IP_TREND_VALUE"") BETWEEN CAST('" & strDT & "' as timestamp)-1 AND CAST('" & strDT & "' as timestamp)+1; "

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Writes the input value, its timestamp and its status directly on the tag's record in
    ''' IP_AnalogDef, with no time condition in WHERE.
    ''' </summary>
    Public Function GetUpdateIP21InputValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal DTM2 As Date,
                                             ByVal strTag As String, ByVal dblVal As Double,
                                             Optional ByVal strStatus As String = "good") As String
        Dim DTM1 As Date
        Dim strDT As String
        Dim SQLCmd As String
        Dim VAL As String
        Dim strTAB As String

        DTM1 = GetExportDtm(IdxS, DTM2)
        strDT = GetIP21TimeFormat(DTM1)
        VAL = Str$(dblVal)
        strTAB = "IP_AnalogDef"
        If IsValMissing(dblVal) Then VAL = "NULL"
        SQLCmd = "UPDATE " & strTAB & " SET IP_INPUT_VALUE= " & VAL & ", qtimestamp(""IP_INPUT_VALUE"")= '" & strDT &
                 "', qstatus(IP_INPUT_VALUE)= '" & strStatus & "' WHERE NAME= '" & strTag & "'; "

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Reads one processed value from the historian table function ProcessedData. It returns
    ''' F_VALUE over one interval from GetBegDtm(DTM2) to DTM2.
    ''' </summary>
    Public Function GetOPHServerCommonMValSQL(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                              ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim SQLCmd As String = ""
        Dim strWhere As String
        strVAL = ""
        Dim strCMD As String = ""
        Dim strTable As String = ""

        DTM1 = GetBegDtm(DTM2)
        ' Both bounds are converted from local time to UTC before formatting, so the function
        ' receives UTC times.
        DTM1 = LocalTimeToUTC(DTM1)
        DTM2 = LocalTimeToUTC(DTM2)
        strDT1 = "#" & USDateTimeStr(DTM1) & "#"
        strDT2 = "#" & USDateTimeStr(DTM2) & "#"
        ' The tag is quoted here, so the caller passes the bare tag name.
        strTag = "'" & strTag & "'"
        strWhere = ""

        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = "[" & src.QCOL(Idx) & "]=" & src.QVAL(Idx) & " AND "
            Else
                strWhere = "[" & src.QCOL(Idx) & "]='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        If src.VTP(Idx) = "N" Then
            strVAL = "" & src.VCOL(Idx) & ""
        End If

        ' The select column and the table function are fixed here, so the value-column settings in
        ' src do not affect this query.
        strVAL = "F_VALUE"
        strTable = "ProcessedData"

        ' AgrFun names are mapped to the function's calculation modes. LAST or empty is served as
        ' a time average over the final second before DTM2.
        Select Case AgrFun
            Case "TAVG", "AVG"
                strCMD = "OPH_TIMEAVERAGE"
            Case "MIN"
                strCMD = "OPH_MINIMUM"
            Case "MAX"
                strCMD = "OPH_MAXIMUM"
            Case "SUM"
                strCMD = "OPH_INTEGRATION"
            Case "LAST", ""
                strCMD = "OPH_TIMEAVERAGE"
                DTM1 = DateAdd("s", -1, DTM2)
                strDT1 = "#" & USDateTimeStr(DTM1) & "#"
        End Select

        ' IntervalCount with 1 requests a single interval covering the whole range, calculated
        ' with the chosen mode for the quoted tag.
        SQLCmd = "select " & strVAL & " from " & strTable & " (" & strDT1 & ", " & strDT2 & ", IntervalCount, " & 1 & ", PointNamesOnly, " & strCMD & ", " & strTag & ")"

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Variant that queries ProcDataColwise, where each calculation is its own column. AgrFun
    ''' selects the column (TIMEAVERAGE, MINIMUM, MAXIMUM, TOTAL or END) for one UTC interval ending
    ''' at DTM2.
    ''' </summary>
    Public Function GetOPHServerCommonMValSQL_Old(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                                              ByVal blnLastVal As Boolean, ByVal AgrFun As String) As String
        Dim strVAL As String
        Dim DTM1 As Date
        Dim strDT1 As String
        Dim strDT2 As String
        Dim strWhere As String
        Dim strCMD As String

        DTM1 = GetBegDtm(DTM2)
        DTM1 = LocalTimeToUTC(DTM1)
        DTM2 = LocalTimeToUTC(DTM2)
        strDT1 = "#" & USDateTimeStr(DTM1) & "#"
        strDT2 = "#" & USDateTimeStr(DTM2) & "#"
        strTag = "'" & strTag & "'"
        strWhere = ""

        If src.QCOL(Idx) <> "" Then
            If src.QTP(Idx) = "N" Then
                strWhere = "[" & src.QCOL(Idx) & "]=" & src.QVAL(Idx) & " AND "
            Else
                strWhere = "[" & src.QCOL(Idx) & "]='" & src.QVAL(Idx) & "' AND "
            End If
        End If

        strCMD = ""
        Select Case AgrFun
            Case "AVG"
                strCMD = "TIMEAVERAGE"
            Case "MIN"
                strCMD = "MINIMUM"
            Case "MAX"
                strCMD = "MAXIMUM"
            Case "SUM"
                strCMD = "TOTAL"
            Case "LAST", ""
                strCMD = "END"
        End Select

        strVAL = "select " & strCMD & " from ProcDataColwise (" & strDT1 & ", " & strDT2 & ", IntervalCount, " & 1 & ", PointNamesOnly, " & strTag & ")"

        Return strVAL

    End Function

    ''' <summary>
    ''' Looks up a tag's engineering units by joining the point-name table to the attribute table on
    ''' id.
    ''' </summary>
    Public Function GetOPHServerTagunitSQL(ByVal Idx As Integer, ByVal strTag As String) As String

        strTag = "'" & strTag & "'"
        Return "select p.engineering_units from cfg_pt_name cfg inner join pt_attrib p on cfg.id=p.id where cfg.name = " & strTag

    End Function

    ''' <summary>
    ''' Lists all configured point names, sorted by name.
    ''' </summary>
    Public Function GetOPHServerTaglistSQL() As String

        Return "select cfg.name from cfg_pt_name cfg order by cfg.name "

    End Function

    ''' <summary>
    ''' MySQL DELETE keyed on export time and tag for TYPE0 targets. Other formats beep and get
    ''' empty text.
    ''' </summary>
    Public Function GetDeleteMySQLServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                               ByVal DTM2 As Date, ByVal VarNm As String) As String
        Dim DTM1 As Date
        Dim DTS As String
        Dim SQLCmd As String

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS = "'" & IsoDateTimeStr(DTM1) & "'"
            SQLCmd = "DELETE FROM " & TRG.VTAB(IdxT) & " "
            SQLCmd = SQLCmd & "WHERE " & src.DCOL(IdxS) & "=" & DTS & " AND "
            SQLCmd = SQLCmd & src.TCOL(IdxS) & "='" & VarNm & "' "
        Else
            ErrBeep()
            SQLCmd = ""
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' MySQL INSERT. Missing values try a DELETE first and otherwise become NULL or ''.
    ''' </summary>
    Public Function GetInsertMySQLServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                                   ByVal DTM2 As Date, ByVal VarNm As String,
                                                   ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim DTS1 As String
        Dim VAL As String
        Dim strFld As String
        Dim strVal As String
        Dim strSqlCmd As String

        If IsValMissing(VarVal) Then
            strSqlCmd = GetDeleteMySQLServerValSQL(IdxS, IdxT, DTM2, VarNm)
            If strSqlCmd <> "" Then Return strSqlCmd
        End If

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), src.VCOL(IdxS), VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"

        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS1 = "'" & IsoDateTimeStr(DTM1) & "'"
            strFld = src.DCOL(IdxS) & "," & src.TCOL(IdxS) & "," & src.VCOL(IdxS)
            strVal = DTS1 & ",'" & VarNm & "'," & VAL & " "
            strSqlCmd = "INSERT INTO " & TRG.VTAB(IdxT) & " (" & strFld & ") " &
                        "VALUES(" & strVal & ")"
        Else
            ' For non-TYPE0 targets this returns Nothing rather than empty text.
            ErrBeep() : Return Nothing
        End If

        Return strSqlCmd

    End Function

    ''' <summary>
    ''' MySQL UPDATE for TYPE0 targets; other formats beep and return Nothing. Missing values are
    ''' written as NULL or '' rather than deleted.
    ''' </summary>
    Public Function GetUpdateMySQLServerValSQL(ByVal IdxS As Integer, ByVal IdxT As Integer,
                                                    ByVal DTM2 As Date, ByVal VarNm As String,
                                                    ByVal VarVal As Double) As String
        Dim DTM1 As Date
        Dim DTS1 As String
        Dim VAL As String
        Dim SQLCmd As String
        Dim strVal As String

        If src.VTP(IdxS) = "N" Then
            VAL = Trim$(Str$(VarVal))
        Else
            VAL = GetAdjustedVal(IdxS, IdxT, TRG.VTAB(IdxT), src.VCOL(IdxS), VarVal)
            VAL = "'" & VAL & "' "
        End If
        If IsValMissing(VarVal) Then If src.VTP(IdxS) = "N" Then VAL = "NULL" Else VAL = "''"


        If src.FMT(IdxS) = ETimeFlag.TYPE0 Then
            DTM1 = GetExportDtm(IdxS, DTM2)
            DTS1 = "'" & IsoDateTimeStr(DTM1) & "'"
            SQLCmd = "UPDATE " & TRG.VTAB(IdxT) & " SET " &
                     src.VCOL(IdxS) & "=" & VAL & " "

            ' When GetStatVal(0, 0) returns 0 and a qualifier column exists, QVAL is also written
            ' into it, quoted unless QTP is "N".
            Dim intStatus As Long = GetStatVal(0, 0)
            If src.QCOL(IdxS) <> "" Then
                If intStatus = 0 Then
                    If src.QTP(IdxS) = "N" Then strVal = Trim$(src.QVAL(IdxS)) Else strVal = "'" & Trim$(src.QVAL(IdxS)) & "'"
                    SQLCmd = SQLCmd & "," & src.QCOL(IdxS) & "=" & strVal & " "
                End If
            End If
            SQLCmd = SQLCmd & "WHERE " & src.DCOL(IdxS) & "=" & DTS1 & " AND " &
                                         src.TCOL(IdxS) & "='" & VarNm & "' "
        Else
            ErrBeep() : Return Nothing
        End If

        Return SQLCmd

    End Function

    ''' <summary>
    ''' Returns a query reporting a column's data type, with common types normalised to NUMBER or
    ''' TEXT and other types passed through by name. SrcType 1 reads Oracle's all_tab_columns with
    ''' upper-cased names, since Oracle stores unquoted identifiers in upper case. SrcType 2 reads
    ''' INFORMATION_SCHEMA.COLUMNS. Any other SrcType yields empty text.
    ''' </summary>
    Public Function GetColTypeSQL(ByVal SrcType As Integer, ByVal SrcTab As String, ByVal SrcCol As String) As String
        Dim strSQL As String = ""
        Select Case SrcType
            Case 1
                strSQL = "SELECT decode(DATA_TYPE, 'NUMBER','NUMBER', 'VARCHAR2','TEXT', 'NVARCHAR2','TEXT', 'CHAR','TEXT', 'NCHAR','TEXT', DATA_TYPE) as datatype FROM all_tab_columns WHERE table_name = '" & UCase$(SrcTab) & "' AND column_name = '" & UCase$(SrcCol) & "' "
            Case 2
                strSQL = "SELECT (case DATA_TYPE when 'float' then 'NUMBER' when 'int' then 'NUMBER' when 'smallint' then 'NUMBER' when 'varchar' then 'TEXT' when 'text' then 'TEXT' else DATA_TYPE end) as datatype FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = '" & SrcTab & "' AND column_name = '" & SrcCol & "' "
            Case 3
                strSQL = "SELECT " & SrcCol & " FROM " & SrcTab & " WHERE 1 = 2 "
                strSQL = ""
        End Select

        Return strSQL

    End Function

End Module
End Namespace
