' Copies per-tag value types and measurement errors from parallel import arrays into the model's
' variable tables, and reads single measured values from data sources of many kinds.
' PassTagParams2 walks the variables in a fixed order: each stream followed by its components,
' then T, P, X, EPS and V. It advances one shared index k for every variable whose reference has a
' tag, so the arrays must be laid out in that same order. IsValueImported picks a reader by source
' type; the SQL Server reader can serve values from a per-source cache in src.SQLite, which
' IsValueArrayReady checks. Smaller helpers give net stream flows, restore guesses, log the makeup
' method and split source IDs into used and missing.
Imports System.IO
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M13_Files
Imports Torlafen.Net.M21_OfflineDataInput
Imports Torlafen.Net.M27_Struc
Imports Torlafen.Net.M62_Solver
Imports System.Data.OleDb
Imports Torlafen.Net.M82_Libra


Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Returns 6 as soon as a non-empty source/tag pair in the arrays disagrees with the variable's
    ''' own reference. Otherwise it returns the negated Err.Number from ErrHandler, which normal
    ''' completion also reaches. Every tagged variable consumes one array slot, so arrays shorter
    ''' than the number of tagged variables raise an index error and the function returns a negative
    ''' number.
    ''' </summary>
    Function PassTagParams2(SrcID() As String, TagNm() As String, Tp() As String, MErr() As Double, _
        ToTaskUnits As Boolean) As Integer

        On Error GoTo ErrHandler

        Dim i As Integer, j As Integer, k As Integer
        Dim strS As String, strTa As String, strMu As String
        Dim bln As Boolean

        ' k starts at -1 so that the first tagged variable uses array index 0.
        strS = "" : strTa = "" : strMu = ""
        k = -1

        For i = 1 To BDT.Strm.n
            ' AnalImpRef fills strS, strTa and strMu for stream i; a blank strTa means the
            ' variable has no tag and takes no array slot.
            AnalImpRef("S", i, 0, strS, strTa, strMu, "", "", "")

            If Trim(strTa) <> "" Then
                k = k + 1

                ' An entry is applied only when both source and tag are given; if only the tag is
                ' given, the variable is recorded as missing, and if the tag is blank nothing
                ' happens.
                If SrcID(k) <> "" And TagNm(k) <> "" Then
                    bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                    If Not bln Then Return 6

                    ' Type and error are stored only together, and only when the error is present
                    ' and the type is acceptable; otherwise the variable goes to Grid2D as a
                    ' missing value.
                    If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                        BDT.Strm.Tp(i) = Tp(k) : BDT.Strm.MErr(i) = MErr(k)
                        ' Only positive errors are converted to task units, so zero or negative
                        ' errors keep the value given; streams pass their position i, while the
                        ' other kinds pass 0.
                        If ToTaskUnits And MErr(k) > 0 Then _
                            BDT.Strm.MErr(i) = RecalcToTaskUnits(vbNullString, strMu, MErr(k), i)
                    Else
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                Else
                    If TagNm(k) <> "" Then
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                End If
            End If
            ' Component slots directly follow their stream's slot, and only when
            ' AreCompsBalanced(i) holds; e.g. a tagged stream with 3 tagged components takes slots
            ' k, k+1, k+2 and k+3 before the next stream.
            If AreCompsBalanced(i) Then
                For j = 1 To BDT.C.n
                    AnalImpRef("C", i, j, strS, strTa, strMu, "", "", "")

                    If Trim(strTa) <> "" Then
                        k = k + 1

                        If SrcID(k) <> "" And TagNm(k) <> "" Then
                            bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                            If Not bln Then Return 6

                            If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                                ' Component tables are indexed by stream i and component j,
                                ' matching the reference read for ("C", i, j).
                                BDT.C.Tp(i, j) = Tp(k) : BDT.C.MErr(i, j) = MErr(k)
                                If ToTaskUnits And MErr(k) > 0 Then _
                                    BDT.C.MErr(i, j) = RecalcToTaskUnits(vbNullString, strMu, MErr(k), 0)
                            Else
                                AppendMissValue(vbNullString, i, j, Grid2D)
                            End If
                        Else
                            If TagNm(k) <> "" Then
                                AppendMissValue(vbNullString, i, j, Grid2D)
                            End If
                        End If
                    End If
                Next j
            End If
        Next i

        For i = 1 To BDT.T.n
            AnalImpRef("T", i, 0, strS, strTa, strMu, "", "", "")

            If Trim(strTa) <> "" Then
                k = k + 1

                If SrcID(k) <> "" And TagNm(k) <> "" Then
                    bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                    If Not bln Then Return 6

                    If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                        BDT.T.Tp(i) = Tp(k) : BDT.T.MErr(i) = MErr(k)
                        ' Subtracting the converted zero removes any offset in the unit
                        ' conversion, so the error is scaled but not shifted; with a conversion
                        ' x·2+10, an error of 3 gives 16 − 10 = 6.
                        If ToTaskUnits And MErr(k) > 0 Then
                            BDT.T.MErr(i) =
                                RecalcToTaskUnits(vbNullString, strMu, MErr(k), 0)
                            BDT.T.MErr(i) = BDT.T.MErr(i) -
                                RecalcToTaskUnits(vbNullString, strMu, 0, 0)
                        End If
                    Else
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                Else
                    If TagNm(k) <> "" Then
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                End If
            End If
        Next i

        For i = 1 To BDT.P.n
            AnalImpRef("P", i, 0, strS, strTa, strMu, "", "", "")

            If Trim(strTa) <> "" Then
                k = k + 1

                If SrcID(k) <> "" And TagNm(k) <> "" Then
                    bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                    If Not bln Then Return 6

                    If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                        BDT.P.Tp(i) = Tp(k) : BDT.P.MErr(i) = MErr(k)
                        ' Same offset removal as for T, so a P error is scaled by the conversion
                        ' only.
                        If ToTaskUnits And MErr(k) > 0 Then
                            BDT.P.MErr(i) =
                                RecalcToTaskUnits(vbNullString, strMu, MErr(k), 0)
                            BDT.P.MErr(i) = BDT.P.MErr(i) -
                                RecalcToTaskUnits(vbNullString, strMu, 0, 0)
                        End If
                    Else
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                Else
                    If TagNm(k) <> "" Then
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                End If
            End If
        Next i

        For i = 1 To BDT.X.n
            AnalImpRef("X", i, 0, strS, strTa, strMu, "", "", "")

            If Trim(strTa) <> "" Then
                k = k + 1

                If SrcID(k) <> "" And TagNm(k) <> "" Then
                    bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                    If Not bln Then Return 6

                    If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                        BDT.X.Tp(i) = Tp(k) : BDT.X.MErr(i) = MErr(k)
                        If ToTaskUnits And MErr(k) > 0 Then _
                            BDT.X.MErr(i) = RecalcToTaskUnits(vbNullString, strMu, MErr(k), 0)
                    Else
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                Else
                    If TagNm(k) <> "" Then
                        AppendMissValue(vbNullString, i, 0, Grid2D)
                    End If
                End If
            End If
        Next i

        ' EPS and V pass their kind to RecalcToTaskUnits and AppendMissValue, while streams,
        ' components, T, P and X pass vbNullString.
        For i = 1 To BDT.Eps.n
            AnalImpRef("EPS", i, 0, strS, strTa, strMu, "", "", "")

            If Trim(strTa) <> "" Then
                k = k + 1

                If SrcID(k) <> "" And TagNm(k) <> "" Then
                    bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                    If Not bln Then Return 6

                    If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                        BDT.Eps.Tp(i) = Tp(k) : BDT.Eps.MErr(i) = MErr(k)
                        If ToTaskUnits And MErr(k) > 0 Then _
                            BDT.Eps.MErr(i) = RecalcToTaskUnits("EPS", strMu, MErr(k), 0)
                    Else
                        AppendMissValue("EPS", i, 0, Grid2D)
                    End If
                Else
                    If TagNm(k) <> "" Then
                        AppendMissValue("EPS", i, 0, Grid2D)
                    End If
                End If
            End If
        Next i

        For i = 1 To BDT.A.n
            ' The A table is matched against references of kind "V".
            AnalImpRef("V", i, 0, strS, strTa, strMu, "", "", "")

            If Trim(strTa) <> "" Then
                k = k + 1

                If SrcID(k) <> "" And TagNm(k) <> "" Then
                    bln = TagsMatched(strS, SrcID(k), strTa, TagNm(k))
                    If Not bln Then Return 6

                    If Not IsValMissing(MErr(k)) And IsValTpProper(Tp(k)) Then
                        BDT.A.Tp(i) = Tp(k) : BDT.A.MErr(i) = MErr(k)
                        If ToTaskUnits And MErr(k) > 0 Then _
                            BDT.A.MErr(i) = RecalcToTaskUnits("V", strMu, MErr(k), 0)
                    Else
                        AppendMissValue("V", i, 0, Grid2D)
                    End If
                Else
                    If TagNm(k) <> "" Then
                        AppendMissValue("V", i, 0, Grid2D)
                    End If
                End If
            End If
        Next i

' Reached after the last loop and on any run-time error; with no error pending, Err.Number is 0,
' so success returns 0.
ErrHandler:
        PassTagParams2 = -Err.Number

    End Function

    ''' <summary>
    ''' A blank SrcID or TagNm acts as a wildcard and always matches; e.g. "db1"/"t1" against
    ''' "DB1"/"T1" gives True, against "DB2"/"T1" gives False, and against ""/"T9" gives True. The
    ''' parameters are ByVal, so uppercasing them does not change the caller's strings.
    ''' </summary>
    Function TagsMatched(strSrc As String, SrcID As String, strTag As String, TagNm As String) As Boolean
        'Returns true if the strings are the same ignoring the case
        strSrc = strSrc.ToUpper
        SrcID = SrcID.ToUpper
        strTag = strTag.ToUpper
        TagNm = TagNm.ToUpper

        If strSrc = SrcID And strTag = TagNm Then
            TagsMatched = True
        ElseIf strSrc <> SrcID Or strTag <> TagNm Then
            If SrcID = "" Or TagNm = "" Then
                TagsMatched = True
            Else
                TagsMatched = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Resolves the stream's symbol from its position and reads the input value or the output value
    ''' under that symbol.
    ''' </summary>
    Function GetStrmFlow(StrmPos As Integer, Optional InputVals As Boolean = False) As Double
        Dim strStrmSmb As String

        strStrmSmb = GetStrmSymbol(StrmPos)
        If InputVals Then 'Input value is requested
            GetStrmFlow = GetVarInpValue(strStrmSmb, StrmPos, 0)
        Else 'Getting output value
            GetStrmFlow = GetVarOutValue(strStrmSmb, StrmPos, 0)
        End If
    End Function

    ''' <summary>
    ''' Returns the stream flow minus the flow of its "&amp;PZ" companion; e.g. stream S5 at 100
    ''' with S5&amp;PZ at 4 gives 96.
    ''' </summary>
    Function GetStrmFlow2(StrmPos As Integer, Optional InputVals As Boolean = False) As Double
        Dim dblIn As Double, dblImp As Double
        Dim M As Integer

        dblIn = GetStrmFlow(StrmPos, InputVals)

        'Excluding impurities
        dblImp = 0
        ' Only streams with StS equal to 1 are adjusted; others return their full flow.
        If BDT.StS(StrmPos) = 1 Then
            If InStr(BDT.Strm.ID(StrmPos), "&PZ") = 0 Then
                'Including those steams, which are masked mapped by others, in the SA
                M = GetVarPos("M", BDT.Strm.ID(StrmPos) & "&PZ", "")
                ' If no companion stream exists (position not above 0), nothing is subtracted.
                If M > 0 Then dblImp = GetStrmFlow(M, InputVals)
            Else
                'Ignore steams, which represent masked stream
                dblIn = 0
            End If
        End If

        GetStrmFlow2 = dblIn - dblImp
    End Function

    ''' <summary>
    ''' Columns used: 3 is the value type, 4 the value, 6 the variable kind, 7 and 8 the indices.
    ''' Only rows of type n whose variable is still of type n in the model are rewritten, with the
    ''' guess as input value and a zero error. Val turns non-numeric text into 0.
    ''' </summary>
    Public Sub RestoreGuesses(Guess2D(,) As String)
        Dim strTp As String, strMCm As String
        Dim intM As Integer, intC As Integer, intR As Integer

        If Not IsArrayOK(Guess2D) Then Exit Sub
        'Check whether the Guess array is not empty: GuessGrid control can return empty string for a with data bound
        If Trim(Guess2D(0, 0)) = "" Then Exit Sub

        For intR = 0 To UBound(Guess2D)
            strMCm = UCase(Trim(Guess2D(intR, 6)))

            ' Rows with any other value type are skipped, so fixed or measured values are never
            ' overwritten here.
            If Guess2D(intR, 3) = ValTp.n Then
                intC = CInt(Val(Guess2D(intR, 7)))
                intM = CInt(Val(Guess2D(intR, 8)))
                strTp = GetValType(strMCm, intC, intM)

                If strTp = ValTp.n Then
                    SetValType(strMCm, intC, intM, ValTp.n)
                    SetVarInpValue(strMCm, intC, intM, Val(Guess2D(intR, 4)))
                    SetVarError(strMCm, intC, intM, 0)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Logs one message for codes 0, 1 and 2, each with a common prefix; any other code writes
    ''' nothing.
    ''' </summary>
    Public Sub NoteWayOfMakeup(intMakeup As Integer)
        Dim strPre As String = "... " & Msg(1478, -1) & " "

        Select Case intMakeup
            Case 0
                AppendToFile(RF.LOG, strPre & Msg(584, -1))
            Case 1
                AppendToFile(RF.LOG, strPre & Msg(585, -1))
            Case 2
                AppendToFile(RF.LOG, strPre & Msg(586, -1))
        End Select
    End Sub

    ''' <summary>
    ''' Loads the source list when none is known and makes sure src.ID exists before sizing
    ''' UsedSrcID to it. Each ID from SrcID is uppercased and placed at its position in src.ID, or
    ''' appended to MissSrcID, which must already hold at least one element. An empty first slot in
    ''' MissSrcID is reused before the array grows.
    ''' </summary>
    Public Sub AnalyzeSourceList(ByRef SrcID() As String, ByRef UsedSrcID() As String, _
                        ByRef MissSrcID() As String)
        Dim i As Integer, intP As Integer, k As Integer
        Dim strSrcID As String

        If src.n = 0 Then ReadSources("", "")
        If src.ID Is Nothing Then
            src.n = 0
            RedimPresSources(src.n)
            src.n_Old = src.n
        End If

        ReDim UsedSrcID(UBound(src.ID))

        For i = 0 To UBound(SrcID)
            strSrcID = UCase(SrcID(i))
            intP = GetVectorIdx(1, strSrcID, src.ID)

            ' A match at position 0 does not count as found, so src.ID is used from index 1; the
            ' ID "?" is always treated as used.
            If intP > 0 Or strSrcID = "?" Then
                UsedSrcID(intP) = strSrcID
            Else
                k = UBound(MissSrcID)
                If MissSrcID(0) <> "" Then k = k + 1
                ReDim Preserve MissSrcID(k)
                MissSrcID(k) = strSrcID
            End If
        Next i

        ' Blank slots are deleted from the end backwards, so each deletion shifts only slots that
        ' have already been checked.
        For i = UBound(UsedSrcID) To 0 Step -1
            If Trim(UsedSrcID(i)) = "" Then DelItemsVect(UsedSrcID, i, 1)
        Next i
    End Sub

    ''' <summary>
    ''' Dispatches on src.src(Idx); each reader sets blnSuccess and strMVal. An exception is caught
    ''' and its message kept only locally, so the caller just sees False. A source type with no Case
    ''' here also yields False.
    ''' </summary>
    Function IsValueImported(Idx As Integer, TheTag As String, DTM2 As Date, _
            blnLastVal As Boolean, blnWholeRow As Boolean, AgrFun As String, _
            ByRef strMVal As String, Optional ByRef vntMVal() As String = Nothing) As Boolean

        Dim blnSuccess As Boolean, strMsg As String

        blnSuccess = vbFalse : strMsg = ""

        Try
            Select Case src.src(Idx)
                Case SourceTP.Oracle
                    ReadOracleVal(Idx, TheTag, DTM2, blnLastVal, blnWholeRow, AgrFun, strMVal, vntMVal, blnSuccess)
                Case SourceTP.SQLServer
                    ReadSQLServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess, True)
                Case SourceTP.Access
                    ReadAccessVal(Idx, TheTag, DTM2, blnLastVal, blnWholeRow, AgrFun, strMVal, vntMVal, blnSuccess)
                Case SourceTP.Excel
                    ReadExcelVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.DBF
                    ReadDBFVal(Idx, TheTag, DTM2, blnLastVal, blnWholeRow, AgrFun, strMVal, vntMVal, blnSuccess)
                Case SourceTP.Text 'Sources of text type can be work in both files for deep archiving and files 
                    'created on demand by data acquisition systems. In the former case each file is a set of records
                    'in the latter file content is histrory of current values for all tags.
                    If src.FMT(Idx) = SF_NARROW Then
                        ReadTXTVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                    Else
                        ReadTXTValCpt(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                    End If
                Case SourceTP.INServer
                    ReadINServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.PIServer
                    ' Both PI readers run in turn with the same output arguments.
                    ReadPIServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                    ReadPIServerValSDK(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.PHDServer
                    ReadPHDServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.OPCServer
                    ReadOPCServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.IP21Server
                    ReadIP21ServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.LIMSServer
                    ReadLIMSServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.OPHServer
                    ReadOPHServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
                Case SourceTP.MySQLServer
                    ReadMySQLServerVal(Idx, TheTag, DTM2, blnLastVal, AgrFun, strMVal, blnSuccess)
            End Select
        Catch ex As Exception
            strMsg = ex.Message

        End Try

        IsValueImported = blnSuccess
    End Function

    ''' <summary>
    ''' Outputs are cleared first, so any early exit reports failure. Narrow sources use the
    ''' common-table SQL; other formats use per-tag SQL, and a whole-row request is handled by
    ''' IsQuaberoRowProcessed and returns at once. G_OraClient chooses the src.Ole connection over
    ''' the src.Ora connection for both paths.
    ''' </summary>
    Public Sub ReadOracleVal(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean, _
            blnWholeRow As Boolean, AgrFun As String, ByRef strMVal As String, _
            ByRef vntMVal() As String, ByRef blnSuccess As Boolean)
        Dim strSQL As String
        Dim UsrNm As String = "", Lst As String = ""

        strMVal = "" : vntMVal = Nothing : blnSuccess = vbFalse
        If Not IsOracleOpen(Idx, UsrNm, Lst) Then Exit Sub

        If src.FMT(Idx) = SF_NARROW Then
            strSQL = GetOraCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
        Else
            strSQL = GetOraChemplantMValSQL(Idx, strTag, DTM2, blnWholeRow)

            If blnWholeRow Then
                If G_OraClient Then
                    blnSuccess = IsQuaberoRowProcessed(src.Ole(Idx), strSQL, blnLastVal, AgrFun, strMVal, vntMVal)
                Else
                    blnSuccess = IsQuaberoRowProcessed(src.Ora(Idx), strSQL, blnLastVal, AgrFun, strMVal, vntMVal)
                End If
                Exit Sub
            End If
        End If
        If G_OraClient Then
            strMVal = RetrieveStrValue(src.Ole(Idx), strSQL, vbFalse, blnSuccess)
        Else
            strMVal = RetrieveStrValue(src.Ora(Idx), strSQL, vbFalse, blnSuccess)
        End If
    End Sub

    ''' <summary>
    ''' In en-bloc mode, the values for all tags of a source are cached in src.SQLite(Idx), one row
    ''' per tag with the tag in column 0, one column per aggregate and the timestamp in column 10.
    ''' When the cache cannot be built, it is cleared and the value is queried directly.
    ''' </summary>
    Public Sub ReadSQLServerVal(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean, _
            AgrFun As String, ByRef strMVal As String, ByRef blnSuccess As Boolean, _
            Optional blnEnBlock As Boolean = True)

        Dim strSQL As String, AFs() As String, intAFs() As Integer
        Dim blnRdy As Boolean, TstRef As Date
        Dim strAgrFuns() As String, strVals() As String, TsD As Date
        Dim vntMValsN(,) As String, lAgrFunIdx As Integer
        Dim lTagIdx As Integer, blnWholeRow As Boolean

        strMVal = "" : blnSuccess = vbFalse

        If blnEnBlock Then
            'Done to import data for all tags in a source at once
            AFs = {"COUNT", "AVG", "MIN", "MAX", "LAST", "WAVG", "SPAN", "VGAP", "NGAP", "SNAP"}
            ' AFs and intAFs are parallel: an aggregate's position in AFs gives its cache column,
            ' e.g. WAVG at position 5 reads column 6. LAST and SNAP both read column 5.
            intAFs = {1, 2, 3, 4, 5, 6, 7, 8, 9, 5}

            blnRdy = IsValueArrayReady(Idx, DTM2)

            'Check whether this Source has been already imported and the imported values cached
            If Not blnRdy Then
                'Batch importing records for all tags from the source to the array
                Dim StrmsA0(,) As String = New String(-1, -1) {}
                ' The batch array replaces the cache only when the batch read reports it ready.
                ReadSQLServerValsEnBlock(Idx, DTM2, strAgrFuns, strVals, StrmsA0, blnRdy)
                If blnRdy Then src.SQLite(Idx) = StrmsA0
            End If

            'Reading values from the values array
            If blnRdy Then
                vntMValsN = src.SQLite(Idx)
                lTagIdx = GetArrayIdx(0, strTag, vntMValsN, 0) 'Check whether tag is there
                'Get the sought value
                If lTagIdx > -1 Then
                    'Getting the requested value from the cache
                    lAgrFunIdx = GetVectorIdx(0, AgrFun, AFs)
                    If lAgrFunIdx > -1 Then
                        strMVal = vntMValsN(lTagIdx, intAFs(lAgrFunIdx))
                        blnSuccess = vbTrue
                    End If
                End If
                ' Once the cache is ready, the method returns whether or not it found the value,
                ' so an unknown tag or aggregate fails without querying the database.
                Exit Sub
            Else
                ' The stale cache is dropped before the direct query below.
                src.SQLite(Idx) = Nothing
                If blnSuccess Then Exit Sub
            End If
        End If

        If Not IsSQLServerOpen(Idx, "", "") Then Exit Sub
        If src.FMT(Idx) = SF_NARROW Then 'Data from SQLServer are stored in a common table
            Dim StrDTm As String

            ReDim strAgrFuns(-1)
            strSQL = GetSQLServerCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
            ReadSingleRow(src.Ole(Idx), strSQL, strAgrFuns, blnSuccess)
            ' Growing the array to two elements keeps indices 0 and 1 valid when no row came back;
            ' the new elements are Nothing, which VB compares equal to "".
            ReDim Preserve strAgrFuns(1)
            strMVal = strAgrFuns(0) : StrDTm = strAgrFuns(1)

            'Updating timestamp taken and difference between requested and taken timestamps
            If blnLastVal Then
                If strMVal = "" Then Exit Sub

                If StrDTm <> "" Then
                    'Calculating difference between fetched and requested timestamps
                    TstRef = StrDTm
                    'Floor import dates
                    CalcImportDates(Idx, DTM2, TsD, DTM2)

                    ' A lag is logged only when the fetched timestamp lies before the floored
                    ' start of the import period.
                    If TstRef < TsD Then
                        Dim lngDlt As Long, strMsg As String
                        strMsg = Msg(1157, -1) & " '" & src.ID(Idx) & "'; "
                        strMsg = strMsg & Msg(1001, -1) & " '" & strTag & "': " & Msg(2358, -1) & " "

                        ' DateDiff with "YYYY" counts calendar-year boundaries, so Dec 31 to Jan 1
                        ' already gives 1 and the lag is reported in days.
                        lngDlt = DateDiff("YYYY", TstRef, TsD)
                        Select Case lngDlt
                            Case Is >= 1
                                lngDlt = DateDiff("D", TstRef, TsD)
                                strMsg = strMsg & " ~" & lngDlt & " " & Left(Msg(788, -1), 1)
                            Case Else
                                lngDlt = DateDiff("N", TstRef, TsD)
                                ' Within the same year the lag is in minutes and is shown in hours
                                ' from 70 days up; e.g. 100 days is 144000 minutes, 144000 \ 1440
                                ' = 100 ≥ 70, so it shows ~2400.
                                If lngDlt \ (60 * 24) >= 70 Then
                                    strMsg = strMsg & " ~" & lngDlt \ 60 & " " & Left(Msg(983, -1), 1)
                                Else
                                    strMsg = strMsg & " " & lngDlt & " " & Left(Msg(1795, -1), 3)
                                End If
                        End Select
                        AppendToFile(RF.LOG, "... " & strMsg)
                    End If
                End If
            End If
            Exit Sub
        End If

        ' Below is code for importing data stored in 10 days tables
        strSQL = GetSqlChemplantMValSQL(Idx, strTag, DTM2, blnWholeRow)
        ' Per-tag tables: a single value succeeds only when the scalar read is non-empty, and a
        ' whole row succeeds when IsQuaberoRowProcessed returns True.
        If Not blnWholeRow Then 'Importing a single value
            ReadScalar(src.Ole(Idx), strSQL, strMVal, "")
            blnSuccess = If(strMVal = "", False, True)
        Else 'Importing a row 
            Dim strMVals() As String = New String(-1) {}
            If IsQuaberoRowProcessed(src.Ole(Idx), strSQL, blnLastVal, AgrFun, strMVal, strMVals) Then
                blnSuccess = vbTrue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when there is no cache, the cache does not have exactly 11 columns, or its
    ''' timestamp is Nothing. The timestamp is compared with the period start computed by
    ''' CalcImportDates.
    ''' </summary>
    Function IsValueArrayReady(Idx As Integer, DTM2 As Date) As Boolean
        Dim blnRdy As Boolean, strDif As String, strTs As String
        Dim TsD As Date

        blnRdy = vbFalse
        'Reading values from the values array
        If Not (src.SQLite(Idx) Is Nothing) Then
            ' The cache is used only when it has 11 columns and a timestamp in row 0, column 10. A
            ' difference of up to 1 s from the start of DTM2's import period is tolerated.
            If src.SQLite(Idx).GetUpperBound(1) = 10 Then
                strTs = src.SQLite(Idx)(0, 10)
                If strTs IsNot Nothing Then
                    CalcImportDates(Idx, DTM2, TsD, DTM2)
                    ' The difference is in whole seconds; a cache stamped 10:00:00 fits a period
                    ' start of 10:00:01 but not one of 10:00:02.
                    strDif = DateDiff("s", CDate(strTs), (TsD))
                    'Ignoring small difference between fetched and requested values
                    If Math.Abs(CLng(strDif)) <= 1 Then blnRdy = vbTrue
                End If
            End If
        End If

        IsValueArrayReady = blnRdy
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadOracleVal but always through the src.Ole connection; outputs
    ''' are cleared first, so a closed source reports failure.
    ''' </summary>
    Public Sub ReadAccessVal(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean, _
            blnWholeRow As Boolean, AgrFun As String, ByRef strMVal As String, _
            ByRef vntMVal() As String, ByRef blnSuccess As Boolean)

        Dim strSQL As String

        strMVal = "" : vntMVal = Nothing : blnSuccess = vbFalse
        If Not IsAccessOpen(Idx) Then Exit Sub

        If src.FMT(Idx) = SF_NARROW Then 'Entering data for all tags at once
            strSQL = GetMdbCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
        Else 'Entering data only for given tag
            strSQL = GetMdbChemplantMValSQL(Idx, strTag, DTM2, blnWholeRow)
            ' A whole-row request is handled entirely by IsQuaberoRowProcessed, and the method
            ' returns without the single-value read below.
            If blnWholeRow Then
                If IsQuaberoRowProcessed(src.Ole(Idx), strSQL, blnLastVal, AgrFun, strMVal, vntMVal) Then
                    blnSuccess = vbTrue
                End If
                Exit Sub
            End If
        End If
        strMVal = RetrieveStrValue(src.Ole(Idx), strSQL, vbFalse, blnSuccess)
    End Sub

End Module
End Namespace
