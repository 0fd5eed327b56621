' Helpers for numbered data sources and targets held in the shared SRC and TRG tables. The
' Is...Open functions open a connection only when the slot for that index is empty, then keep it
' in SRC.Ole, SRC.Ora or SRC.Obj, so later calls reuse it. GetTrgColSize and IsMdbTableCreated
' read those slots, so the matching Is...Open call has to run first. Other helpers build DBF file
' names and folders from a date, and build value-column names for each time basis.
' GetAllValColumns and GetMdbTableCols name each column by the end of its interval, while
' GetAllSqlColumns uses the start.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem

Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace Torlafen.Net
Partial Module M24_Base


    ''' <summary>
    ''' Reads only the first row of the first table and returns its columns as strings. A DBNull
    ''' value becomes "", and commas become dots, so a value that CStr renders as "3,5" is returned
    ''' as "3.5". It returns Nothing for a missing DataSet, a negative RowNumb, or a table with no
    ''' tables, rows or columns.
    ''' </summary>
    Public Function GetRowValues(ByVal Dst As DataSet, Optional ByVal RowNumb As Integer = 0) As String()

        If IsNothing(Dst) Then Return Nothing
        If RowNumb < 0 Then Return Nothing
        If Dst.Tables.Count = 0 Then Return Nothing

        Dim DV = New DataView(Dst.Tables(0))
        Dim iRow As Integer = DV.Table.Rows.Count
        If iRow = 0 Then Return Nothing
        Dim iCol As Integer = DV.Table.Columns.Count
        If iCol = 0 Then Return Nothing

        Dim Arr(0 To iCol - 1) As String

        ' The loop leaves through Exit For after the first DataRowView, so only row 0 is ever
        ' read.
        For Each DRV As DataRowView In DV

            For K = 0 To iCol - 1

                Dim Str As String = ""
                If Not IsDBNull(DRV.Row.Item(K)) Then
                    Str = CStr(DRV.Row.Item(K)).Replace(",", ".")
                End If
                Arr(K) = Str

            Next K
            Exit For

        Next

        Return Arr

    End Function

    ''' <summary>
    ''' Clears the Dtb references of the four parameter sets, then rebuilds TPar, DPar, DVPar and
    ''' CPar from TPar_Init through CloneObj.
    ''' </summary>
    Public Sub CloseStraps()

        TPar.Dtb = Nothing
        DPar.Dtb = Nothing
        DVPar.Dtb = Nothing
        CPar.Dtb = Nothing

        ' Each set gets its own CloneObj result instead of a direct assignment from TPar_Init.
        TPar = CType(M03_Declar2.CloneObj(TPar_Init), TypeTPar)
        DPar = CType(M03_Declar2.CloneObj(TPar_Init), TypeTPar)
        DVPar = CType(M03_Declar2.CloneObj(TPar_Init), TypeTPar)
        CPar = CType(M03_Declar2.CloneObj(TPar_Init), TypeTPar)

    End Sub

    '     ================================================================

    Public Function GetNameDbf(ByVal TheType As String, ByVal TheDate As Date) As String  'TheType: D, H, P

        ' The type letter is upper-cased, so "h" and "H" give the same name. The name is "T", then
        ' the letter, then the date, then ".DBF". "D" uses a four-digit year and month, while H, P
        ' and M use a two-digit year, month and day.
        GetNameDbf = ""

        Dim StrDbf As String

        Dim StrExt As String = ".DBF"
        Select Case UCase(TheType)

            Case "D"  'Mensile
                StrDbf = "TD" & Format(TheDate, "yyyyMM") & StrExt

            Case "H"  'Orari
                StrDbf = "TH" & Format(TheDate, "yyMMdd") & StrExt

            Case "P"  'Primari
                StrDbf = "TP" & Format(TheDate, "yyMMdd") & StrExt

            Case "M"  'Misure 
                StrDbf = "TM" & Format(TheDate, "yyMMdd") & StrExt

        End Select

        ' Any other letter leaves StrDbf unassigned, so the result is Nothing.
        Return StrDbf

    End Function

    '     ================================================================

    Public Function GetPathDbf(ByVal strType As String, ByVal strPathBase As String, ByVal ActDate As Date) As String  'TheType: D, H, P

        ' Builds the folder for a DBF file from a base path that must contain a "\T\" segment. The
        ' base is cut just after that segment, and a year folder is added, plus a month folder for
        ' M, H and P.
        GetPathDbf = ""
        If strPathBase = "" Then Exit Function

        ' The path is upper-cased before the search, so a lower-case "\t\" in the input still
        ' matches.
        strPathBase = UCase(M82_Libra.SlashAddition(strPathBase))
        Dim ind1 As Integer = InStr(strPathBase, "\T\")
        ' InStr is 1-based. A position below 3 means the segment is missing (0) or too close to
        ' the start of the path, and the result stays "".
        If ind1 < 3 Then Exit Function

        ' ind1 + 2 keeps the closing backslash. For "C:\DATA\T\OLD", ind1 is 8, so the base
        ' becomes "C:\DATA\T\".
        strPathBase = Microsoft.VisualBasic.Left(strPathBase, ind1 + 2)

        Dim strPath As String = Format(ActDate, "yyyy") & "\"

        ' strType is compared as given, without UCase, so a lower-case letter falls into Case Else
        ' and returns "".
        Select Case strType

            Case "M"
                strPath = strPath & Format(ActDate, "MM") & "\"

            Case "H"
                strPath = strPath & Format(ActDate, "MM") & "\"

            Case "P"
                strPath = strPath & Format(ActDate, "MM") & "\"

            Case "D"
                strPath = strPath

            Case Else
                Exit Function

        End Select

        GetPathDbf = strPathBase & strPath


    End Function

    '     ________________________________________________________________________

    Public Function GetSourceValCol(ByVal Idx As Integer,
                                    ByRef DTM2 As DateTime) As String

        ' Picks the value column to read for the timestamp DTM2. A flat source (FMT 0) always uses
        ' its fixed VCOL. Other sources derive the column from BASIS: a day column, an hour
        ' column, or an M_hh_mm minute column.
        Dim strCol As String

        If SRC.FMT(Idx) = 0 Then

            strCol = SRC.VCOL(Idx)

        Else

            Dim DTM1 As Date

            Select Case SRC.BASIS(Idx)

                Case 0 'day
                    DTM1 = GetBegDtm(DTM2)
                    strCol = "D" & Format(DTM1.Day, "00")

                Case 1 'hour
                    ' When SRC is 1, an hourly source uses the minute-style name, so hour 7 gives
                    ' "M_07_00" instead of "H07".
                    If SRC.SRC(Idx) = 1 Then
                        strCol = "M_" & Format(DTM2.Hour, "00") & "_00"
                    Else
                        strCol = "H" & Format(DTM2.Hour, "00")
                    End If

                Case 2, 3, 4 'minutes
                    strCol = "M_" & Format(DTM2.Hour, "00") & "_" & Format(DTM2.Minute, "00")

            End Select

        End If
        ' Columns are numbered by the end of their interval (H01..H24, see GetAllValColumns), so a
        ' time at hour 0 belongs to the previous day's last column. H00 is mapped to H24 and
        ' M_00_00 to M_24_00. Other minutes of hour 0, such as M_00_30, keep their name.
        If (strCol = "H00") Then
            strCol = "H24"
        ElseIf (strCol = "M_00_00") Then
            strCol = "M_24_00"
        End If
        Return strCol

    End Function

    '     _________________________________________________

    Function IsOracleOpen(ByVal Idx As Integer,
                          Optional ByRef Mess As String = "",
                          Optional ByRef Mess2 As String = "") As Boolean

        ' Opens the Oracle source at Idx if its slot is empty. G_OraClient selects which slot
        ' holds it: SRC.Ole for the OleDb path, SRC.Ora for the managed Oracle client. The return
        ' value is whether that slot holds a connection afterwards, not the outcome of the login
        ' call.
        Mess = ""
        Mess2 = ""
        ' All runtime errors are ignored from here on. A failed step leaves the slot Nothing,
        ' which makes the function return False.
        On Error Resume Next

        Dim Str As String = ""
        Dim Mess3 As String = ""
        Dim Timeout As Integer = 5
        Dim bTest As Boolean
        Dim bOpen As Boolean

        If G_OraClient Then
            If SRC.Ole Is Nothing Then
                Return False
            End If

            'added 200206 to avoid re-trying failed connections
            If OleFailedRecently(Idx) Then Return False

            ' A connection is attempted only when the slot is empty. The quick test runs first
            ' with a 5 second timeout, and LoginOracle is called only if it passes.
            If SRC.Ole(Idx) Is Nothing Then

                GUI_MessBar(Msg(862, -1), 4) '"Test per la presenza del server Oracle in corso ..."
                SaveDebug("LoginOracle-start")

                bTest = OraQuickTest(Idx, Timeout, Mess)
                ' Mess3 keeps the quick-test message for the log line, because Mess is overwritten
                ' by the login attempt.
                Mess3 = Mess
                If bTest = True Then
                    SaveDebug("LoginOracle-start")
                    bOpen = LoginOracle(SRC.USR(Idx), SRC.Cnn(Idx), SRC.PSW(Idx),
                                        SRC.Ole(Idx), Mess, Str)
                End If

            End If
            SaveDebug("LoginSQLServer-end ")
            GUI_MessBar(Msg(1013, -1), 4)
        Else

            If SRC.Ora Is Nothing Then
                Return False
            End If

            'added 200206 to avoid re-trying failed connections
            If OraFailedRecently(Idx) Then Return False

            If SRC.Ora(Idx) Is Nothing Then

                GUI_MessBar(Msg(862, -1), 4) '"Test per la presenza del server Oracle in corso ..."
                SaveDebug("LoginOracle-QuickTest")

                bTest = OraQuickTest(Idx, Timeout, Mess)
                Mess3 = Mess
                If bTest = True Then
                    SaveDebug("LoginOracle-start")
                    bOpen = LoginOracle(SRC.USR(Idx), SRC.Cnn(Idx), SRC.PSW(Idx),
                                        SRC.Ora(Idx), Mess, Str)
                End If
                SaveDebug("LoginSQLServer-end ")
                GUI_MessBar(Msg(1013, -1), 4)
            End If
        End If

        ' Builds two error texts. Mess2 is a multi-line text with the source ID, the database
        ' error and, when present, the secondary messages in Str. Mess is a one-line summary.
        ' Mess3 takes the login error when the quick test left no text.
        If bOpen = False Then

            If Mess3 = "" Then Mess3 = Mess
            SaveDebug("LoginOracle: " & Mess)

            Dim Str1 As String = Msg(859, -1) & " " '"MDB: Impossibile aprire il DataBase "

            Mess2 = Str1 & vbCrLf & vbCrLf
            Mess2 = Mess2 & Msg(719, -1) & vbCrLf & SRC.ID(Idx) & vbCrLf  '"Descrizione fonte"
            Mess2 = Mess2 & vbCrLf & Msg(804, -1) & vbCrLf & Mess  '"ERRORE DATA BASE:"
            If Not Str = "" Then Mess2 = Mess2 & vbCrLf & Msg(999, -1) & vbCrLf & Str  '"Messaggi secondari:"

            Mess = Str1 & Msg(719, -1) & " " & SRC.ID(Idx) & " ... " & Mess  '"Descrizione fonte"

            ' Clearing bTest here makes the log step below run for a failed login as well as for a
            ' failed quick test.
            bTest = False
        End If

        If bTest = False Then
            If SRC.Ora(Idx) Is Nothing Then
                ' The log line is written only if the log file already exists; this code never
                ' creates it.
                If FilePresent(RF.LOG) Then
                    Mess = Msg(1309, -1) & " " & Chr(34) & SRC.ID(Idx) & Chr(34) & ": " & Mess3
                    AppendToFile(RF.LOG, Mess)
                End If
            End If
        End If

        SaveDebug("LoginOracle-end ")
        GUI_MessBar(Msg(1013, -1), 4)

        ' SetOleFailedTime or SetOraFailedTime runs on every path that reaches this point, whether
        ' or not the connection opened.
        If G_OraClient Then
            SetOleFailedTime(Idx)
            Return SRC.Ole(Idx) IsNot Nothing
        Else
            SetOraFailedTime(Idx)
            Return SRC.Ora(Idx) IsNot Nothing
        End If

    End Function

    '     _________________________________________________

    Function IsSQLServerOpen(ByVal Idx As Integer,
                             Optional ByRef Mess As String = "",
                             Optional ByRef Mess2 As String = "") As Boolean

        ' Opens the SQL Server source at Idx in SRC.Ole when the slot is empty: a quick test
        ' first, then the login. The return value is whether SRC.Ole(Idx) holds a connection at
        ' the end.
        If SRC.Ole Is Nothing Then Return False

        Mess = "" : Mess2 = ""

        ' Errors are ignored, so a failure inside the login shows up only as a slot that is still
        ' empty.
        On Error Resume Next

        'added 200206 to avoid re-trying failed connections
        If OleFailedRecently(Idx) Then Return False

        If SRC.Ole(Idx) Is Nothing Then

            GUI_MessBar(Msg(883, -1), 4) '"Test per la presenza del server SQL in corso ..."
            SaveDebug("LoginSQLServer-QuickTest")

            Dim Str = ""
            Dim Mess3 = ""
            Dim Timeout As Integer = 5
            ' Mess3 holds the quick-test message, or the login error once the login fails, and is
            ' what gets logged. Login errors go to Mess and Mess2 as well.
            Dim bTest = SqlQuickTest(Idx, Timeout, Mess3)
            Dim bOpen As Boolean

            If bTest = True Then

                SaveDebug("LoginSQLServer-start")
                bOpen = M28_Base3.LoginSQLServer(SRC.USR(Idx), SRC.Cnn(Idx), SRC.PSW(Idx),
                                   SRC.SRV(Idx), SRC.Ole(Idx), Mess, Str)
                If bOpen = False Then

                    SaveDebug("LoginSQLServer: " & Mess)
                    Mess3 = Mess

                    Dim Str1 As String = Msg(881, -1) & " " '"SQL: Impossibile aprire il DataBase "

                    Mess2 = Str1 & vbCrLf & vbCrLf
                    Mess2 = Mess2 & Msg(719, -1) & vbCrLf & SRC.ID(Idx) & vbCrLf  '"Descrizione fonte"
                    Mess2 = Mess2 & vbCrLf & Msg(804, -1) & vbCrLf & Mess & vbCrLf  '"ERRORE DATA BASE:"
                    ' Unlike the Oracle version, the secondary-messages heading is always added,
                    ' even when Str is empty.
                    Mess2 = Mess2 & vbCrLf & Msg(999, -1) & vbCrLf & Str  '"Messaggi secondari:"

                    Mess = Str1 & Msg(719, -1) & " " & SRC.ID(Idx) & " ... " & Mess  '"Descrizione fonte"

                    bTest = False

                End If

            End If

            If bTest = False Then
                If FilePresent(RF.LOG) Then
                    ' Message 1310 is used here, where the Oracle path uses 1309. Mess is replaced
                    ' by this log line, so on failure the caller receives the logged text, not the
                    ' summary built above.
                    Mess = Msg(1310, -1) & " " & Chr(34) & SRC.ID(Idx) & Chr(34) & ": " & Mess3
                    AppendToFile(RF.LOG, Mess)
                End If
            End If

            SaveDebug("LoginSQLServer-end ")
            GUI_MessBar(Msg(1013, -1), 4)

        End If

        ' As in IsOracleOpen, this runs whenever the function gets past the recent-failure check.
        SetOleFailedTime(Idx)
        Return SRC.Ole(Idx) IsNot Nothing

    End Function

    '     _________________________________________________

    Function IsAccessOpen(ByVal Idx As Integer) As Boolean

        ' Opens SRC.Cnn(Idx) as an "MDB" OleDb connection only if the slot is empty. Errors are
        ' ignored, so a failure returns False.
        On Error Resume Next

        If SRC.Ole(Idx) Is Nothing Then SRC.Ole(Idx) = M98_ADONET.GetOleDbConnection("MDB", SRC.Cnn(Idx), "", "", "", Nothing)

        Return SRC.Ole(Idx) IsNot Nothing

    End Function

    '     _________________________________________________

    Function IsExcelOpen(ByVal Idx As Integer) As Boolean

        ' Same lazy open as IsAccessOpen, with the "XLS" kind.
        On Error Resume Next

        If SRC.Ole(Idx) Is Nothing Then SRC.Ole(Idx) = M98_ADONET.GetOleDbConnection("XLS", SRC.Cnn(Idx), "", "", "", Nothing)

        Return SRC.Ole(Idx) IsNot Nothing

    End Function

    '     _________________________________________________

    Function IsDbfOpen(ByVal Idx As Integer, ByVal strPath As String) As Boolean

        ' Unlike the other openers, this always replaces the slot with a connection to strPath.
        ' Each call can therefore point the source at a different folder, such as one built by
        ' GetPathDbf.
        On Error Resume Next

        SRC.Ole(Idx) = GetOleDbConnection("DBF", strPath, "", "", "", Nothing)
        ' If an error was raised, the function exits before its Return, so the result is the
        ' Boolean default, False.
        If Err().Number > 0 Then Exit Function

        Return SRC.Ole(Idx) IsNot Nothing

    End Function

    '     _________________________________________________

    Function IsTextOpen(ByVal Idx As Integer) As Boolean

        On Error Resume Next

        ' Same lazy open as IsAccessOpen, with the "TXT" kind and SRC.Cnn(Idx) as the location.
        If SRC.Ole(Idx) Is Nothing Then SRC.Ole(Idx) = M98_ADONET.GetOleDbConnection("TXT", SRC.Cnn(Idx), "", "", "", Nothing)

        Return SRC.Ole(Idx) IsNot Nothing

    End Function

    ''' <summary>
    ''' The PHD handle lives in SRC.Obj, not SRC.Ole. After a failed login the slot is set back to
    ''' Nothing, so the next call tries again.
    ''' </summary>
    Function IsPHDServerOpen(ByVal Idx As Integer) As Boolean

        On Error Resume Next

        Dim Mess = ""

        If SRC.Obj(Idx) Is Nothing Then

            If Not LoginPHDServer(SRC.USR(Idx), SRC.SRV(Idx), SRC.PSW(Idx),
                              SRC.Obj(Idx), Mess) Then
                SRC.Obj(Idx) = Nothing

            End If
        End If
        Return SRC.Obj(Idx) IsNot Nothing

    End Function

    '     _________________________________________________

    Function IsMySQLServerOpen(ByVal Idx As Integer) As Boolean

        On Error Resume Next

        ' After a failed login, Exit Function returns False. Success, or an already-filled slot,
        ' returns whether SRC.Ole(Idx) is set.
        If SRC.Ole(Idx) Is Nothing Then
            If Not LoginMySQLServer(SRC.USR(Idx),
                                    SRC.Cnn(Idx),
                                    SRC.PSW(Idx),
                                    SRC.SRV(Idx),
                                    SRC.Ole(Idx),
                                    "") Then
                Exit Function
            End If
        End If

        Return SRC.Ole(Idx) IsNot Nothing

    End Function
    '     212. AllValColumns
    '     ================================================================

    Function GetAllValColumns(ByVal intTBasis As Integer,
                             ByVal blnOra As Boolean,
                             ByVal DTM1 As DateTime,
                             Optional ByRef ColArr() As String = Nothing) _
             As String

        ' Returns a comma-separated list of value-column names for one day or month, and also
        ' fills ColArr with the same names. Columns are labelled by the end of their interval.
        ' intTBasis 1 with blnOra gives M_01_00..M_24_00; without it the names are H01..H24.
        Dim StrSel As String = ""
        ColArr = Nothing
        Dim Str1 As String = ""
        Dim Str2 As String = ""
        Dim K2 As Integer = 0

        Select Case intTBasis

            Case 0   '"Giorni"

                Str1 = "D"

            Case 1   '"Ore"

                If blnOra Then
                    Str1 = "M_"
                    Str2 = "_00"
                Else
                    Str1 = "H"
                End If

            Case 2   '"Mezz'ore"

                Str1 = "M_"

            Case 3   '"10 Minuti"

                Str1 = ""

            Case 4   '"6 Minuti"

                Str1 = "M_"

        End Select

        Select Case intTBasis

            Case 0

                ' GetMonthDays(DTM1) days give names D01..Dnn. ReDim with that count creates one
                ' more slot than the days, and the last slot stays Nothing.
                ReDim ColArr(GetMonthDays(DTM1))

                For K = 1 To GetMonthDays(DTM1)
                    If K > 1 Then StrSel = StrSel & ","
                    ColArr(K - 1) = Str1 & Format(K, "00")
                    StrSel = StrSel & ColArr(K - 1)
                Next K

            Case 1  'ore

                ReDim ColArr(23)

                For K = 1 To 24
                    If K > 1 Then StrSel = StrSel & ","
                    ColArr(K - 1) = Str1 & Format(K, "00") & Str2
                    StrSel = StrSel & ColArr(K - 1)
                Next K

            Case 2  'mezzore

                ReDim ColArr(47)

                ' 48 half-hour names, from M_00_30 to M_24_00. For example, K = 90 gives 90 \ 60 =
                ' 1 and 90 Mod 60 = 30, so the name is M_01_30.
                For K = 30 To 1440 Step 30
                    K2 = K2 + 1
                    If K2 > 1 Then StrSel = StrSel & ","
                    ColArr(K2 - 1) = Str1 & Format(K \ 60, "00") & "_" & Format(K Mod 60, "00")
                    StrSel = StrSel & ColArr(K2 - 1)
                Next

            ' Basis 3 builds nothing: the function returns "" and ColArr stays Nothing.
            Case 3  '10 minuti (temporaneo per casi NORD)

            Case 4  'quinti d'ora Log_09

                ReDim ColArr(239)
                ' 240 six-minute names, from M_00_06 to M_24_00. K = 1440 gives "24" and "00".
                For K = 6 To 1440 Step 6
                    K2 = K2 + 1
                    If K2 > 1 Then StrSel = StrSel & ","
                    ColArr(K2 - 1) = Str1 & Format(K \ 60, "00") & "_" & Format(K Mod 60, "00")
                    StrSel = StrSel & ColArr(K2 - 1)
                Next

        End Select

        Return StrSel

    End Function

    '     ===========================================================

    Function GetAllSqlColumns(ByVal intTBasis As Integer,
                              Optional ByRef ColArr() As String = Nothing) As String
        ' Builds start-of-interval names "T" & hhmm for bases 0 to 5. The count is 1440 /
        ' Interval: for example Interval 30 gives K = 0, 30, ..., 1410, which is 48 names from
        ' T0000 to T2330. Day basis gives the single name T0000.
        Dim K2 As Integer = 0
        Dim StrSel As String = ""
        ColArr = Nothing 'Non va bene al primo passaggio perche' e' vuoto ("").
        Dim Str1 = "T" 'Prefisso per il nome delle colonne orarie
        Dim Interval As Integer
        Select Case intTBasis 'ATTENZIONE: I PREFISSI DIVENTANO TUTTI "T" ! Variabile Str1
            Case 0 ' "Giorni" -->> " " <<- 
                ReDim ColArr(0)
                Interval = 1440
            Case 1 '"Ore" -->> "H"
                ReDim ColArr(23)
                Interval = 60
            Case 2 '"Mezz'ore" -->> M :"M"
                ReDim ColArr(47)
                Interval = 30
            Case 3 ' "10 Minuti"-->> T " "
                ReDim ColArr(143)
                Interval = 10
            Case 4 ' "6 Minuti"  -->> " "
                ReDim ColArr(239)
                Interval = 6
            Case 5 ' "5 Minuti"  -->> " "
                ReDim ColArr(287)
                Interval = 5
        End Select
        ' Every name is preceded by a comma, and Mid(StrSel, 2) removes the first one after the
        ' loop.
        For K = 0 To 1440 - Interval Step Interval
            K2 = K2 + 1
            StrSel = StrSel & ","
            ColArr(K2 - 1) = Str1 & Format(K \ 60, "00") & Format(K Mod 60, "00")
            StrSel = StrSel & ColArr(K2 - 1)
        Next

        StrSel = Mid(StrSel, 2)
        Return StrSel

    End Function


    '     _______________________________________________________________

    Function GetAdjustedVal(ByVal IdxS As Integer, ByVal IdxT As Integer,
                            ByVal strTab As String, ByVal strCol As String,
                            ByVal VarVal As Double) As String

        ' Converts VarVal to text for a target column. If the text is longer than the column size
        ' TRG.VSIZE, it is shortened through GetAdjustedStr. Str formats with a dot as decimal
        ' separator and a leading space for non-negative values, which Trim removes.
        Dim strVal As String
        strVal = Trim(Str(VarVal))
        ' A size of 0 means the lookup has not found a size yet. The lookup is repeated on each
        ' call until GetTrgColSize returns a positive value.
        If TRG.VSIZE(IdxT) = 0 Then
            'se la prima volta non ha trovato la lunghezza della colonna, ci riprova
            'altrimenti l'uso della sub successiva sarebbe inutile
            TRG.VSIZE(IdxT) = GetTrgColSize(IdxS, IdxT, strTab, strCol, "")
        End If
        ' When the size is still 0 after the lookup, the value is returned without length
        ' checking.
        If TRG.VSIZE(IdxT) > 0 Then
            If Len(strVal) > TRG.VSIZE(IdxT) Then
                strVal = GetAdjustedStr(VarVal.ToString(), TRG.VSIZE(IdxT))
            End If
        End If
        Return strVal
    End Function

    '     211. GetTrgColSize
    '     _________________________________________________________________

    Function GetTrgColSize(ByVal IdxS As Integer, ByVal IdxT As Integer,
                         ByVal strTab As String, ByVal strCol As String,
                         Optional ByVal strColType As String = "") As Integer

        ' Returns the ColumnSize reported in the schema of the query built by GetTrgColSizeSQL.
        ' Each schema row overwrites the result, so the last column's size wins. It expects the
        ' connection in SRC.Ora(IdxS) or SRC.Ole(IdxS) to exist already.
        strColType = ""


        ' Errors are ignored, so a failed open or query leaves the result at 0. GetAdjustedVal
        ' then treats 0 as an unknown size.
        On Error Resume Next

        Dim strSql = GetTrgColSizeSQL(IdxS, IdxT, strTab, strCol)

        Select Case TRG.TRG(IdxT)

            Case 1

                ' Target kind 1 uses the managed Oracle connection only when G_OraClient is off.
                ' With G_OraClient on, it falls through to the OleDb query below.
                If Not G_OraClient Then

                    Dim CmnOra As Oracle.ManagedDataAccess.Client.OracleCommand = Nothing
                    Dim CnOra As Oracle.ManagedDataAccess.Client.OracleConnection = SRC.Ora(IdxS)
                    If CnOra.State <> ConnectionState.Open Then CnOra.Open()
                    CmnOra = CnOra.CreateCommand
                    CmnOra.CommandText = strSql
                    Using Rdr As Oracle.ManagedDataAccess.Client.OracleDataReader = CmnOra.ExecuteReader
                        Dim Dtt As DataTable = Rdr.GetSchemaTable
                        For Each Row As DataRow In Dtt.Rows
                            strColType = Row("DataType").ToString
                            GetTrgColSize = Convert.ToInt32(Row("ColumnSize"))
                        Next
                    End Using
                    Return GetTrgColSize
                End If

            Case 2

            Case 3

            Case 4

                ' Kinds 4, 6 to 12 and 14 only beep and report size 0. Kinds 2, 3 and 5 go on to
                ' the OleDb query.
                ErrBeep()
                Return 0

            Case 5

            Case 6

                ErrBeep()
                Return 0

            Case 7

                ErrBeep()
                Return 0

            Case 8

                ErrBeep()
                Return 0

            Case 9

                ErrBeep()
                Return 0

            Case 10

                ErrBeep()
                Return 0

            Case 11

                ErrBeep()
                Return 0

            Case 12

                ErrBeep()
                Return 0

            Case 13

                ' Kind 13 beeps but has no Return, so it still runs the OleDb query below.
                ErrBeep()

            Case 14

                ErrBeep()
                Return 0

        End Select

        Dim CmnOle As System.Data.OleDb.OleDbCommand = Nothing
        Dim CnOle As System.Data.OleDb.OleDbConnection = SRC.Ole(IdxS)

        ' The connection is opened here if needed. It is not closed afterwards, so it stays in
        ' SRC.Ole for later calls.
        If CnOle.State <> ConnectionState.Open Then CnOle.Open()

        CmnOle = CnOle.CreateCommand
        CmnOle.CommandText = strSql
        Using Rdr As OleDbDataReader = CmnOle.ExecuteReader
            Dim Dtt As DataTable = Rdr.GetSchemaTable
            For Each Row As DataRow In Dtt.Rows
                strColType = Row("DataType").ToString
                GetTrgColSize = Convert.ToInt32(Row("ColumnSize"))
            Next
        End Using

        Return GetTrgColSize

    End Function

    '     396. IsMdbTableCreated
    '     _________________________________________________

    Function IsMdbTableCreated(ByVal IdxS As Integer, ByVal strTab As String, ByRef Cnn As OleDbConnection) As Boolean


        ' Makes sure the Access file and table for source IdxS exist, then hands the caller a new
        ' MDB connection in Cnn. On an error, Resume_AfterError decides whether to continue with
        ' the next line or to return False with Cnn set to Nothing.
        On Error GoTo Error_Handler


        CursorWait2Current()

        ' When the file named by SRC.Cnn is missing, CreateAccessTable is called with that path
        ' and the column and index lists built below.
        If Not FilePresent(SRC.Cnn(IdxS)) Then

            Dim StrCol As String = GetMdbTableCols(IdxS, strTab)
            Dim StrIdx As String = GetMdbTableIdxCols(IdxS)
            CreateAccessTable(SRC.Cnn(IdxS), strTab, StrCol, StrIdx)

        End If

        ' The table check runs only when no connection is cached yet. If IsAccessOpen fails,
        ' nothing is done here and the function still goes on to return True.
        If SRC.Ole(IdxS) Is Nothing Then
            If Not IsAccessOpen(IdxS) Then
            Else
                If Not DoesTableExist(SRC.Ole(IdxS), strTab, True) Then

                    Dim StrCol As String = GetMdbTableCols(IdxS, strTab)
                    Dim StrIdx As String = GetMdbTableIdxCols(IdxS)
                    CreateAccessTable(SRC.Cnn(IdxS), strTab, StrCol, StrIdx)

                End If
            End If
        End If

        ' Cnn is a separate connection from GetOleDbConnection, not the one cached in
        ' SRC.Ole(IdxS).
        Cnn = GetOleDbConnection("MDB", SRC.Cnn(IdxS), "", "", "", Nothing)
        ' The wait cursor set at the start is restored on both the success and the error paths.
        CursorDefault2Current()
        Return True


Error_Handler:
        If Resume_AfterError(Err().Number, Err().Description, "") Then Resume Next

        Cnn = Nothing

        CursorDefault2Current()
        Return False

    End Function

    '     __________________________________________________

    Function GetMdbTableCols(ByVal IdxS As Integer, ByVal strTab As String) As String

        ' Builds the column list for an Access table. It always has a date column and a
        ' 32-character time column. A flat source (FMT 0) adds one value column, an optional UKCOL
        ' integer and an optional quality column. A keyed source (FMT 1) adds one value column per
        ' interval of its basis.
        Dim StrTyp As String = ""


        If SRC.FMT(IdxS) = 1 Then 'soggetto a chiavi

            ' For keyed sources the value type follows QTP: "double" when QTP is "N", otherwise
            ' string(21).
            StrTyp = "string(21)"
            If SRC.QTP(IdxS) = "N" Then StrTyp = "double"

        End If

        GetMdbTableCols = "[" & SRC.DCOL(IdxS) & "] date," &
                          "[" & SRC.TCOL(IdxS) & "] string(32),"

        If SRC.FMT(IdxS) = 0 Then  'FLAT

            If SRC.VTP(IdxS) = "N" Then
                GetMdbTableCols = GetMdbTableCols & "[" & SRC.VCOL(IdxS) & "] double "
            Else
                GetMdbTableCols = GetMdbTableCols & "[" & SRC.VCOL(IdxS) & "] string(32) "
            End If

            If Not SRC.UKCOL(IdxS) = "" Then GetMdbTableCols = GetMdbTableCols & ",[" & SRC.UKCOL(IdxS) & "] integer "

            If Not SRC.QCOL(IdxS) = "" Then
                If SRC.QTP(IdxS) = "N" Then
                    GetMdbTableCols = GetMdbTableCols & ",[" & SRC.QCOL(IdxS) & "] double "
                Else
                    GetMdbTableCols = GetMdbTableCols & ",[" & SRC.QCOL(IdxS) & "] string(4) "
                End If
            End If

        Else

            If SRC.BASIS(IdxS) = 0 Then

                ' Day basis always creates 31 columns, D01..D31, whatever the month length.
                For K = 1 To 31
                    GetMdbTableCols = GetMdbTableCols & "D" & Format(K, "00") & " " & StrTyp & ","
                Next K

            ElseIf SRC.BASIS(IdxS) = 1 Then

                For K = 1 To 24
                    GetMdbTableCols = GetMdbTableCols & "H" & Format(K, "00") & " " & StrTyp & ","
                Next K

            ElseIf SRC.BASIS(IdxS) = 2 Then

                ' Basis 2 here uses 15-minute steps, giving 96 columns from M_00_15 to M_24_00.
                ' GetAllValColumns uses 30-minute steps for the same basis.
                For K = 15 To 1440 Step 15
                    GetMdbTableCols = GetMdbTableCols &
                                      "M_" & Format(K \ 60, "00") & "_" & Format(K Mod 60, "00") & " " & StrTyp & ","
                Next K

            ElseIf SRC.BASIS(IdxS) = 3 Then 'TEMPORANEO

                ' Basis 3 gives 144 ten-minute columns, from M_00_10 to M_24_00.
                For K = 10 To 1440 Step 10
                    GetMdbTableCols = GetMdbTableCols &
                                      "M_" & Format(K \ 60, "00") & "_" & Format(K Mod 60, "00") & " " & StrTyp & ","
                Next K

            ElseIf SRC.BASIS(IdxS) = 4 Then

                ' Basis 4 gives 240 six-minute columns, from M_00_06 to M_24_00.
                For K = 6 To 1440 Step 6
                    GetMdbTableCols = GetMdbTableCols &
                                      "M_" & Format(K \ 60, "00") & "_" & Format(K Mod 60, "00") & " " & StrTyp & ","
                Next K

            End If

        End If

        If SRC.FMT(IdxS) = 1 Then  'SULL'ORARIO

            'Attenzione: con rimozione delle ultimo separatore
            GetMdbTableCols = MinusChar(GetMdbTableCols, ",") & " "

        End If

        Return GetMdbTableCols

    End Function

    '     ______________________________________________

    Function GetMdbTableIdxCols(ByVal IdxS As Integer) As String

        ' Returns the date and time column names in brackets, used as the index columns. For
        ' example, DCOL "DT" and TCOL "TM" give "[DT],[TM]".
        Dim Str As String = ""

        Dim Arr(1) As String

        Arr(0) = SRC.DCOL(IdxS)
        Arr(1) = SRC.TCOL(IdxS)

        Str = "[" & String.Join("],[", Arr) & "]"

        Return Str

    End Function

End Module
End Namespace
