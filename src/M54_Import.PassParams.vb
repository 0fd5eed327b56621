' Copies imported measurement data into the model held in BDT and builds the message texts that go
' with it. ImportMess builds the source and tag prefixes for those messages. MissingMess and
' IsProperValue2 turn a missing or rejected value into the 8.0E+29 marker with MissVal set, and
' the import code tests for that same constant. PassTaskParams walks the rows of a nine-column
' object table and writes values, error types and errors through SetVarValue, SetValType and
' SetVarError. PassTagParams fills G_Import2D from three parallel arrays and then pairs them, by a
' running counter, with model variables in a fixed order: each stream then its components, then T,
' P, X, EPS, V. Results also go to the shared lists Grid2D, G_Miss2D and G_Zero2D.
Namespace Torlafen.Net
Partial Module M54_Import
    ''' <summary>
    ''' SrcMess is always rebuilt from empty. When FromIdx is neither 0 nor 1, the sub also writes
    ''' QTP and RateIdx, and TagMess becomes an item description instead of the tag name.
    ''' </summary>
    Public Sub ImportMess(ByVal FromIdx As Integer, ByVal SrcID As String, ByVal VarTP As String, ByVal TagNm As String, ByVal RatePos As Integer, ByVal ConcPos As Integer, ByVal ImpTime2 As String, ByRef SrcMess As String, ByRef TagMess As String, ByRef QTP As String, ByRef RateIdx As Integer)
        '-----------------------------------------------------------------------------------
        '	 relates the Torlafen output label with the imported name
        '-----------------------------------------------------------------------------------
        'fromidx = 0(?),1(pick),2(Hand)
        Dim buf As String = ""
        SrcMess = ""
        ' This default tag text is kept for FromIdx 0 and 1 only; the last branch replaces it
        ' outright rather than appending to it.
        TagMess = Msg(1001, -1) & " " & TagNm & "; "
        '
        If FromIdx = 0 Then
            SrcMess = SrcMess & Msg(1157, -1) & " " & SrcID & "; "
        ElseIf FromIdx = 1 Then
            ' Branches 1 and 2 produce the same source text; only the ByRef outputs differ between
            ' them.
            SrcMess = SrcMess & Msg(1157, -1) & " " & GetHistoryName() & "; "
        Else
            SrcMess = SrcMess & Msg(1157, -1) & " " & GetHistoryName() & "; "
            QTP = VarTP
            RateIdx = RatePos
            ' A stream whose ID contains "&PZ" is not used directly: the piece LineSplitting puts
            ' in buf is looked up again as a stream name, and that index replaces RatePos.
            If InStr(BDT.Strm.ID(RateIdx), "&PZ") > 0 Then
                LineSplitting(BDT.Strm.ID(RateIdx), "&", buf, "")
                RateIdx = GetVarPos("S", buf, "")
            End If
            '
            TagMess = Msg(184, -1) & " '" & GetItemDesc(QTP, RateIdx, ConcPos) & "'; "
        End If
    End Sub

    Public Sub MissingMess(ByVal SrcMess As String,
                                  ByVal VarMess As String, ByRef Mess As String, ByRef MValue As Double,
                                  ByRef MissVal As Boolean)
        'missing value
        Mess = SrcMess & VarMess & Msg(968, -1)
        ' 8.0E+29 is the missing-value marker; PassTagParams tests for exactly this number, so the
        ' two must stay equal.
        MValue = 8.0E+29 : MissVal = True
    End Sub
    ''' <summary>
    ''' Returns False only through the early exit, when the value is rejected, NewVal is zero and
    ''' TagNm is nonblank; that path also sets the missing marker. Every other path returns True,
    ''' with Mess holding a warning or left empty.
    ''' </summary>
    Public Function IsProperValue2(ByVal strMVal As String, ByVal strMinVal As String, ByVal VarTP As String, ByVal Tp As String, ByVal InitMess As String, ByVal VarMess As String, ByVal TagNm As String, ByVal strMUnit As String, ByRef MValue As Double, ByRef NewVal As Double, ByRef MissVal As Boolean, ByRef Mess As String, Optional ByRef blnAcceptable As Boolean = False) As Boolean
        Dim IsNum As Boolean, AppMin As Boolean
        Dim MinVal As Double
        IsNum = IsAppDbl(strMVal, NewVal)
        ' If strMVal does not parse, the minimum check and IsProperValue are skipped, and
        ' blnAcceptable stays False.
        blnAcceptable = False
        If IsNum Then
            If IsAppDbl(strMinVal, MinVal) Then
                ' Example: type "T" with value "3" and minimum "5" gives 3 - 5 < 0, so NewVal
                ' becomes 5 and the message ends with message 2130 followed by " (5)".
                If IsLTZero(NewVal - MinVal) Then
                    Select Case VarTP
                        ' Both type groups below are handled the same way: they start again from
                        ' zero and let ImproveZeroGuess adjust it, instead of clamping to the
                        ' minimum.
                        Case "S", "MF", "M", "HF"
                            NewVal = 0 : ImproveZeroGuess(VarTP, Tp, strMUnit, NewVal)
                        Case "C", "X", "EPS", "V"
                            NewVal = 0 : ImproveZeroGuess(VarTP, Tp, strMUnit, NewVal)
                        Case Else
                            NewVal = MinVal : Mess = InitMess & VarMess & Msg(2130, -1) & " (" & strMinVal & ")"
                    End Select
                    ' If NewVal is still zero after the adjustment, message 1810 overrides any
                    ' clamp message. This includes a Case Else clamp to a minimum of "0".
                    If IsEQZero(NewVal) Then Mess = InitMess & VarMess & Msg(1810, -1)
                    ' The adjustment message goes only to the log. Clearing Mess means the caller
                    ' sees it only if a later branch sets a new one.
                    AppendToFile(RF.LOG, Mess) : Mess = ""
                End If
            End If
            blnAcceptable = IsProperValue(VarTP, Tp, strMUnit, NewVal, AppMin)
        End If
        ' Because blnAcceptable is False whenever parsing fails, this test amounts to Not
        ' blnAcceptable. A rejected nonzero value falls through and still returns True.
        If Not IsNum Or Not blnAcceptable Then
            If IsEQZero(NewVal) AndAlso TagNm <> "" Then '05.01.2026
                Mess = InitMess & VarMess
                ' An empty input and unparsable or rejected text get different messages; the raw
                ' text is quoted only in the second case.
                If strMVal = "" Then
                    Mess = Mess & Msg(1611, -1)
                Else
                    Mess = Mess & Msg(1002, -1) & " " & strMVal & " (" & Msg(1102, -1) & ")"
                End If
                ' Exit Function here leaves the Boolean result at its default, False.
                MValue = 8.0E+29 : MissVal = True : Exit Function
            End If
        ElseIf AppMin Then
            Mess = InitMess & VarMess
            ' Str writes the number with "." as decimal separator and a leading space for
            ' non-negative values, which Trim removes.
            strMVal = Trim(Str(NewVal))
            Mess = Mess & Msg(1002, -1) & " " & strMVal & " (" & Msg(1162, -1) & ")"   '"Value changed to the Minimum allowed:"
        ElseIf Tp = ValTP.n And IsEQZero(NewVal) Then
            Mess = InitMess & VarMess
            Mess = Mess & Msg(130, -1) & " (" & Msg(1626, -1) & ": " & strMVal & ")" 'Variance is too small. Zero value is assumed.
        End If
        IsProperValue2 = True
    End Function
    ''' <summary>
    ''' Reads rows 1 to UBound; row 0 is not read. The columns are type, tag, ErrDev, error type,
    ''' measured value, error text, supplied value, ReplicNum and unit. Returns 0 when done or when
    ''' IsArrayOK fails, and minus the error number on a runtime error.
    ''' </summary>
    Public Function PassTaskParams(ByRef SumArr(,) As Object, Optional ByVal UpdateInputs As Boolean = False) As Integer
        '-----------------------------------------------------------------------------------
        '	Initialization of the TaskParams arrays
        '-----------------------------------------------------------------------------------
        If Not IsArrayOK(SumArr) Then Exit Function
        Dim R As Integer
        Dim VarTP As String, TagNm As String
        Dim VarMidx As Integer, VarIdx As Integer
        Dim VarTP1 As String
        Dim ErrDev As String = "", ErrType As String = "", ErrStr As String = ""
        Dim ErrValue As Double, MValue As Double, SuppliedVal As Double
        Dim ReplicNum As Double
        Dim MUnit As String = ""
        Dim TaskVal2 As Double
        Dim ValidRow As Boolean
        ' The loop falls through into Err_ when done, where Err.Number is 0, so a normal run
        ' returns 0.
        On Error GoTo Err_
        '
        Dim UB1 As Integer = UBound(SumArr, 1)
        For R = 1 To UB1
            '------------------------------------------
            'Avoid empty cells/rows
            'Normalize null values in entire row before processing
            Dim UB2D As Integer = UBound(SumArr, 2)
            ' Blank cells are turned into "" first so that the ToString calls below do not fail on
            ' Nothing.
            For j As Integer = 0 To UB2D
                If SumArr(R, j) Is Nothing Then SumArr(R, j) = ""
            Next j
            VarTP = SumArr(R, 0).ToString : TagNm = SumArr(R, 1).ToString
            VarTP1 = "" : VarIdx = 0
            ' ValidRow is true only for a nonblank tag of one of the listed types. Other rows
            ' are not read further.
            ValidRow = (TagNm <> "")
            Select Case VarTP
                Case "S", "MF", "HF", "M"
                Case "C"
                Case "T"
                Case "P"
                Case "X"
                Case "EPS"
                Case "V"
                    VarTP = VarTP
                Case Else
                    ValidRow = False
            End Select
            ' These are reset on every row. An invalid row keeps VarIdx 0 and Tp2 "", so it writes
            ' nothing below.
            Dim Observable2 As Boolean = False, ImpOK2 As Boolean = False
            Dim Tp2 As String = ""
            Dim TpS2 As String = ""

            If ValidRow Then
                TagNm = SumArr(R, 1).ToString()
                ErrDev = SumArr(R, 2).ToString()
                ErrType = SumArr(R, 3).ToString()
                ' A blank cell counts as 0. Otherwise the cell object is converted to Double on
                ' assignment, and text that is not numeric raises an error that ends the whole
                ' loop.
                MValue = If(SumArr(R, 4).ToString() = "", 0.0, SumArr(R, 4))
                ErrStr = SumArr(R, 5).ToString()
                SuppliedVal = If(SumArr(R, 6).ToString() = "", 0.0, SumArr(R, 6))
                ReplicNum = If(SumArr(R, 7).ToString() = "", 0.0, SumArr(R, 7))
                MUnit = SumArr(R, 8).ToString()
                ' V rows ignore the unit column, so their unit always becomes "1" once the
                ' brackets are stripped below.
                If VarTP = "V" Then
                    MUnit = "[1]"
                End If
                ' Only the first character of the error type is kept and passed to GetErrVal and
                ' SetValType.
                ErrType = Left(ErrType, 1)
                ErrValue = GetErrVal(ErrType, ErrStr)
                MUnit = Trim(GetSubstring(MUnit, "[", "]", 0, 0))
                VarIdx = GetVarPos(VarTP, TagNm, "")
                VarMidx = 0
                ' A concentration tag holds a species before "<" and a stream inside "<...>". For
                ' example, "H2O<Feed>" gives VarTP1 "H2O" and TagNm "Feed". Prepending "[" gives
                ' the first GetSubstring call an opening delimiter.
                If VarTP = "C" Then
                    VarTP1 = Trim(GetSubstring("[" & TagNm, "[", "<", 0, 0))
                    TagNm = Trim(GetSubstring(TagNm, "<", ">", 0, 0))
                    VarIdx = GetVarPos("S", TagNm, "")
                    VarMidx = GetVarPos(VarTP, "", VarTP1)
                    If VarIdx > 0 And VarMidx > 0 Then
                        Observable2 = IsValueObservable("C", VarIdx, VarMidx, Tp2, TpS2)
                        ' The concentration check uses the model unit BDT.U.Conc, not the row's
                        ' unit. The unit is then reduced to one of the tokens known to
                        ' CleanConcUnits.
                        ImpOK2 = IsProperValue("C", Tp2, BDT.U.Conc, SuppliedVal, False)
                        MUnit = CleanConcUnits(MUnit)
                    End If
                Else
                    If VarIdx > 0 Then
                        Observable2 = IsValueObservable(VarTP, VarIdx, VarMidx, Tp2, TpS2)
                        ImpOK2 = IsProperValue(VarTP, Tp2, MUnit, SuppliedVal, False)
                    End If
                End If
            End If
            ' For type ValTP.n, a rejected supplied value that is zero or negative is replaced by
            ' SLV.EpsR and accepted.
            If Tp2 = ValTP.n Then
                If Not ImpOK2 Then
                    If IsLEZero(SuppliedVal) Then
                        SuppliedVal = SLV.EpsR
                        ImpOK2 = True
                    End If
                End If
            End If

            ' Without UpdateInputs, the measured value from column 4 is written for every resolved
            ' tag. With it, only observable and acceptable rows are written, using the supplied
            ' value from column 6.
            If Not UpdateInputs Then
                ' TaskVal2 keeps the imported value, so that the error is converted as the imported
                ' value plus the error, less the converted value.
                TaskVal2 = MValue
                MValue = RecalcToTaskUnits(VarTP, MUnit, MValue, VarIdx)
                If IsGTZero(ErrValue) Then
                    ' Converting value plus error and subtracting the converted value keeps offset
                    ' conversions right. For example, if a conversion adds 273.15, then 100 and
                    ' 102 become 373.15 and 375.15, so the error stays 2 instead of becoming
                    ' 275.15.
                    TaskVal2 = RecalcToTaskUnits(VarTP, MUnit, TaskVal2 + ErrValue, VarIdx) : ErrValue = TaskVal2 - MValue
                End If
                ' The three calls are on one If line, so none of them runs for a tag that
                ' GetVarPos could not resolve.
                If VarIdx > 0 Then SetValType(VarTP, VarIdx, VarMidx, ErrType) : SetVarValue(VarTP, VarIdx, VarMidx, MValue, True) : SetVarError(VarTP, VarIdx, VarMidx, ErrValue)
            Else
                If Observable2 And ImpOK2 Then
                    TaskVal2 = SuppliedVal
                    ' The converted supplied value becomes MValue too, so the error is taken
                    ' against it in the same way as above.
                    SuppliedVal = RecalcToTaskUnits(VarTP, MUnit, SuppliedVal, VarIdx)
                    MValue = SuppliedVal
                    If IsGTZero(ErrValue) Then
                        TaskVal2 = RecalcToTaskUnits(VarTP, MUnit, TaskVal2 + ErrValue, VarIdx) : ErrValue = TaskVal2 - MValue
                    End If
                    If VarIdx > 0 Then
                        SetValType(VarTP, VarIdx, VarMidx, ErrType)
                        SetVarValue(VarTP, VarIdx, VarMidx, MValue, True)
                        ' The same value is written twice, once with each flag value of
                        ' SetVarValue.
                        SetVarValue(VarTP, VarIdx, VarMidx, SuppliedVal, False)
                        SetVarError(VarTP, VarIdx, VarMidx, ErrValue)
                    End If
                End If

            End If
        Next R
' This label is reached both by a normal end and by an error; the sign tells the caller which.
Err_:
        PassTaskParams = -Err.Number
    End Function
    ''' <summary>
    ''' Returns the first listed token that starts at position 1 or 2 of OldUnit, or "" if none
    ''' does. "%/100" is tried before "%" so that it is not cut down to "%". For example, " PPM"
    ''' matches at 2 and gives "PPM", while "mg/PPM" matches at 4 and gives "".
    ''' </summary>
    Public Function CleanConcUnits(ByVal OldUnit As String) As String
        Dim i As Integer
        Dim arrUnits() As String = {"%/100", "%", "PPT", "PPM"}
        CleanConcUnits = ""
        For i = 0 To arrUnits.GetUpperBound(0)
            Dim Pos As Integer = InStr(OldUnit, arrUnits(i))
            If Pos = 1 OrElse Pos = 2 Then
                CleanConcUnits = arrUnits(i)
                Exit For
            End If
        Next i
    End Function
    ''' <summary>
    ''' Returns 6 on a tag mismatch without passing through Err_. Otherwise it returns 0 when done,
    ''' or minus the error number on a runtime error, including an index beyond the arrays.
    ''' </summary>
    Public Function PassTagParams(ByVal SrcID() As String, ByVal TagNm() As String, ByVal MValue() As Double, ByVal ToTaskUnits As Boolean) As Integer
        'used for Excel imports
        On Error GoTo Err_
        Dim strSrc As String = "", VarName As String = "", MUnit As String = ""
        Dim ksd As Integer, ksc As Integer, kst As Integer, ksp As Integer, ksx As Integer
        Dim ksv As Integer, kseps As Integer
        Dim i As Integer
        ' G_Import2D gets one row per tag: source, tag, value text, unit and status. SrcID and
        ' MValue are read at the same indices, so they must be at least as long as TagNm.
        ReDim G_Import2D(TagNm.GetUpperBound(0), 4)
        For i = 0 To TagNm.GetUpperBound(0)
            G_Import2D(i, 0) = SrcID(i)
            G_Import2D(i, 1) = TagNm(i)
            ' Rows holding the missing marker show an empty value and the status message 1611; all
            ' others show the number and an empty status.
            If IsEQZero(8.0E+29 - MValue(i)) Then
                G_Import2D(i, 2) = ""
                G_Import2D(i, 4) = Msg(1611, -1)
            Else
                G_Import2D(i, 2) = MValue(i).ToString
                G_Import2D(i, 4) = ""
            End If
            G_Import2D(i, 3) = ""
        Next i
        '
        Dim ud As Integer = -1
        For ksd = 1 To BDT.Strm.n
            AnalImpRef("S", ksd, 0, strSrc, VarName, MUnit, "", "", "")
            If Trim(VarName) <> "" Then
                ud = ud + 1
                G_Import2D(ud, 3) = MUnit
                ' There are three cases: both source and tag given, then the value is checked and
                ' stored; tag only, then the item is recorded as missing; blank tag, then only the
                ' unit is recorded.
                If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                    'pick or hand input
                    If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                        G_Import2D(ud, 4) = VarName & " ???"
                        PassTagParams = 6 : Exit Function
                    End If
                    If IsValMissing(MValue(ud)) Then
                        AppendMissValue("S", ksd, 0, Grid2D)
                        AppendMissValue("S", ksd, 0, G_Miss2D)
                    Else
                        ' The raw value is stored first and is replaced only when ToTaskUnits asks
                        ' for conversion. Only the stream call passes the index to
                        ' RecalcToTaskUnits; the other types pass 0.
                        BDT.Strm.InV(ksd) = MValue(ud)
                        If ToTaskUnits Then
                            BDT.Strm.InV(ksd) = RecalcToTaskUnits("S", MUnit, MValue(ud), ksd)
                        End If
                        ' The zero test uses the raw imported value. A zero value is still stored,
                        ' and it is also listed in Grid2D and G_Zero2D.
                        If IsEQZero(MValue(ud)) Then
                            AppendMissValue("S", ksd, 0, Grid2D)
                            AppendMissValue("S", ksd, 0, G_Zero2D)
                        End If
                    End If
                ElseIf TagNm(ud) <> "" Then 'skipped sources
                    AppendMissValue("S", ksd, 0, Grid2D)
                    AppendMissValue("S", ksd, 0, G_Miss2D)
                End If
            End If
            ' Components are visited only for balanced streams, right after their stream, so they
            ' take the next ud slots.
            If AreCompsBalanced(ksd) Then
                For ksc = 1 To BDT.C.n
                    AnalImpRef("C", ksd, ksc, strSrc, VarName, MUnit, "", "", "")
                    If Trim(VarName) <> "" Then
                        ud = ud + 1
                        G_Import2D(ud, 3) = MUnit
                        If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                            If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                                G_Import2D(ud, 4) = VarName & " ???"
                                PassTagParams = 6 : Exit Function
                            End If
                            If IsValMissing(MValue(ud)) Then
                                AppendMissValue("C", ksd, ksc, Grid2D)
                                AppendMissValue("C", ksd, ksc, G_Miss2D)
                            Else
                                BDT.C.InV(ksd, ksc) = MValue(ud)
                                If ToTaskUnits Then
                                    BDT.C.InV(ksd, ksc) = RecalcToTaskUnits("C", MUnit, MValue(ud), 0)
                                End If
                                If IsEQZero(MValue(ud)) Then
                                    AppendMissValue("C", ksd, ksc, Grid2D)
                                    AppendMissValue("C", ksd, ksc, G_Zero2D)
                                End If
                            End If
                        ElseIf TagNm(ud) <> "" Then 'skipped species
                            AppendMissValue("C", ksd, ksc, Grid2D)
                            AppendMissValue("C", ksd, ksc, G_Miss2D)
                        End If
                    End If
                Next ksc
            End If
        Next ksd
        ' Temperatures follow the same match, store and list pattern as streams.
        For kst = 1 To BDT.T.n
            AnalImpRef("T", kst, 0, strSrc, VarName, MUnit, "", "", "")
            If Trim(VarName) <> "" Then
                ud = ud + 1
                G_Import2D(ud, 3) = MUnit
                If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                    If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                        G_Import2D(ud, 4) = VarName & " ???"
                        PassTagParams = 6 : Exit Function
                    End If
                    If IsValMissing(MValue(ud)) Then
                        AppendMissValue("T", kst, 0, Grid2D)
                        AppendMissValue("T", kst, 0, G_Miss2D)
                    Else
                        BDT.T.InV(kst) = MValue(ud)
                        If ToTaskUnits Then
                            BDT.T.InV(kst) = RecalcToTaskUnits("T", MUnit, MValue(ud), 0)
                        End If
                        If IsEQZero(MValue(ud)) Then
                            AppendMissValue("T", kst, 0, Grid2D)
                            AppendMissValue("T", kst, 0, G_Zero2D)
                        End If
                    End If
                ElseIf TagNm(ud) <> "" Then 'skipped tags
                    AppendMissValue("T", kst, 0, Grid2D)
                    AppendMissValue("T", kst, 0, G_Miss2D)
                End If
            End If
        Next kst
        ' Pressures follow the same match, store and list pattern as streams.
        For ksp = 1 To BDT.P.n
            AnalImpRef("P", ksp, 0, strSrc, VarName, MUnit, "", "", "")
            If Trim(VarName) <> "" Then
                ud = ud + 1
                G_Import2D(ud, 3) = MUnit
                If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                    If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                        G_Import2D(ud, 4) = VarName & " ???"
                        PassTagParams = 6 : Exit Function
                    End If
                    If IsValMissing(MValue(ud)) Then
                        AppendMissValue("P", ksp, 0, Grid2D)
                        AppendMissValue("P", ksp, 0, G_Miss2D)
                    Else
                        BDT.P.InV(ksp) = MValue(ud)
                        If ToTaskUnits Then
                            BDT.P.InV(ksp) = RecalcToTaskUnits("P", MUnit, MValue(ud), 0)
                        End If
                        If IsEQZero(MValue(ud)) Then
                            AppendMissValue("P", ksp, 0, Grid2D)
                            AppendMissValue("P", ksp, 0, G_Zero2D)
                        End If
                    End If
                ElseIf TagNm(ud) <> "" Then 'skipped phases
                    AppendMissValue("P", ksp, 0, Grid2D)
                    AppendMissValue("P", ksp, 0, G_Miss2D)
                End If
            End If
        Next ksp
        ' X values follow the same match, store and list pattern as streams.
        For ksx = 1 To BDT.X.n
            AnalImpRef("X", ksx, 0, strSrc, VarName, MUnit, "", "", "")
            If Trim(VarName) <> "" Then
                ud = ud + 1
                G_Import2D(ud, 3) = MUnit
                If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                    If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                        G_Import2D(ud, 4) = VarName & " ???"
                        PassTagParams = 6 : Exit Function
                    End If
                    If IsValMissing(MValue(ud)) Then
                        AppendMissValue("X", ksx, 0, Grid2D)
                        AppendMissValue("X", ksx, 0, G_Miss2D)
                    Else
                        BDT.X.InV(ksx) = MValue(ud)
                        If ToTaskUnits Then
                            BDT.X.InV(ksx) = RecalcToTaskUnits("X", MUnit, MValue(ud), 0)
                        End If
                        If IsEQZero(MValue(ud)) Then
                            AppendMissValue("X", ksx, 0, Grid2D)
                            AppendMissValue("X", ksx, 0, G_Zero2D)
                        End If
                    End If
                ElseIf TagNm(ud) <> "" Then 'skipped phases
                    AppendMissValue("X", ksx, 0, Grid2D)
                    AppendMissValue("X", ksx, 0, G_Miss2D)
                End If
            End If
        Next ksx
        ' EPS values follow the same match, store and list pattern as streams.
        For kseps = 1 To BDT.Eps.n
            AnalImpRef("EPS", kseps, 0, strSrc, VarName, MUnit, "", "", "")
            If Trim(VarName) <> "" Then
                ud = ud + 1
                G_Import2D(ud, 3) = MUnit
                If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                    If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                        G_Import2D(ud, 4) = VarName & " ???"
                        PassTagParams = 6 : Exit Function
                    End If
                    If IsValMissing(MValue(ud)) Then
                        AppendMissValue("EPS", kseps, 0, Grid2D)
                        AppendMissValue("EPS", kseps, 0, G_Miss2D)
                    Else
                        BDT.Eps.InV(kseps) = MValue(ud)
                        If ToTaskUnits Then
                            BDT.Eps.InV(kseps) = RecalcToTaskUnits("EPS", MUnit, MValue(ud), 0)
                        End If
                        If IsEQZero(MValue(ud)) Then
                            AppendMissValue("EPS", kseps, 0, Grid2D)
                            AppendMissValue("EPS", kseps, 0, G_Zero2D)
                        End If
                    End If
                ElseIf TagNm(ud) <> "" Then 'skipped  variances
                    AppendMissValue("EPS", kseps, 0, Grid2D)
                    AppendMissValue("EPS", kseps, 0, G_Miss2D)
                End If
            End If
        Next kseps
        ' V items are counted by BDT.A.n and stored in BDT.A.InV.
        For ksv = 1 To BDT.A.n
            AnalImpRef("V", ksv, 0, strSrc, VarName, MUnit, "", "", "")
            If Trim(VarName) <> "" Then
                ud = ud + 1
                G_Import2D(ud, 3) = MUnit
                If SrcID(ud) <> "" And TagNm(ud) <> "" Then
                    If Not TagsMatched(strSrc, SrcID(ud), VarName, TagNm(ud)) Then
                        G_Import2D(ud, 4) = VarName & " ???"
                        PassTagParams = 6 : Exit Function
                    End If
                    If IsValMissing(MValue(ud)) Then
                        AppendMissValue("V", ksv, 0, Grid2D)
                        AppendMissValue("V", ksv, 0, G_Miss2D)
                    Else
                        BDT.A.InV(ksv) = MValue(ud)
                        If ToTaskUnits Then
                            BDT.A.InV(ksv) = RecalcToTaskUnits("V", MUnit, MValue(ud), 0)
                        End If
                        If IsEQZero(MValue(ud)) Then
                            AppendMissValue("V", ksv, 0, Grid2D)
                            AppendMissValue("V", ksv, 0, G_Zero2D)
                        End If
                    End If
                ElseIf TagNm(ud) <> "" Then 'skipped  variances
                    AppendMissValue("V", ksv, 0, Grid2D)
                    AppendMissValue("V", ksv, 0, G_Miss2D)
                End If
            End If
        Next ksv
' This label is reached both by a normal end, which returns 0, and by a runtime error.
Err_:
        PassTagParams = -Err.Number
    End Function
End Module
End Namespace
