' Manages the task history database, either a local Access file named after the work file or a
' server, whose connection and flags live in the shared HDB structure. IsHistOpen and
' IsHistCreated fill HDB.Ole, Present, Open and TaskIdx, and the delete, counter and comment
' routines then run SQL through HDB.Ole. CloseHistory disposes the connection and resets HDB, so
' the next IsHistOpen reconnects. The comment routines follow the same order each time: check the
' version and presence, open the history, check that HIST3 and HIST exist, read or write, then
' close. The Read* helpers turn the first table of a DataSet into string or object arrays.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M58_History


    ''' <summary>
    ''' Each global has an _Init twin; CloseHistory(True) restores DHCR and EX from clones of their
    ''' _Init values.
    ''' </summary>
    Public FDB, FDB_Init As TypeFDB
    Public HDB, HDB_Init As TypeHDB
    Public DHCR, DHCR_Init As TypeDHCR
    Public EX, EX_Init As TypeEX

    Public HST, HST_2, HST_3, HST_Init As TypeHST

    ''' <summary>
    ''' The HIST-family names are passed through HTab before they are used in SQL in this module;
    ''' DeleteTaskHistory clears them in the order HIST5, HIST4, HIST3, HIST2.
    ''' </summary>
    Public Const G_Hist As String = "HIST"
    Public Const G_Hist1 As String = "HIST1"
    Public Const G_Hist2 As String = "HIST2"
    Public Const G_Hist3 As String = "HIST3"
    Public Const G_Hist4 As String = "HIST4"
    Public Const G_Hist5 As String = "HIST5"
    Public Const G_Original As String = "original"

    Public Const G_TabHist As String = "REC_HIST"


    Public Const fldIDX As String = "IDX"
    Public Const fldDTM As String = "DTM"
    Public Const fldHR As String = "HR"
    Public Const fldCD As String = "CD"
    Public Const fldRM As String = "RM"
    Public Const fldQTP As String = "QTP"
    Public Const fldQID As String = "QID"
    Public Const fldQNM As String = "QNM"
    Public Const fldCID As String = "CID"
    Public Const fldCNM As String = "CNM"
    Public Const fldQUT As String = "QUT"
    Public Const fldMTP As String = "MTP"
    Public Const fldMTAG As String = "MTAG"
    Public Const fldMVAL As String = "MVAL"
    Public Const fldRVAL As String = "RVAL"
    Public Const fldVVAL As String = "VVAL"
    Public Const fldMERR As String = "MERR"
    Public Const fldCOMM As String = "COMM"
    Public Const fldTP As String = "TP"
    Public Const fldVAL1 As String = "VAL1"
    Public Const fldVAL2 As String = "VAL2"
    Public Const fldVAL3 As String = "VAL3"
    Public Const fldVAL4 As String = "VAL4"
    Public Const fldVAL5 As String = "VAL5"
    Public Const fldVAL6 As String = "VAL6"
    Public Const fldVAL7 As String = "VAL7"
    Public Const fldVAL8 As String = "VAL8"
    Public Const fldVAL9 As String = "VAL9"
    Public Const fldTXT1 As String = "TXT1"
    Public Const fldTXT2 As String = "TXT2"
    Public Const fldTXT3 As String = "TXT3"
    Public Const fldTXT4 As String = "TXT4"
    Public Const fldTXT5 As String = "TXT5"

    ''' <summary>
    ''' Quantity-type codes; DeleteHistVar chooses its SQL by comparing QTP with tabRExtent,
    ''' tabMFlows/tabStocks/tabHFlows and tabImbal.
    ''' </summary>
    Public Const tabMFlows As String = "MF"
    Public Const tabComps As String = "C"
    Public Const tabHFlows As String = "HF"
    Public Const tabStocks As String = "M"
    Public Const tabTemps As String = "T"
    Public Const tabPress As String = "P"
    Public Const tabHumid As String = "X"
    Public Const tabRougs As String = "EPS"
    Public Const tabVars As String = "V"
    Public Const tabExchs As String = "E"
    Public Const tabRExtent As String = "RE"
    Public Const tabQMin As String = "QMIN"
    Public Const tabGroup As String = "G"

    Public Const tabImbal As String = "IMB"

    Public Const fldVAL As String = "_M"
    Public Const fldVALC As String = "_R"
    Public Const fldHTC As String = "_HTC_R"
    Public Const fldQVALC As String = "_Q_R"


    ''' <summary>
    ''' With On Error Resume Next, a failing query leaves the result as Nothing, and
    ''' GetLength(Nothing) then sets nRec to 0, so callers can test nRec instead of catching errors.
    ''' </summary>
    Public Function GetHistSnap(ByVal strSQL As String, Optional ByRef nRec As Integer = 0) As DataSet

        ' Purpose: read last history snapshot
        ' nRec: returns presence and counter of records read

        On Error Resume Next


        GetHistSnap = M98_ADONET.GetDataset(HDB.Ole, strSQL)
        nRec = GetLength(GetHistSnap)

    End Function


    ''' <summary>
    ''' Returns HDB.Present after connecting in one of two modes chosen by SQL.HServer; HDB.Open is
    ''' set separately to show whether a connection object exists.
    ''' </summary>
    Public Function IsHistOpen() As Boolean

        Dim FilNam As String


        ' file remains connected until its closing lower in this module


        HDB.Present = False

        ' Local mode: the history is the file WRK.Path & WRK.JustName & ".ACCDB", and the whole
        ' check fails without a name or without that file.
        If SQL.HServer = "" Then

            If String.IsNullOrEmpty(WRK.JustName) Then
                ' nothing do check
                Return False
            End If

            FilNam = WRK.Path & WRK.JustName & ".ACCDB"

            If M82_Libra.FilePresent(FilNam) = False Then

                M13_Files.SaveDebug("IsHistOpen: File """ & FilNam & """ not found")

                Return False
            End If

            ' A connection with a non-empty connection string is reused as it is, so repeated
            ' calls do not reconnect until CloseHistory clears HDB.Ole.
            If Not IsNothing(HDB.Ole) = True _
             AndAlso HDB.Ole.ConnectionString <> "" Then
                HDB.Present = True
                Return True
            End If

            HDB.Ole = M98_ADONET.GetOleDbConnection("MDB", FilNam, "", "", "", Nothing)
            ' Present depends only on GetOleDbConnection producing a non-empty connection string.
            HDB.Present = HDB.Ole.ConnectionString <> ""

            If HDB.Present = False Then
                Return False
            End If

            ' When the REC_HIST table is found, IsHistCreated must also succeed; if the table is
            ' missing, the new connection is still reported as present.
            If M28_Base3.MdbTabPresent(HDB.Ole, G_TabHist) Then

                If IsHistCreated() = False Then
                    Return False
                End If

            End If

        Else

            ' Server mode does nothing unless HDB.Accessible; the task counter is looked up with a
            ' last argument of False, while IsHistCreated passes True.
            If HDB.Accessible = True Then

                HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", False)

                ' The first server connection, if any, becomes the working connection; Present
                ' here depends on a positive task counter, not on the connection.
                If HDB.Server.n > 0 Then
                    HDB.Ole = HDB.Server.Ole(1)
                Else
                    HDB.Ole = Nothing
                End If

                HDB.Present = HDB.TaskIdx > 0

            End If

        End If


        HDB.Open = Not (HDB.Ole Is Nothing)

        Return HDB.Present

    End Function


    ''' <summary>
    ''' Returns True only when Present and Open are both set; both are cleared at the start, so any
    ''' early path reports False.
    ''' </summary>
    Public Function IsHistCreated() As Boolean


        HDB.Present = False
        HDB.Open = False

        If SQL.HServer = "" Then

            M07_Common3.CursorWait2Current()

            ' An already-connected file only needs its full name recorded; without a connection,
            ' AreHistoriesCreated receives HDB.Ole and HDB.FullName and an empty FullName marks
            ' its failure.
            If Not IsNothing(HDB.Ole) = True _
             AndAlso HDB.Ole.ConnectionString <> "" Then
                HDB.FullName = WRK.Path & WRK.JustName & ".ACCDB"
            Else
                If AreHistoriesCreated(HDB.Ole, HDB.FullName) = False Then
                    HDB.FullName = ""
                End If
            End If


            M07_Common3.CursorDefault2Current()

            ' Success in local mode needs a name and a live connection string together.
            If HDB.FullName = "" _
             OrElse IsNothing(HDB.Ole) = True _
             OrElse HDB.Ole.ConnectionString = "" Then
                Return False
            End If

            HDB.Open = True
            HDB.Present = True

        Else

            If HDB.Accessible = True Then

                M07_Common3.CursorWait2Current()

                ' Unlike IsHistOpen, Present is set True here whatever counter value comes back,
                ' and Open only reflects whether a server connection exists.
                HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)

                If HDB.Server.n > 0 Then
                    HDB.Ole = HDB.Server.Ole(1)
                Else
                    HDB.Ole = Nothing
                End If

                HDB.Present = True
                HDB.Open = Not (HDB.Ole Is Nothing)
                M07_Common3.CursorDefault2Current()

            End If

        End If


        Return HDB.Present AndAlso HDB.Open

    End Function

    ''' <summary>
    ''' Deletes a task's rows from HIST5..HIST2 and then, unless the iteration-5 history is kept,
    ''' its rows in the main table and HIST1; the current HDB.TaskIdx is saved in nId and restored
    ''' only on the full-delete path.
    ''' </summary>
    Public Sub DeleteTaskHistory(ByVal TaskName As String, Optional blnIncl5 As Boolean = False)

        Dim i, nId, iTask, iStart As Integer

        Dim blnStep5 As Boolean
        Dim strSql As String, Msg As String
        Dim Tables() As Object, Tab As String


        nId = HDB.TaskIdx
        TaskName = Trim(TaskName & "")

        If TaskName = "" _
         Then Exit Sub

        ' TaskIdx is zeroed before looking up the counter for TaskName; a counter of 0 means the
        ' task has no history and nothing is deleted.
        HDB.TaskIdx = 0
        iTask = GetHistTaskCounter(TaskName, "", "", False)

        If iTask = 0 _
         Then Exit Sub

        blnStep5 = TaskTypeChanged(New String(,) {})

        ' Index 0 is HIST5, so a start index of 1 keeps HIST5 and clears only HIST4, HIST3 and
        ' HIST2.
        Tables = {G_Hist5, G_Hist4, G_Hist3, G_Hist2}

        ' if changing task type then don't delete the iteration-5 history
        iStart = 0
        If blnStep5 = True Then iStart = 1

        ' the following variable may have been passed by caller function
        If blnIncl5 = True Then
            ' blnIncl5 overrides the type-change check. Example: type changed and blnIncl5 False
            ' gives i = 1..3 and the info message; blnIncl5 True gives i = 0..3 and removal of the
            ' main and HIST1 rows.
            iStart = 0
            blnStep5 = False
        End If

        For i = iStart To UBound(Tables) Step 1

            Tab = HTab(CStr(Tables(i)))
            strSql = GetDeleteHistNTaskSQL(iTask, Tab)
            ' The result is ignored, so a failed delete on one table does not stop the remaining
            ' tables.
            If ExecuteDML(HDB.Ole, strSql, True) = False Then
            End If

        Next

        If blnStep5 Then

            Msg = "History of error management left for further use."
            ShowInfo(Msg, GetTaskCapt(False, True))

        Else

            ' The main-table rows go by task counter, but the HIST1 rows go by task name.
            strSql = GetDeleteHistTaskSQL(iTask)
            If ExecuteDML(HDB.Ole, strSql, True) = False Then
            End If

            strSql = GetDeleteHist1TaskSQL(TaskName)
            If ExecuteDML(HDB.Ole, strSql, True) = False Then
            End If

            HDB.TaskIdx = nId

        End If

    End Sub


    ''' <summary>
    ''' Removes only the HIST5 rows of the named task; Success becomes True only when that delete
    ''' runs, and HDB.TaskIdx is left at 0.
    ''' </summary>
    Public Sub DeleteTaskHist5Type(ByVal TaskName As String, Optional ByRef Success As Boolean = False)

        Dim iTask As Integer
        Dim Tab As String, strSql As String
        Success = False
        TaskName = Trim(TaskName & "")
        If TaskName = "" _
         Then Exit Sub
        HDB.TaskIdx = 0
        iTask = GetHistTaskCounter(TaskName, "", "", False)
        If iTask = 0 _
        Then Exit Sub
        Tab = HTab(G_Hist5)
        strSql = GetDeleteHistNTaskSQL(iTask, Tab)
        If ExecuteDML(HDB.Ole, strSql, True) = False Then
            ErrBeep()
        Else
            Success = True
        End If

    End Sub


    ''' <summary>
    ''' CloseHistory runs first so this program no longer holds the file; a ".laccdb" lock file next
    ''' to it makes the routine kill the process associated with .ACCDB (or MSACCESS) before
    ''' deleting.
    ''' </summary>
    Public Sub KillHistoryFile(ByVal JustPath As String, ByVal JustName As String)

        Dim FilNam, AccExe As String


        CloseHistory(True)
        FilNam = JustPath & JustName & ".ACCDB"

        If FilePresent(JustPath & JustName & ".laccdb") Then

            AccExe = GetAssociatedEXE(".ACCDB")

            If AccExe = "" _
             Then AccExe = "MSACCESS"

            KillProcess(AccExe)

        End If

        KillFile(FilNam)

    End Sub


    ''' <summary>
    ''' ReallyAll also resets DHCR and EX; every call clears HDB's name, flags, dataset, SQL text
    ''' and task counter, and disposes the connection.
    ''' </summary>
    Public Sub CloseHistory(Optional ReallyAll As Boolean = True)


        If ReallyAll Then
            DHCR = CType(CloneObj(DHCR_Init), TypeDHCR)
            EX = CType(CloneObj(EX_Init), TypeEX)
        End If


        HDB.FullName = ""
        HDB.Present = False
        HDB.Open = False
        HDB.Dst = Nothing


        Try

            ' Errors from Dispose are swallowed, so HDB.Ole is always set to Nothing afterwards.
            If HDB.Ole IsNot Nothing Then HDB.Ole.Dispose()

        Catch exc As Exception

        End Try

        HDB.Ole = Nothing

        HDB.Sql = ""
        HDB.TaskIdx = 0
        Try
            ' The Try covers a server connection array with no element 1.
            If HDB.Server.Ole IsNot Nothing Then HDB.Server.Ole(1) = Nothing
        Catch exc As Exception
        End Try


    End Sub


    ''' <summary>
    ''' Returns 0 when the history cannot be opened or the query does not complete (the early exit
    ''' leaves the default 0); a non-numeric value also becomes 0 through Val.
    ''' </summary>
    Public Function GetHistVarCounter(ByVal QTP As String, ByVal QID As Integer, ByVal CID As Integer) As Integer

        Dim StrValue As String
        Dim IfDone As Boolean
        Dim strSql As String


        If Not IsHistOpen() _
         Then Return 0
        strSql = GetHistVarCounterSQL(QTP, QID, CID)
        StrValue = RetrieveStrValue(HDB.Ole, strSql, False, IfDone)
        If IfDone = False _
         Then Exit Function
        GetHistVarCounter = CInt(Val(StrValue))

    End Function


    ''' <summary>
    ''' Counts the rows of the first table only; a Nothing dataset gives 0.
    ''' </summary>
    Public Function GetLength(ByVal Dst As DataSet) As Integer

        Dim DtV As DataView

        If IsNothing(Dst) Then
            GetLength = 0
            Exit Function
        End If

        DtV = New DataView(Dst.Tables.Item(0))

        Return DtV.Table.Rows.Count

    End Function


    ''' <summary>
    ''' Returns 0 without a connection or column name; otherwise the scalar from the MDB column-size
    ''' query goes through Val, so an empty answer is 0.
    ''' </summary>
    Public Function GetMdbColSize(ByRef cnn As OleDbConnection,
                                  ByVal strTab As String, ByVal strCol As String) As Integer


        Dim StrValue As String = ""
        Dim strSql As String
        strCol = Trim(strCol)


        GetMdbColSize = 0
        If Not IsNothing(cnn) And "" <> strCol Then

            strSql = GetColSizeSQL("MDB", strTab, strCol, 0)
            M98_ADONET.ReadScalar(cnn, strSql, StrValue, "")
            GetMdbColSize = CInt(Val(StrValue))

        End If

    End Function


    ''' <summary>
    ''' Appends one row with the table's default column values.
    ''' </summary>
    Private Sub AddRow(table As DataTable)


        ' Get the DataRowCollecion from the DataTable.

        Dim rows As DataRowCollection = table.Rows


        ' Create a new DataRow.

        Dim row As DataRow = table.NewRow()


        ' Add the row to the DataTable.

        table.Rows.Add(row)

    End Sub


    ''' <summary>
    ''' Builds up to five statements for one quantity: Sql1 deletes from the main history, Sql2–Sql4
    ''' from HIST2–HIST4 with Date.MinValue as the date argument, and Sql5 is an update; an empty
    ''' string means the step is skipped.
    ''' </summary>
    Public Sub DeleteHistVar(ByVal QTP As String, ByVal QID As Integer, ByVal QID2 As Integer)


        Dim Sql1, Sql2, Sql3, Sql4, Sql5 As String

        Select Case QTP

            ' UDE quantities have no history to delete.
            Case "UDE"
                Return

            Case "C"

                Sql1 = GetDeleteHistCompSQL(QTP, 0, QID)
                Sql2 = GetDeleteHistCompSQL2(QTP, 0, QID, HTab(G_Hist2), Date.MinValue)
                Sql3 = ""
                Sql4 = ""
                Sql5 = GetUpdateHistCompSQL(QTP, 0, QID)

            Case tabRExtent

                ' A reaction extent with QID2 = 0 is handled like a component with id QID; with
                ' QID2 set, the pair (QID, QID2) is used and no update follows.
                If QID2 = 0 Then

                    Sql1 = GetDeleteHistCompSQL(QTP, 0, QID)
                    Sql2 = GetDeleteHistCompSQL2(QTP, 0, QID, HTab(G_Hist2), Date.MinValue)
                    Sql3 = ""
                    Sql4 = ""
                    Sql5 = GetUpdateHistCompSQL(QTP, 0, QID)

                Else

                    Sql1 = GetDeleteHistCompSQL(QTP, QID, QID2)
                    Sql2 = GetDeleteHistCompSQL2(QTP, QID, QID2, HTab(G_Hist2), Date.MinValue)
                    Sql3 = ""
                    Sql4 = ""
                    Sql5 = ""

                End If

            Case tabMFlows, tabStocks, tabHFlows

                ' Mass flows, stocks and heat flows also have rows in HIST3 and HIST4.
                Sql1 = GetDeleteHistVarSQL(QTP, QID)
                Sql2 = GetDeleteHistVarSQL2(QTP, QID, HTab(G_Hist2), Date.MinValue)
                Sql3 = GetDeleteHistVarSQL2(QTP, QID, HTab(G_Hist3), Date.MinValue)
                Sql4 = GetDeleteHistVarSQL2(QTP, QID, HTab(G_Hist4), Date.MinValue)
                Sql5 = GetUpdateHistVarSQL(QTP, QID)

            Case tabImbal

                ' Imbalances use the variable delete for the main table but the component-style
                ' (QID, QID2) delete for HIST2 and HIST4.
                Sql1 = GetDeleteHistVarSQL(QTP, QID)
                Sql2 = GetDeleteHistCompSQL2(QTP, QID, QID2, HTab(G_Hist2), Date.MinValue)
                Sql3 = ""
                Sql4 = GetDeleteHistCompSQL2(QTP, QID, QID2, HTab(G_Hist4), Date.MinValue)
                Sql5 = GetUpdateHistVarSQL(QTP, QID)

            Case Else

                Sql1 = GetDeleteHistVarSQL(QTP, QID)
                Sql2 = GetDeleteHistVarSQL2(QTP, QID, HTab(G_Hist2), Date.MinValue)
                Sql3 = ""
                Sql4 = ""
                Sql5 = GetUpdateHistVarSQL(QTP, QID)

        End Select

        ' Execution runs from HIST4 down to HIST2, then the main table, then the update; all
        ' results are ignored.
        If Sql4 <> "" Then

            If ExecuteDML(HDB.Ole, Sql4, True) = False Then
            End If

        End If

        If Sql3 <> "" Then

            If ExecuteDML(HDB.Ole, Sql3, True) = False Then
            End If

        End If

        If ExecuteDML(HDB.Ole, Sql2, True) = False Then
        End If

        If ExecuteDML(HDB.Ole, Sql1, True) = False Then
        End If

        If Sql5 <> "" Then

            If ExecuteDML(HDB.Ole, Sql5, True) = False Then
            End If

        End If


    End Sub


    ''' <summary>
    ''' Copies the first table into Arr2D(row, column) as strings, with DBNull turned into "".
    ''' Example: 2 rows × 3 columns gives Arr2D(1, 2). A Nothing dataset leaves one empty cell,
    ''' Arr2D(0, 0).
    ''' </summary>
    Public Sub ReadAllCols(ByVal Dst As DataSet, ByRef Arr2D(,) As String)


        Dim r, c, NRows, NCols As Integer
        Dim DtV As DataView
        Dim DatRwV As DataRowView
        Dim DatRw As Object
        Dim StrValue As String


        On Error GoTo Rif


        ReDim Arr2D(0, 0)

        If IsNothing(Dst) Then Exit Sub


        NRows = Dst.Tables.Item(0).Rows.Count
        NCols = Dst.Tables.Item(0).Columns.Count
        ReDim Arr2D(NRows - 1, NCols - 1)

        DtV = New DataView(Dst.Tables.Item(0))

        r = -1
        For Each DatRwV In DtV

            r = r + 1

            For c = 0 To NCols - 1

                DatRw = DatRwV.Row(c)

                ' The DBNull check comes first because CStr cannot convert DBNull.
                If DatRw.Equals(System.DBNull.Value) Then
                    StrValue = ""
                Else
                    StrValue = CStr(DatRw)
                End If

                Arr2D(r, c) = StrValue

            Next

        Next DatRwV


        On Error GoTo 0
        Exit Sub


Rif:

        ' Error 94 (invalid use of Null) resumes at the next statement; any other error exits with
        ' the array filled only up to the failing cell.
        Select Case Err.Number

            Case 94
                Resume Next

            Case Else
                Exit Sub

        End Select

    End Sub


    ''' <summary>
    ''' Same walk as the string overload, but the raw values, DBNull included, are stored without
    ''' conversion.
    ''' </summary>
    Public Sub ReadAllCols(ByVal Dst As DataSet, ByRef Arr2D(,) As Object)

        Dim r, c, NRows, NCols As Integer
        Dim DtV As DataView
        Dim DatRwV As DataRowView
        Dim DatRw As Object


        On Error GoTo Rif


        ReDim Arr2D(0, 0)

        If IsNothing(Dst) Then Exit Sub


        NRows = Dst.Tables.Item(0).Rows.Count
        NCols = Dst.Tables.Item(0).Columns.Count
        ReDim Arr2D(NRows - 1, NCols - 1)

        DtV = New DataView(Dst.Tables.Item(0))

        r = -1
        For Each DatRwV In DtV

            r = r + 1

            For c = 0 To NCols - 1

                DatRw = DatRwV.Row(c)

                Arr2D(r, c) = DatRw

            Next

        Next DatRwV


        On Error GoTo 0
        Exit Sub


Rif:

        Select Case Err.Number

            Case 94
                Resume Next

            Case Else
                Exit Sub

        End Select

    End Sub


    ''' <summary>
    ''' Fills Vect with column Fd of every row as strings; with no rows or a Nothing dataset, Vect
    ''' stays one empty element.
    ''' </summary>
    Public Sub ReadOneCol(ByVal Dst As DataSet, ByVal Fd As String, ByRef Vect() As String)

        Dim r, NRows As Integer
        Dim DtV As DataView
        Dim DatRwV As DataRowView
        Dim StrValue As String


        On Error GoTo Rif


        ReDim Vect(0)

        If IsNothing(Dst) Then Exit Sub


        NRows = Dst.Tables.Item(0).Rows.Count
        If NRows > 0 Then ReDim Vect(NRows - 1)

        DtV = New DataView(Dst.Tables.Item(0))

        r = -1
        For Each DatRwV In DtV

            r = r + 1

            If DatRwV.Row(Fd).Equals(System.DBNull.Value) Then
                StrValue = ""
            Else
                StrValue = CStr(DatRwV.Row(Fd))
            End If

            Vect(r) = StrValue

        Next DatRwV


        On Error GoTo 0
        Exit Sub


Rif:
        ' Error 94 resumes, but any other error, such as a missing column Fd, falls through to
        ' ErrBeep and leaves the routine.
        Select Case Err.Number

            Case 94
                Resume Next

            Case Else

        End Select

        ErrBeep()

    End Sub


    ''' <summary>
    ''' Loads each stream's comment stored in HIST3 for the day of strDatum2 into BDT.Strm.Comm,
    ''' then closes the history.
    ''' </summary>
    Public Sub LoadHistComm(ByVal strDatum2 As String)

        Dim i, j As Integer
        Dim dtmDtm1, dtmDtm2 As Date
        Dim Tag As String
        Dim Arr2D(,) As String, FilNam As String


        ' The routine does nothing for application versions below 3, an empty date, DLL mode, or a
        ' missing history or local file.
        If TSK.AppVersion < 3 _
         Then Exit Sub

        If strDatum2 = "" Then Exit Sub
        If TSK.DLLMode = True _
         Then Exit Sub

        If IsHistPresent("") = False Then Exit Sub

        If SQL.HServer = "" Then

            FilNam = WRK.Path & WRK.JustName & ".ACCDB"

            If FilePresent(FilNam) = False _
             Then Exit Sub

        End If

        ' Note: Time of Snapshot is to be ignored when reading comments

        If IsHistOpen() = False Then Exit Sub
        ' Both HIST3 and HIST must exist; the last argument tells DoesTableExist whether the
        ' server is in use.
        If DoesTableExist(HDB.Ole, HTab(G_Hist3), SQL.HServer <> "") = False _
         Then Exit Sub
        If DoesTableExist(HDB.Ole, HTab(G_Hist), SQL.HServer <> "") = False _
         Then Exit Sub

        ' Only the first 16 characters of the date text are parsed, and GetBegDtm turns that
        ' moment into the start date used as the HIST3 key.
        dtmDtm2 = GetWinDateTime(Left(strDatum2, 16), True)
        dtmDtm1 = GetBegDtm(dtmDtm2)

        HDB.Sql = GetHist3CommSQL2(dtmDtm1)
        ' An empty first cell after ReadArray is taken as "no comments stored for this date".
        ReDim Arr2D(-1, -1)
        ReadArray(HDB.Ole, HDB.Sql, Arr2D, True)

        If Arr2D(0, 0) = "" Then Exit Sub

        ' Rows hold the tag in column 0, the stream index in column 1 and the comment in column 4;
        ' streams whose ID contains "&PZ" are skipped.
        For i = 1 To BDT.Strm.n Step 1

            If InStr(BDT.Strm.ID(i), "&PZ") > 0 _
             Then Continue For

            j = GetArrayIdx(0, CStr(i), Arr2D, 1)
            If j < 0 Then Continue For
            ' The index in column 1 must match the stream exactly after Val; otherwise the row is
            ' not used for this stream.
            If CInt(Val(Arr2D(j, 1))) <> i Then Continue For

            Tag = GetStrmSymbol(i)

            ' A stored tag that differs from the stream's current symbol gives a beep and leaves
            ' that stream's comment unchanged.
            If Tag <> Arr2D(j, 0) Then

                ErrBeep()

                Continue For

            End If

            BDT.Strm.Comm(i) = Arr2D(j, 4)

        Next


        CloseHistory(True)


    End Sub


    ''' <summary>
    ''' Writes the BDT stream comments into HIST3 for the day of strDatum2, then closes the history;
    ''' unlike LoadHistComm it beeps when the history cannot be opened and does not check DLL mode.
    ''' </summary>
    Public Sub SaveHistComm(ByVal strDatum2 As String)


        Dim i, j As Integer
        Dim dtmDtm1, dtmDtm2 As Date
        Dim Tag As String
        Dim Arr2D(,) As String, EditFlag As Boolean


        If TSK.AppVersion < 3 _
         Then Exit Sub
        If strDatum2 = "" Then Exit Sub
        If IsHistPresent("") = False Then Exit Sub
        If IsHistOpen() = False Then

            ErrBeep()

            Exit Sub

        End If

        If DoesTableExist(HDB.Ole, HTab(G_Hist3), SQL.HServer <> "") = False _
         Then Exit Sub
        If DoesTableExist(HDB.Ole, HTab(G_Hist), SQL.HServer <> "") = False _
         Then Exit Sub

        ' Note: Time of Snapshot is to be ignored when reading comments
        dtmDtm2 = GetWinDateTime(Left(strDatum2, 16), False)
        dtmDtm1 = GetBegDtm(dtmDtm2)

        ' check presence of comments
        HDB.Sql = GetHist3CommSQL2(dtmDtm1)
        ReDim Arr2D(-1, -1)
        ReadArray(HDB.Ole, HDB.Sql, Arr2D, True)

        EditFlag = False
        ' Nothing is written unless comments already exist for this date or at least one non-"&PZ"
        ' stream has a non-blank comment.
        If Arr2D(0, 0) <> "" _
         Then EditFlag = True

        If EditFlag = False Then

            For i = 1 To BDT.Strm.n Step 1

                If InStr(BDT.Strm.ID(i), "&PZ") > 0 _
                 Then Continue For

                If (BDT.Strm.Comm(i) & "").Trim() <> "" Then EditFlag = True : Exit For

            Next

        End If


        If EditFlag = True Then


            ' The rows are read again with GetHist3CommSQL, and the ReDim Preserve guarantees a
            ' column 4 for the stored comment even if fewer columns came back.
            HDB.Sql = GetHist3CommSQL(dtmDtm1)
            ReadArray(HDB.Ole, HDB.Sql, Arr2D, True)
            ReDim Preserve Arr2D(UBound(Arr2D, 1), 4)


            For i = 1 To BDT.Strm.n Step 1

                If InStr(BDT.Strm.ID(i), "&PZ") > 0 _
                 Then Continue For

                Dim p3 As String = ""
                Dim PrevHID As Integer = 0

                Tag = GetStrmSymbol(i)

                ' j < 0 means the stream has no HIST3 row for this date, so one is inserted
                ' instead of updated.
                j = GetArrayIdx(0, CStr(i), Arr2D, 1)

                If j < 0 Then

                    ' insert missing record

                    ' see if primary record is present
                    p3 = GetInsertHistSQL(Tag, i, BDT.Strm.ID(i), 0, "")
                    PrevHID = 0
                    ' The primary insert's result is ignored, since the counter lookup that
                    ' follows decides whether the comment row can be linked.
                    If ExecuteDML(HDB.Ole, p3, False) = False Then
                    End If

                    ' GetHistVarCounter reuses the open connection; a counter of 0 leaves this
                    ' stream without a comment row.
                    PrevHID = GetHistVarCounter(Tag, i, 0)

                    If PrevHID > 0 Then

                        p3 = GetInsertHist3SQL(PrevHID, dtmDtm1, BDT.Strm.Comm(i))

                        If ExecuteDML(HDB.Ole, p3, False) = False Then
                            ErrBeep()
                        End If

                    End If

                    Continue For

                End If

                ' Example: for stream 7 the row found must hold 7 in column 1 after Val; otherwise
                ' the stream is skipped.
                If CInt(Val(Arr2D(j, 1))) <> i Then Continue For

                If Tag = Arr2D(j, 0) Then

                    ' The trimmed comment is compared with column 4 so that unchanged comments
                    ' cause no update; column 3 gives the history id used by the update.
                    Dim Adj As String = (BDT.Strm.Comm(i) & "").Trim()

                    If Adj = Arr2D(j, 4) Then
                        Continue For
                    End If

                    PrevHID = CInt(Val(Arr2D(j, 3)))
                    p3 = GetUpdateHist3SQL(PrevHID, dtmDtm1, Adj)
                    If ExecuteDML(HDB.Ole, p3, False) = False _
                     Then ErrBeep() : Continue For

                Else

                    ' A tag mismatch only beeps; the stored comment for that stream is left as it
                    ' is.
                    ErrBeep()

                End If

            Next

        End If


        CloseHistory(True)


    End Sub

End Module
End Namespace
