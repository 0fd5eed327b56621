' Reads the unit text of a measured tag from several kinds of import source, and rewrites the
' import references stored in tasks. Each unit reader returns its result through strMUnit and
' blnSuccess. Most of them check that the source at index Idx in src is open, then build a SELECT
' from the src column and table settings: either a unit column in the tag table, or a unit column
' joined in from a unit table. RetrieveStrValue runs that query. UpdateImportParams loads task
' files one by one into the shared WRK, src, TRG and BDT state, lets UpdateImportParams2 swap
' source IDs and tag names in every ImpRef, saves each file, and restores the earlier state.
Namespace Torlafen.Net
Partial Module M54_Import


    ''' <summary>
    ''' Outputs are cleared first, so a closed source or a missing table returns an empty unit with
    ''' blnSuccess False. The direct column UCOLT of the tag table is preferred; the joined UCOLU
    ''' form is used only when no SQL came from it.
    ''' </summary>
    Public Sub ReadAccessUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

        Dim strSql As String = ""

        strMUnit = ""
        blnSuccess = False

        If Not (IsAccessOpen(Idx)) Then
            Exit Sub
        End If

        If src.UCOLT(Idx) <> "" Then
            If MdbTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                ' Single quotes in the tag are doubled, so a tag A'1 is matched by the literal
                ' 'A''1'.
                strSql = "SELECT [" + src.UCOLT(Idx) + "] FROM " + src.TTAB(Idx) + " WHERE " + src.TCOLT(Idx) + "='" + Replace(strTag, "'", "''") + "' "
            End If
        End If

        ' The join form needs both the tag table and the unit table to exist; otherwise strSql
        ' stays empty and the sub exits below.
        If strSql = "" And src.UCOLU(Idx) <> "" Then
            If MdbTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                If MdbTabPresent(src.Ole(Idx), src.UTAB(Idx)) Then
                    ' The LEFT OUTER JOIN on UKCOLT=UKCOLU keeps the tag row even when no unit row
                    ' matches it.
                    strSql = "SELECT [" + src.UCOLU(Idx) + "] FROM " + src.TTAB(Idx) + " LEFT OUTER JOIN " & src.UTAB(Idx) + _
                             " ON " & src.TTAB(Idx) & "." + src.UKCOLT(Idx) & "=" & src.UTAB(Idx) & "." & src.UKCOLU(Idx) + _
                             " WHERE " & src.TCOLT(Idx) & "='" + Replace(strTag, "'", "''") + "' "
                End If
            End If
        End If

        If strSql = "" Then Exit Sub

        ' RetrieveStrValue is the only place blnSuccess can become True here.
        strMUnit = RetrieveStrValue(src.Ole(Idx), strSql, False, blnSuccess)

    End Sub


    ''' <summary>
    ''' Looks the unit up first in a matrix from ReadExcelUnitsViaSQLite, with the tag in column 0
    ''' and the unit in column 1. The sheet is queried over OLE DB only when that read fails.
    ''' </summary>
    Public Sub ReadExcelUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

        Dim strSql, strSh As String
        Dim aDBMatrix(,) As String = New String(-1, -1) {}
        Dim iMatrRowIdx As Integer

        strMUnit = ""
        blnSuccess = False

        If Trim(src.TTAB(Idx)) = "" Then Exit Sub
        If src.FMT(Idx) Then Exit Sub         'read units from disk files only

        ReadExcelUnitsViaSQLite(Idx, aDBMatrix, blnSuccess)
        If blnSuccess = True Then
            ' If the tag is not found (-1), the unit stays empty but blnSuccess stays True from
            ' the matrix read, and the OLE DB path is not tried.
            iMatrRowIdx = GetMatrixRowIdx(0, strTag, aDBMatrix, 0)
            If iMatrRowIdx > -1 Then
                strMUnit = aDBMatrix(iMatrRowIdx, 1)
            End If
            Exit Sub
        End If

        If Not (IsExcelOpen(Idx)) Then
            Exit Sub
        End If

        ' OLE DB addresses worksheets with a trailing $, which PlusChar supplies on the table
        ' name.
        strSh = PlusChar(src.TTAB(Idx), "$")

        If Not (XlsSheetPresent(src.Ole(Idx), strSh)) Then
            Exit Sub
        End If

        ' Excel sources offer only the direct UCOLT form; there is no join to a unit table here.
        strSql = "SELECT [" + src.UCOLT(Idx) + "] FROM [" + strSh + "] WHERE " & src.TCOLT(Idx) & "='" + Replace(strTag, "'", "''") + "' ORDER BY [" & src.TCOLT(Idx) & "] "
        strMUnit = RetrieveStrValue(src.Ole(Idx), strSql, False, blnSuccess)

    End Sub


    ''' <summary>
    ''' The outputs are cleared only after the open check, so a closed source returns with strMUnit
    ''' and blnSuccess as the caller passed them. UCOLT takes priority over UCOLU, and table
    ''' presence is not checked.
    ''' </summary>
    Public Sub ReadDBFUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

        Dim strSql, strConnStr As String

        strSql = ""
        strConnStr = ""

        strConnStr = src.Cnn(Idx)

        If Not (IsDbfOpen(Idx, strConnStr)) Then
            Exit Sub
        End If

        strMUnit = ""
        blnSuccess = False

        If src.UCOLT(Idx) <> "" Then
            strSql = "SELECT [" + src.UCOLT(Idx) + "] FROM " + src.TTAB(Idx) + " WHERE " + src.TCOLT(Idx) + "='" + Replace(strTag, "'", "''") + "' "
        ElseIf src.UCOLU(Idx) <> "" Then
            strSql = "SELECT [" + src.UCOLU(Idx) + "] FROM " + src.TTAB(Idx) + " LEFT OUTER JOIN " + src.UTAB(Idx) + _
                     " ON " + src.TTAB(Idx) + "." + src.UKCOLT(Idx) + "=" + src.UTAB(Idx) + "." + src.UKCOLU(Idx) + _
                     " WHERE " + src.TCOLT(Idx) + "='" + Replace(strTag, "'", "''") + "' "
        End If

        strMUnit = RetrieveStrValue(src.Ole(Idx), strSql, False, blnSuccess)

    End Sub


    ''' <summary>
    ''' This reader always uses the join form through UCOLU and UTAB, and UCOLT is not consulted. A
    ''' blank tag returns with cleared outputs.
    ''' </summary>
    Public Sub ReadINServerUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

        Dim strSql As String = ""

        If Not (IsSQLServerOpen(Idx, "", "")) Then
            Exit Sub
        End If

        strMUnit = ""
        blnSuccess = False

        If Trim(strTag) = "" Then
            Exit Sub
        End If

        strSql = "SELECT " & src.UCOLU(Idx) & " FROM " & src.TTAB(Idx) & " LEFT OUTER JOIN " & src.UTAB(Idx) & _
                 " ON " & src.TTAB(Idx) & "." & src.UKCOLT(Idx) & "=" & src.UTAB(Idx) & "." & src.UKCOLU(Idx) & _
                 " WHERE " & src.TCOLT(Idx) & "='" & Replace(strTag, "'", "''") & "' "

        strMUnit = RetrieveStrValue(src.Ole(Idx), strSql, False, blnSuccess)

    End Sub


    ''' <summary>
    ''' The unit comes from the point definition, not from SQL. The trimmed tag is resolved to a
    ''' point number, 0 meaning not found, and success means a non-empty unit string.
    ''' </summary>
    Public Sub ReadPIServerUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

        Dim iPoint As Integer

        strMUnit = ""
        blnSuccess = False

        If Trim(strTag) = "" Then Exit Sub

        If Not (IsValidPIServer(Nothing, Idx, "", "RCN7")) Then
            Exit Sub
        End If

        strTag = Trim(strTag)
        iPoint = GetPointNumber(strTag)
        If iPoint = 0 Then Exit Sub

        strMUnit = GetEngUnitString(iPoint)
        blnSuccess = (strMUnit <> "")

    End Sub


    ''' <summary>
    ''' Same two-stage choice as ReadAccessUnit, with presence checks through MySqlTabPresent.
    ''' Column names are not bracketed, and the outputs are cleared only after the open check.
    ''' </summary>
    Public Sub ReadMySQLServerUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

        Dim strSql As String
        strSql = ""

        If Not (IsMySQLServerOpen(Idx)) Then
            Exit Sub
        End If

        strMUnit = ""
        blnSuccess = False

        If src.UCOLT(Idx) <> "" Then
            If MySqlTabPresent(src.Ole(Idx), src.TTAB(Idx), "") Then
                strSql = "SELECT " + src.UCOLT(Idx) + " FROM " + src.TTAB(Idx) + " WHERE " + src.TCOLT(Idx) + "='" + Replace(strTag, "'", "''") + "' "
            End If
        End If

        If strSql = "" And src.UCOLU(Idx) <> "" Then
            If MySqlTabPresent(src.Ole(Idx), src.TTAB(Idx), "") Then
                If MySqlTabPresent(src.Ole(Idx), src.UTAB(Idx), "") Then
                    strSql = "SELECT " + src.UCOLU(Idx) + " FROM " + src.TTAB(Idx) + " LEFT OUTER JOIN " + src.UTAB(Idx) + _
                             " ON " + src.TTAB(Idx) + "." + src.UKCOLT(Idx) + "=" + src.UTAB(Idx) + "." + src.UKCOLU(Idx) + _
                             " WHERE " + src.TCOLT(Idx) + "='" + Replace(strTag, "'", "''") + "' "
                End If
            End If
        End If

        If strSql = "" Then
            Exit Sub
        End If

        strMUnit = RetrieveStrValue(src.Ole(Idx), strSql, False, blnSuccess)

    End Sub


    ''' <summary>
    ''' Renames a source ID without touching tag names. The empty book arguments make
    ''' ReadTagNamesFromExcel return an empty mapping, so UpdateImportParams2 skips tag replacement.
    ''' </summary>
    Public Function UpdateImportSource(ByVal TaskPath As String, ByVal JustName As String, _
                                       ByVal OldSrcID As String, ByVal NewSrcID As String) As Integer

        Dim aMisTagNm() As String = {}

        Return UpdateImportParams(TaskPath, JustName, OldSrcID, NewSrcID, "", "", "", "", "", aMisTagNm)

    End Function

    ''' <summary>
    ''' Replaces tag names using the OldColumn/NewColumn pair of the given sheet. NewSrcID is empty,
    ''' so UpdateImportParams2 sets it to OldSrcID and source IDs stay as they are.
    ''' </summary>
    Public Function UpdateImportTags(ByVal TaskPath As String, ByVal JustName As String, _
                                     ByVal SrcID As String, ByVal BookPath As String, ByVal JustBook As String, ByVal SheetNm As String, _
                                     ByVal OldColumn As String, ByVal NewColumn As String) As Integer

        Dim aMisTagNm() As String = {}

        Return UpdateImportParams(TaskPath, JustName, SrcID, "", BookPath, JustBook, SheetNm, OldColumn, NewColumn, aMisTagNm)

    End Function

    ''' <summary>
    ''' Applies UpdateImportParams2 to one named task or to every .BDT file in TaskPath. WRK, src
    ''' and TRG are cloned before the loop and restored after it, because each Task_Load overwrites
    ''' them. The return value is the ErrCode of the last task that failed, else the default 0.
    ''' </summary>
    Public Function UpdateImportParams(ByVal TaskPath As String, ByVal JustName As String, _
                                       ByVal OldSrcID As String, ByVal NewSrcID As String, _
                                       ByVal BookPath As String, ByVal JustBook As String, ByVal SheetNm As String, _
                                       ByVal OldColumn As String, ByVal NewColumn As String, ByVal MisTagNm() As String) As Integer

        Dim DirCnt As Integer
        Dim CurrWrk, ErrCode As Integer
        Dim WrkSave As TypeWRK
        Dim SrcSave As TypeSRC
        Dim TrgSave As TypeTRG
        Dim Result, IsCurrTask As Boolean

        ' An empty path means the default task folder; an empty name below means every .BDT file
        ' in it.
        ' Names keep their letter case for the file system (it may tell case); the comparisons
        ' below are in upper case.
        TaskPath = Trim(TaskPath)
        If TaskPath = "" Then
            TaskPath = PathTo.Task
        End If

        TaskPath = SlashAddition(TaskPath)

        JustName = Trim(JustName)
        If JustName = "" Then
            JustName = "*"
        End If

        WrkSave = CloneObj(WRK)
        SrcSave = CloneObj(src)
        TrgSave = CloneObj(TRG)

        Dim OldTagNm(0), NewTagNm(0) As String
        ' The mapping is read once and shared by every task in the loop.
        ReadTagNamesFromExcel(BookPath, JustBook, SheetNm, OldColumn, NewColumn, OldTagNm, NewTagNm)

        Dim aFiles(0) As String

        If JustName = "*" Then
            ' The loop reads from index 1, as in the single-file branch, where element 0 stays
            ' empty.
            ObsahDir(TaskPath, "*.BDT", aFiles, 0)
            IsCurrTask = False
        Else
            ReDim aFiles(1)
            aFiles(1) = JustName
            ' True only when a single name is given and it matches the loaded task; the input is
            ' upper-cased, and the WRK fields are compared as stored. That task is then edited in
            ' memory, without Task_Load or BDT_Save.
            IsCurrTask = ((UCase(TaskPath) = WRK.Path) And (UCase(JustName) = WRK.JustName))
        End If

        ' Task_Load and BDT_Save get no file argument from the loop beyond the name set on WRK, so
        ' WRK must describe the file before each call.
        WRK.Path = TaskPath
        WRK.Ext = ".BDT"

        DirCnt = UBound(aFiles)

        For CurrWrk = 1 To DirCnt

            WRK.JustName = BaseName(aFiles(CurrWrk))

            ' Sources and targets from the previous task are closed before the next one is loaded.
            CloseSources()
            CloseTargets()

            If IsCurrTask Then
                Result = True
            Else
                Result = Task_Load()
            End If

            If Result Then
                ErrCode = UpdateImportParams2(OldSrcID, NewSrcID, OldTagNm, NewTagNm, MisTagNm)
                If ErrCode = 0 Then
                    If Not IsCurrTask Then
                        ' The .GRT file of the same name is deleted only when the save succeeds.
                        If BDT_Save(WRK.Path + WRK.JustName + ".BDT") Then
                            KillFile(WRK.Path + WRK.JustName + ".GRT")
                        End If
                    End If
                Else
                    ' A failure does not stop the loop; later tasks are still processed, and the
                    ' last error code is the one returned.
                    UpdateImportParams = ErrCode
                End If
            End If

        Next CurrWrk

        WRK = CloneObj(WrkSave)
        src = CloneObj(SrcSave)
        TRG = CloneObj(TrgSave)

        ' If a task was loaded before the call (the restored WRK.JustName is not empty), it is
        ' reloaded from disk because the loop replaced BDT. In the current-task case BDT was
        ' edited in place and needs no reload.
        If WRK.JustName <> "" And Not (IsCurrTask) Then
            If Not (Task_Load()) Then
                ErrBeep()
            End If
        Else
            If Not (IsCurrTask) Then
                BDT = CloneObj(BDT_Init)
                GUI = CloneObj(GUI_Init)
            End If
        End If

    End Function

    ''' <summary>
    ''' Changes the unit text of import references from OldUnit to NewUnit. The comparison ignores
    ''' case, and NewUnit is written upper-cased. RetrieveITagParams supplies parallel arrays with
    ''' one entry per imported variable, indexed from 0.
    ''' </summary>
    Public Function UpdateImportUnit(ByVal OldUnit As String, ByVal NewUnit As String) As Integer

        Dim k, iRet, NumVar As Integer

        Dim aITagNm(-1) As String
        Dim aSrcID(-1), aVarTP(-1), aTp(-1) As String
        Dim aRatePos(-1), aConcPos(-1) As Integer
        Dim aMValue(-1), aRValue(-1), aEValue(-1) As Double
        Dim aMUnit(-1), aMinVal(-1), aLastVal(-1), aMasterTag(-1) As String
        Dim ImpStr, VarType, TheUnit, AuxType As String

        iRet = RetrieveITagParams(aSrcID, aITagNm, aRatePos, aConcPos, aVarTP, aTp, aMValue, aRValue, aEValue, aMUnit, False, aMinVal, aLastVal, aMasterTag)

        ' Element 0 is read before the loop, so the arrays must hold at least one entry. A blank
        ' first source ID, or return code 5, yields 5.
        If Trim(aSrcID(0)) = "" Or iRet = 5 Then
            UpdateImportUnit = 5
            Exit Function
        End If

        ImpStr = ""
        TheUnit = OldUnit
        AuxType = ""
        VarType = GetVarType(TheUnit, AuxType)

        ' Upper-casing happens after GetVarType has seen the original spelling.
        OldUnit = OldUnit.ToUpper
        NewUnit = NewUnit.ToUpper

        ' Example: three imported variables give an upper bound of 2, so k runs 0 to 2 across all
        ' the parallel arrays.
        NumVar = aMUnit.GetUpperBound(0)

        For k = 0 To NumVar
            ' Example: OldUnit kg/h matches a stored KG/H, and the reference is repacked with the
            ' upper-cased NewUnit; source, tag and the other fields are kept.
            If OldUnit = aMUnit(k).ToUpper Then
                ' ConcPos 0 marks a variable stored under its own type; any other ConcPos stores
                ' the reference as that component "C" of the stream at RatePos.
                Select Case aConcPos(k)
                    Case 0
                        ImpStr = IMP_Pack(aSrcID(k), aITagNm(k), NewUnit, aMinVal(k), aLastVal(k), aMasterTag(k))
                        SetVarImpRef(aVarTP(k), aRatePos(k), 0, ImpStr)
                    Case Else
                        ImpStr = IMP_Pack(aSrcID(k), aITagNm(k), NewUnit, aMinVal(k), aLastVal(k), aMasterTag(k))
                        SetVarImpRef("C", aRatePos(k), aConcPos(k), ImpStr)
                End Select
            End If
        Next k

    End Function

    ''' <summary>
    ''' Both arrays are reset to one empty element first, so any early exit leaves OldTagNm(0)
    ''' empty, which UpdateImportParams2 reads as no tag replacement.
    ''' </summary>
    Public Sub ReadTagNamesFromExcel(ByVal BookPath As String, ByVal JustBook As String, ByVal SheetNm As String, _
                                     ByVal OldColumn As String, ByVal NewColumn As String, _
                                     ByRef OldTagNm() As String, ByRef NewTagNm() As String)

        Dim i As Integer
        Dim strSql, strFullBook, strSh As String
        Dim aDBMatrix(,) As String = New String(-1, -1) {}

        strSql = ""
        strFullBook = ""
        strSh = ""

        ReDim OldTagNm(0)
        ReDim NewTagNm(0)

        If Trim(BookPath) = "" Then Exit Sub

        If Trim(JustBook) = "" Then Exit Sub

        ' Extensions are tried in a fixed order; if none exists, strFullBook ends in .XLSM and the
        ' FilePresent check below fails.
        strFullBook = BookPath + JustBook + ".XLS"
        If Not (FilePresent(strFullBook)) Then
            strFullBook = BookPath + JustBook + ".XLSX"
            If Not (FilePresent(strFullBook)) Then strFullBook = BookPath + JustBook + ".XLSM"
        End If

        Dim Ole As OleDb.OleDbConnection = Nothing

        If FilePresent(strFullBook) Then
            Ole = GetOleDbConnection("XLS", strFullBook, "", "", "", Nothing)
        End If

        If Ole Is Nothing Then Exit Sub

        strSh = PlusChar(SheetNm, "$")

        If Not (XlsSheetPresent(Ole, strSh)) Then Exit Sub

        ' OldColumn and NewColumn are inserted without brackets, so the caller passes them in a
        ' form the provider accepts.
        strSql = "SELECT " + OldColumn + "," + NewColumn + " FROM " + "[" + strSh + "] "

        ' The book found above is read (.XLS, .XLSX or .XLSM), on the connection already open.
        ReadArray(Ole, strSql, aDBMatrix, True)

        ' An empty first cell is taken as an empty sheet; otherwise column 0 gives old names and
        ' column 1 new names, row for row, from index 1 (UpdateImportParams2 looks names up from 1);
        ' entry 0 repeats the first row and only tells that a mapping exists.
        If aDBMatrix(0, 0) <> "" Then
            ' Example: three data rows give UBound 2, so arrays of size 4 (0 to 3), rows copied to
            ' 1 to 3, and entry 0 then copied from entry 1.
            ReDim OldTagNm(UBound(aDBMatrix) + 1)
            ReDim NewTagNm(UBound(aDBMatrix) + 1)
            For i = 0 To UBound(aDBMatrix)
                NewTagNm(i + 1) = aDBMatrix(i, 1)
                OldTagNm(i + 1) = aDBMatrix(i, 0)
            Next i
            OldTagNm(0) = OldTagNm(1) : NewTagNm(0) = NewTagNm(1)
        End If

        Ole = Nothing

    End Sub

    ''' <summary>
    ''' Fills Vect with the column names of a sheet, trying the same extensions as
    ''' ReadTagNamesFromExcel. Vect is reset to one element first, and it is left in that state when
    ''' the book, connection or sheet is missing.
    ''' </summary>
    Public Sub ReadColNamesFromExcel(ByVal BookPath As String, ByVal JustBook As String, ByVal SheetNm As String, _
                                     ByRef Vect() As String)

        Dim strFullBook, strSh As String

        strFullBook = ""
        strSh = ""

        ReDim Vect(0)

        BookPath = Trim(BookPath)
        JustBook = Trim(JustBook)

        If BookPath = "" Then Exit Sub
        If JustBook = "" Then Exit Sub

        strFullBook = BookPath + JustBook + ".XLS"
        If Not (FilePresent(strFullBook)) Then
            strFullBook = BookPath + JustBook + ".XLSX"
            If Not (FilePresent(strFullBook)) Then strFullBook = BookPath + JustBook + ".XLSM"
        End If

        If Not FilePresent(strFullBook) Then Exit Sub

        Dim Ole As OleDb.OleDbConnection = GetOleDbConnection("XLS", strFullBook, "", "", "", Nothing)

        If IsNothing(Ole) Then Exit Sub

        strSh = PlusChar(SheetNm, "$")

        If Not (XlsSheetPresent(Ole, strSh)) Then
            Ole = Nothing
            Exit Sub
        End If

        ReadColumnNames(Ole, strSh, Vect, Nothing)

        Ole = Nothing

    End Sub


    ''' <summary>
    ''' Rewrites the ImpRef of each variable in the loaded BDT: streams, their components, and the
    ''' T, P, X, Eps and A groups. Each reference is unpacked; its source ID is replaced when it
    ''' equals OldSrcID, and its tag is swapped through the OldTagNm/NewTagNm mapping. A runtime
    ''' error returns minus its error number; a blank OldSrcID, or normal completion, returns 0.
    ''' </summary>
    Public Function UpdateImportParams2(ByVal OldSrcID As String, ByVal NewSrcID As String, ByVal OldTagNm() As String, ByVal NewTagNm() As String, ByVal MisTagNm() As String) As Integer

        On Error GoTo Err_Renamed

        Dim i, k, iTit, NumVar As Integer
        Dim SrcID, MTag, MUnit, Unit, MinVal, ImpStr, LastVal, MasterTag As String
        Dim ReplaceTag As Boolean = False
        ' Tags absent from the mapping are appended to MisTagNm through EnhanceVector, starting
        ' from this one-element reset.
        ReDim MisTagNm(0)

        OldSrcID = UCase(Trim(OldSrcID))
        If OldSrcID = "" Then
            Exit Function
        End If

        NewSrcID = UCase(Trim(NewSrcID))
        If NewSrcID = "" Then
            NewSrcID = OldSrcID
        End If

        ' Replacement is switched on by a non-empty OldTagNm(0), which ReadTagNamesFromExcel sets
        ' only when the sheet had data.
        ReplaceTag = (Trim(OldTagNm(0)) <> "")

        NumVar = BDT.Strm.n

        For i = 1 To NumVar

            Unit = GetVarUnit("S", i)
            IMP_Unpack(BDT.Strm.ImpRef(i), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

            If SrcID = OldSrcID Then
                SrcID = NewSrcID
                BDT.Strm.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                ' For streams, tag replacement runs only inside the source-ID match. The component
                ' loop and the group loops below replace tags whatever the source.
                If (ReplaceTag) And Trim(MTag) <> "" Then
                    ' The search starts at index 1, skipping the duplicate in entry 0; a result
                    ' not above 0 is treated as not found.
                    iTit = GetVectorIdx(1, MTag, OldTagNm)
                    If iTit > 0 Then
                        MTag = NewTagNm(iTit)
                        BDT.Strm.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                    Else
                        EnhanceVector(MisTagNm, MTag)
                    End If
                End If
            End If

            ' Component references are visited only for streams where AreCompsBalanced holds, and
            ' then k runs over all BDT.C.n components.
            If AreCompsBalanced(i) Then

                For k = 1 To BDT.C.n

                    ' GetVarUnit takes only the stream index here, so every component of stream i
                    ' is unpacked with the same unit.
                    Unit = GetVarUnit("C", i)
                    IMP_Unpack(BDT.C.ImpRef(i, k), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

                    If SrcID = OldSrcID Then
                        SrcID = NewSrcID
                        BDT.C.ImpRef(i, k) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                    End If

                    ' The tag is checked even when the source ID did not match; the repack then
                    ' keeps the SrcID that was unpacked.
                    If (ReplaceTag) And Trim(MTag) <> "" Then
                        iTit = GetVectorIdx(1, MTag, OldTagNm)
                        If iTit > 0 Then
                            MTag = NewTagNm(iTit)
                            BDT.C.ImpRef(i, k) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                        Else
                            EnhanceVector(MisTagNm, MTag)
                        End If
                    End If

                Next k
            End If

        Next i

        For i = 1 To BDT.T.n

            Unit = GetVarUnit("T", i)
            IMP_Unpack(BDT.T.ImpRef(i), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

            If SrcID = OldSrcID Then
                SrcID = NewSrcID
                BDT.T.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
            End If

            If (ReplaceTag) And Trim(MTag) <> "" Then
                iTit = GetVectorIdx(1, MTag, OldTagNm)
                If iTit > 0 Then
                    MTag = NewTagNm(iTit)
                    BDT.T.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                Else
                    EnhanceVector(MisTagNm, MTag)
                End If
            End If

        Next i

        For i = 1 To BDT.P.n

            Unit = GetVarUnit("P", i)
            IMP_Unpack(BDT.P.ImpRef(i), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

            If SrcID = OldSrcID Then
                SrcID = NewSrcID
                BDT.P.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
            End If

            If (ReplaceTag) And Trim(MTag) <> "" Then
                iTit = GetVectorIdx(1, MTag, OldTagNm)
                If iTit > 0 Then
                    MTag = NewTagNm(iTit)
                    BDT.P.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                Else
                    EnhanceVector(MisTagNm, MTag)
                End If
            End If

        Next i

        For i = 1 To BDT.X.n

            Unit = GetVarUnit("X", i)
            IMP_Unpack(BDT.X.ImpRef(i), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

            If SrcID = OldSrcID Then
                SrcID = NewSrcID
                BDT.X.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
            End If

            If (ReplaceTag) And Trim(MTag) <> "" Then
                iTit = GetVectorIdx(1, MTag, OldTagNm)
                If iTit > 0 Then
                    MTag = NewTagNm(iTit)
                    BDT.X.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                Else
                    EnhanceVector(MisTagNm, MTag)
                End If
            End If

        Next i

        For i = 1 To BDT.Eps.n

            Unit = GetVarUnit("EPS", i)
            IMP_Unpack(BDT.Eps.ImpRef(i), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

            If SrcID = OldSrcID Then
                SrcID = NewSrcID
                BDT.Eps.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
            End If

            If (ReplaceTag) And Trim(MTag) <> "" Then
                iTit = GetVectorIdx(1, MTag, OldTagNm)
                If iTit > 0 Then
                    MTag = NewTagNm(iTit)
                    BDT.Eps.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                Else
                    EnhanceVector(MisTagNm, MTag)
                End If
            End If

        Next i

        For i = 1 To BDT.A.n

            Unit = GetVarUnit("V", i)
            IMP_Unpack(BDT.A.ImpRef(i), Unit, SrcID, MTag, MUnit, MinVal, LastVal, MasterTag, False)

            If SrcID = OldSrcID Then
                SrcID = NewSrcID
                BDT.A.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
            End If

            If (ReplaceTag) And Trim(MTag) <> "" Then
                iTit = GetVectorIdx(1, MTag, OldTagNm)
                If iTit > 0 Then
                    MTag = NewTagNm(iTit)
                    BDT.A.ImpRef(i) = IMP_Pack(SrcID, MTag, MUnit, MinVal, LastVal, MasterTag)
                Else
                    EnhanceVector(MisTagNm, MTag)
                End If
            End If

        Next i

        ' The export target is renamed too, but only when it is stored exactly as the upper-cased
        ' OldSrcID.
        If BDT.ExpTarget = OldSrcID Then BDT.ExpTarget = NewSrcID

        Exit Function

Err_Renamed:

        ' Negating the error number keeps error results apart from 0 for success;
        ' UpdateImportParams treats any nonzero value as a failure.
        UpdateImportParams2 = -Err.Number

    End Function


    ''' <summary>
    ''' Returns only tag names, minimum values and master tags from RetrieveITagParams; the other
    ''' parallel arrays and the return code are discarded.
    ''' </summary>
    Public Sub MasterTagParams(ByRef TagNm() As String, ByRef MinVal() As String, ByRef MasterTag() As String)

        Dim iRet As Integer

        Dim aSrcID(-1), aMUnit(-1), aVarTP(-1), aTp(-1) As String
        Dim aRatePos(-1), aConcPos(-1) As Integer
        Dim aMValue(-1), aRValue(-1), aEValue(-1) As Double
        Dim aLastVal(-1) As String

        iRet = RetrieveITagParams(aSrcID, TagNm, aRatePos, aConcPos, aVarTP, aTp, aMValue, aRValue, aEValue, aMUnit, False, MinVal, aLastVal, MasterTag)

    End Sub

    ''' <summary>
    ''' Converts each master tag into a variable name, first through UpdateStrmSymbol and then
    ''' through ConvertReferences, and adds it to strMasterID through EnhanceVectorU.
    ''' </summary>
    Public Sub ListOfMasterVariables(ByVal MasterTag() As String, ByRef strMasterID() As String)

        Dim p As Integer
        Dim strVarName As String

        Dim PrbLast As Integer = UBound(MasterTag)

        For p = 0 To PrbLast

            strVarName = ""

            ' Appending "" turns a Nothing element into an empty string before Trim.
            strVarName = UpdateStrmSymbol(Trim(MasterTag(p) & ""), True)
            strVarName = ConvertReferences(strVarName, True)

            EnhanceVectorU(strMasterID, strVarName)

        Next p

    End Sub


End Module
End Namespace
