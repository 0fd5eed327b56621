' Creates and maintains file-based tables through OleDb: dBase tables whose columns follow a
' per-source layout and time basis, Excel worksheet tables, and Access files that are compacted,
' rebuilt or emptied. The per-source settings come from the src arrays at index IdxS: FMT selects
' a flat date/tag/value layout (0) or a wide row of period columns (1), BASIS selects the period,
' VTP selects the value type. SQL runs through ExecuteSQL/ExecuteDML and scalar reads through
' ReadScalar, with the wait cursor set before the work and reset afterwards. The variants database
' is rebuilt by reading its two tables into string arrays, backing up and recreating the file,
' then reinserting the rows one by one.
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop


Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M13_Files
Imports Torlafen.Net.M15_XLSreport
Imports Torlafen.Net.M28_Base3
Imports Torlafen.Net.M29_SQL
Imports Torlafen.Net.M58_History
Imports Torlafen.Net.M59_Variant
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2
Imports Torlafen.Net.M98_ADONET
Imports Oracle.ManagedDataAccess.Client
Imports Torlafen.Net.M32_Base7
Imports Torlafen.Net.M60_Const

Namespace Torlafen.Net
Partial Module M24_Base

    ''' <summary>
    ''' Creates the table and then its index, returning True on success; the index is on the
    ''' bracketed tag column for the flat layout and on CISLO otherwise.
    ''' </summary>
    Public Function IsDbfTableCreated(IdxS As Integer, Datum As Date, strPath As String, strTab As String, Dbs As OleDbConnection) As Boolean
        ' An error in either create call jumps to ErrHand; if Resume_AfterError answers True,
        ' execution continues after the failing statement and can still reach Return True.
        On Error GoTo ErrHand
        CursorWait2Current()

        CreateDbfTable(Dbs, IdxS, Datum, strTab)
        If src.FMT(IdxS) = 0 Then
            CreateDbfTableIdx(Dbs, strTab, "[" & src.TCOL(IdxS) & "]")
        Else
            CreateDbfTableIdx(Dbs, strTab, "CISLO")
        End If

        CursorDefault2Current()
        Return True

' Without a resume the function ends here, leaving its default result False.
ErrHand:
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        Dbs = Nothing
        CursorDefault2Current()
    End Function

    ''' <summary>
    ''' Builds the CREATE TABLE column list. FMT 0 gives three columns (date, 32-character tag,
    ''' double value). FMT 1 gives CISLO, one column per period of the chosen BASIS, then four
    ''' trailing text columns.
    ''' </summary>
    Public Sub CreateDbfTable(cnn As OleDbConnection, IdxS As Integer, Datum As Date, strTab As String)
        Dim strCol As String = ""
        Dim strZsql As String = ""
        Dim typeZ As String = ""
        ' Period columns are 12-character strings unless VTP is "N", which makes them doubles.
        If src.FMT(IdxS) = 1 Then
            typeZ = "string(12)"
            If src.VTP(IdxS) = "N" Then typeZ = "double"
            strCol = "CISLO string(12),"
        End If

        Dim i As Integer

        If src.FMT(IdxS) = 0 Then
            strCol = "[" & src.DCOL(IdxS) & "] date,[" & src.TCOL(IdxS) & "] string(32),[" & src.VCOL(IdxS) & "] double "
        ElseIf src.BASIS(IdxS) = 0 Then
            ' One column per day, D01 up to the day count that GetMonthDays returns for Datum; for
            ' a 30-day result the columns are D01..D30.
            Dim ZDAY As Integer = GetMonthDays(Datum)
            For i = 1 To ZDAY
                strCol = strCol & "D" & Format(i, "00") & " " & typeZ & ","
            Next i
        ElseIf src.BASIS(IdxS) = 1 Then
            ' Hourly basis: 24 columns H01..H24.
            For i = 1 To 24
                strCol = strCol & "H" & Format(i, "00") & " " & typeZ & ","
            Next i
        ElseIf src.BASIS(IdxS) = 2 Then
            ' Half-hour basis, with i counting minutes: 48 columns, each labelled by the end of
            ' its interval. For i=30 the label is H_00_30, for i=90 it is H_01_30, and the last,
            ' i=1440, gives H_24_00.
            For i = 30 To 1440 Step 30
                strCol = strCol & "H_" & Format(i \ 60, "00") & "_" & Format(i Mod 60, "00") & " " & typeZ & ","
            Next i
        ElseIf src.BASIS(IdxS) = 3 Then

        ElseIf src.BASIS(IdxS) = 4 Then
            ' Six-minute basis: 240 columns from M_00_06 to M_24_00. For i=66, the hour part is
            ' 66\60=1 and the minute part is 66 Mod 60=6, giving M_01_06.
            For i = 6 To 1440 Step 6
                strCol = strCol & "M_" & Format(i \ 60, "00") & "_" & Format(i Mod 60, "00") & " " & typeZ & ","
            Next i
        End If

        ' Every period column is followed by a comma, so these trailing columns close the list.
        ' The FMT 0 list needs no closing part.
        If src.FMT(IdxS) = 1 Then strCol = strCol & "T string(24),RRMMDD string(6),REZERVA string(12),Y string(1)"

        strZsql = "CREATE TABLE " & strTab & " (" & strCol & ") "
        ExecuteSQL(cnn, strZsql)
    End Sub

    ''' <summary>
    ''' Creates a worksheet table with a text date column, a text tag column and a double value
    ''' column. The flat layout takes the tag and value column names from the source; other layouts
    ''' use the fixed names TAGNAME and TAGVALUE.
    ''' </summary>
    Function IsExcelSheetCreated(IdxS As Integer, strTab As String, ByRef cnn As OleDbConnection) As Boolean
        On Error GoTo ErrHand
        CursorWait2Current()

        Dim strCol As String = ""
        Dim strZsql As String = ""
        Dim ValueCol As String = ""
        Dim sTCOL, sVCOL As String
        ' The sheet name is passed through MinusChar with "$" and trimmed before it is bracketed
        ' into CREATE TABLE, because OleDb names Excel worksheet tables with a trailing "$".
        strTab = Trim(MinusChar(strTab, "$"))
        sTCOL = src.DCOL(IdxS)
        If src.FMT(IdxS) = 0 Then
            ValueCol = src.TCOL(IdxS)
            sVCOL = src.VCOL(IdxS)
        Else
            ValueCol = "TAGNAME"
            sVCOL = "TAGVALUE"
        End If

        strCol = "[" & sTCOL & "] text,[" & ValueCol & "] text,[" & sVCOL & "] double "

        strZsql = "CREATE TABLE [" & strTab & "] (" & strCol & ") "
        ExecuteSQL(cnn, strZsql)        'OleDb

        CursorDefault2Current()
        Return True

' Same error rule as IsDbfTableCreated: the result stays False unless Resume_AfterError resumes
' the code.
ErrHand:
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        cnn = Nothing
        CursorDefault2Current()
    End Function


    ''' <summary>
    ''' Inserts "_" and the piece before the file extension. If BaseExt yields ".xls" for
    ''' "report.xls" and the piece is "Sheet1$", the result is "report_Sheet1.xls".
    ''' </summary>
    Function EnhanceFileName(strOldName As String, strNewPiece As String) As String
        strOldName = Trim(strOldName)
        strNewPiece = MinusChar(strNewPiece, "$")
        Dim strZ As String
        strZ = BaseExt(strOldName)
        Dim strB1 As String = Left(strOldName, Len(strOldName) - Len(strZ))
        EnhanceFileName = strB1 & "_" & strNewPiece & strZ
    End Function

    ''' <summary>
    ''' Returns True only if ExecuteSQL raises no error. On failure, and when ShowErr is set, it
    ''' shows message 363 followed by the SQL, or message 364 when the SQL is empty. In both cases
    ''' it restores the cursor saved by StoreCursor and returns False.
    ''' </summary>
    Function Execute_INServer(cnn As OleDbConnection, strSQL As String, Optional ShowErr As Boolean = True) As Boolean
        On Error GoTo ErrHand
        StoreCursor()
        CursorWait2Current()
        ExecuteSQL(cnn, strSQL)
        RestoreCursor()
        Execute_INServer = True
        Exit Function

ErrHand:
        If ShowErr Then
            CursorDefault2Current()
            If strSQL <> "" Then
                ShowErrorVBW("Execute_INServer", Msg(363, 0) & vbNewLine & strSQL)
            Else
                ShowErrorVBW("Execute_INServer", Msg(364, -1))
            End If
        End If
        RestoreCursor()
    End Function

    Function IsExcelSourceUpdated(ByRef Dtb As OleDbConnection) As Boolean
        ' Excel sources (SRC 4) with a blank value column are switched from the flat layout to FMT
        ' 1.
        Dim SqlCmd As String = "UPDATE SOURCES SET FMT=1 WHERE SRC = 4 AND FMT = 0 AND TRIM(VCOL) = '' "
        IsExcelSourceUpdated = ExecuteDML(Dtb, SqlCmd, False)
    End Function

    Sub FileToArray(ThePath As String, FileNm As String, strSQL As String, ByRef Array2D(,) As String)
        ' The array is reset to a single empty cell first, so a missing file leaves the caller
        ' with a 1x1 array.
        ReDim Array2D(0, 0)
        If Not FilePresent(ThePath & FileNm) Then Exit Sub

        ' The upper-case extension without its dot selects the connection type; "data.dbf" yields
        ' "DBF".
        Dim ExtF As String = Path.GetExtension(ThePath & FileNm).ToUpper.Substring(1)
        Dim DtbOle As OleDbConnection = GetOleDbConnection(ExtF, ThePath & FileNm, "", "", "", Nothing)
        ReadArray(DtbOle, strSQL, Array2D, True)
        DtbOle.Dispose()
    End Sub

    ''' <summary>
    ''' Success is True only for a non-empty value. An empty value, a missing row and a failed query
    ''' all return "", and only a failure is logged with the SQL and the error text.
    ''' </summary>
    Function RetrieveStrValue(ByRef cnn As OleDbConnection, strSQL As String, blnShowError As Boolean, ByRef Success As Boolean) As String
        'SQL As string value
        Dim Rtrv As String = ""
        Dim strError As String = ""
        StoreCursor()
        CursorWait2Current()

        Success = False

        Dim StrVal As String = ""
        If strSQL = "" Then
            If blnShowError Then ShowError(Msg(364, -1), "RetrieveStrValue")
            SaveDebug("RetrieveStrValue:" & vbNewLine & "Error: """ & Msg(364, -1) & """")
            Return ""
        End If
        ReadScalar(cnn, strSQL, StrVal, strError)

        If StrVal <> "" Then
            Rtrv = StrVal & ""
            Success = True
        End If

        ' The error is shown only when blnShowError is set, but it is written to the debug log in
        ' every case where strError is filled.
        If strError <> "" Then
            If blnShowError Then
                CursorDefault2Current()
                ShowError(Msg(363, 0) & vbNewLine & strSQL, "RetrieveStrValue")
            End If
            SaveDebug("RetrieveStrValue:" & vbNewLine & "SQL """ & strSQL & """" & vbNewLine & "Error: """ & strError & """")
        End If

        RestoreCursor()
        RetrieveStrValue = Rtrv
    End Function

    ''' <summary>
    ''' Oracle overload with the same rules as the OleDb version; only the connection type given to
    ''' ReadScalar differs.
    ''' </summary>
    Function RetrieveStrValue(ByRef cnnOra As OracleConnection, strSQL As String, blnShowError As Boolean, ByRef Success As Boolean) As String
        'SQL As string value
        Dim Rtrv As String = ""
        Dim strError As String = ""
        StoreCursor()
        CursorWait2Current()

        Success = False

        Dim StrVal As String = ""
        If strSQL = "" Then
            If blnShowError Then ShowError(Msg(364, -1), "RetrieveStrValue")
            SaveDebug("RetrieveStrValue:" & vbNewLine & "Error: """ & Msg(364, -1) & """")
            Return ""
        End If
        ReadScalar(cnnOra, strSQL, StrVal, strError)

        If StrVal <> "" Then
            Rtrv = StrVal & ""
            Success = True
        End If

        If strError <> "" Then
            If blnShowError Then
                CursorDefault2Current()
                ShowError(Msg(363, 0) & vbNewLine & strSQL, "RetrieveStrValue")
            End If
            SaveDebug("RetrieveStrValue:" & vbNewLine & "SQL """ & strSQL & """" & vbNewLine & "Error: """ & strError & """")
        End If

        RestoreCursor()
        RetrieveStrValue = Rtrv
    End Function

    ''' <summary>
    ''' Starts an Access automation instance, opens the file in shared mode and maps its file format
    ''' to a number and a description. Access 2000 maps to 2000 rather than a short number. Any
    ''' format not listed is reported as 12.
    ''' </summary>
    Function WhichJetVersion(mdbPath As String, Optional ByRef AccessDesc As String = "") As Integer
        AccessDesc = ""
        Dim iRc As Integer = 0
        Dim sRc As String = ""

        Dim accApp As New Access.Application       'create instance of app
        Try
        ' If opening fails, the exception leaves the function after Finally, with AccessDesc still
        ' empty.
        accApp.OpenCurrentDatabase(mdbPath, False, "")            'open the database
        Select Case accApp.CurrentProject.FileFormat
            Case Access.AcFileFormat.acFileFormatAccess2
                iRc = 2
                sRc = "Microsoft Access 2"
            Case Access.AcFileFormat.acFileFormatAccess95
                iRc = 7
                sRc = "Microsoft Access 95"
            Case Access.AcFileFormat.acFileFormatAccess97
                iRc = 8
                sRc = "Microsoft Access 97"
            Case Access.AcFileFormat.acFileFormatAccess2000
                iRc = 2000
                sRc = "Microsoft Access 2000"
            Case Access.AcFileFormat.acFileFormatAccess2002
                iRc = 10
                sRc = "Microsoft Access 2002"
            Case Access.AcFileFormat.acFileFormatAccess2007
                iRc = 12
                sRc = "Microsoft Access 2007"
            Case Else
                iRc = 12
                sRc = "Microsoft Access ???"    'We assume 2007
        End Select  '  accApp.CurrentProject.FileFormat
        Finally

        ' Quits without saving and releases the COM object, so no Access process is left running
        ' after the call.
        accApp.Quit(Access.AcQuitOption.acQuitSaveNone)        'close the db
        Marshal.ReleaseComObject(accApp)            'release
        accApp = Nothing
        End Try

        APP_DoEvents()

        AccessDesc = sRc
        Return iRc

    End Function

    '**********************************************************************************************
    Public Sub CompactDtbDAO(FileACCDB As String, compact_file As String, Optional ByRef ErrMess As String = "")
        ' Compacts through DAO into compact_file, then replaces the original with that copy and
        ' deletes it. Any failure is returned in ErrMess instead of being thrown.
        ErrMess = ""
        Try
            If Not File.Exists(FileACCDB) Then
                ErrMess = "Missing file: " & FileACCDB
                Exit Sub
            End If

            Dim file_name = FileACCDB
            Dim dbe As New Access.Dao.DBEngine
            dbe.CompactDatabase(file_name, compact_file)

            ' The original is deleted and replaced only when the compacted copy exists.
            If System.IO.File.Exists(compact_file) Then
                File.Delete(file_name)
                System.IO.File.Copy(compact_file, file_name, True)
                File.Delete(compact_file)
            End If

            APP_DoEvents()
        Catch ex As Exception
            ErrMess = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' The compaction itself is done by IsAccessCompacted; this wrapper adds the existence check
    ''' and the cursor handling around it.
    ''' </summary>
    Sub CompactDtb(strDtbName As String)

        If Not FilePresent(strDtbName) Then Exit Sub

        StoreCursor()
        CursorWait2Current()
        APP_DoEvents()

        Dim blnWasDone As Boolean = IsAccessCompacted(strDtbName)

        RestoreCursor()
        APP_DoEvents()
    End Sub

    ''' <summary>
    ''' Chooses the ACE 16.0 provider with engine type "5" when GetJetType reports ACCDB, and Jet
    ''' 4.0 with engine type "4" otherwise.
    ''' </summary>
    Sub AccessProviderAndEngine(DataSrc As String, ByRef Provider As String, Optional ByRef EngineTp As String = "", Optional ByRef JetVersion As String = "")
        JetVersion = ""
        Dim JetTp As String = GetJetType(DataSrc, JetVersion)

        If JetTp = "ACCDB" Then
            Provider = "Microsoft.ACE.OLEDB.16.0"
            EngineTp = "5"
        Else
            Provider = "Microsoft.Jet.OLEDB.4.0"
            EngineTp = "4"
        End If
    End Sub

    Public Function GetJetType(filePath As String, ByRef JetVersion As String) As String
        ' The result reflects whether ACE 16.0 can open the file, not its extension. An .mdb file
        ' that ACE opens is reported as ACCDB. Any failure, such as a missing file, a missing
        ' provider or a lock, yields MDB with "Jet 3.x".
        Dim connStr As String = "Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & filePath & ";"
        Try
            Using conn As New OleDbConnection(connStr)
                conn.Open()
                conn.Close()
                JetVersion = "Jet 4.0"
                Return "ACCDB"
            End Using
        Catch
            JetVersion = "Jet 3.x"
            Return "MDB"
        Finally
        End Try
    End Function

    'Funkce vždy vytvoří kopii starých Variants.MDB a uloží ji jako Variants.BAK (za všechny předchozí).
    'Pak ale vlastní Variants.MDB vždy vytvoří zcela novou podle nejnovějších promístěných parametrů 
    'uložením prázdné databáze (Empty.ACCDB) se stávající strukturou na Variants.ACCDB
    'Pak postupně připraví zdrojové recordsety podle struktury databáze Variants.MDB před vyrobením
    'nové Variants.MDB se stávjící strukturou
    Public Function IsVari2Updated() As Boolean
        ' The result is False unless the whole rebuild finishes and the variants database is open
        ' again at the end.
        Dim blnOK As Boolean = False
        Dim Dtb As OleDbConnection

        If Not IsVariOpen() Then Return blnOK
        CursorWait2Current()
        Dim VMDB As String = WRK.Path & WRK.JustName & "@V.ACCDB"
        Dim VBAK As String = WRK.Path & WRK.JustName & "@V.BAK"

        On Error GoTo ErrHand
        Dim VariSize As Integer = GetMdbColSize(VDB.Dbs, "VARIANTS2", "VVAL")

        ' A size of 0 means VVAL is missing. Once IsVari2ColAdded adds it as DOUBLE, the size is
        ' taken as 8 bytes.
        If VariSize = 0 Then
            If IsVari2ColAdded(VMDB, "VVAL", "DOUBLE", 0) Then VariSize = 8
        End If

        If VariSize = 0 Then Return blnOK

        Dim Q1Size As Integer = GetColSize(VDB.Dbs, "VARIANTS2", "QNM")
        Dim C1Size As Integer = GetColSize(VDB.Dbs, "VARIANTS2", "CNM")

        ' The rebuild runs only when QNM or CNM is narrower than 16; when both are at least 16,
        ' the function returns True without changing anything.
        If Q1Size < 16 Then
        ElseIf C1Size < 16 Then
        Else
            Return True
        End If

        ' The open variants connection is dropped before the file is read, backed up and deleted.
        VDB.Dbs = Nothing

        Dim SqlCmd(2) As String
        Dim Dst(2) As DataSet

        SqlCmd(1) = "SELECT " & GetVariCols() & " FROM VARIANTS ORDER BY VID "
        SqlCmd(2) = "SELECT " & GetVari2ColsOld() & " FROM VARIANTS2 ORDER BY VID "
        ' GetVari2Cols replaces the older column list once VVAL exists.
        If VariSize > 0 Then SqlCmd(2) = "SELECT " & GetVari2Cols() & " FROM VARIANTS2 ORDER BY VID "

        Dtb = GetOleDbConnection("MDB", VMDB, "", "", "", Nothing)
        ' A table that is not present leaves its dataset Nothing.
        If MdbTabPresent(Dtb, "VARIANTS") Then Dst(1) = GetDataset(Dtb, SqlCmd(1))
        If MdbTabPresent(Dtb, "VARIANTS2") Then Dst(2) = GetDataset(Dtb, SqlCmd(2))

        Dim Var1(,), Var2(,) As String
        ReDim Var1(-1, -1), Var2(-1, -1)

        ' Both tables are copied into string arrays before the file is deleted, because the rows
        ' must be reinserted into the recreated file.
        ReadAllCols(Dst(1), Var1)
        Dst(1).Dispose()
        Dst(1) = Nothing

        ReadAllCols(Dst(2), Var2)
        Dst(2).Dispose()
        Dst(2) = Nothing

        ' The backup must exist before the file is deleted; otherwise the function beeps and
        ' returns False with the old file intact.
        FileBackUp(VMDB, ".BAK")
        If Not FilePresent(VBAK) Then
            ErrBeep()
            Exit Function
        End If
        'V tomto místě mám uloženou kopii předchozího Variants.MDB
        'Odstraním poslední od starého Variants.MDB
        If Dtb IsNot Nothing Then Dtb.Dispose()
        Dtb = Nothing

        KillFile(VMDB)
        If Not FilePresent(VMDB) Then
            ' A new variants file and connection are created only once the old file is gone; Dtb
            ' is then used for all the inserts.
            If Not AreVariantsCreated(Dtb, False) Then Exit Function
        End If

        Dim i, V1, Q1 As Integer
        Dim Qnm1 As String
        Dim V2, Q2, C02 As Integer
        Dim CZ1, Q02, C01, C04, S01, S02, S03, CDP3 As String

        For i = 0 To UBound(Var1)
            ' An empty first cell means no rows were read, so no inserts run.
            If Var1(0, 0) = "" Then Exit For
            ' Rows whose first column does not parse to a positive number are skipped; for
            ' example, "" parses to 0 and is skipped.
            V1 = Val(Var1(i, 0))
            If V1 > 0 Then
                Qnm1 = Var1(i, 1)
                Q1 = Val(Var1(i, 2))

                SqlCmd(1) = GetInsertVari_SQL(V1, Qnm1, Q1)
                ' A failed insert only beeps, and the remaining rows are still inserted.
                If Not ExecuteDML(Dtb, SqlCmd(1), False) Then
                    ErrBeep()
                End If
            End If
        Next

        For i = 0 To UBound(Var2)
            If Var2(0, 0) = "" Then Exit For
            V2 = Val(Var2(i, 0))
            If V2 > 0 Then
                Q02 = Var2(i, 1)
                Q2 = Val(Var2(i, 2))
                CZ1 = Var2(i, 3)
                C02 = Val(Var2(i, 4))
                C01 = Var2(i, 5)
                C04 = Var2(i, 6)
                S01 = Var2(i, 7)
                S02 = Var2(i, 8)
                S03 = Var2(i, 9)
                ' CDP3 is the literal text "null" unless the old VARIANTS2 rows have an eleventh
                ' column (index 10), whose value is then used.
                CDP3 = "null"
                If UBound(Var2, 2) > 9 Then CDP3 = Var2(i, 10)
                SqlCmd(2) = GetInsertVari2_SQL(V2, Q02, Q2, CZ1, C02, C01, C04, S01, S02, S03, CDP3)

                If Not ExecuteDML(Dtb, SqlCmd(2), False) Then
                    ErrBeep()
                End If

            End If
        Next

        If Dtb IsNot Nothing Then Dtb.Dispose()
        Dtb = Nothing

        If Not IsVariOpen() Then Return blnOK
        blnOK = True

        CursorDefault2Current()
        Return blnOK

ErrHand:
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
        Dtb = Nothing
        CursorDefault2Current()

    End Function

    ''' <summary>
    ''' Returns True when the column already exists or is added. Empty arguments default to VVAL and
    ''' DOUBLE. Any exception gives False, and Finally releases the connection and resets the
    ''' cursor.
    ''' </summary>
    Public Function IsVari2ColAdded(VariantsMDB As String, strCol As String, strType As String, Optional intSize As Integer = 0) As Boolean
        Dim blnOK As Boolean = True
        Dim variDB As OleDbConnection = Nothing

        Try
            CursorWait2Current()
            variDB = GetOleDbConnection("MDB", VariantsMDB, "", "", "", Nothing)

            If strCol = "" Then strCol = "VVAL"
            If strType = "" Then strType = "DOUBLE"

            If Not DoesColumnExist(variDB, "VARIANTS2", strCol) Then
                blnOK = IsAccessColumnAdded(VariantsMDB, "VARIANTS2", strCol, strType, intSize)
            End If

        Catch ex As Exception
            blnOK = False
        Finally
            If variDB IsNot Nothing Then variDB.Dispose()
            variDB = Nothing
            CursorDefault2Current()
        End Try

        IsVari2ColAdded = blnOK
    End Function

    ''' <summary>
    ''' Copies the Empty.ACCDB template from the configuration folder to dbPath. If the template is
    ''' missing, it is first built from TEMP_HST.ACCDB, and dbPath is written only when that
    ''' succeeds.
    ''' </summary>
    Public Sub CreateEmptyAccess(dbPath As String)

        ' Cesta k šabloně prázdné databáze
        Dim templatePath As String = PathTo.Conf & "Empty.ACCDB"
        Dim blnExist As Boolean = FilePresent(templatePath)

        If Not blnExist Then
            Dim TempHstPath As String = PathTo.Conf & "TEMP_HST.ACCDB"
            CreateEmptyAccess(TempHstPath, blnExist, "")
        End If

        ' Zkopíruje šablonu do nového souboru
        If blnExist Then File.Copy(templatePath, dbPath, True)
    End Sub

    ''' <summary>
    ''' Overwrites Empty.ACCDB with a copy of srcPath, then drops the tables of that copy. ErrMess
    ''' carries the success text as well as any exception message.
    ''' </summary>
    Public Sub CreateEmptyAccess(srcPath As String, ByRef blnSuccess As Boolean, Optional ByRef ErrMess As String = "")
        blnSuccess = False
        ErrMess = ""
        ' Cesta k prázdné databázi
        If Not File.Exists(srcPath) Then
            ErrMess = "Zdrojový soubor nenalezen!"
            Exit Sub
        End If
        Dim dbPath As String = PathTo.Conf & "Empty.ACCDB"
        File.Copy(srcPath, dbPath, True)
        Dim cleaned(0) As String
        Dim removed As Integer = -1

        Dim connStr As String = "Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & dbPath & ";"

        Try
            Using conn As New OleDbConnection(connStr)
                conn.Open()

                ' 1) Smazání všech uživatelských tabulek
                Dim schema As DataTable = conn.GetSchema("Tables")
                For Each row As DataRow In schema.Rows
                    If row("TABLE_TYPE").ToString() = "TABLE" Then
                        Dim tableName As String = row("TABLE_NAME").ToString()

                        ' Pokus o smazání tabulky
                        Dim deleteSql As String = $"DROP TABLE [{tableName}];"
                        ExecuteDML(conn, deleteSql, True)
                        If tableName.StartsWith("MSys") Then removed += 1

                    End If

                Next
                ErrMess = "Prázdná databáze vytvořena."
                conn.Close()
                conn.Dispose()
                ' Success is set after the loop has finished; an exception thrown while opening or
                ' dropping leaves it False and puts the message in ErrMess.
                blnSuccess = True
            End Using
        Catch ex As Exception
            blnSuccess = False
            ErrMess = ex.Message
        End Try


    End Sub


End Module
End Namespace
