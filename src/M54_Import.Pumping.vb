' Copies timeseries values from one configured source to one configured target for the tag pairs
' listed in a text file, and records progress, warnings, errors and final counts in a log next to
' that file. RunPumping checks the dates, resets the log, resolves source and target indices,
' tests both connections and parses the tag list. It then reads each tag at each time step,
' optionally converts it between units, exports it, and finally saves and writes a summary.
' AddPumpingError is the single writer for that log. GetPumpedTagType supplies the type check used
' by the parser, while ConvertToReconUnit, ImproveZeroGuess and ApplyMasterValue are independent
' unit and value helpers.
Imports System.IO

Namespace Torlafen.Net
Partial Module M54_Import

#Region "Pumping from reference timeseries file"


    ''' <summary>
    ''' The outcome of RunPumping is reported only through the .ERR log. When both dates are empty,
    ''' or the tag file is absent, it returns before any log exists.
    ''' </summary>
    Public Sub RunPumping(SrcBegDate As String, SrcEndDate As String, StepMinutes As Integer,
                            SrcID As String, TrgID As String, FileID As String,
                            PerStamp As Integer, AvgVal As Boolean, RecVal As Boolean)
        Dim SrcDtmIsOK As Boolean
        Dim SrcBegDtm As DateTime
        Dim SrcEndDtm As DateTime
        Dim SrcIdx As Integer
        Dim TrgIdx As Integer
        Dim TargIdx As Integer
        Dim FileERR As String
        Dim n As Integer
        Dim List() As String
        Dim BaseNm As String
        Dim POS As Integer
        Dim LEN0 As Integer
        Dim SrcNameVector() As String
        Dim TrgNameVector() As String
        Dim SrcUnitVector() As String
        Dim TrgUnitVector() As String
        Dim SrcVarTPvector() As String
        Dim TrgVarTPvector() As String
        Dim SrcValVector() As String
        Dim TrgValVector() As String
        Dim ValVar As Integer
        Dim p As Integer
        Dim SrcStpDtm As DateTime
        Dim TargStp As DateTime
        Dim ExpDtm As DateTime
        Dim SrcDtmStr As String
        Dim TrgDtmStr As String
        Dim ValOK As Boolean
        Dim SrcVal As String
        Dim SrcVal0 As Double
        Dim ValEnt As Boolean
        Dim Ys1 As String
        Dim Yt1 As String
        Dim OKcount As Integer
        Dim ERRcount As Integer
        Dim VALcount As Integer
        Dim MkLn As String
        Dim Wrn1 As String
        Dim Err1 As String

        MkLn = ""
        Err1 = "ERR: "
        Wrn1 = "WRN: "

        ' If only one date is given, the other copies it, so the range collapses to a single point
        ' in time.
        If SrcBegDate = "" And SrcEndDate = "" Then Exit Sub

        If SrcEndDate = "" Then
            SrcEndDate = SrcBegDate
        ElseIf SrcBegDate = "" Then
            SrcBegDate = SrcEndDate
        End If

        If Not FilePresent(FileID) Then Exit Sub

        ' The log takes the tag file's folder and base name with an .ERR extension, so a tag file
        ' ...\tags.txt logs to ...\tags.ERR.
        FileERR = SlashAddition(Path.GetDirectoryName(FileID))
        If Not FileERR.EndsWith("\") Then FileERR = FileERR & "\"
        BaseNm = Path.GetFileNameWithoutExtension(FileID)
        FileERR = FileERR & BaseNm & ".ERR"

        ' A non-empty log from an earlier run is backed up with a .BAK extension and then deleted,
        ' so every run writes to a fresh log. An empty old log is simply deleted.
        If FilePresent(FileERR) Then
            Dim LEN1 As Long
            LEN1 = FileLen(FileERR)
            If LEN1 > 0 Then FileBackUp(FileERR, ".BAK")
        End If
        KillFile(FileERR)

        If SrcID = TrgID Then
            AddPumpingError(FileERR, Err1 & "Source and target IDs must differ")
            Exit Sub
        End If

        PathTo.App = App_StartupPath()
        If Not PathTo.App.EndsWith("\") Then PathTo.App += "\"
        PathTo.Conf = PathTo.App & "CONF\"

        ' Sources and targets are read only when their lists are empty, so lists already loaded
        ' are reused across calls.
        src.n_Old = 0
        If src.n = 0 Then ReadSources("", "")
        If src.n = 0 Then
            AddPumpingError(FileERR, Err1 & "Sources not found")
            Exit Sub
        End If
        ' GetVectorIdx is called with 1 here, and any index below 1 is treated as not found.
        SrcIdx = GetVectorIdx(1, SrcID, src.ID)
        If SrcIdx < 1 Then
            AddPumpingError(FileERR, Err1 & "Source '" & SrcID & "' not found")
            Exit Sub
        End If

        TRG.n_Old = 0
        If TRG.n = 0 Then ReadTargets("")
        If TRG.n = 0 Then
            AddPumpingError(FileERR, Err1 & "Targets not found")
            Exit Sub
        End If
        TargIdx = GetVectorIdx(1, TrgID, TRG.ID)
        If TargIdx < 1 Then
            AddPumpingError(FileERR, Err1 & "Target '" & TrgID & "' not found")
            Exit Sub
        End If

        ' TrgIdx looks up the target ID in the source list rather than the target list. It is
        ' passed together with TargIdx to IsTargetOK_Values, GetExportDtm and IsValueExported.
        TrgIdx = GetVectorIdx(1, TrgID, src.ID)

        ' A step of zero or less defaults to 60 minutes. The step is stored in the shared
        ' BDT.BalStep and AtmPres is reset before any date work.
        If StepMinutes <= 0 Then StepMinutes = 60

        BDT.BalStep = StepMinutes
        BDT.AtmPres = 0

        ' Each date is tried with GetWinDateTime first, then with VB's IsDate and implicit
        ' conversion. The begin date is parsed only when the end date succeeded, so one flag
        ' covers both dates.
        SrcEndDtm = GetWinDateTime(SrcEndDate, SrcDtmIsOK)
        If Not SrcDtmIsOK Then
            If IsDate(SrcEndDate) Then
                SrcEndDtm = SrcEndDate
                SrcDtmIsOK = True
            End If
        End If
        If SrcDtmIsOK Then
            SrcBegDtm = GetWinDateTime(SrcBegDate, SrcDtmIsOK)
            If Not SrcDtmIsOK Then
                If IsDate(SrcBegDate) Then
                    SrcBegDtm = SrcBegDate
                    SrcDtmIsOK = True
                End If
            End If
        End If
        If Not SrcDtmIsOK Then
            AddPumpingError(FileERR, Err1 & "Invalid dates")
            Exit Sub
        End If

        If CFG.VersionNum = 0 Then ReadMainConfig()

        ' Both connections are tested at the end date before the tag file is read, so a failure
        ' aborts the run without logging anything about tags.
        ValEnt = IsSourceOK_Values(SrcIdx, SrcEndDtm, "", "", False)
        If Not ValEnt Then
            AddPumpingError(FileERR, Err1 & "Connection to source '" & SrcID & "' failed")
            Exit Sub
        End If

        ValEnt = IsTargetOK_Values(TrgIdx, TargIdx, SrcEndDtm, "")
        If Not ValEnt Then
            AddPumpingError(FileERR, Err1 & "Connection to target '" & TrgID & "' failed")
            Exit Sub
        End If

        ' The tag arrays are sized to the line count, and ValVar indexes only the accepted pairs,
        ' so rejected or blank lines leave no gaps.
        ReDim List(-1)
        FileReading(FileID, List)
        n = UBound(List)
        ReDim SrcNameVector(n)
        ReDim TrgNameVector(n)
        ReDim SrcUnitVector(n)
        ReDim TrgUnitVector(n)
        ReDim SrcVarTPvector(n)
        ReDim TrgVarTPvector(n)
        ReDim SrcValVector(n)
        ReDim TrgValVector(n)

        ValVar = -1
        ' Items 1 and 2 hold the source and target specs, and ReDim Preserve guarantees both exist
        ' on short lines. For example, a spec "FT101 [t/h]" yields the name "FT101" and the unit
        ' "T/H".
        For p = 0 To n
            If List(p) = "" Then Continue For
            Dim Items(-1) As String
            LineDemount(List(p), Items, ";", "")
            ReDim Preserve Items(2)

            If Items(1) = "" And Items(2) = "" Then Continue For
            ' An empty target spec copies the whole source spec, including its unit.
            If Items(2) = "" Then Items(2) = Items(1)

            If Items(1) <> "" Then
                ValVar = ValVar + 1
                ' POS and LEN0 report where the bracketed unit was found. When both are nonzero,
                ' the name is the trimmed text before "["; otherwise the whole spec is taken as
                ' the name.
                SrcUnitVector(ValVar) = UCase(Trim(GetSubstring(Items(1), "[", "]", POS, LEN0)))
                If POS * LEN0 > 0 Then
                    SrcNameVector(ValVar) = Trim$(Left$(Items(1), POS - 1))
                Else
                    SrcNameVector(ValVar) = Items(1)
                End If

                TrgUnitVector(ValVar) = UCase(Trim(GetSubstring(Items(2), "[", "]", POS, LEN0)))
                If POS * LEN0 > 0 Then
                    TrgNameVector(ValVar) = Trim$(Left$(Items(2), POS - 1))
                Else
                    TrgNameVector(ValVar) = Items(2)
                End If
                ' A target spec holding only a unit, such as "[kg/s]", takes the source tag's
                ' name.
                If TrgNameVector(ValVar) = "" Then TrgNameVector(ValVar) = SrcNameVector(ValVar)

                ' An empty target unit inherits the source unit. When both are empty they stay
                ' empty, and only recalculation mode rejects that case.
                If SrcUnitVector(ValVar) = "" And TrgUnitVector(ValVar) = "" Then
                ElseIf TrgUnitVector(ValVar) = "" Then
                    TrgUnitVector(ValVar) = SrcUnitVector(ValVar)
                End If

                ' Decrementing ValVar lets the next accepted pair overwrite the rejected slot, so
                ' a rejection needs no cleanup.
                If RecVal And SrcUnitVector(ValVar) = "" Then
                    AddPumpingError(FileERR, Err1 & "Source tag '" & SrcNameVector(ValVar) & "': unknown units")
                    ValVar = ValVar - 1
                    Continue For
                ElseIf RecVal And TrgUnitVector(ValVar) = "" Then
                    AddPumpingError(FileERR, Err1 & "Target tag '" & TrgNameVector(ValVar) & "': unknown units")
                    ValVar = ValVar - 1
                    Continue For
                End If
                ' Without recalculation, differing units only raise a warning, and values are
                ' copied unchanged.
                If Not RecVal Then
                    If TrgUnitVector(ValVar) <> SrcUnitVector(ValVar) Then
                        Yt1 = "Different units: "
                        Yt1 = Yt1 & "source tag '" & SrcNameVector(ValVar) & "' [" & SrcUnitVector(ValVar) & "]; "
                        Yt1 = Yt1 & "target tag '" & TrgNameVector(ValVar) & "' [" & TrgUnitVector(ValVar) & "]"
                        AddPumpingError(FileERR, Wrn1 & Yt1)
                    End If
                Else
                    ' With recalculation, identical units always pass. Otherwise, both types must
                    ' be known (not "?") and equal, or the pair is rejected.
                    SrcVarTPvector(ValVar) = GetPumpedTagType(SrcUnitVector(ValVar))
                    TrgVarTPvector(ValVar) = GetPumpedTagType(TrgUnitVector(ValVar))

                    Yt1 = ""
                    Yt1 = Yt1 & "source tag '" & SrcNameVector(ValVar) & "' <" & SrcVarTPvector(ValVar) & ">; "
                    Yt1 = Yt1 & "target tag '" & TrgNameVector(ValVar) & "' <" & TrgVarTPvector(ValVar) & ">"

                    If TrgUnitVector(ValVar) = SrcUnitVector(ValVar) Then
                    ElseIf SrcVarTPvector(ValVar) = "?" Or TrgVarTPvector(ValVar) = "?" Then
                        Yt1 = "Unknown type(s): " & Yt1
                        AddPumpingError(FileERR, Err1 & Yt1)
                        ValVar = ValVar - 1
                        Continue For
                    ElseIf SrcVarTPvector(ValVar) <> TrgVarTPvector(ValVar) Then
                        Yt1 = "Different types: " & Yt1
                        AddPumpingError(FileERR, Err1 & Yt1)
                        ValVar = ValVar - 1
                        Continue For
                    End If
                End If
            End If
        Next

        If ValVar < 0 Then
            AddPumpingError(FileERR, Err1 & "No valid tags")
            Exit Sub
        End If

        AddPumpingError(FileERR, "Export started: " & GetAppDateTime(Date.Now, True))

        ' The arrays are trimmed to the accepted pairs, and ValVar is reused below as the count of
        ' values skipped on import.
        n = ValVar

        ReDim Preserve SrcNameVector(n) : ReDim Preserve TrgNameVector(n)
        ReDim Preserve SrcUnitVector(n) : ReDim Preserve TrgUnitVector(n)
        ReDim Preserve SrcVarTPvector(n) : ReDim Preserve TrgVarTPvector(n)
        ReDim Preserve SrcValVector(n) : ReDim Preserve TrgValVector(n)

        ValVar = 0
        OKcount = 0
        ERRcount = 0
        VALcount = 0

        ' All time steps for one tag are processed before the next tag starts, and the timestamp
        ' restarts from the begin date for every tag.
        For p = 0 To n
            SrcVal = ""
            Ys1 = SrcVarTPvector(p)
            SrcStpDtm = GetBegDtm(SrcBegDtm)

            ' Steps advance through GetEndDtm and stop at the first one past the requested end or
            ' past the current time, so future values are never requested.
            Do While True
                SrcStpDtm = GetEndDtm(SrcStpDtm)

                If SrcStpDtm > SrcEndDtm Then Exit Do
                If SrcStpDtm > Date.Now Then Exit Do

                ' The source's STAMP setting decides the target timestamp. Setting 0 applies
                ' GetEndDtm to the step, 1 applies GetMidDtm and then GetEndDtm, and 2 keeps the
                ' step itself, except for a Text source with FMT 1.
                Select Case src.STAMP(SrcIdx)
                    Case 0
                        TargStp = GetEndDtm(SrcStpDtm)
                    Case 1
                        TargStp = GetMidDtm(SrcStpDtm)
                        TargStp = GetEndDtm(TargStp)
                    Case 2
                        TargStp = SrcStpDtm
                        If src.src(SrcIdx) = SourceTP.Text And src.FMT(SrcIdx) = 1 Then
                            TargStp = GetEndDtm(SrcStpDtm)
                        End If
                End Select
                ' Every tag and step pair is counted exactly once here. Each one then ends in
                ' OKcount, ERRcount or ValVar, so the summary satisfies VALcount = OKcount +
                ' ERRcount + ValVar.
                VALcount = VALcount + 1
                ' ExpDtm is used only to format the timestamp shown in export-failure warnings.
                ExpDtm = GetExportDtm(TrgIdx, TargStp, Nothing)

                SrcDtmStr = GetAppDateTimeShort(SrcStpDtm, True)
                TrgDtmStr = GetAppDateTimeShort(ExpDtm, True)

                ' The value is requested at TargStp, not SrcStpDtm, and the flag passed is the
                ' inverse of AvgVal.
                ValOK = IsValueImported(SrcIdx, SrcNameVector(p), TargStp, Not AvgVal, False, "AVG", SrcVal, Nothing)
                If ValOK Then
                    If IsAppDbl(SrcVal, SrcVal0) Then
                        ' Str$ always writes "." as the decimal separator and puts a leading space
                        ' before non-negative numbers, which Trim$ removes.
                        SrcValVector(p) = Trim$(Str$(SrcVal0))

                        If RecVal Then
                            ' The source type picks the conversion, since recalculation mode
                            ' accepted the pair only with equal types or identical units. "ML" and
                            ' "M" share RecalcM, and any type without a case passes the value
                            ' through unchanged.
                            Select Case Ys1
                                Case "MF"
                                    SrcVal0 = RecalcMF(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "HF"
                                    SrcVal0 = RecalcHF(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "T"
                                    SrcVal0 = RecalcT(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "P"
                                    SrcVal0 = RecalcP(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "X"
                                    SrcVal0 = RecalcX(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "HTC"
                                    SrcVal0 = RecalcHTC(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "CT"
                                    SrcVal0 = RecalcCT(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "VL"
                                    SrcVal0 = RecalcV(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "ML"
                                    SrcVal0 = RecalcM(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "M"
                                    SrcVal0 = RecalcM(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "L"
                                    SrcVal0 = RecalcL(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "DV"
                                    SrcVal0 = RecalcDV(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "D"
                                    SrcVal0 = RecalcD(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "H"
                                    SrcVal0 = RecalcH(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "SE"
                                    SrcVal0 = RecalcSE(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                                Case "C"
                                    SrcVal0 = RecalcC(SrcUnitVector(p), TrgUnitVector(p), SrcVal0)
                            End Select
                        End If
                        TrgValVector(p) = Trim$(Str$(SrcVal0))

                        ValEnt = IsValueExported(TrgIdx, TargIdx, TrgNameVector(p), _
                                                TargStp, SrcVal0, False)
                        If ValEnt Then
                            OKcount = OKcount + 1
                        Else
                            AddPumpingError(FileERR, Wrn1 & "Target tag '" & TrgNameVector(p) & _
                                                     "' timestamp " & TrgDtmStr & _
                                                     " - export failed")
                            ERRcount = ERRcount + 1
                        End If
                    Else
                        ' An empty SrcVal means the import reported success but returned nothing.
                        ' Any other text means the value was not numeric.
                        If SrcVal = "" Then
                            AddPumpingError(FileERR, Wrn1 & "Source tag '" & _
                                                    SrcNameVector(p) & _
                                                    "' timestamp " & SrcDtmStr & _
                                                    " - missing value")
                            ValVar = ValVar + 1
                        Else
                            AddPumpingError(FileERR, Wrn1 & "Source tag '" & _
                                                    SrcNameVector(p) & _
                                                    "' timestamp " & SrcDtmStr & _
                                                    " - wrong value '" & SrcVal & "'")
                            ValVar = ValVar + 1
                        End If
                    End If
                Else
                    AddPumpingError(FileERR, Wrn1 & "Source tag '" & SrcNameVector(p) & _
                                             "' timestamp " & SrcDtmStr & _
                                             " - import failed")
                    ValVar = ValVar + 1
                End If

                APP_DoEvents()

            Loop
        Next
        ' SaveAfterExport runs once, after all tags, and the timing lines are written only for
        ' Text sources.
        If src.src(SrcIdx) = SourceTP.Text Then _
            AddPumpingError(FileERR, "File saving started: " & GetAppDateTime(Date.Now, True))
        SaveAfterExport(SrcIdx)
        If src.src(SrcIdx) = SourceTP.Text Then _
            AddPumpingError(FileERR, "File saving ended: " & GetAppDateTime(Date.Now, True))
        AddPumpingError(FileERR, "Export ended: " & GetAppDateTime(Date.Now, True))
        AddPumpingError(FileERR, "")
        ' The four counts are written last, after an empty separator line.
        AddPumpingError(FileERR, "Number of values: " & Str$(VALcount))
        AddPumpingError(FileERR, "Exported values: " & Str$(OKcount))
        AddPumpingError(FileERR, "Excluded from export (missing or wrong): " & Str$(ValVar))
        AddPumpingError(FileERR, "Export failed: " & Str$(ERRcount))
    End Sub

    ''' <summary>
    ''' AddPumpingError creates the log with its first line when the file is absent and appends
    ''' otherwise. Progress lines, warnings and errors all pass through it, and an empty message
    ''' writes a blank line.
    ''' </summary>
    Public Sub AddPumpingError(FileERR As String, ErrMess As String)
        Dim TheLine As String()

        ReDim TheLine(0)
        TheLine(0) = ErrMess

        If FilePresent(FileERR) Then
            AppendToFile(FileERR, TheLine(0))
        Else
            FileWriting(FileERR, TheLine)
        End If
    End Sub

    ''' <summary>
    ''' ConvertToReconUnit upper-cases and trims the unit in place and applies CancelCode with a
    ''' space. It then maps the spellings C, °C, DEGC and DEG.C to "C"; any other unit is left
    ''' upper-cased.
    ''' </summary>
    Public Sub ConvertToReconUnit(ByRef Unit As String)
        Dim Unit0() As String
        Dim POS As Integer

        Unit = UCase(Trim$(Unit))
        If Unit = "" Then Exit Sub

        CancelCode(Unit, " ")

        ReDim Unit0(3)
        Unit0(0) = "C" : Unit0(1) = "°C" : Unit0(2) = "DEGC" : Unit0(3) = "DEG.C"
        ' With base 0, an index of 0 or more means the unit matched one of the four spellings.
        POS = GetVectorIdx(0, Unit, Unit0)
        If POS >= 0 Then
            Unit = "C"
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' GetPumpedTagType asks GetAuxType first and falls back to GetVarType when that gives nothing
    ''' or "U". An empty unit skips GetAuxType. It returns "?" when both give nothing, which
    ''' RunPumping treats as an unknown type.
    ''' </summary>
    Public Function GetPumpedTagType(Unit As String) As String
        GetPumpedTagType = ""
        If Unit <> "" Then GetPumpedTagType = GetAuxType(Unit, 0)
        If GetPumpedTagType = "" Or GetPumpedTagType = "U" Then _
        GetPumpedTagType = GetVarType(Unit, "")
        If GetPumpedTagType = "" Then GetPumpedTagType = "?"
    End Function

    ''' <summary>
    ''' ImproveZeroGuess replaces a zero value only when Tp is ValTP.n. Types X and C become 0.5 of
    ''' "%/100" converted to the given unit, or to BDT.U.Conc when the unit is empty. EPS becomes 1
    ''' mm converted to the length unit, V becomes 1, and the listed flow and mass types stay 0.
    ''' </summary>
    Public Sub ImproveZeroGuess(VarTP As String, Tp As String, Munit As String, ByRef MValue As Double)
        If Tp <> ValTP.n Then Exit Sub
        If Not IsEQZero(MValue) Then Exit Sub

        Select Case VarTP
            Case "MF", "HF", "M", "S"
                MValue = 0
            Case "X", "C"
                If Munit = "" Then
                    MValue = RecalcC("%/100", BDT.U.Conc, 0.5)
                Else
                    MValue = RecalcC("%/100", Munit, 0.5)
                End If
            Case "EPS"
                If Munit = "" Then
                    MValue = RecalcL("MM", BDT.U.Leng, 1)
                Else
                    MValue = RecalcL("MM", Munit, 1)
                End If
            Case "V"
                MValue = 1
            Case Else
                MValue = MValue
        End Select
    End Sub

    ''' <summary>
    ''' ApplyMasterValue does nothing for ValTP.n, the only case ImproveZeroGuess handles. For the
    ''' listed types it logs any nonzero value to RF.LOG, adding a bracketed note unless Tp is
    ''' ValTP.f, and then sets the value to 0. Other types beep and keep their value.
    ''' </summary>
    Public Sub ApplyMasterValue(VarTP As String, Tp As String, InitMess As String, ByRef MValue As Double)
        If Tp = ValTP.n Then Exit Sub
        Select Case VarTP
            Case "MF", "HF", "M", "S", "C", "EPS", "X"
                If IsNonZero(MValue) Then
                    Dim IMS As String
                    IMS = InitMess & Msg(1810, -1)
                    If Tp <> ValTP.f Then IMS = IMS & " (" & Msg(1162, -1) & ")"
                    AppendToFile(RF.LOG, IMS)
                End If
                MValue = 0
            Case Else
                ErrBeep()
                MValue = MValue
        End Select
    End Sub

#End Region


End Module
End Namespace
